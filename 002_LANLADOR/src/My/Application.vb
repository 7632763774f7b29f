Namespace My
    ' The application framework's startup: frmMain is the main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.LANLADOR.frmMain
        End Sub
    End Class
End Namespace
