Namespace LANLADOR
Public Class frmAzurirajBazu

    Private Sub frmAzurirajBazu_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The form closes only once AzurirajBazu returns normally.
        AzurirajBazu()
        Me.Close()
    End Sub
End Class
End Namespace
