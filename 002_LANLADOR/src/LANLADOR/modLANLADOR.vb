' Holds the process-wide state of a fiscal receipt program: printer settings, tax rates, the last
' invoice request sent and response received, and logos. It also holds the helpers that turn an
' InvoiceRequest and the fiscal processor's Root response into fixed-width receipt text.
' VratiRacun40Karaktera and VratiRacun36Karaktera build that text with the padding helpers
' DesnoRavnanjeTekst, LevoRavnanje, CentrirajString and ViseLinijaPoBrojuKaraktera, and split it
' across racunNizOdDvaSloga as a side effect. izlistajStope turns Status.currentTaxRates into
' StopeOznaka and a text file in importFolder. UpisiLog and AzurirajBazu open the SQLite files
' named by sqlLiteFajl and sqlLiteFajlRacuni, so those paths must be set before either runs.
Imports System.Data.SQLite
Imports System.IO
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Net.Http
Imports System.Security.Cryptography.X509Certificates
Imports ESCPOS_NET
Imports ESCPOS_NET.Emitters
Imports PrinterUtility
Imports LANLADOR.VSDCRequestSubmitter.Models

Namespace LANLADOR
''' <summary>
''' Members of a VB Module are shared and reachable without qualification across the project. Every
''' field below is therefore one process-wide value, seen by all forms and threads that touch it.
''' </summary>
Module modLANLADOR
    Public KinezStampac As Boolean = True

    ''' <summary>
    ''' Konkretno potrebni ESC i bajt kodovi ovde upisani. 
    ''' </summary>
    Public Const eBigCharOn As String = Chr(27) & "!8" 'Poèetak Duple visine i širine
    ''' <summary>
    ''' Holds the same characters as eNmlText. Both receipt builders send it after DuplaVisina to
    ''' close the non-fiscal banner.
    ''' </summary>
    Public Const eBigCharOff As String = Chr(27) & "!" & Chr(0)  'Kraj poèetak Duple visine i širine
    Public Const eSmlText As String = Chr(27) & "!" & Chr(1)  'Poèetak Smanjeno pisanje
    Public Const eNmlText As String = Chr(27) & "!" & Chr(0) 'Kraj Smanjeno pisanje
    Public Const DuplaVisina As String = Chr(27) & "!" & Chr(16) 'poèetak duple visine
    Public Const eCentre As String = Chr(27) & "a1" 'Centralizovan text
    Public Const eLeft As String = Chr(27) & "a0" 'Levo postavljanje
    Public Const BoldOff As String = Chr(27) & "E" & Chr(0) 'Isključi bold
    Public Const BoldOn As String = Chr(27) & "E" & Chr(1) 'Ukljuèi bold
    Public mysqlKonekcioniString As String = ""
    ''' <summary>
    ''' izlistajStope replaces this list as a whole. Each entry carries the index slot chosen from
    ''' its tax label.
    ''' </summary>
    Public StopeOznaka As New List(Of stope)
    Public dozvoljenoPrekoracenjeLicence As Integer = 15
    Public BrojNakonKogTrebaProveritiLicencu As Integer = 100
    Public BrojacIzdatihRacunaLicenca As Integer = 0
    Public EsirBroj As String = "2.0"
    ''' <summary>
    ''' Niz od 2 zapisa, potrebno je da bi imali deo doÅ¾ivljaja kao i unapred poloÅ¾ena dva sloga
    ''' u toku ispisa. S obzirom na to da se doÅ¾ivljaj sastoji od specifiÄnosti, prvi slog pamti deo doÅ¾ivljaja
    ''' pre ispisa specifiÄnosti dok drugi slog pamti deo doÅ¾ivljaja nakon ispisa specifiÄnosti.
    ''' </summary>
    Public racunNizOdDvaSloga(1)
    Public katBroj As New List(Of KatBrojPoRednomBroju)
    ''' <summary>
    ''' Path of the SQLite file used by UpisiLog and by the first three table steps in AzurirajBazu.
    ''' The Racun table is rebuilt in sqlLiteFajlRacuni instead.
    ''' </summary>
    Public sqlLiteFajl As String
    Public sqlLiteFajlRacuni As String
    Public IskljuciLANLADOR As Boolean
    Public VPFRAdresa As String
    Public LPFRAdresa As String
    Public rezimRadaVPFRLPFR As Boolean
    Public SertifikovanoIme As String
    Public PAC As String
    Public Jezik As String
    Public PinKod As String
    Public StatusPFRa As String
    Public UNOS As String
    Public PreostaloPokusaja As Integer
    Public Verzija As String
    ''' <summary>
    ''' Folder that receives status.txt, stigao.txt and stope.txt. File.WriteAllText throws when the
    ''' folder does not exist.
    ''' </summary>
    Public importFolder As String
    Public exportFolder As String
    ''' <summary>
    ''' Used as the format provider for "n2" in NaciniPlacanja and the 40-column receipt. Most "n2"
    ''' calls in the 36-column receipt pass no provider and follow the current culture.
    ''' </summary>
    Public SrbijaStandardFormatBrojeva As NumberFormatInfo
    'Podesavanja stampaca
    Public A4Stampa As Boolean
    Public A4Stampac As String
    Public POSStampac As String
    Public PDFStampac As String
    Public PodrazumevaniStampac As String
    Public isPaperOut As Boolean = False
    Public isCoverOpen As Boolean = False
    Public isPrinterOnline As Boolean = True
    ''' <summary>
    ''' PoÅ¡to postoje pitanja o tome kako se evidentira porez za primljene avanse
    ''' ovaj bool Ä‡e sluÅ¾iti da ne ispisuje ovo polje ako zapravo nije uneta informacija,
    ''' ako je ovo true onda Ä‡e ispisivati da postoji avans uplaÄ‡en za PDV i iznos avansa uplaÄ‡en
    ''' </summary>
    Public AvansUplaceno As Decimal = 0.0
    Public AvansPDV As Decimal = 0.0
    Public SirinaStampe As String
    ''' <summary>
    ''' Only the exact text "ESC" makes the receipt builders insert the double-height non-fiscal
    ''' banner.
    ''' </summary>
    Public NacinStampe As String
    Public COMSTAMPA As Boolean
    Public BaudRate As String
    Public ComPort As String
    Public BrojKaraktera As String
    Public StampajLogo As Boolean
    Public LogoProdavca As Image
    Public LogoA4 As Image
    ''' <summary>
    ''' Bez obzira sto u podesavanjima admin moze da bira koliku rezoluciju logotipa za A4,
    ''' ja da nema rezolucije ovog logotipa bilo bi besmisleno uvoditi prodavca da upisuje ovo, jer iÅ¡ta ako ne 
    ''' postoji admin taj koji bi mu rekao kojom rezolucijom da definiÅ¡e logotip. 
    ''' </summary>
    Public logoA4Sirina As Decimal
    Public logoA4Visina As Decimal

    ''' <summary>
    ''' Bez obzira Å¡to u podeÅ¡avanjima admin moÅ¾e da bira koliku rezoluciju logotipa za Termalni address
    ''' ja da nema rezolucije ovog logotipa bilo bi besmisleno uvoditi prodavca da upisuje ovo, jer iÅ¡ta ako ne 
    ''' postoji admin taj koji bi mu rekao kojom rezolucijom da definiÅ¡e logotip. 
    ''' </summary>
    Public logoProdavcaSirina As Decimal
    Public logoProdavcaVisina As Decimal
    Public tempSlikaTermal As Image
    Public tempSlikaA4 As Image
    ''' <summary>
    ''' Set by each receipt builder as a side effect: True for Copy, ProForma and Training invoices,
    ''' False for every other invoice type.
    ''' </summary>
    Public ovoNijeFiskalniRacun As Boolean
    Public REFUNDACIJA As Boolean
    Public KOPIJAREFUNDACIJA As Boolean
    Public PosaljiSlikuUmestoESC As Boolean = True
    Public prirezaStampa As Boolean
    Public QRSLIKA As Image
    Public CentrirajStampu As Boolean
    Public textstampa As Boolean
    ''' <summary>
    ''' Presek dnevni za prodaju koristimo unutar ovog modula dok administratora ovaj podatak 
    ''' ne zanima, jer ga sigurno zanimaju svi prometni raÄuni koji uskoro mogu da postaju iznad realnog prometa 
    ''' putem dnevnog preseka
    ''' Ovo izbacujemo kao globalni parametar jer modul koristimo na frmDozvoljeno da bi program radio. 
    ''' </summary>
    Public tekstPresekDnevni As String
    Public brojacPrvoPokretanjeStampe As Boolean
    Public PonoviStampu As Boolean
    Public ComGreskaStampaca As Boolean
    Public zadnjiVraceniRacunPFR As Root
    ''' <summary>
    ''' The non-fiscal banner test in both builders reads this field rather than their artikli
    ''' argument. It must therefore hold the request being printed before a builder runs, and must
    ''' not be Nothing when NacinStampe is "ESC".
    ''' </summary>
    Public zadnjiPoslatiRacun As InvoiceRequest
    ''' <summary>
    ''' izlistajStope reads currentTaxRates from this object and does nothing while that property is
    ''' Nothing.
    ''' </summary>
    Public Status As StatusTakse
    Public zadnjiBrojArtikalaNaRacunu As Integer
    Public zadnjaPutanjaFajla As String
    Public modA4PODACI As A4Podaci
    Public modOPCIONAPOLJAA4 As OPCIONAPOLJA
    Public automatskiUnesiPinKod As Boolean
    ''' <summary>
    ''' Citanje papira je po peku pa ovo sluzi da na neki nacin simulira verovatnocu da ima papir
    ''' posto ovo predefinisano cita uvek kao da je zavrseno
    ''' </summary>
    Public isPaperLOW As Boolean
    Public GreskaStampaca As String

    ''' <summary>
    ''' Appends one row to the LOG table in sqlLiteFajl. Null arguments are stored as empty strings.
    ''' Any error while opening or inserting is swallowed, so a failed log write never reaches the
    ''' caller, and Finally closes the connection either way.
    ''' </summary>
    Public Sub UpisiLog(status As String, Poruka As String, Optional idRacuna As String = "")
        Dim conn As New SQLiteConnection(("Data Source=" + (sqlLiteFajl + "; Integrated Security=true")))
        Dim cmd As New SQLiteCommand("INSERT INTO LOG (
                    STATUS,
                    DatumIvreme,
                    Id_Racuna,
                    LogPoruka
                )
                VALUES (
                    @status,
                    @datumIvreme,
                    @idRacuna,
                    @poruka
                );", conn)
        cmd.Parameters.AddWithValue("@status", If(status, ""))
        ' CStr formats the current time with the thread culture, so the stored text depends on the
        ' machine's regional settings.
        cmd.Parameters.AddWithValue("@datumIvreme", CStr(DateTime.Now))
        cmd.Parameters.AddWithValue("@idRacuna", If(idRacuna, ""))
        cmd.Parameters.AddWithValue("@poruka", If(Poruka, ""))

        ' The empty Catch means a locked or missing database file leaves no row and raises
        ' nothing.
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
        Finally

            conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites status.txt rather than appending, so only the latest message remains in the file.
    ''' </summary>
    Public Sub upisiStatus(poruka As String)
        File.WriteAllText(importFolder + "\status.txt", poruka)
    End Sub

    ''' <summary>
    ''' Overwrites stigao.txt on each call, so the file holds only the last message passed in.
    ''' </summary>
    Public Sub upisiDokleSiStigao(poruka As String)
        File.WriteAllText(importFolder + "\stigao.txt", poruka)
    End Sub

    ''' <summary>
    ''' Walks every rate of every category in Status.currentTaxRates. It builds a text listing that
    ''' starts with validFrom and adds one label, tab, rate line per rate, and maps each rate to a
    ''' stope entry. The new list replaces StopeOznaka only after both loops finish, so readers
    ''' never see a half-filled list.
    ''' </summary>
    Public Sub izlistajStope()
        Dim tekstStopa As String = ""
        If Not IsNothing(Status.currentTaxRates) Then
            tekstStopa = Status.currentTaxRates.validFrom
            Dim _stopeOznaka As New List(Of stope)
            For Each taxCat In Status.currentTaxRates.taxCategories
                For Each taxRate In taxCat.taxRates
                    tekstStopa &= vbNewLine & taxRate.label & vbTab & taxRate.rate
                    Dim stopa As New stope
                    ' The labels compared here are Cyrillic letters: А maps to index 0, Г to 1, Ђ
                    ' to 3 and Е to 4, and no label maps to index 2. Any other label becomes an
                    ' entry marked C with index 11 and rate 0. Example: rates labelled А and Ж
                    ' give two entries, index 0 with А's rate and index 11 marked C.
                    Select Case taxRate.label
                        Case "А"
                            With stopa
                                .index = 0
                                .oznaka = taxRate.label
                                .vrednost = taxRate.rate
                            End With

                        Case "Г"
                            With stopa
                                .index = 1
                                .oznaka = taxRate.label
                                .vrednost = taxRate.rate
                            End With

                        Case "Ђ"
                            With stopa
                                .index = 3
                                .oznaka = taxRate.label
                                .vrednost = taxRate.rate
                            End With
                        Case "Е"
                            With stopa
                                .index = 4
                                .oznaka = taxRate.label
                                .vrednost = taxRate.rate
                            End With
                            'U zakonu vidimo da je dozvoljeni i OE tako da kad bi bilo aktivirano ovih 5 bio bi izlistano i OE
                        Case Else
                            With stopa
                                .index = 11
                                .oznaka = "C"
                                .vrednost = 0.0
                            End With
                            'Razlog zasto je ovo odradjeno u else situaciji je zato sto ukoliko nanovaju stope
                            'ova petlja ce prikupiti informacije svih stopa a posto ih sad ima 5 tj sa ovom eventualnom OE
                            'onda bi se za tu jos jednu desila greska buduci da bi se uradilo uvecavanje niza bez da je 
                            'doslo do definisanja tog indeksa
                    End Select
                    ' Added for every rate, matched or not, so the list's count equals the number
                    ' of rates in the response.
                    _stopeOznaka.Add(stopa)
                Next
            Next
            StopeOznaka = _stopeOznaka
            ' If writing into importFolder fails, the same text goes to a fixed fallback path. A
            ' failure there as well propagates to the caller.
            Try
                File.WriteAllText(importFolder + "\stope.txt", tekstStopa)
            Catch ex As Exception
                File.WriteAllText("c:\prireza\backoffice\\stope.txt", tekstStopa)

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Cuts str into consecutive pieces of iterateCount characters, with the last piece holding the
    ''' remainder. Example: a 95-character name cut at 40 gives pieces of 40, 40 and 15. An empty
    ''' string gives an empty array, so nothing is printed for it. Nothing throws on Length, and
    ''' iterateCount must be positive for the loop to advance.
    ''' </summary>
    Private Function ViseLinijaPoBrojuKaraktera(str As String, iterateCount As Integer) As String()
        Dim pomString As String = str
        Dim linije As New List(Of String)
        For index As Integer = 0 To pomString.Length - 1 Step iterateCount
            ' A full piece is taken while at least iterateCount characters remain; otherwise the
            ' rest of the string is taken.
            If (pomString.Length - index) >= iterateCount Then
                linije.Add(pomString.Substring(index, iterateCount))
            Else
                linije.Add(pomString.Substring(index, pomString.Length - index))
            End If
        Next
        Return linije.ToArray
    End Function

    ''' <summary>
    ''' Right-aligns tekst in the room left after a label. It emits maksimalniBrojKaraktera minus
    ''' brojkolumnizauzetih minus tekst.Length spaces, then tekst, so label plus result fill the
    ''' line exactly. Example: a 4-character label and a 9-digit value at width 40 give 27 spaces
    ''' and the value. Too long a text makes the loop run zero times and the line overflows. Nothing
    ''' counts as empty.
    ''' </summary>
    Public Function DesnoRavnanjeTekst(tekst As String, brojkolumnizauzetih As Integer, maksimalniBrojKaraktera As Integer) As String
        tekst = If(tekst, "")
        Dim rezultat As String = ""
        Dim BrojPraznihKaraktera As Integer = maksimalniBrojKaraktera - brojkolumnizauzetih
        Dim brojRazmaka As Integer = BrojPraznihKaraktera - tekst.Length
        For index As Integer = 0 To brojRazmaka - 1
            rezultat &= " "
        Next
        rezultat &= tekst
        Return rezultat
    End Function

    ''' <summary>
    ''' Appends maksimalniBrojKaraktera minus brojkolumnizauzetih spaces after tekst, whatever
    ''' tekst's own length is. Callers pass the text's length to pad it to the full width. Example:
    ''' LevoRavnanje("Артикли:", 8, 40) gives the 8 characters followed by 32 spaces.
    ''' </summary>
    Public Function LevoRavnanje(tekst As String, brojkolumnizauzetih As Integer, maksimalniBrojKaraktera As Integer) As String
        tekst = If(tekst, "")
        Dim rezultat As String = ""
        Dim BrojPraznihKaraktera As Integer = maksimalniBrojKaraktera - brojkolumnizauzetih
        For index As Integer = 0 To BrojPraznihKaraktera - 1
            rezultat &= " "
        Next
        rezultat = tekst & rezultat
        Return rezultat
    End Function

    ''' <summary>
    ''' Pads on the left to (totalLength minus length) divided by 2, plus length, then pads on the
    ''' right to totalLength. The division gives a Double that the Integer conversion rounds to
    ''' even. Example: a 7-character price in 18 gives 5.5, rounded to 6, so 6 spaces, the price,
    ''' then 5 spaces. Text longer than totalLength is returned unchanged because neither pad
    ''' truncates.
    ''' </summary>
    Public Function CentrirajString(tekst As String, totalLength As Integer) As String
        tekst = If(tekst, "")
        Return tekst.PadLeft(((totalLength - tekst.Length) / 2) + tekst.Length).PadRight(totalLength)
    End Function

    ''' <summary>
    ''' Funkcija koja prikazuje naèine plaæanja 
    ''' </summary>
    ''' <param name="artikli"></param>
    ''' <param name="brojKaraktera"></param>
    ''' <returns></returns>
    Public Function NaciniPlacanja(artikli As InvoiceRequest, Optional brojKaraktera As Integer = 36) As String
        Dim sklop As String = ""
        For Each placanje In artikli.Payment
            If placanje.PaymentType = PaymentType.Card Then
                Dim tekst As String = "Уплаћено - Картица:"
                sklop &= tekst & DesnoRavnanjeTekst(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), tekst.Length, brojKaraktera) & vbNewLine
            ElseIf placanje.PaymentType = PaymentType.Cash Then
                Dim tekst As String = "Уплаћено - Готовина:"
                sklop &= tekst & DesnoRavnanjeTekst(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), tekst.Length, brojKaraktera) & vbNewLine
            ElseIf placanje.PaymentType = PaymentType.Check Then
                Dim tekst As String = "Уплаћено - Чек:"
                sklop &= tekst & DesnoRavnanjeTekst(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), tekst.Length, brojKaraktera) & vbNewLine
            ElseIf placanje.PaymentType = PaymentType.Voucher Then
                Dim tekst As String = "Уплаћено - Ваучер:"
                sklop &= tekst & DesnoRavnanjeTekst(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), tekst.Length, brojKaraktera) & vbNewLine
            ElseIf placanje.PaymentType = PaymentType.WireTransfer Then
                Dim tekst As String = "Уплаћено - Пренос на рачун:"
                sklop &= tekst & DesnoRavnanjeTekst(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), tekst.Length, brojKaraktera) & vbNewLine
            ElseIf placanje.PaymentType = PaymentType.MobileMoney Then
                Dim tekst As String = "Уплаћено - Инстант плаћање:"
                sklop &= tekst & DesnoRavnanjeTekst(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), tekst.Length, brojKaraktera) & vbNewLine
            ElseIf placanje.PaymentType = PaymentType.Other Then
                Dim tekst As String = "Уплаћено - Друго:"
                sklop &= tekst & DesnoRavnanjeTekst(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), tekst.Length, brojKaraktera) & vbNewLine
            End If

        Next
        Return sklop
    End Function

    ''' <summary>
    ''' Builds the whole 40-column receipt from the request sent (artikli) and the fiscal response
    ''' (racun). The parts come in this order: seller and buyer header, the banner from
    ''' VrstaRacunaITIPtransakcije, item lines, totals and payments, the tax table, then the PFR
    ''' data. Buyer, ESIR time and reference lines appear only when their values are set.
    ''' </summary>
    Public Function VratiRacun40Karaktera(racun As Root, artikli As InvoiceRequest) As String
        Dim sklopeniRacun As String = ""

        ' Or does not short-circuit here, which has no effect because every operand is a plain
        ' enum comparison.
        If artikli.InvoiceType = InvoiceType.Copy Or artikli.InvoiceType = InvoiceType.ProForma Or artikli.InvoiceType = InvoiceType.Training Then
            ovoNijeFiskalniRacun = True
        Else
            ovoNijeFiskalniRacun = False
        End If

        '________________________________PODACI O PROMETU_________________________________________
        'PIB
        Dim tekstZaWhile As String = "ПИБ:"
        ' The label's length is passed as the occupied width, so label and value together fill
        ' exactly 40 columns.
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.tin, tekstZaWhile.Length, 40) & vbNewLine

        'Naziv Preduzeæa
        For Each linija In ViseLinijaPoBrojuKaraktera("Предузеће:" & racun.businessName, 40)
            sklopeniRacun &= LevoRavnanje(linija, linija.Length, 40) & vbNewLine
        Next

        'Mesto prodaje
        For Each linija In ViseLinijaPoBrojuKaraktera("Место продаје:" & racun.locationName, 40)
            sklopeniRacun &= LevoRavnanje(linija, linija.Length, 40) & vbNewLine
        Next

        'Adresa
        tekstZaWhile = "Адреса:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.address, tekstZaWhile.Length, 40) & vbNewLine

        'Opština
        tekstZaWhile = "Општина:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.district, tekstZaWhile.Length, 40) & vbNewLine

        'Prodavac
        tekstZaWhile = "Касир:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.Cashier, tekstZaWhile.Length, 40) & vbNewLine


        ' BuyerId chooses the label. A value starting with "10:" is printed under the buyer-PIB
        ' label, anything else under the generic buyer-ID label, and both keep the whole value
        ' including the prefix. An empty but non-null BuyerId prints nothing.
        If Not IsNothing(artikli.BuyerId) Then
            'ID KUPCA
            tekstZaWhile = "ИД купца:"
            Dim tekstPoljeBroja As String = ""
            If artikli.BuyerId.StartsWith("10:") Then
                tekstZaWhile = "ПИБ купца:"
                tekstPoljeBroja = artikli.BuyerId
            Else
                tekstPoljeBroja = artikli.BuyerId
            End If
            If artikli.BuyerId.Length > 0 Then sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(tekstPoljeBroja, tekstZaWhile.Length, 40) & vbNewLine
        End If

        ' This line prints only when BuyerId has length, whatever the cost-centre value is. Len
        ' returns 0 for Nothing, so the test cannot throw.
        If Not IsNothing(artikli.BuyerCostCenterId) Then
            'Opciono polje kupca
            tekstZaWhile = "Опционо поље купца:"
            If Len(artikli.BuyerId) > 0 Then sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.BuyerCostCenterId, tekstZaWhile.Length, 40) & vbNewLine
        End If

        'ESIR broj

        tekstZaWhile = "Есир број:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.invoiceNumber, tekstZaWhile.Length, 40) & vbNewLine

        If Not IsNothing(artikli.DateAndTimeOfIssue) Then
            'Esir datum i vreme
            tekstZaWhile = "Есир време:"
            ' The date is converted implicitly to the String parameter, so its printed format
            ' follows the current culture.
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.DateAndTimeOfIssue.Value, tekstZaWhile.Length, 40) & vbNewLine
        End If

        If Not IsNothing(artikli.ReferentDocumentNumber) Then
            'esir referentni broj
            tekstZaWhile = "Реф. број:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.ReferentDocumentNumber, tekstZaWhile.Length, 40) & vbNewLine
        End If

        If Not IsNothing(artikli.ReferentDocumentDT) Then
            'esir datum i vreme
            tekstZaWhile = "Реф. време:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.ReferentDocumentDT.Value, tekstZaWhile.Length, 40) & vbNewLine
        End If


        sklopeniRacun &= VrstaRacunaITIPtransakcije(artikli)


        sklopeniRacun &= LevoRavnanje("Артикли:", 8, 40) & vbNewLine
        sklopeniRacun &= "========================================" & vbNewLine
        sklopeniRacun &= "Назив   Цена          Кол.        Укупно" & vbNewLine

        ' Each item prints its name wrapped to 40 columns, then one numeric line. That line has
        ' the unit price centred in 18 columns, the quantity right-aligned so price and quantity
        ' fill 26, and the line total right-aligned to column 40.
        For brojac As Integer = 0 To (artikli.Items.Count - 1)
            For Each i In ViseLinijaPoBrojuKaraktera(artikli.Items(brojac).Name, 40)
                sklopeniRacun &= LevoRavnanje(i, i.Length, 40) & vbNewLine

            Next

            Dim artikluPricePrice As String = CentrirajString(artikli.Items(brojac).UnitPrice.Value.ToString("n2", SrbijaStandardFormatBrojeva), 18)
            ' Example: a quantity of "2,00" gives 26 minus 18 minus 4, so 4 spaces and the 4
            ' characters. The line total is then right-aligned in the last 14 columns.
            Dim artikluQuantity As String = DesnoRavnanjeTekst(artikli.Items(brojac).Quantity.Value.ToString("n2", SrbijaStandardFormatBrojeva), artikluPricePrice.Length, 26)

            ' For TransactionType 1 the sign of the line total is flipped before printing.
            Dim artikluPriceDecimal As Decimal = CDec(If(artikli.TransactionType = TransactionType.Refund, (artikli.Items(brojac).TotalAmount / -1).ToString, artikli.Items(brojac).TotalAmount.ToString))
            Dim artikluTotalAmountTaxCurrentArray As String = DesnoRavnanjeTekst(artikluPriceDecimal.ToString("n2", SrbijaStandardFormatBrojeva), artikluPricePrice.Length + artikluQuantity.Length, 40)



            ' String.ToString with a provider returns the string itself, so these calls leave the
            ' parts exactly as built.
            sklopeniRacun &= artikluPricePrice.ToString(SrbijaStandardFormatBrojeva) & artikluQuantity.ToString(SrbijaStandardFormatBrojeva) & artikluTotalAmountTaxCurrentArray.ToString(SrbijaStandardFormatBrojeva) & vbNewLine
        Next

        sklopeniRacun &= "----------------------------------------" & vbNewLine
        ' Sale gets the total-amount label and every other transaction type gets the total-refund
        ' label. Both print racun.totalAmount as the processor returned it.
        If artikli.TransactionType = TransactionType.Sale Then
            'Totalni iznos, preporuka je da se usaglasi, jer verovatno nemamo samo jedan pdv
            tekstZaWhile = "Укупан износ:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.totalAmount.ToString("n2", SrbijaStandardFormatBrojeva), tekstZaWhile.Length, 40) & vbNewLine
        Else
            'Totalni iznos, preporuka je da se usaglasi, jer verovatno nemamo samo jedan pdv
            tekstZaWhile = "Укупна рефундација:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.totalAmount.ToString("n2", SrbijaStandardFormatBrojeva), tekstZaWhile.Length, 40) & vbNewLine
        End If


        'OSTALE INFORMACIJE O PLACANJU
        If AvansUplaceno <> 0.0 Then
            tekstZaWhile = "Плаћено авансом:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(AvansUplaceno.ToString("n2", SrbijaStandardFormatBrojeva), tekstZaWhile.Length, 40) & vbNewLine
            'Poreska evidencija
            tekstZaWhile = "ПДВ на аванс:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(AvansPDV.ToString("n2", SrbijaStandardFormatBrojeva), tekstZaWhile.Length, 40) & vbNewLine
        End If

        sklopeniRacun &= NaciniPlacanja(artikli, 40)

        ' Sum of all payments in the request. It feeds both the remaining-to-pay line and the
        ' change line below.
        Dim totalPaymentAmount As Decimal = 0.0
        For Each o In artikli.Payment
            totalPaymentAmount += o.Amount
        Next

        If AvansUplaceno <> 0.0 Then
            ' Example: total 10000, advance 6000 and payments 3000 leave 1000 to pay.
            Dim ostalo As Decimal = racun.totalAmount - (AvansUplaceno + totalPaymentAmount)
            tekstZaWhile = "Преостало за плаћање:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(ostalo.ToString("n2", SrbijaStandardFormatBrojeva), tekstZaWhile.Length, 40) & vbNewLine
        End If

        ' Change is printed only when payments exceed the fiscal total, and the advance is not
        ' counted here. Example: total 850 paid with 1000 gives 150,00.
        If totalPaymentAmount > racun.totalAmount Then
            tekstZaWhile = "Повраћај:"
            Dim vracamo As Decimal = totalPaymentAmount - racun.totalAmount
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(vracamo.ToString("n2", SrbijaStandardFormatBrojeva), tekstZaWhile.Length, 40) & vbNewLine
        End If
        ' Slot 0 captures everything through the payment and change lines, before the banner and
        ' the tax table.
        racunNizOdDvaSloga(0) = sklopeniRacun

        If NacinStampe = "ESC" Then
            ' This test reads zadnjiPoslatiRacun, not artikli. In other print modes no banner is
            ' added, though ovoNijeFiskalniRacun has already been set.
            If zadnjiPoslatiRacun.InvoiceType = InvoiceType.Copy Or zadnjiPoslatiRacun.InvoiceType = InvoiceType.Training Or zadnjiPoslatiRacun.InvoiceType = InvoiceType.ProForma Then

                sklopeniRacun &= "========================================" & vbNewLine
                ' The printer control sequences become part of the text, so this section contains
                ' non-printing characters. DuplaVisina starts the larger print and eBigCharOff
                ' ends it after the centred banner line.
                sklopeniRacun &= DuplaVisina
                sklopeniRacun &= CentrirajString("ОВО НИЈЕ ФИСКАЛНИ РАЧУН", 40) & vbNewLine
                sklopeniRacun &= eBigCharOff
            End If
        End If

        sklopeniRacun &= "========================================" & vbNewLine
        sklopeniRacun &= "Ознака     Име       Стопа         Порез" & vbNewLine

        Dim tempbroj As Decimal = 0.0 'I tema je ovo zbog floating point precision nasto evo primer vidi na ovom iznosu kada se sabiraju
        ''ovaj iznos:6.0945454545454546 i ovaj 0
        ' tempbroj = 6.0945454545454546 + 0 = 
        ' tempbroj = 6.0945454545454546001
        ' tu se javlja ta greska i kada se vec to zaokruzi lepo prika¾e se u dva razlièita broja za jedan broj 
        ' npr 6.40 i 6.41
        'Porez info
        For porezBroj As Integer = 0 To (racun.taxItems.Count - 1)
            Dim ozPor As String = racun.taxItems(porezBroj).label & "       "
            Dim namePor As String = CentrirajString(racun.taxItems(porezBroj).categoryName, 8)
            Dim ratePor As String = CentrirajString(racun.taxItems(porezBroj).rate.ToString("n2", SrbijaStandardFormatBrojeva) & "%", 15)
            Dim amountPor As String = DesnoRavnanjeTekst(racun.taxItems(porezBroj).amount.ToString("n2", SrbijaStandardFormatBrojeva), ozPor.Length + namePor.Length + ratePor.Length, 40)

            sklopeniRacun &= ozPor & namePor & ratePor & amountPor & vbNewLine
            tempbroj += racun.taxItems(porezBroj).amount
        Next
        'PorezInfoUkupno
        sklopeniRacun &= "----------------------------------------" & vbNewLine
        tekstZaWhile = "Укупан износ пореза"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(tempbroj.ToString("n2", SrbijaStandardFormatBrojeva), tekstZaWhile.Length, 40) & vbNewLine

        'ovo pribaviti sa pfra zavrsetak poreza
        sklopeniRacun &= "========================================" & vbNewLine

        'Podaci o pfr-u
        Dim sdcTime As String = "ПФР време:"
        Dim invoiceNByPFR As String = "ПФР број рачуна:"
        Dim invoiceCounter As String = "Бројач рачуна:"

        ' sdcDateTime uses its default ToString, so its printed form follows the current culture.
        sklopeniRacun &= sdcTime & DesnoRavnanjeTekst(racun.sdcDateTime.ToString, sdcTime.Length, 40) & vbNewLine
        sklopeniRacun &= invoiceNByPFR & DesnoRavnanjeTekst(racun.invoiceNumber, invoiceNByPFR.Length, 40) & vbNewLine
        sklopeniRacun &= invoiceCounter & DesnoRavnanjeTekst(racun.invoiceCounter, invoiceCounter.Length, 40) & vbNewLine

        'ovo mozda pribaviti sa fpra kraj fiskalnog rezima
        sklopeniRacun &= "========================================" & vbNewLine
        sklopeniRacun &= "======== КРАЈ ФИСКАЛНОГ РАЧУНА =========" & vbNewLine

        ' Replace removes the slot 0 text. In both branches the remainder starts with a rule of 40
        ' equals signs, which Remove(0, 40) strips, so slot 1 begins with that rule's line break.
        racunNizOdDvaSloga(1) = sklopeniRacun.Replace(CStr(racunNizOdDvaSloga(0)), "").Remove(0, 40)
        Return sklopeniRacun
    End Function

    ''' <summary>
    ''' Odredjuje vrstu racuna, tj da li je avans,prodaja ,prometi etc
    ''' </summary>
    ''' <param name="racun"></param>
    ''' <returns></returns>
    Private Function VrstaRacunaITIPtransakcije(racun As InvoiceRequest) As String
        If racun.TransactionType = TransactionType.Sale Then
            'Ujedno nam govori da li je Prodaja ili Refundacija trenutno
            If racun.InvoiceType = InvoiceType.Advance Then
                Return "-------------АВАНС ПРОДАЈА--------------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Copy Then
                Return "-------------КОПИЈА ПРОДАЈА-------------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Normal Then
                Return "-------------ПРОМЕТ ПРОДАЈА-------------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.ProForma Then
                Return "-----------ПРЕДРАЧУН ПРОДАЈА------------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Training Then
                Return "-------------ОБУКА ПРОДАЈА--------------" & vbNewLine
            End If
        Else
            If racun.InvoiceType = InvoiceType.Advance Then
                Return "-----------АВАНС РЕФУНДАЦИЈА------------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Copy Then
                Return "-----------КОПИЈА РЕФУНДАЦИЈА-----------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Normal Then
                Return "-----------ПРОМЕТ РЕФУНДАЦИЈА-----------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.ProForma Then
                Return "---------ПРЕДРАЧУН РЕФУНДАЦИЈА----------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Training Then
                Return "-----------ОБУКА РЕФУНДАЦИЈА------------" & vbNewLine
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Follows the same sequence as the 40-column builder at 36 columns. Unit price and quantity
    ''' are converted without "n2", the price and quantity block is 24 wide, and totals, advance,
    ''' change and taxes use "n2" under the current culture. The PFR invoice number gets its own
    ''' line.
    ''' </summary>
    Public Function VratiRacun36Karaktera(racun As Root, artikli As InvoiceRequest) As String
        Dim sklopeniRacun As String = ""

        If artikli.InvoiceType = InvoiceType.Copy Or artikli.InvoiceType = InvoiceType.ProForma Or artikli.InvoiceType = InvoiceType.Training Then
            ovoNijeFiskalniRacun = True
        Else
            ovoNijeFiskalniRacun = False
        End If

        '________________________________PODACI O PROMETU_________________________________________
        'PIB
        Dim tekstZaWhile As String = "ПИБ:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.tin, tekstZaWhile.Length, 36) & vbNewLine

        'Naziv Preduzeæa
        For Each linija In ViseLinijaPoBrojuKaraktera("Предузеће:" & racun.businessName, 36)
            sklopeniRacun &= LevoRavnanje(linija, linija.Length, 36) & vbNewLine
        Next

        'Mesto prodaje
        For Each linija In ViseLinijaPoBrojuKaraktera("Место продаје:" & racun.locationName, 36)
            sklopeniRacun &= LevoRavnanje(linija, linija.Length, 36) & vbNewLine
        Next

        'Adresa
        tekstZaWhile = "Адреса:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.address, tekstZaWhile.Length, 36) & vbNewLine

        'Opština
        tekstZaWhile = "Општина:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.district, tekstZaWhile.Length, 36) & vbNewLine

        'Prodavac
        tekstZaWhile = "Касир:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.Cashier, tekstZaWhile.Length, 36) & vbNewLine

        If Not IsNothing(artikli.BuyerId) Then
            'ID KUPCA
            tekstZaWhile = "ИД купца:"
            Dim tekstPoljeBroja As String = ""
            If artikli.BuyerId.StartsWith("10:") Then
                tekstZaWhile = "ПИБ купца:"
                tekstPoljeBroja = artikli.BuyerId
            Else
                tekstPoljeBroja = artikli.BuyerId
            End If
            If artikli.BuyerId.Length > 0 Then sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(tekstPoljeBroja, tekstZaWhile.Length, 36) & vbNewLine
        End If

        If Not IsNothing(artikli.BuyerCostCenterId) Then
            'Opciono polje kupca
            tekstZaWhile = "Опционо поље купца:"
            If Len(artikli.BuyerId) > 0 Then sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.BuyerCostCenterId, tekstZaWhile.Length, 36) & vbNewLine
        End If

        'ESIR broj

        tekstZaWhile = "Есир број:"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.invoiceNumber, tekstZaWhile.Length, 36) & vbNewLine

        If Not IsNothing(artikli.DateAndTimeOfIssue) Then
            'Esir datum i vreme
            tekstZaWhile = "Есир време:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.DateAndTimeOfIssue.Value, tekstZaWhile.Length, 36) & vbNewLine
        End If

        If Not IsNothing(artikli.ReferentDocumentNumber) Then
            'esir referentni broj
            tekstZaWhile = "Реф. број:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.ReferentDocumentNumber, tekstZaWhile.Length, 36) & vbNewLine
        End If

        If Not IsNothing(artikli.ReferentDocumentDT) Then
            'esir datum i vreme
            tekstZaWhile = "Реф. време:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(artikli.ReferentDocumentDT.Value, tekstZaWhile.Length, 36) & vbNewLine
        End If


        sklopeniRacun &= VrstaRacunaITIPtransakcije36(artikli)


        sklopeniRacun &= LevoRavnanje("Артикли:", 8, 36) & vbNewLine
        sklopeniRacun &= "====================================" & vbNewLine
        sklopeniRacun &= "Назив   Цена        Кол.      Укупно" & vbNewLine


        For brojac As Integer = 0 To (artikli.Items.Count - 1)
            For Each i In ViseLinijaPoBrojuKaraktera(artikli.Items(brojac).Name, 36)
                sklopeniRacun &= LevoRavnanje(i, i.Length, 36) & vbNewLine
            Next

            ' UnitPrice.Value is passed straight to a String parameter, so it is converted under
            ' the current culture with no fixed number of decimals.
            Dim artikluPricePrice As String = CentrirajString(artikli.Items(brojac).UnitPrice.Value, 18)
            ' Price and quantity together fill 24 columns, which leaves 12 for the line total.
            ' Example: a 3-character quantity gets 3 leading spaces.
            Dim artikluQuantity As String = DesnoRavnanjeTekst(artikli.Items(brojac).Quantity.ToString, artikluPricePrice.Length, 24)


            Dim artikluPriceDecimal As Decimal = CDec(If(artikli.TransactionType = TransactionType.Refund, (artikli.Items(brojac).TotalAmount / -1).ToString, artikli.Items(brojac).TotalAmount.ToString))
            Dim artikluTotalAmountTaxCurrentArray As String = DesnoRavnanjeTekst(artikluPriceDecimal.ToString("n2", SrbijaStandardFormatBrojeva), artikluPricePrice.Length + artikluQuantity.Length, 36)



            sklopeniRacun &= artikluPricePrice & artikluQuantity & artikluTotalAmountTaxCurrentArray & vbNewLine
        Next

        sklopeniRacun &= "------------------------------------" & vbNewLine
        If artikli.TransactionType = TransactionType.Sale Then
            'Totalni iznos, preporuka je da se usaglasi, jer verovatno nemamo samo jedan pdv
            tekstZaWhile = "Укупан износ:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.totalAmount.ToString("n2"), tekstZaWhile.Length, 36) & vbNewLine
        Else
            'Totalni iznos, preporuka je da se usaglasi, jer verovatno nemamo samo jedan pdv
            tekstZaWhile = "Укупна рефундација:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(racun.totalAmount.ToString("n2"), tekstZaWhile.Length, 36) & vbNewLine
        End If


        'OSTALE INFORMACIJE O PLACANJU
        If AvansUplaceno <> 0.0 Then
            tekstZaWhile = "Плаћено авансом:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(AvansUplaceno.ToString("n2"), tekstZaWhile.Length, 36) & vbNewLine

            'Poreska evidencija
            tekstZaWhile = "ПДВ на аванс:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(AvansPDV.ToString("n2"), tekstZaWhile.Length, 36) & vbNewLine
        End If

        sklopeniRacun &= NaciniPlacanja(artikli, 36)

        Dim totalPaymentAmount As Decimal = 0.0
        For Each o In artikli.Payment
            totalPaymentAmount += o.Amount
        Next

        If AvansUplaceno <> 0.0 Then
            Dim ostalo As Decimal = racun.totalAmount - (AvansUplaceno + totalPaymentAmount)
            tekstZaWhile = "Преостало за плаћање:"
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(ostalo.ToString("n2"), tekstZaWhile.Length, 36) & vbNewLine
        End If

        If totalPaymentAmount > racun.totalAmount Then
            tekstZaWhile = "Повраћај:"
            Dim vracamo As Decimal = totalPaymentAmount - racun.totalAmount
            sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(vracamo.ToString("n2"), tekstZaWhile.Length, 36) & vbNewLine
        End If
        racunNizOdDvaSloga(0) = sklopeniRacun

        If NacinStampe = "ESC" Then
            If zadnjiPoslatiRacun.InvoiceType = InvoiceType.Copy Or zadnjiPoslatiRacun.InvoiceType = InvoiceType.Training Or zadnjiPoslatiRacun.InvoiceType = InvoiceType.ProForma Then
                sklopeniRacun &= "====================================" & vbNewLine
                sklopeniRacun &= DuplaVisina
                sklopeniRacun &= CentrirajString("ОВО НИЈЕ ФИСКАЛНИ РАЧУН", 36) & vbNewLine
                sklopeniRacun &= eBigCharOff

            End If
        End If

        sklopeniRacun &= "====================================" & vbNewLine
        sklopeniRacun &= "Ознака     Име     Стопа       Порез" & vbNewLine

        Dim tempbroj As Decimal = 0.0 'I tema je ovo zbog floating point precision nasto evo primer vidi na ovom iznosu kada se sabiraju
        ''ovaj iznos:6.0945454545454546 i ovaj 0
        ' tempbroj = 6.0945454545454546 + 0 = 
        ' tempbroj = 6.0945454545454546001
        ' tu se javlja ta greska i kada se vec to zaokruzi lepo prika¾e se u dva razlièita broja za jedan broj 
        ' npr 6.40 i 6.41
        'Porez info
        For porezBroj As Integer = 0 To (racun.taxItems.Count - 1)

            Dim ozPor As String = racun.taxItems(porezBroj).label & "       "
            Dim namePor As String = CentrirajString(racun.taxItems(porezBroj).categoryName, 8)
            ' The rate is centred in 11 columns here, against 15 in the 40-column table.
            Dim ratePor As String = CentrirajString(racun.taxItems(porezBroj).rate.ToString("n2") & "%", 11)
            Dim amountPor As String = DesnoRavnanjeTekst(racun.taxItems(porezBroj).amount.ToString("n2"), ozPor.Length + namePor.Length + ratePor.Length, 36)

            sklopeniRacun &= ozPor & namePor & ratePor & amountPor & vbNewLine
            tempbroj += racun.taxItems(porezBroj).amount
        Next
        'PorezInfoUkupno
        sklopeniRacun &= "------------------------------------" & vbNewLine
        tekstZaWhile = "Укупан износ пореза"
        sklopeniRacun &= tekstZaWhile & DesnoRavnanjeTekst(tempbroj.ToString("n2"), tekstZaWhile.Length, 36) & vbNewLine

        'ovo pribaviti sa pfra zavrsetak poreza
        sklopeniRacun &= "====================================" & vbNewLine

        'Podaci o pfr-u
        Dim sdcTime As String = "ПФР време:"
        Dim invoiceNByPFR As String = "ПФР број рачуна:"
        Dim invoiceCounter As String = "Бројач рачуна:"

        sklopeniRacun &= sdcTime & DesnoRavnanjeTekst(racun.sdcDateTime.ToString, sdcTime.Length, 36) & vbNewLine
        ' The PFR invoice number is printed under its label, left-aligned and padded to 36,
        ' instead of sharing the label's line. A Nothing invoiceNumber throws on Length.
        sklopeniRacun &= LevoRavnanje(invoiceNByPFR, invoiceNByPFR.Length, 36) & vbNewLine
        sklopeniRacun &= LevoRavnanje(racun.invoiceNumber, racun.invoiceNumber.Length, 36) & vbNewLine
        sklopeniRacun &= invoiceCounter & DesnoRavnanjeTekst(racun.invoiceCounter, invoiceCounter.Length, 36) & vbNewLine

        'ovo mozda pribaviti sa fpra kraj fiskalnog rezima
        sklopeniRacun &= "====================================" & vbNewLine
        sklopeniRacun &= "======== КРАЈ ФИСКАЛНОГ РАЧУНА =========" & vbNewLine

        ' Same split as in the 40-column builder. Here the rule after slot 0 is 36 equals signs,
        ' which Remove(0, 36) strips.
        racunNizOdDvaSloga(1) = sklopeniRacun.Replace(CStr(racunNizOdDvaSloga(0)), "").Remove(0, 36)
        Return sklopeniRacun
    End Function

    ''' <summary>
    ''' Banner lines drawn for the 36-column layout, chosen by the same rules as
    ''' VrstaRacunaITIPtransakcije. Unhandled invoice types return an empty string.
    ''' </summary>
    Private Function VrstaRacunaITIPtransakcije36(racun As InvoiceRequest) As String
        If racun.TransactionType = TransactionType.Sale Then
            'Ujedno nam govori da li je Prodaja ili Refundacija trenutno
            If racun.InvoiceType = InvoiceType.Advance Then
                Return "-----------АВАНС ПРОДАЈА------------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Copy Then
                Return "-----------КОПИЈА ПРОДАЈА-----------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Normal Then
                Return "-----------ПРОМЕТ ПРОДАЈА-----------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.ProForma Then
                Return "---------ПРЕДРАЧУН ПРОДАЈА----------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Training Then
                Return "-----------ОБУКА ПРОДАЈА------------" & vbNewLine
            End If
        Else
            If racun.InvoiceType = InvoiceType.Advance Then
                Return "---------АВАНС РЕФУНДАЦИЈА----------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Copy Then
                Return "---------КОПИЈА РЕФУНДАЦИЈА---------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Normal Then
                Return "---------ПРОМЕТ РЕФУНДАЦИЈА---------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.ProForma Then
                Return "-------ПРЕДРАЧУН РЕФУНДАЦИЈА--------" & vbNewLine
            ElseIf racun.InvoiceType = InvoiceType.Training Then
                Return "---------ОБУКА РЕФУНДАЦИЈА----------" & vbNewLine
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Runs action on the thread that owns control. From another thread it goes through
    ''' Control.Invoke and blocks until the action finishes; on that thread it runs directly. The
    ''' Nothing argument array fits because MethodInvoker takes no parameters.
    ''' </summary>
    Public Sub Invoke(control As Control, action As Action)
        If control.InvokeRequired Then
            control.Invoke(New MethodInvoker(Sub() action.Invoke()), Nothing)
        Else
            action.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Saves with imageIn.RawFormat, so the bytes keep the encoding the image records as its source
    ''' format.
    ''' </summary>
    Function ImageToByteArray(imageIn As Image) As Byte()
        Using ms As New MemoryStream()
            imageIn.Save(ms, imageIn.RawFormat)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Ova funkcija namerno zbog mene 
    ''' da bih znao sta sam pravio napravljena je veæ hard kodovana osnovu mog oèekivanja
    ''' s toga je ovo podešavanje toga rešenje pašovali su da prodavci zele da se tako 
    ''' </summary>
    ''' <param name="bmp"></param>
    ''' <param name="borderSize"></param>
    ''' <returns></returns>
    Public Function DrawBitmapWithBorder(bmp As Bitmap, Optional borderSize As Integer = 10) As Bitmap
        Dim sirina As Integer = bmp.Width + borderSize * 2
        Dim visina As Integer = bmp.Height
        Dim returnImage As Image = New Bitmap(sirina, bmp.Height)

        Using g As Graphics = Graphics.FromImage(returnImage)
            Using brush As New SolidBrush(Color.White)
                g.FillRectangle(brush, 0, 0, sirina, visina)
            End Using
            g.DrawImage(bmp, New Rectangle(borderSize, 0, bmp.Width, bmp.Height))

        End Using

        Return returnImage
    End Function

    ''' <summary>
    ''' Stretches the image to exactly sirina by visina without keeping its aspect ratio. The result
    ''' is a new Bitmap, and InputImage itself is not changed.
    ''' </summary>
    Public Function PromeniRezolucijuSlike(InputImage As Image, sirina As Integer, visina As Integer) As Image
        Return New Bitmap(InputImage, New Size(sirina, visina))
    End Function

    ''' <summary>
    ''' Fits the image inside the target box while keeping its aspect ratio. It scales to
    ''' TargetHeight first and, if that is too wide, scales to TargetWidth instead. Height comes
    ''' before width in the parameter list. Example: 600x200 into height 100 and width 200 gives
    ''' width 300 first, so w becomes 200 and h becomes 200/600*200 = 66.67, rounded to 67.
    ''' </summary>
    Public Function ScaleImage(OldImage As Image, TargetHeight As Integer, TargetWidth As Integer) As Image
        Dim h, w As Integer
        h = TargetHeight
        ' The / operator works in Double, and assignment to Integer rounds the result to the
        ' nearest whole pixel.
        w = (h / OldImage.Height) * OldImage.Width
        If w > TargetWidth Then
            w = TargetWidth
            h = (w / OldImage.Width) * OldImage.Height
        End If
        Return New Bitmap(OldImage, w, h)
    End Function

    ''' <summary>
    ''' Encodes the image with the given format into memory and returns the bytes as standard Base64
    ''' text.
    ''' </summary>
    Public Function ImageToBase64(image As Image, format As ImageFormat) As String
        Using ms As New MemoryStream()
            image.Save(ms, format)
            Dim imageBytes As Byte() = ms.ToArray()
            Dim base64String As String = Convert.ToBase64String(imageBytes)
            Return base64String
        End Using
    End Function

    ''' <summary>
    ''' Decodes the Base64 text and loads an image from a MemoryStream over those bytes. Invalid
    ''' Base64 makes FromBase64String throw FormatException. The stream is not disposed here, which
    ''' GDI+ requires for as long as the image is in use.
    ''' </summary>
    Public Function Base64ToImage(base64String As String) As Image
        Dim imageBytes As Byte() = Convert.FromBase64String(base64String)
        Dim ms As New MemoryStream(imageBytes, 0, imageBytes.Length)
        ms.Write(imageBytes, 0, imageBytes.Length)
        Dim image As Image = Image.FromStream(ms, True)
        Return image
    End Function

    ''' <summary>
    ''' Rebuilds four tables with new column layouts, copying their existing rows, then stores the
    ''' new version and calls frmMain.UcitavanjePodesavanja. Stampa, PodesavanjeAplikacije and
    ''' PodesavanjaProdavca are in sqlLiteFajl, and Racun is in sqlLiteFajlRacuni. The first failing
    ''' step shows a tooltip and returns, so every later step is skipped.
    ''' </summary>
    Public Sub AzurirajBazu()
        ' The migration runs only when the version on frmMain is a greater number than the stored
        ' Verzija, which the table keeps as a number (10.00 is newer than 9.99). Otherwise nothing
        ' in either database changes.
        If Val(frmMain.lblVerzija.Text) > Val(Verzija) Then
            ' A second connection is needed because the Racun table lives in a separate database
            ' file from the settings tables.
            Dim con As New SQLiteConnection(("Data Source=" + (sqlLiteFajl + "; Integrated Security=true")))
            Dim con1 As New SQLiteConnection(("Data Source=" + (sqlLiteFajlRacuni + "; Integrated Security=true")))

            ' Copies Stampa into a temporary table, recreates it and copies the listed columns
            ' back. The INSERT leaves out A4Stampanje, so copied rows get that column's declared
            ' default. Every column named in the SELECT must exist in the old table, or the step
            ' fails.
            Dim UpdateQuery As String = "PRAGMA foreign_keys = 0;
BEGIN;

CREATE TABLE sqlitestudio_temp_table AS SELECT *
                                          FROM Stampa;

DROP TABLE Stampa;

CREATE TABLE Stampa (
    ID                   INTEGER PRIMARY KEY,
    PosStampac           STRING,
    A4Stampac            STRING,
    PDFStampac           STRING,
    PodrazumevaniStampac STRING,
    VelicinaStampe       STRING,
    NacinStampe          STRING,
    BrojKaraktera        STRING,
    COM                  STRING,
    NacinPovezivanja     STRING,
    BaudRate             STRING,
    A4                   BOOLEAN,
    PosaljiSlikuUmestoQR BOOLEAN,
    StampajLogo          BOOLEAN,
    LogoSlika            TEXT,
    LogoA4               TEXT,
    CentrirajStampu      BOOLEAN,
    A4Stampanje            STRING  DEFAULT s
);

INSERT INTO Stampa (
                       ID,
                       PosStampac,
                       A4Stampac,
                       PDFStampac,
                       PodrazumevaniStampac,
                       VelicinaStampe,
                       NacinStampe,
                       BrojKaraktera,
                       COM,
                       NacinPovezivanja,
                       BaudRate,
                       A4,
                       PosaljiSlikuUmestoQR,
                       StampajLogo,
                       LogoSlika,
                       LogoA4,
                       CentrirajStampu
                   )
                   SELECT ID,
                          PosStampac,
                          A4Stampac,
                          PDFStampac,
                          PodrazumevaniStampac,
                          VelicinaStampe,
                          NacinStampe,
                          BrojKaraktera,
                          COM,
                          NacinPovezivanja,
                          BaudRate,
                          A4,
                          PosaljiSlikuUmestoQR,
                          StampajLogo,
                          LogoSlika,
                          LogoA4,
                          CentrirajStampu
                     FROM sqlitestudio_temp_table;

DROP TABLE sqlitestudio_temp_table;

COMMIT;
PRAGMA foreign_keys = 1;"
            ' System.Data.SQLite runs every statement in this text in order. Each batch drops
            ' sqlitestudio_temp_table at its end so the next batch can create it again. A batch is
            ' one transaction: if a statement fails, the command is let go and closing the
            ' connection rolls the batch back; the update stops, so the version stays and the next
            ' start tries again.
            Dim cmd As SQLiteCommand
            ' The same cmd variable and connection are reused for each step. Finally closes the
            ' connection before the next step opens it again.
            cmd = New SQLiteCommand(UpdateQuery, con)
            Try
                con.Open()
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                frmMain.PokaziToolTip("Greška prilikom ažuriranja", "Došlo je do greške priliko ažuriranja programa. Molimo Vas da prijavite grešku." & ex.Message, ToolTipIcon.Error, 5000)
                cmd.Dispose()
                Exit Sub
            Finally
                con.Close()
            End Try

            ' PodesavanjeAplikacije gains a TEST column with no type. The copy lists every other
            ' column, so existing rows keep Verzija, the paths and the license values, and TEST is
            ' null for them.
            UpdateQuery = "PRAGMA foreign_keys = 0;
BEGIN;

CREATE TABLE sqlitestudio_temp_table AS SELECT *
                                          FROM PodesavanjeAplikacije;

DROP TABLE PodesavanjeAplikacije;

CREATE TABLE PodesavanjeAplikacije (
    ID                                INTEGER PRIMARY KEY,
    Verzija                           STRING,
    UlaznaPutanja                     STRING,
    IzlaznaPutanja                    STRING,
    MySqlKonekcija                    STRING,
    dozvoljenoPrekoracenjeLicence     STRING,
    BrojNakonKogTrebaProveritiLicencu STRING,
    SamoLPFR                          BOOLEAN,
    TEST
);

INSERT INTO PodesavanjeAplikacije (
                                      ID,
                                      Verzija,
                                      UlaznaPutanja,
                                      IzlaznaPutanja,
                                      MySqlKonekcija,
                                      dozvoljenoPrekoracenjeLicence,
                                      BrojNakonKogTrebaProveritiLicencu,
                                      SamoLPFR
                                  )
                                  SELECT ID,
                                         Verzija,
                                         UlaznaPutanja,
                                         IzlaznaPutanja,
                                         MySqlKonekcija,
                                         dozvoljenoPrekoracenjeLicence,
                                         BrojNakonKogTrebaProveritiLicencu,
                                         SamoLPFR
                                    FROM sqlitestudio_temp_table;

DROP TABLE sqlitestudio_temp_table;

COMMIT;
PRAGMA foreign_keys = 1;"
            cmd = New SQLiteCommand(UpdateQuery, con)
            Try
                con.Open()
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                frmMain.PokaziToolTip("Greška prilikom ažuriranja", "Došlo je do greške priliko ažuriranja programa. Molimo Vas da prijavite grešku." & ex.Message, ToolTipIcon.Error, 5000)
                cmd.Dispose()
                Exit Sub
            Finally
                con.Close()
            End Try

            ' PodesavanjaProdavca is recreated with an ID declared PRIMARY KEY but with no type,
            ' and a test column that stays null for copied rows.
            UpdateQuery = "PRAGMA foreign_keys = 0;
BEGIN;

CREATE TABLE sqlitestudio_temp_table AS SELECT *
                                          FROM PodesavanjaProdavca;

DROP TABLE PodesavanjaProdavca;

CREATE TABLE PodesavanjaProdavca (
    ID                                PRIMARY KEY,
    CertificateNameCN         STRING,
    PAC                       STRING,
    JEZIK                     STRING,
    VPFR                      STRING,
    LPFR                      STRING,
    PinKod                    STRING,
    logoProdavca              TEXT,
    automatskoUnosenjePinKoda BOOLEAN,
    test
);

INSERT INTO PodesavanjaProdavca (
                                    ID,
                                    CertificateNameCN,
                                    PAC,
                                    JEZIK,
                                    VPFR,
                                    LPFR,
                                    PinKod,
                                    logoProdavca,
                                    automatskoUnosenjePinKoda
                                )
                                SELECT ID,
                                       CertificateNameCN,
                                       PAC,
                                       JEZIK,
                                       VPFR,
                                       LPFR,
                                       PinKod,
                                       logoProdavca,
                                       automatskoUnosenjePinKoda
                                  FROM sqlitestudio_temp_table;

DROP TABLE sqlitestudio_temp_table;
COMMIT;
PRAGMA foreign_keys = 1;"
            cmd = New SQLiteCommand(UpdateQuery, con)
            Try
                con.Open()
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                frmMain.PokaziToolTip("Greška prilikom ažuriranja", "Došlo je do greške priliko ažuriranja programa. Molimo Vas da prijavite grešku." & ex.Message, ToolTipIcon.Error, 5000)
                cmd.Dispose()
                Exit Sub
            Finally
                con.Close()
            End Try

            ' Racun is rebuilt in the receipts database, and all ten listed columns are copied
            ' back. Each of them must exist in the old Racun table for the INSERT to succeed.
            UpdateQuery = "PRAGMA foreign_keys = 0;
BEGIN;
CREATE TABLE sqlitestudio_temp_table AS SELECT *
                                          FROM Racun;

DROP TABLE Racun;

CREATE TABLE Racun (
    ID_Racuna   STRING   PRIMARY KEY
                         UNIQUE,
    Datum       DATETIME,
    Porez       DECIMAL,
    Iznos       DECIMAL,
    Uplaceno    STRING,
    QR          STRING,
    VrstaRacuna STRING,
    PFR         STRING,
    QRURL       STRING,
    DatumF      DATE
);

INSERT INTO Racun (
                      ID_Racuna,
                      Datum,
                      Porez,
                      Iznos,
                      Uplaceno,
                      QR,
                      VrstaRacuna,
                      PFR,
                      QRURL,
                      DatumF
                  )
                  SELECT ID_Racuna,
                         Datum,
                         Porez,
                         Iznos,
                         Uplaceno,
                         QR,
                         VrstaRacuna,
                         PFR,
                         QRURL,
                         DatumF
                    FROM sqlitestudio_temp_table;

DROP TABLE sqlitestudio_temp_table;

COMMIT;
PRAGMA foreign_keys = 1;"
            ' This is the only step run against con1, the connection to sqlLiteFajlRacuni.
            cmd = New SQLiteCommand(UpdateQuery, con1)
            Try
                con1.Open()
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                frmMain.PokaziToolTip("Greška prilikom ažuriranja", "Došlo je do greške priliko ažuriranja programa. Molimo Vas da prijavite grešku." & ex.Message, ToolTipIcon.Error, 5000)
                cmd.Dispose()
                Exit Sub
            Finally
                con1.Close()
            End Try

            ' The version is written only once every table step has succeeded.
            UpdateQuery = "UPDATE PodesavanjeAplikacije
SET verzija = @verzija
WHERE ID = 0"
            ' Only the row with ID 0 is updated. If no such row exists the statement changes
            ' nothing, raises no error, and the stored version stays old.
            cmd = New SQLiteCommand(UpdateQuery, con)
            cmd.Parameters.AddWithValue("@verzija", frmMain.lblVerzija.Text)
            Try
                con.Open()
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                ' A failure here is only reported. Unlike the table steps it does not return, so
                ' the settings reload below still runs.
                frmMain.PokaziToolTip("Greška prilikom ažuriranja", "Došlo je do greške priliko ažuriranja programa. Molimo Vas da prijavite grešku." & ex.Message, ToolTipIcon.Error, 5000)
            Finally
                con.Close()
            End Try

            ' Reached only when every table step succeeded, whatever the outcome of the version
            ' write.
            frmMain.UcitavanjePodesavanja()
        End If

    End Sub

    ''' <summary>
    ''' Values start at 1, so a variable of this type left at its default of 0 matches neither
    ''' member.
    ''' </summary>
    Public Enum TipGenerisanjaStampe As Integer
        SlanjeKomandi = 1
        SlanjeGotovogGenerisanogDokumenta = 2
    End Enum

    ''' <summary>
    ''' NEDOSTUPNIPFR is 0, so it is also the value of a variable of this type that was never
    ''' assigned.
    ''' </summary>
    Public Enum VrstaLPFRVPFRGreske As Integer
        NEDOSTUPNIPFR = 0
        VPFRVratioGreskuLoseFormiranjeZahteva = 1
    End Enum
End Module
End Namespace
