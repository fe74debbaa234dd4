' The picker dialog: lists the entries of one ComboBoxValues slot (5: the providers) and leaves
' the chosen entry's id in gTempInteger1, or 0 when nothing is chosen.
Public Class SelectSomething
    Inherits Form

    Private ReadOnly _list As New ListBox With {.Dock = DockStyle.Fill}
    Private ReadOnly _ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New(ByVal slot As Integer)
        Text = "Select"
        Controls.Add(_list)
        Controls.Add(_ok)
        AcceptButton = _ok
        Dim values As swglobals.structComboBoxValues = swglobals.ComboBoxValues(slot)
        If values.Description IsNot Nothing Then
            For i As Integer = 0 To values.Description.Length - 1
                If values.Description(i) <> "" Then _list.Items.Add(New KeyValuePair(Of Long, String)(values.nCodeValue(i), values.Description(i)))
            Next
        End If
        _list.DisplayMember = "Value"
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        swglobals.gTempInteger1 = 0
        If DialogResult = DialogResult.OK AndAlso _list.SelectedItem IsNot Nothing Then
            swglobals.gTempInteger1 = CInt(CType(_list.SelectedItem, KeyValuePair(Of Long, String)).Key)
        End If
        MyBase.OnFormClosed(e)
    End Sub

End Class
