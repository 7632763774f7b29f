Imports LANLADOR

' Jobs B1, B9 and B10: the start, the database update, the log and the window.
Public Class StartTests
    <Fact>
    Public Sub StartShowsTheSavedSettingsAndWritesStatusAndRates()
        Program.StartProcessor()
        Program.Start("UPDATE Stampa SET VelicinaStampe = '57';")
        Assert.Equal(Path.Combine(Program.Run, "import"), Program.Find(Of TextBox)("txtUlaznaPutanja").Text)
        Assert.Equal("57", Program.Form.cmbVelicinaStampe.Text)
        Assert.True(Directory.Exists(Path.Combine(Program.Run, "export")))
        Assert.Equal("Status: LPFR", Program.Form.lblRadSa.Text)
        Assert.Equal("LPFR", File.ReadAllText(Path.Combine(Program.Import, "status.txt")))
        Assert.Contains("Ђ" & vbTab & "20", File.ReadAllText(Path.Combine(Program.Import, "stope.txt")))
        ' With no export folder set the start goes on.
        Program.Start("UPDATE PodesavanjeAplikacije SET IzlaznaPutanja = '';")
        Assert.Equal("Status: LPFR", Program.Form.lblRadSa.Text)
    End Sub

    <Fact>
    Public Sub TheVirtualProcessorIsChosenUnlessOnlyTheLocalOneIsAllowed()
        Program.StartProcessor()
        Program.StartProcessor(port:=17556)
        Program.Start()
        Assert.Equal("VPFR", File.ReadAllText(Path.Combine(Program.Import, "status.txt")))
        Program.Start("UPDATE PodesavanjeAplikacije SET SamoLPFR = 1;")
        Assert.True(Program.Form.chkLPFR.Checked)
        Assert.Equal("LPFR", File.ReadAllText(Path.Combine(Program.Import, "status.txt")))
        Program.StopProcessors()
        Program.Start()
        Assert.Equal("Nije povezan", File.ReadAllText(Path.Combine(Program.Import, "status.txt")))
    End Sub

    <Fact>
    Public Sub AnOlderDatabaseIsUpdatedAtStart()
        Program.Start("UPDATE PodesavanjeAplikacije SET Verzija = '1.01';")
        Assert.Equal("1.02", Program.Sql("LANLADOR", "SELECT Verzija FROM PodesavanjeAplikacije").Rows(0)(0))
        Assert.Equal("s", Program.Sql("LANLADOR", "SELECT A4Stampanje FROM Stampa").Rows(0)(0))
        Assert.Equal("PDF", Program.Sql("LANLADOR", "SELECT PosStampac FROM Stampa").Rows(0)(0))

        ' Versions compare as the numbers the table keeps: 10.00 is newer than 9.99.
        Program.Sql("LANLADOR", "UPDATE PodesavanjeAplikacije SET Verzija = '9.99'")
        Program.OnUi(Sub() Program.Form.lblVerzija.Text = "10.00")
        Try
            Program.Restart()
            Assert.Equal({"10"}, Program.Values("LANLADOR", "SELECT Verzija FROM PodesavanjeAplikacije"))
        Finally
            Program.OnUi(Sub() Program.Form.lblVerzija.Text = "1.02")
        End Try

        ' A table step that fails leaves the table and the version as they were.
        Program.Start("UPDATE PodesavanjeAplikacije SET Verzija = '1.01'; ALTER TABLE Stampa DROP COLUMN LogoA4;")
        Assert.Equal({"1.01"}, Program.Values("LANLADOR", "SELECT Verzija FROM PodesavanjeAplikacije"))
        Assert.Equal({"PDF"}, Program.Values("LANLADOR", "SELECT PosStampac FROM Stampa"))
        Assert.Contains(Program.Messages, Function(m) m.Contains("no such column: LogoA4"))
        Assert.False(File.Exists(Path.Combine(Program.Folder, "LANLADOR.db-journal")))
    End Sub

    <Fact>
    Public Sub TheWindowHidesOnCloseGoesToTheTrayAndBackAndExitsWithIzlaz()
        Program.Start()
        Dim closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
        Program.Raise("frmMain_FormClosing", closing)
        Assert.True(closing.Cancel)
        Assert.False(Program.Ui(Function() Program.Form.Visible))
        Program.OnUi(Sub() Program.Form.Show())
        Program.OnUi(Sub() Program.Form.WindowState = FormWindowState.Minimized)
        Program.Wait(Function() Not Program.Ui(Function() Program.Form.ShowInTaskbar))
        Assert.True(Program.Form.NotifyIcon1.Visible)
        Program.Raise("NotifyIcon1_MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        Assert.True(Program.Ui(Function() Program.Form.ShowInTaskbar))
        Assert.False(Program.Form.NotifyIcon1.Visible)
        Program.OnUi(Sub() Program.Form.TabControl1.SelectedTab = Program.Form.tabPodesavanja)
        Program.Raise("frmMain_KeyDown", New KeyEventArgs(Keys.Control Or Keys.T))
        Assert.True(Program.Form.chkTest.Visible)
        Program.Click("Button1")
        Program.Wait(Function() Program.Form.IsDisposed)
        Program.Form = Nothing
    End Sub
End Class
