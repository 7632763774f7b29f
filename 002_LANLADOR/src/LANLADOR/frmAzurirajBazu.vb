Namespace LANLADOR
Public Class frmAzurirajBazu

    Private Sub frmAzurirajBazu_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The update starts once the form is on screen with its waiting message painted. The form
        ' closes only once AzurirajBazu returns normally.
        Me.Refresh()
        AzurirajBazu()
        Me.Close()
    End Sub
End Class
End Namespace
