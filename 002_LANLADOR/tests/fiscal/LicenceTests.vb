Imports LANLADOR
Imports MySql.Data.MySqlClient

' Job B8: the licence. The licence server, stubs/licence.sql on the local MariaDB, holds none.
Public Class LicenceTests
    Private Shared ReadOnly Licenca As String = Path.Combine(Program.Folder, "licenca.txt")

    Public Sub New()
        Program.StartProcessor()
    End Sub

    ''' <summary>The Mac column of the registration requests, after the SQL given.</summary>
    Private Shared Function Zahtevi(Optional sql As String = "") As String()
        Using conn As New MySqlConnection(modLANLADOR.mysqlKonekcioniString)
            conn.Open()
            If sql <> "" Then Call New MySqlCommand(sql, conn).ExecuteNonQuery()
            Dim table As New DataTable
            Call New MySqlDataAdapter("SELECT Mac FROM ZAHTEVI", conn).Fill(table)
            Return table.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
        End Using
    End Function

    ''' <summary>A receipt's order file dropped into the export folder; returns its path.</summary>
    Private Shared Function Drop() As String
        Dim order As String = Path.Combine(Program.Run, "export", "r1.txt")
        File.WriteAllText(order, ("#RACUN" & vbLf & OrderTests.Items).Replace("|", vbTab))
        Return order
    End Function

    <Fact>
    Public Sub WithoutALicenceTheStartSendsOneRegistrationRequestPerComputer()
        Program.Start()
        Zahtevi("DELETE FROM ZAHTEVI")
        File.Delete(Licenca)
        Program.Restart()
        Assert.Equal("Ne postoji licenca na serveru.", File.ReadAllText(Licenca))
        Assert.Equal("Ne postoji licenca na serveru.", Program.Find(Of TextBox)("txtLicenca").Text)
        Assert.True(Program.Form.dtIstekLicence.Value < Date.Now)
        Assert.Equal({"Licenca za ovaj racunar ne postoji na serveru. Poslat je zahtev za novu licencu."}, Program.Messages)
        Assert.Equal({frmMain.MacAdrese(False)}, Zahtevi())
        Program.Click("btnProveriLicencu")
        Assert.Single(Zahtevi())
        Assert.Single(Program.Messages)
    End Sub

    <Fact>
    Public Sub APastedLicenceIsSavedAndReadAtTheNextStart()
        Program.Start()
        Dim pasted As New String("A"c, 64)
        Program.OnUi(Sub() Program.Find(Of TextBox)("txtLicenca").Text = pasted)
        Program.Click("btnSnimiciLicencu")
        Assert.Equal(pasted, File.ReadAllText(Licenca))
        Program.Restart()
        Assert.Equal(pasted, Program.Find(Of TextBox)("txtLicenca").Text)
        ' It is no licence: it reads as long expired.
        Assert.True(Program.Form.dtIstekLicence.Value < Date.Now.AddDays(-1000))
    End Sub

    <Fact>
    Public Sub AnOrderIsRefusedWhileTheLicenceHasExpired()
        Program.Start()
        Dim order As String = Drop()
        Program.Wait(Function() Not File.Exists(order))
        Assert.Equal("Licenca je istekla.", Program.Ui(Function() Program.Form.lblLicencaStatus.Text))
        Assert.Contains("Licenca je istekla, molimo Vas da obnovite licencu kako bi nastavili sa korišćenjem programa.", Program.Log())
        Assert.Empty(Program.Reply("r1.txt"))
        Assert.Empty(Program.Sql("AFLR", "SELECT * FROM Racun").Rows)
    End Sub

    <Fact>
    Public Sub AnOrderIsRefusedWhileTheClockIsBehindTheNewestReceipt()
        Program.Start()
        ' The newest receipt counts, not the oldest.
        Program.Sql("AFLR", "INSERT INTO Racun (ID_Racuna, Datum) VALUES ('JUCE', @value)", Date.Now.AddDays(-1).ToString("yyyy/MM/dd HH:mm:ss"))
        Program.Sql("AFLR", "INSERT INTO Racun (ID_Racuna, Datum) VALUES ('SUTRA', @value)", Date.Now.AddDays(1).ToString("yyyy/MM/dd HH:mm:ss"))
        Dim order As String = Drop()
        Program.Wait(Function() Program.Log().Contains("Datum na računaru nije ispravan, molimo Vas da postavite tačan datum. Greška: 5700."))
        Assert.False(File.Exists(order))
        Assert.DoesNotContain(Program.Log(), Function(m) m.StartsWith("Licenca je istekla"))
        Assert.Equal(2L, Program.Sql("AFLR", "SELECT COUNT(*) FROM Racun").Rows(0)(0))
    End Sub
End Class
