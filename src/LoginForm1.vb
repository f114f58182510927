''' <summary>
''' Login dialog: OK and Cancel each set the matching DialogResult and close, so the caller reads
''' which was chosen.
''' </summary>
Public Class LoginForm1

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
