' Closes this options dialog when Button1 is clicked.
Imports Common
Public Class frmFolderOpt

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
