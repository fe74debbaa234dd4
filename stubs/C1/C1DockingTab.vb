' Stand-in for the ComponentOne docking tab control (C1.Win.C1Command), which cannot be had here.
' Only what the library calls: a working tab control built on the WinForms TabControl, with
' pages found by their tab text and each tab painted in its page's colour.
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Command

    Public Class C1DockingTab
        Inherits TabControl

        Public Sub New()
            DrawMode = TabDrawMode.OwnerDrawFixed
        End Sub

        ' Each tab is filled with its page's colour (the selected one's when it is selected).
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            Dim page As TabPage = TabPages(e.Index)
            Dim color As Color
            Dim dockingPage As C1DockingTabPage = TryCast(page, C1DockingTabPage)
            If dockingPage IsNot Nothing Then color = If(e.Index = SelectedIndex, dockingPage.TabBackColorSelected, dockingPage.TabBackColor)
            If color.IsEmpty Then color = SystemColors.Control
            Using brush As New SolidBrush(color)
                e.Graphics.FillRectangle(brush, e.Bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, page.Text, Font, e.Bounds, page.ForeColor)
            MyBase.OnDrawItem(e)
        End Sub

        ' Index of the first page whose tab text is the given text, or -1.
        Public Function FindPage(ByVal text As String) As Integer
            For i As Integer = 0 To TabPages.Count - 1
                If TabPages(i).Text = text Then Return i
            Next
            Return -1
        End Function

    End Class

    Public Class C1DockingTabPage
        Inherits TabPage

        Public Property TabBackColor As Color
        Public Property TabBackColorSelected As Color

    End Class

End Namespace
