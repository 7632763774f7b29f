' Stores the typed PIN in the shared UNOS value on confirm, or an empty string on cancel, then
' closes the form.
Namespace LANLADOR
Public Class frmPinKod
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        UNOS = txtPin.Text
        Me.Close()
    End Sub

    Private Sub btnOdustani_Click(sender As Object, e As EventArgs) Handles btnOdustani.Click
        UNOS = ""
        Me.Close()
    End Sub
    Private Sub frmPinKod_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Focus()
        Me.BringToFront()
        ' PreostaloPokusaja is shown only when below 3, so a value of 2 reveals both labels
        ' showing "2"; at 3 or more the labels keep their existing visibility.
        If PreostaloPokusaja < 3 Then
            lblPreostaloPokusaja.Visible = True
            lbl1.Visible = True
            lblPreostaloPokusaja.Text = PreostaloPokusaja
        End If
    End Sub
    Private Sub frmPinKod_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Activate()
    End Sub
End Class
End Namespace
