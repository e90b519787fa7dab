' Closes the dialog when its only button is clicked.
Public Class Form_znakovi

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
