Imports LANLADOR

Public Class OrderTests
    Public Const Items As String = "#OPERATER
Pera
#IB
1024
#ARTIKLI
86000001|12#Hleb|kom|2|0|3|60.00|120.00
86000002|Mleko|l|1|0|4|110.00|110.00
#PLACANJA
Cash|300
"

    Shared Sub New()
        Program.StartProcessor()
        Program.Start()
    End Sub

    <Fact>
    Public Sub RacunIsSignedStoredAndPrinted()
        Dim reply As String() = Program.Order("#RACUN|10:123456789|PJ1" & vbLf & Items)
        Assert.Equal(".OK", reply(0))
        Dim racun As DataRow = Program.Sql("AFLR", "SELECT Iznos, VrstaRacuna FROM Racun WHERE ID_Racuna = '" & reply(1) & "'").Rows(0)
        Assert.Equal("230", racun("Iznos").ToString())
        Assert.EndsWith("ПП", racun("VrstaRacuna"))
        Assert.Equal(2, Program.Sql("AFLR", "SELECT * FROM Racun_detalji WHERE ID_Racuna = '" & reply(1) & "'").Rows.Count)
    End Sub
End Class
