Imports LANLADOR

Public Class StartTests
    <Fact>
    Public Sub StartShowsTheSavedSettingsAndWritesStatusAndRates()
        Program.StartProcessor()
        Program.Start("UPDATE Stampa SET VelicinaStampe = '57';")
        Assert.Equal(Path.Combine(Program.Run, "import"), Program.Find(Of TextBox)("txtUlaznaPutanja").Text)
        Assert.Equal("57", Program.Form.cmbVelicinaStampe.Text)
        Assert.Equal("Status: LPFR", Program.Form.lblRadSa.Text)
        Assert.Equal("LPFR", File.ReadAllText(Path.Combine(Program.Run, "import", "status.txt")))
        Assert.Contains("Ђ" & vbTab & "20", File.ReadAllText(Path.Combine(Program.Run, "import", "stope.txt")))
    End Sub
End Class
