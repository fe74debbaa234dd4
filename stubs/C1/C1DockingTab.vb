' Stand-in for the ComponentOne docking tab control (C1.Win.C1Command), which cannot be had here.
' Only what the library calls: a working tab control built on the WinForms TabControl, with
' pages found by their tab text and a tab colour kept on each page.
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Command

    Public Class C1DockingTab
        Inherits TabControl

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
