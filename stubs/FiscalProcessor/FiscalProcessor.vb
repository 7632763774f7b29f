' Stand-in for the fiscal processor (LPFR or VPFR), a server this machine can't have. It listens
' on 127.0.0.1 at the port given at its start and answers what VSDCApiProxy asks for under /api/v3:
' GET status, POST pin and POST invoices. It signs each invoice from its own counters, tax rates
' and seller data. Start: mono FiscalProcessor.exe <port> [PIN]; with a PIN, invoices wait for it.
Imports System.IO
Imports System.Net
Imports System.Text
Imports LANLADOR
Imports LANLADOR.VSDCRequestSubmitter.Models
Imports Newtonsoft.Json
Imports QRCoder

Module FiscalProcessor
    ' Its own settings: the seller it signs for, and its tax rates, contained in the prices.
    Private Const Pib As String = "100000001"
    Private Const Preduzece As String = "LANLADOR d.o.o."
    Private Const MestoProdaje As String = "Prodavnica 1"
    Private Const Adresa As String = "Glavna 1"
    Private Const Opstina As String = "Beograd"
    Private ReadOnly VaziOd As Date = #4/1/2024#
    Private ReadOnly Kategorije As New List(Of TaxCategory) From {
        New TaxCategory With {.name = "ECAL", .categoryType = "0", .orderId = 1, .taxRates = New List(Of TaxRate) From {New TaxRate With {.label = "А", .rate = 0}}},
        New TaxCategory With {.name = "N-TAX", .categoryType = "0", .orderId = 2, .taxRates = New List(Of TaxRate) From {New TaxRate With {.label = "Г", .rate = 0}}},
        New TaxCategory With {.name = "VAT", .categoryType = "0", .orderId = 3, .taxRates = New List(Of TaxRate) From {New TaxRate With {.label = "Ђ", .rate = 20}, New TaxRate With {.label = "Е", .rate = 10}}}}

    Private Port As String
    Private Uid As String
    Private Pin As String
    Private PinUnet As Boolean
    Private Ukupno As Integer
    Private ReadOnly Brojaci As New Dictionary(Of String, Integer)

    Sub Main(args As String())
        Port = args(0)
        Uid = "LANL" & Port.PadLeft(4, "0"c)
        If args.Length > 1 Then Pin = args(1)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        listener.Start()
        Console.WriteLine("Fiscal processor stand-in " & Uid & " at http://127.0.0.1:" & Port & "/api/v3")
        Do
            Dim kontekst As HttpListenerContext = listener.GetContext()
            Dim status As Integer = 200
            Dim odgovor As String
            Try
                odgovor = Odgovori(kontekst.Request, status)
            Catch ex As Exception
                status = 500
                odgovor = JsonConvert.SerializeObject(ex.Message)
            End Try
            Dim bajtovi As Byte() = Encoding.UTF8.GetBytes(odgovor)
            kontekst.Response.StatusCode = status
            kontekst.Response.ContentType = "application/json; charset=utf-8"
            kontekst.Response.OutputStream.Write(bajtovi, 0, bajtovi.Length)
            kontekst.Response.Close()
        Loop
    End Sub

    Private Function Odgovori(zahtev As HttpListenerRequest, ByRef status As Integer) As String
        Dim telo As String = New StreamReader(zahtev.InputStream, Encoding.UTF8).ReadToEnd()
        Select Case zahtev.HttpMethod & " " & zahtev.Url.AbsolutePath
            Case "GET /api/v3/status"
                Return JsonConvert.SerializeObject(New StatusTakse With {
                    .make = "LANLADOR", .isPinRequired = Pin IsNot Nothing AndAlso Not PinUnet, .sdcDateTime = Date.Now,
                    .supportedLanguages = New List(Of String) From {"sr-Cyrl-RS", "en-US"}, .uid = Uid,
                    .taxCoreApi = "http://127.0.0.1:" & Port & "/",
                    .currentTaxRates = New CurrentTaxRates With {.validFrom = VaziOd, .groupId = 1, .taxCategories = Kategorije},
                    .allTaxRates = New List(Of AllTaxRate) From {New AllTaxRate With {.validFrom = VaziOd, .groupId = 1, .taxCategories = Kategorije}}})
            Case "POST /api/v3/pin"
                If Pin IsNot Nothing AndAlso JsonConvert.DeserializeObject(Of String)(telo) = Pin Then
                    PinUnet = True
                    Return """0100"""
                End If
                Return """2400"""
            Case "POST /api/v3/invoices"
                If Pin IsNot Nothing AndAlso Not PinUnet Then Return """1500"""
                Return Potpisi(JsonConvert.DeserializeObject(Of InvoiceRequest)(telo), status)
        End Select
        status = 404
        Return """Not found"""
    End Function

    ''' <summary>
    ''' Signs the invoice: tax per label from the items' totals, the counters of its invoice and
    ''' transaction type, its number, time, verification URL with its QR code, and the journal.
    ''' </summary>
    Private Function Potpisi(racun As InvoiceRequest, ByRef status As Integer) As String
        Dim stope = Kategorije.SelectMany(Function(k) k.taxRates.Select(Function(s) New With {.kategorija = k, .stopa = s})).ToDictionary(Function(x) x.stopa.label)
        Dim greska As ModelState = Nothing
        If racun.Items.Count = 0 OrElse racun.Items.Any(Function(i) i Is Nothing OrElse i.Labels Is Nothing OrElse Not stope.ContainsKey(CStr(i.Labels(0)))) Then
            greska = New ModelState With {.property = "Items", .errors = New List(Of String) From {"2800"}}
        ElseIf racun.TransactionType = TransactionType.Refund AndAlso String.IsNullOrEmpty(racun.ReferentDocumentNumber) Then
            greska = New ModelState With {.property = "ReferentDocumentNumber", .errors = New List(Of String) From {"2805"}}
        End If
        If greska IsNot Nothing Then
            status = 400
            Return JsonConvert.SerializeObject(New Root With {.message = "Zahtev nije ispravan.", .modelState = New List(Of ModelState) From {greska}})
        End If

        ' The counter's extension: the invoice type (Promet, Predračun, Kopija, Obuka, Avans), then
        ' the transaction type (Prodaja, Refundacija).
        Dim vrsta As String = "ППКОА".Substring(racun.InvoiceType, 1) & "ПР".Substring(racun.TransactionType, 1)
        Ukupno += 1
        Brojaci(vrsta) = If(Brojaci.ContainsKey(vrsta), Brojaci(vrsta), 0) + 1
        Dim porezi As List(Of TaxItem) = racun.Items.GroupBy(Function(i) CStr(i.Labels(0))).Select(
            Function(g) New TaxItem With {.label = g.Key, .categoryName = stope(g.Key).kategorija.name, .rate = stope(g.Key).stopa.rate,
                .amount = Math.Round(g.Sum(Function(i) CDbl(i.TotalAmount)) * stope(g.Key).stopa.rate / (100 + stope(g.Key).stopa.rate), 4)}).ToList()
        Dim iznos As Double = racun.Items.Sum(Function(i) CDbl(i.TotalAmount))
        Dim vreme As Date = Date.Now
        Dim broj As String = Uid & "-" & Uid & "-" & Ukupno
        Dim url As String = "http://127.0.0.1:" & Port & "/v/?vl=" & Uri.EscapeDataString(Convert.ToBase64String(Encoding.UTF8.GetBytes(broj & "|" & iznos & "|" & vreme.ToString("o"))))
        Dim odgovor As New Root With {
            .requestedBy = Uid, .signedBy = Uid, .sdcDateTime = vreme, .invoiceNumber = broj,
            .invoiceCounter = Brojaci(vrsta) & "/" & Ukupno & vrsta, .invoiceCounterExtension = vrsta,
            .totalCounter = Ukupno, .transactionTypeCounter = Brojaci(vrsta), .taxItems = porezi, .totalAmount = iznos,
            .verificationUrl = url, .verificationQRCode = Convert.ToBase64String(New PngByteQRCode(New QRCodeGenerator().CreateQrCode(url, QRCodeGenerator.ECCLevel.M)).GetGraphic(4)),
            .messages = "Success", .taxGroupRevision = 1, .mrc = "00-0000-" & Uid,
            .tin = Pib, .businessName = Preduzece, .locationName = MestoProdaje, .address = Adresa, .district = Opstina}
        odgovor.journal = Zurnal(racun, odgovor)
        Return JsonConvert.SerializeObject(odgovor)
    End Function

    Private Function Zurnal(racun As InvoiceRequest, odgovor As Root) As String
        Dim t As New StringBuilder
        t.AppendLine("============ ФИСКАЛНИ РАЧУН ============")
        t.AppendLine("ПИБ: " & odgovor.tin)
        t.AppendLine("Предузеће: " & odgovor.businessName)
        t.AppendLine("Место продаје: " & odgovor.locationName)
        t.AppendLine("Адреса: " & odgovor.address)
        t.AppendLine("Општина: " & odgovor.district)
        t.AppendLine("Касир: " & racun.Cashier)
        t.AppendLine("ЕСИР број: " & racun.InvoiceNumber)
        For Each i As Item In racun.Items
            t.AppendLine(i.Name)
            t.AppendLine(String.Format("{0,14:n2}{1,12:n2}{2,14:n2}", i.UnitPrice, i.Quantity, i.TotalAmount))
        Next
        t.AppendLine("Укупан износ: " & odgovor.totalAmount.ToString("n2"))
        For Each p As TaxItem In odgovor.taxItems
            t.AppendLine(p.label & " " & p.categoryName & " " & p.rate.ToString("n2") & "% " & p.amount.ToString("n2"))
        Next
        t.AppendLine("ПФР време: " & odgovor.sdcDateTime)
        t.AppendLine("ПФР број рачуна: " & odgovor.invoiceNumber)
        t.AppendLine("Бројач рачуна: " & odgovor.invoiceCounter)
        t.AppendLine("======== КРАЈ ФИСКАЛНОГ РАЧУНА =========")
        Return t.ToString()
    End Function
End Module
