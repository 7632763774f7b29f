Imports LANLADOR

' Job B5: the thermal receipt in ESC mode, the DOCUMENT receipt, the A4 layouts and the printer check.
Public Class PrintTests
    Private Const Rules As String = "(?s)^\x1B@\x1Bt\." ' ESC @, then code page 1251 (ESC t 46)

    Public Sub New()
        Program.StartProcessor()
    End Sub

    <Theory>
    <InlineData("", "#RACUN", "\x1Ba0\x1B!\x01ПИБ: {27}100000001\r\n.*Назив   Цена          Кол.        Укупно\r\n.*\x1Ba1\x1Dv0\x00.*======== КРАЈ ФИСКАЛНОГ РАЧУНА =========\r\n\x1DVA\x00$")>
    <InlineData("UPDATE Stampa SET BrojKaraktera = '36';", "#RACUN", "ПИБ: {23}100000001\r\n.*\r\nПФР број рачуна: {20}\r\nLANL17555-LANL17555-1 {15}\r\n")>
    <InlineData("", "#PREDRACUN", "={40}\r\n\x1B!\x10 {9}ОВО НИЈЕ ФИСКАЛНИ РАЧУН {8}\r\n\x1B!\x00")>
    <InlineData("UPDATE Stampa SET PosaljiSlikuUmestoQR = 0, CentrirajStampu = 1;", "#RACUN", "\x1Ba1\x1B!.*\x1D\(k\x04\x001A2\x00.*\x1D\(k.\x001P0http://127\.0\.0\.1:17555/v/\?vl=.*\x1D\(k\x03\x001Q0")>
    Public Sub AnEscReceiptIsItsTextInCodePage1251WithTheQrCodeAndACut(settings As String, command As String, pattern As String)
        Program.Start(settings)
        Assert.Equal(".OK", Program.Order(command & vbLf & OrderTests.Items)(0))
        Assert.Matches(Rules & ".*" & pattern, Program.Printed().Single())
    End Sub

    <Fact>
    Public Sub TheLogoIsPrintedAboveTheReceipt()
        Dim logo As New Bitmap(16, 4)
        Graphics.FromImage(logo).Clear(Color.Black)
        Program.Start("UPDATE Stampa SET StampajLogo = 1, LogoSlika = '" & modLANLADOR.ImageToBase64(logo, Imaging.ImageFormat.Png) & "';")
        Program.Order("#RACUN" & vbLf & OrderTests.Items)
        ' 36 dots wide with its border (5 bytes a row: 00 3F FF C0 00, "?яА" in code page 1251), 4 rows.
        Assert.Matches(Rules & "\x1Ba0\x1Dv0\x00\x05\x00\x04\x00(\x00\?яА\x00){4}\x1B!\x01ПИБ:", Program.Printed().Single())
    End Sub

    <Theory>
    <InlineData("57", "36")>
    <InlineData("76", "40")>
    Public Sub ADocumentReceiptComesOutOfTheQueue(sirina As String, karaktera As String)
        Program.Start("UPDATE Stampa SET NacinStampe = 'DOCUMENT', VelicinaStampe = '" & sirina & "', BrojKaraktera = '" & karaktera & "';")
        Dim text As String = Program.Pdf(Sub() Assert.Equal(".OK", Program.Order("#RACUN" & vbLf & OrderTests.Items)(0)))
        Assert.Contains("Prodavnica 1", text)
        Assert.Contains("Hleb", text)
        Assert.Contains("Укупан износ:", text)
        Assert.Contains("Уплаћено - Готовина:", text)
    End Sub

    <Fact>
    Public Sub ATextIsPrintedInEitherMode()
        Program.Start("UPDATE Stampa SET NacinStampe = 'DOCUMENT';")
        Dim presek As String = "#2Dnevni presek" & vbCrLf & String.Concat(Enumerable.Range(1, 12).Select(Function(i) "#1Racun " & i & "                     100.00" & vbCrLf))
        Dim text As String = Program.Pdf(Sub() Program.Order("#TEXT" & vbCrLf & presek))
        Assert.Contains("Dnevni presek", text)
        Assert.Contains("Racun 1 ", text)
        Assert.DoesNotContain("#1", text)
    End Sub

    <Theory>
    <InlineData("0", "Kasir: Pera")>
    <InlineData("1", "Kupac Petrovic")>
    <InlineData("2", "Kupac Petrovic")>
    Public Sub EachA4LayoutPrintsTheInvoiceWithItsBuyerDeliveryAndLetterhead(tip As String, kupac As String)
        Dim logo As String = modLANLADOR.ImageToBase64(New Bitmap(40, 20), Imaging.ImageFormat.Png)
        Program.Start("UPDATE Stampa SET LogoSlika = '" & logo & "', LogoA4 = '" & logo & "';")
        Dim order As String = "#A4STAMPA" & vbLf & tip & vbLf & "0" & vbLf &
            "#KUPACA4" & vbLf & "K1" & vbLf & "Kupac Petrovic" & vbLf & "11000 Beograd" & vbLf & "Kneza 5" & vbLf & "Marko" & vbLf & "100000002" & vbLf & "12345678" & vbLf & "011222333" & vbLf &
            "#ISPORUKAA4" & vbLf & "Primalac Jovic" & vbLf & "Dostavna 7" & vbLf & "Novi Sad" & vbLf & "021555" & vbLf &
            "#OPCIONAPOLJAA4" & vbLf & "P1" & vbLf & "P2" & vbLf & "P3" & vbLf & "P4" & vbLf & "P5" & vbLf & "P6" & vbLf &
            "#MEMORANDUM" & vbLf & "Memorandum prva" & vbLf & "M2" & vbLf & "M3" & vbLf & "M4" & vbLf & "M5" & vbLf & "M6" & vbLf &
            "#VALUTA" & vbLf & "15 dana" & vbLf & "#ZIRORACUNI" & vbLf & "160-1-11" & vbLf & "#POZIVNABROJ" & vbLf & "97-1024" & vbLf &
            "#RACUN" & vbLf & OrderTests.Items
        Dim text As String = Program.Pdf(Sub() Assert.Equal(".OK", Program.Order(order)(0)))
        Assert.Equal(1, text.Count(Function(c) c = ChrW(12)))
        Assert.Contains(kupac, text)
        Assert.Contains("Esir broj: 1024", text)
        Assert.Contains("Mesto prodaje: Prodavnica 1", text)
        ' Each item on a row of its own, however short its name.
        Assert.Matches("(?m)^ *1 .*Hleb .*\n(.*\n)*? *2 .*Mleko ", text)
        Assert.Empty(Program.Messages)
    End Sub

    ''' <summary>
    ''' 60 items on two pages. Mono prints the foot of a page below the PDF's page, so the rows drawn
    ''' there can't be read: page one's rows run to Artikal58 (layout 0), 47 (1) and 42 (2).
    ''' </summary>
    <Theory>
    <InlineData("0", 59)>
    <InlineData("1", 48)>
    <InlineData("2", 43)>
    Public Sub TheNextPageGoesOnAfterTheLastItemOfThePageBefore(tip As String, prvi As Integer)
        Dim text As String = Program.Pdf(Sub() Assert.Equal(".OK", Program.Order(A4Order(tip, 60))(0)))
        Dim stranica As String = text.Split(ChrW(12))(1)
        Assert.StartsWith("Artikal" & prvi & " ", stranica.Substring(stranica.IndexOf("Artikal")))
        Assert.Contains("Artikal60 ", stranica)
    End Sub

    <Fact>
    Public Sub TheTaxTableIsPrintedOnceWhenTheFooterGoesOnToAnotherPage()
        Dim text As String = Program.Pdf(Sub() Program.Order(A4Order("0", 30)))
        Assert.Equal(2, text.Count(Function(c) c = ChrW(12)))
        For Each jednom In {"Oznaka", "PFR Vreme", "KRAJ FISKALNOG"}
            Assert.Contains(jednom, text)
            Assert.Equal(text.IndexOf(jednom), text.LastIndexOf(jednom))
        Next
    End Sub

    Private Shared Function A4Order(tip As String, artikala As Integer) As String
        Dim logo As String = modLANLADOR.ImageToBase64(New Bitmap(40, 20), Imaging.ImageFormat.Png)
        Program.Start("UPDATE Stampa SET LogoSlika = '" & logo & "', LogoA4 = '" & logo & "';")
        Return "#A4STAMPA" & vbLf & tip & vbLf & "0" & vbLf & "#RACUN" & vbLf & "#OPERATER" & vbLf & "Pera" & vbLf & "#IB" & vbLf & "1024" & vbLf & "#ARTIKLI" & vbLf &
            String.Concat(Enumerable.Range(1, artikala).Select(Function(i) "86" & (100 + i) & "|Artikal" & i & "|kom|1|0|3|10.00|10.00" & vbLf)) & "#PLACANJA" & vbLf & "Cash|" & artikala * 10 & vbLf
    End Function

    <Fact>
    Public Sub AnOfflinePrinterIsRetriedOrTheOrderAnsweredStampac()
        Program.Start("UPDATE Stampa SET NacinPovezivanja = 'COM', COM = '/dev/ttyLANLADOR';")
        Program.Answers.Enqueue(DialogResult.Yes)
        Program.Answer = DialogResult.No
        Assert.Equal({".ERR", "STAMPAC"}, Program.Order("#RACUN" & vbLf & OrderTests.Items))
        Assert.Equal(2, Program.Messages.Where(Function(m) m.StartsWith("Štampač je nedostupan")).Count())
        Assert.Empty(Program.Sql("AFLR", "SELECT * FROM Racun").Rows)
    End Sub
End Class
