Imports LANLADOR

' Jobs B2, B3 and B4: order files signed by the fiscal processor stand-in, stored and answered.
Public Class OrderTests
    Public Const Items As String = "#OPERATER
Pera
#IB
1024
#ARTIKLI
86000001|12#Hleb|kom|2|0|3|60.00|120.00
86000002|Mleko|l|1|0|4|110.00|110.00
#PLACANJA
Cash|200|Card|100
"

    Public Sub New()
        Program.StartProcessor()
        Program.Start()
    End Sub

    Private Shared Function Racun(id As String) As DataRow
        Return Program.Sql("AFLR", "SELECT Iznos, Porez, Uplaceno, VrstaRacuna, PFR FROM Racun WHERE ID_Racuna = '" & id & "'").Rows(0)
    End Function

    <Fact>
    Public Sub RacunIsSignedStoredAndAnswered()
        Dim reply As String() = Program.Order("#RACUN|10:123456789|PJ1" & vbLf & Items)
        Assert.Equal(".OK", reply(0))
        Assert.Equal("LANL17555-LANL17555-1", reply(1))
        Assert.StartsWith("http://127.0.0.1:17555/v/?vl=", reply(2))
        Assert.Equal("1/1ПП", reply(4))
        Dim row As DataRow = Racun(reply(1))
        Assert.Equal({"230", "30", "300", "1/1ПП", "True"}, row.ItemArray.Select(Function(v) v.ToString()))
        Dim detalji As DataTable = Program.Sql("AFLR", "SELECT NazivArtikla, PoreskaGrupa, Kolicina, UkupnaCena FROM Racun_detalji WHERE ID_Racuna = '" & reply(1) & "'")
        Assert.Equal({"Hleb (Ђ)/kom", "Ђ", "2", "120"}, detalji.Rows(0).ItemArray.Select(Function(v) v.ToString()))
        Assert.Equal(2, detalji.Rows.Count)
        Assert.Contains("ПИБ купца:                  10:123456789", Program.Printed().Single())
        Assert.Contains("Опционо поље купца:                  PJ1", Program.Printed().Single())
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("UPDATE Stampa SET BrojKaraktera = '36';")>
    Public Sub AShortBuyerIdWithoutItsCostCenterIsPrinted(settings As String)
        Program.Start(settings)
        Assert.Equal(".OK", Program.Order("#RACUN|12" & vbLf & Items)(0))
        Assert.Matches("ИД купца: +12\r\n", Program.Printed().Single())
    End Sub

    <Theory>
    <InlineData("#RACUN", "ПП")>
    <InlineData("#PREDRACUN", "ПП")>
    <InlineData("#KOPIJA|LANL1-LANL1-7|2026-12-01T10:00:00", "КП")>
    <InlineData("#OBUKA", "ОП")>
    <InlineData("#AVANS", "АП")>
    <InlineData("#AVANSV|2026-12-01T10:00:00", "АП")>
    <InlineData("#REFUNDACIJAA|LANL1-LANL1-7|2026-12-01T10:00:00", "АР")>
    <InlineData("#REFUNDACIJAK|LANL1-LANL1-7|2026-12-01T10:00:00|10:123456789", "КР")>
    <InlineData("#REFUNDACIJAP|LANL1-LANL1-7|2026-12-01T10:00:00", "ПР")>
    <InlineData("#REFUNDACIJAO|LANL1-LANL1-7|2026-12-01T10:00:00", "ОР")>
    Public Sub EachCommandIsSignedAsItsInvoiceAndTransactionType(command As String, vrsta As String)
        Dim reply As String() = Program.Order(command & vbLf & Items)
        Assert.Equal(".OK", reply(0))
        Assert.EndsWith(vrsta, Racun(reply(1))("VrstaRacuna"))
    End Sub

    <Fact>
    Public Sub ANormalRefundIsFollowedByItsCopyWithTheSignatureLine()
        Dim reply As String() = Program.Order("#REFUNDACIJAR|LANL1-LANL1-7|2026-12-01T10:00:00" & vbLf & Items)
        Assert.Equal(".OK", reply(0))
        Dim vrste As String() = Program.Sql("AFLR", "SELECT VrstaRacuna FROM Racun ORDER BY VrstaRacuna").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
        Assert.Equal({"1/1ПР", "1/2КР"}, vrste)
        Dim printed As String() = Program.Printed()
        Assert.Equal(2, printed.Length)
        Assert.DoesNotContain("Потпис купца", printed(0))
        Assert.Contains("Потпис купца", printed(1))
        Assert.Matches("Реф. број: +LANL17555-LANL17555-1", printed(1))
        Assert.False(modLANLADOR.KOPIJAREFUNDACIJA)
        Assert.False(File.Exists(Path.Combine(Program.Run, "orders", "r1.txt")))
    End Sub

    <Fact>
    Public Sub AnAdvanceIsTakenIntoTheFinalInvoiceByItsReference()
        Dim advance As String() = Program.Order("#REFUNDACIJAA|LANL1-LANL1-7|2026-12-01T10:00:00" & vbLf & Items)
        Dim reply As String() = Program.Order("#RACUN" & vbLf & "#REFBROJ" & vbLf & advance(1) & vbLf & Items, "r2.txt")
        Assert.Equal(".OK", reply(0))
        Dim printed As String = Program.Printed().Last()
        Assert.Matches("Плаћено авансом: +300.00", printed)
        Assert.Matches("ПДВ на аванс: +30.00", printed)
        Assert.Contains("Реф. број:", printed)
        Dim missing As String() = Program.Order("#RACUN" & vbLf & "#REFBROJ" & vbLf & "NONE-1" & vbLf & Items, "r3.txt")
        Assert.Equal({".ERR", "Referentni račun nije nađen u ESIR bazi!"}, missing)
    End Sub

    <Fact>
    Public Sub MissingReferencesAreRefusedBeforeSending()
        Assert.Equal({".txt", "Kopija mora imati referentni broj! Greška: 5100."}, Program.Order("#KOPIJA" & vbLf & Items))
        Assert.Equal({".txt", "Refundacija mora imati referentni broj! Greška: 5200."}, Program.Order("#REFUNDACIJAR" & vbLf & Items))
        Assert.Equal({".txt", "Komanda AvansV mora imati vreme uplate!"}, Program.Order("#AVANSV" & vbLf & Items))
        Assert.Contains("Refundacija mora imati referentni broj! Greška: 5200.", Program.Log())
        Assert.Empty(Program.Sql("AFLR", "SELECT * FROM Racun_detalji").Rows)
    End Sub

    <Fact>
    Public Sub TheProcessorsRefusalIsAnswered()
        Dim reply As String() = Program.Order("#RACUN" & vbLf & "#OPERATER" & vbLf & "Pera" & vbLf & "#ARTIKLI" & vbLf & "#PLACANJA" & vbLf & "Cash|10")
        Assert.Equal({".ERR", "Zahtev nije ispravan.", "Property: Items", "2800 "}, reply)
        Assert.Empty(Program.Printed())
        ' A reply that is no receipt.
        Program.Start("UPDATE PodesavanjaProdavca SET LPFR = 'http://127.0.0.1:17555/api/v3/none';")
        Assert.Equal({".ERR", "Greška prilikom deserijalizacije."}, Program.Order("#RACUN" & vbLf & Items).Take(2))
        Assert.Empty(Program.Sql("AFLR", "SELECT * FROM Racun").Rows)
    End Sub

    <Fact>
    Public Sub AProcessorThatCantBeReachedGivesErrorAndTheVirtualOneFallsBackToTheLocal()
        Program.StartProcessor(port:=17556)
        Program.Start()
        Assert.Equal("VPFR", File.ReadAllText(Path.Combine(Program.Import, "status.txt")))
        Program.StopProcessor(17556)
        Dim reply As String() = Program.Order("#RACUN" & vbLf & Items)
        Assert.Equal(".OK", reply(0))
        Assert.StartsWith("LANL17555", reply(1))
        Assert.Equal("LPFR", modLANLADOR.StatusPFRa)

        Program.Start()
        Program.StopProcessor()
        reply = Program.Order("#RACUN" & vbLf & Items, "r2.txt")
        Assert.Equal(".ERR", reply(0))
        Assert.StartsWith("0 ", reply(1))
        Assert.Contains("LPFR i VPFR su nedostunpni, nije moguće fiskalizovati račun. Greška: 5300", Program.Log())
    End Sub

    <Fact>
    Public Sub StatusRatesAndTextCommandsAnswerWithoutTheProcessor()
        File.Delete(Path.Combine(Program.Import, "stope.txt"))
        Program.Order("#STATUS")
        Program.Order("#STOPE", "r2.txt")
        Assert.Equal("LPFR", File.ReadAllText(Path.Combine(Program.Import, "status.txt")))
        Assert.EndsWith("Ђ" & vbTab & "20" & vbCrLf & "Е" & vbTab & "10", File.ReadAllText(Path.Combine(Program.Import, "stope.txt")))
        Program.Order("#TEXT" & vbCr & vbLf & "#2Dnevni presek" & vbCr & vbLf & "#1Ukupno 230.00" & vbCr & vbLf, "r3.txt")
        Assert.Equal(Chr(27) & "@" & Chr(27) & "t." & Chr(27) & "E" & Chr(1) & "Dnevni presek" & vbCrLf & Chr(27) & "E" & Chr(0) & Chr(27) & "!" & Chr(0) & "Ukupno 230.00" & vbCrLf & Chr(29) & "VA" & Chr(0), Program.Printed().Single())
        Assert.Empty(Program.Sql("AFLR", "SELECT * FROM Racun").Rows)
    End Sub

    <Fact>
    Public Sub APinIsSentWhenTheProcessorAsksForIt()
        Program.StartProcessor("4321")
        Program.Start("UPDATE PodesavanjaProdavca SET PinKod = '4321', automatskoUnosenjePinKoda = 1;")
        Assert.Equal(".OK", Program.Order("#RACUN" & vbLf & Items)(0))

        Program.StartProcessor("4321")
        Program.Start()
        Dim entered As New List(Of String)({"1111", "4321"})
        Program.OnDialog = Sub(f)
                               Dim pin As frmPinKod = f
                               pin.txtPin.Text = entered(0)
                               entered.RemoveAt(0)
                               pin.Button1.PerformClick()
                           End Sub
        Assert.Equal(".OK", Program.Order("#RACUN" & vbLf & Items)(0))
        Assert.Empty(entered)
        Assert.Equal(3, modLANLADOR.PreostaloPokusaja)
    End Sub

    <Fact>
    Public Sub CtrlPSavesThePinAndItsAutomaticEntry()
        Program.OnDialog = Sub(f)
                               Dim podesavanje As frmPodesavanjePinKod = f
                               podesavanje.txtPin.Text = "9876"
                               podesavanje.chkPinKod.Checked = True
                               podesavanje.btnOk.PerformClick()
                           End Sub
        Program.Raise("frmMain_KeyDown", New KeyEventArgs(Keys.Control Or Keys.P))
        Assert.Equal({"9876", "True"}, Program.Values("LANLADOR", "SELECT PinKod, automatskoUnosenjePinKoda FROM PodesavanjaProdavca"))
        Assert.Equal("9876", modLANLADOR.PinKod)
        Assert.True(modLANLADOR.automatskiUnesiPinKod)
    End Sub
End Class
