' Dialog that shows the PIN and auto-entry flag from modLANLADOR. On OK it writes them to the
' settings row with ID 0 in the SQLite file named by modLANLADOR.sqlLiteFajl. Cancel clears
' modLANLADOR.UNOS and closes.
Imports System.Data.SQLite

Namespace LANLADOR
Public Class frmPodesavanjePinKod

	Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
		Dim sqlConnection1 As New SQLiteConnection
		sqlConnection1.ConnectionString = "Data Source=" & modLANLADOR.sqlLiteFajl & "; Integrated Security=true"
		' An empty PIN skips the whole update, including the checkbox, but the form still closes.
		If Not txtPin.Text = "" Then
			Dim newCmd = New SQLiteCommand("UPDATE PodesavanjaProdavca
   SET automatskoUnosenjePinKoda = @automatskoUnosenjePinKoda,
       PinKod = @PinKod
 WHERE ID = 0
", sqlConnection1)
			' CStr stores the flag as the Boolean's text, for example "True", not as a number.
			newCmd.Parameters.AddWithValue("@automatskoUnosenjePinKoda", CStr(chkPinKod.Checked))
			newCmd.Parameters.AddWithValue("@PinKod", txtPin.Text)

			Try
				sqlConnection1.Open()
				newCmd.ExecuteNonQuery()
				MsgBox("Podešavanja su uspešno snimljena.")
			Catch ex As Exception
				MsgBox("Došlo je do greške prilikom snimanja podešavanja prodavca: " & ex.Message, MsgBoxStyle.Critical)
			Finally
				' The connection closes whether the update succeeds or throws. A failure is only
				' reported, and the form closes either way.
				sqlConnection1.Close()
			End Try
		End If
		Me.Close()
	End Sub

	Private Sub btnOdustani_Click(sender As Object, e As EventArgs) Handles btnOdustani.Click
		modLANLADOR.UNOS = ""
		Me.Close()
	End Sub

	Private Sub frmPodesavanjePinKod_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		' Shows the values held in modLANLADOR. btnOk_Click does not change them.
		txtPin.Text = modLANLADOR.PinKod
		chkPinKod.Checked = modLANLADOR.automatskiUnesiPinKod
	End Sub
End Class
End Namespace
