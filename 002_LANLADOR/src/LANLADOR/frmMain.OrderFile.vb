' Processes text order files dropped for the fiscal device and turns them into an invoice request
' or an immediate print or status action. SerijalizujTekstualniFajl first checks the system date
' and the licence, and only then hands the path to ObradiTekstualniFajl. ObradiTekstualniFajl
' reads the file line by line and fills the form-level invoiceRequest, the A4 buyer, delivery and
' memorandum data, and the optional fields, then passes the request to IzaberiIPosaljiPFRu.
' Rejected files are reported through a tooltip, a response file written by ZapisiOdgovorUFajlu,
' and usually a log entry. State shared with the rest of the form includes invoiceRequest,
' KOPIJAREFUNDACIJA, REFUNDACIJA, A4Stampa, NacinStampe, modA4PODACI and modOPCIONAPOLJAA4.
Imports System.IO
Imports LANLADOR.VSDCRequestSubmitter.Models
Imports LANLADOR.VSDCRequestSubmitter
Imports Newtonsoft
Imports System.Threading
Imports System.Data.SQLite
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Namespace LANLADOR
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the gates in a fixed order: date check, licence renewal if expired, licence validity,
    ''' then processing. The first failing gate deletes the order file and returns, so
    ''' ObradiTekstualniFajl never sees a rejected file.
    ''' </summary>
    Public Sub SerijalizujTekstualniFajl(putanja As String)

        ' The counter goes up before any check. A file rejected below is therefore still counted.
        BrojacIzdatihRacunaLicenca += 1

        ' A False result rejects the file. The error is shown twice, once as a tooltip and once as
        ' a blocking message box, and no response file is written.
        If (DatumNijeMenjan() = False) Then

            IzbrisiFajl(putanja)

            PokaziToolTip("LANLADOR", "Datum na računaru nije ispravan, molimo Vas da postavite tačan datum. Greška: 5700.", ToolTipIcon.Error, 5000)

            MsgBox("Datum na računaru nije ispravan, molimo Vas da postavite tačan datum. ")

            Exit Sub


        End If


        ' An expired licence triggers an online renewal attempt. The counter is reset after that
        ' attempt, so the file that caused it is not counted: a count of 10 becomes 0 rather than
        ' 1.
        If Date.Now > LicencaPodaci.istekLicence.Value Then

            PribaviLicencuOnline()
            BrojacIzdatihRacunaLicenca = 0

        End If

        ' The validity check runs after any renewal attempt, so a successful online renewal lets
        ' this same file through.
        If proveriDaLiJeLicencaValidna() = False Then


            PokaziToolTip("LANLADOR", "Licenca je istekla, molimo Vas da obnovite licencu kako bi nastavili sa korišćenjem programa.", ToolTipIcon.Error, 15000)

            IzbrisiFajl(putanja)

            Exit Sub

        End If

        ' Only reached when every gate passes.
        ObradiTekstualniFajl(putanja)

    End Sub

    ''' <summary>
    ''' The processing of an order file that SerijalizujTekstualniFajl has let through its date and
    ''' licence checks.
    ''' </summary>
    Public Sub ObradiTekstualniFajl(putanja As String)

        ' These print flags are form-level and would otherwise carry over from the previous file.
        ' #A4STAMPA or #TEXT in this file sets them again.
        A4Stampa = False
        A4.ProsirenaStampa = False
        textstampa = False

        Dim op As New OPCIONAPOLJA
        Dim a4Podaci As New A4Podaci

        ' The item-number list is recreated for every file, so entries never mix between receipts.
        katBroj = New List(Of KatBrojPoRednomBroju)

        Dim brojacArtikala As Integer = 0
        REFUNDACIJA = False
        Dim FILENAME As String = Path.GetFileName(putanja)


        ' Remembers the path of the file being handled, for use elsewhere on the form.
        zadnjaPutanjaFajla = putanja

        ' A fresh request per file. Every command below writes into this object, and it is the
        ' object finally sent by IzaberiIPosaljiPFRu.
        invoiceRequest = New LANLADOR.VSDCRequestSubmitter.Models.InvoiceRequest


        ' A path that no longer exists is skipped silently, with no response file and no log.
        If File.Exists(putanja) Then

            ' A Nothing reader is treated as the file being locked by another process. The error
            ' goes to a response file named after the order file.
            Dim objreader = OtvoriCitac(putanja)

            If objreader Is Nothing Then

                IzbrisiFajl(putanja)

                Dim greska As New List(Of String)

                greska.Add("2 Fajl se koristi u drugom procesu. Greška: 5500")

                PokaziToolTip("LANLADOR", "Fajl se koristi u drugom procesu. Greška: 5500", ToolTipIcon.Error, 5000)

                ' The response name is the order name with ".txt" swapped for ".ERR", so "A12.txt"
                ' gives "A12.ERR". Replace here is case-sensitive, so "A12.TXT" keeps its name.
                ZapisiOdgovorUFajlu(greska, Replace(FILENAME, ".txt", ".ERR"))

                UpisiLog("ERR", greska.Item(0), invoiceRequest.InvoiceNumber)

            Else

                Dim boolDaLiSuArtikliPocela As Boolean

                ' Every pass runs three independent stages on the same line. First the command
                ' chain tests the first tab field. Then the single-line markers test the whole
                ' line, and many of them consume following lines with ReadLine. Last comes the
                ' item and payment section. A marker's value lines are read inside the same pass,
                ' so they are never seen as commands or items.
                While objreader.Peek() <> -1
                    Dim Red As String = objreader.ReadLine()
                    ' Only field 0 selects a branch in the chain below. Commands carry their
                    ' parameters in the later tab fields of the same line.
                    Dim PodeljeniRed As String() = Red.Split(vbTab)
                    Dim KomandnaLinija As String = PodeljeniRed(0)

                    ' #STATUS, #STOPE and #TEXT finish the file at once. Anything already parsed
                    ' is discarded and nothing is sent.
                    If KomandnaLinija = "#STATUS" Then

                        upisiStatus(StatusPFRa)

                        objreader.Close()
                        IzbrisiFajl(putanja)
                        Exit Sub

                    ElseIf KomandnaLinija = "#STOPE" Then

                        izlistajStope()
                        objreader.Close()
                        IzbrisiFajl(putanja)
                        Exit Sub
                        'Komanda za stampanje tekstualnog fajla bez slanja u PFR
                    ElseIf KomandnaLinija.ToUpper = "#TEXT" Then


                        ' The comparison is case-insensitive, unlike every other command.
                        ' Everything after this line is treated as print text, read in one go with
                        ' ReadToEnd.
                        textstampa = True
                        tekstPresekDnevni = ""

                        Dim l = objreader.ReadToEnd()


                        ' The text is split on CR only. With CRLF line ends each later row begins
                        ' with an LF, which is stripped per row below.
                        Dim Lines As String() = l.Split(Chr(13))

                        ' NacinStampe is not reset by this method. An #A4STAMPA in an earlier file
                        ' leaves it at "DOCUMENT", and that also decides this branch.
                        If NacinStampe = "ESC" Then

                            For Each row As String In Lines
                                Try
                                    row = row.Replace(Chr(10), "")
                                    ' Only the leading two-character prefix becomes its command. A
                                    ' row shorter than two characters throws in Substring and is
                                    ' dropped by the empty Catch. One example is the empty piece
                                    ' left after a final CR.
                                    tekstPresekDnevni &= VratisESCKomandu(row.Substring(0, 2)) & row.Substring(2) & vbCrLf
                                Catch ex As Exception

                                End Try
                            Next

                            esc.StampajTekstPresekDnevni()

                        Else

                            ' Mid(row, 3) drops the two-character prefix, so "B1Hello" prints as
                            ' "Hello". Unlike the ESC path, a row shorter than two characters
                            ' becomes an empty line instead of being dropped.
                            PokreniDOCUMENTStampu(String.Join(vbCrLf, Lines.Select(Function(row) Mid(row.Replace(Chr(10), ""), 3))))

                        End If

                        objreader.Close()
                        IzbrisiFajl(putanja)

                        Exit Sub


                        'DEFAULT REFUNDACIJA PODRAZUMEVA PRODAJU
                        'OVO SE KORISTI ZA REFUNDACIJU ZA KOPIJU RACUNA

                    ElseIf KOPIJAREFUNDACIJA Then

                        ' While KOPIJAREFUNDACIJA is True, this branch sits ahead of all the
                        ' invoice commands below. Every line other than #STATUS, #STOPE and #TEXT
                        ' lands here and reapplies copy-refund. #RACUN, #KOPIJA and the other
                        ' branches below it, including the ones that clear the flag, are not
                        ' reached in this method.
                        invoiceRequest.InvoiceType = InvoiceType.Copy
                        invoiceRequest.TransactionType = TransactionType.Refund
                        invoiceRequest.ReferentDocumentDT = zadnjiVraceniRacunPFR.sdcDateTime
                        invoiceRequest.ReferentDocumentNumber = zadnjiVraceniRacunPFR.invoiceNumber
                        ' The referenced document comes from the last refund returned by the
                        ' device, and the buyer from the last request sent. Both are form-level
                        ' values set elsewhere.
                        invoiceRequest.BuyerId = zadnjiPoslatiRacun.BuyerId

                        'VRACAMO SE NAZAD KAO DA JE SVE U REDU, DAKLE LOOP NASTAVLJA 
                    ElseIf KomandnaLinija = "#RACUN" Then

                        ' A plain sale. Tab field 1, if present, is the buyer and field 2 the
                        ' buyer's cost center.
                        invoiceRequest.InvoiceType = InvoiceType.Normal
                        invoiceRequest.TransactionType = TransactionType.Sale

                        Dim Opcione = Red.Split(vbTab)

                        ' A buyer may be followed by its cost center: "#RACUN<TAB>123<TAB>PJ1".
                        If Opcione.Count > 1 Then

                            invoiceRequest.BuyerId = Opcione(1)
                            If Opcione.Count > 2 Then invoiceRequest.BuyerCostCenterId = Opcione(2)

                        End If


                    ElseIf KomandnaLinija = "#PREDRACUN" Then

                        invoiceRequest.InvoiceType = InvoiceType.ProForma
                        invoiceRequest.TransactionType = TransactionType.Sale

                    ElseIf KomandnaLinija = "#KOPIJA" Then

                        invoiceRequest.InvoiceType = InvoiceType.Copy
                        invoiceRequest.TransactionType = TransactionType.Sale

                        Dim Kopija = Red.Split(vbTab)

                        Try

                            ' The reference number and time are required. Any exception while
                            ' reading or assigning field 1 or 2 rejects the whole file with error
                            ' 5100.
                            invoiceRequest.ReferentDocumentNumber = Kopija(1)
                            invoiceRequest.ReferentDocumentDT = Kopija(2)

                        Catch ex As Exception
                            objreader.Close()
                            IzbrisiFajl(putanja)
                            PokaziToolTip("LANLADOR", "Kopija mora imati referentni broj! Greška: 5100.", ToolTipIcon.Error, 5000)
                            Dim greskaK As New List(Of String)

                            greskaK.Add("Kopija mora imati referentni broj! Greška: 5100.")

                            ' This response is written under the order file's own name, not the
                            ' ".ERR" name used for the locked-file and #REFBROJ errors.
                            ZapisiOdgovorUFajlu(greskaK, FILENAME)

                            UpisiLog("ERR", ex.Message, invoiceRequest.InvoiceNumber)

                            IzbrisiFajl(putanja)

                            Exit Sub
                        End Try

                        ' Clearing the flag keeps a later file from entering the copy-refund
                        ' branch.
                        KOPIJAREFUNDACIJA = False


                    ElseIf KomandnaLinija = "#OBUKA" Then

                        invoiceRequest.InvoiceType = InvoiceType.Training
                        invoiceRequest.TransactionType = TransactionType.Sale
                        KOPIJAREFUNDACIJA = False

                    ElseIf KomandnaLinija = "#AVANS" Then
                        'Komanda AVANS zahteva da klijent odabere da li na avansu da štampa i artikle, ili samo količinu
                        'Ukoliko klijent bira štampu količine, onda bez slanja komande artikli, poslati jedan artikal u kom je kolicina jednaka iznosu avansa.

                        invoiceRequest.InvoiceType = InvoiceType.Advance
                        invoiceRequest.TransactionType = TransactionType.Sale

                        Dim Kopija = Red.Split(vbTab)

                        Try

                            ' The reference is optional here. With exactly two fields, field 1 is
                            ' stored and reading field 2 throws. The empty Catch leaves the number
                            ' set without a time.
                            If Kopija.Count > 1 Then

                                invoiceRequest.ReferentDocumentNumber = Kopija(1)
                                invoiceRequest.ReferentDocumentDT = Kopija(2)

                            End If

                        Catch ex As Exception

                        End Try


                        KOPIJAREFUNDACIJA = False

                    ElseIf KomandnaLinija = "#REFUNDACIJAR" Then

                        ' All refund variants share one layout: field 1 is the reference number
                        ' and field 2 its time, both required, and field 3 is an optional buyer.
                        ' "#REFUNDACIJAR<TAB>X<TAB>T" is accepted without a buyer.
                        Dim PodaciRefundacije = Red.Split(vbTab)

                        invoiceRequest.InvoiceType = InvoiceType.Normal
                        invoiceRequest.TransactionType = TransactionType.Refund

                        Try

                            invoiceRequest.ReferentDocumentNumber = PodaciRefundacije(1)
                            invoiceRequest.ReferentDocumentDT = PodaciRefundacije(2)

                            Try
                                ' A missing buyer field throws only into this inner Catch, so the
                                ' refund still goes ahead.
                                invoiceRequest.BuyerId = PodaciRefundacije(3)
                            Catch exx As Exception

                            End Try


                        Catch ex As Exception
                            objreader.Close()
                            IzbrisiFajl(putanja)
                            PokaziToolTip("LANLADOR", "Refundacija mora imati referentni broj! Greška: 5200.", ToolTipIcon.Error, 5000)
                            Dim greska As New List(Of String)

                            greska.Add("Refundacija mora imati referentni broj! Greška: 5200.")

                            ZapisiOdgovorUFajlu(greska, FILENAME)

                            UpisiLog("ERR", ex.Message, invoiceRequest.InvoiceNumber)

                            Exit Sub

                        End Try

                        ' Within this method, only the #REFUNDACIJAR branch sets REFUNDACIJA. It
                        ' starts each file as False, and the other refund variants leave it False.
                        REFUNDACIJA = True
                        'STAMPA PODATAKA ZA TACAN PROMET PO TIPU REFUNDACIJE


                    ElseIf KomandnaLinija = "#REFUNDACIJAA" Then

                        ' Advance refund, with the same field rules and error 5200 as
                        ' #REFUNDACIJAR.
                        invoiceRequest.InvoiceType = InvoiceType.Advance
                        invoiceRequest.TransactionType = TransactionType.Refund

                        Dim PodaciRefundacije = Red.Split(vbTab)

                        Try
                            invoiceRequest.ReferentDocumentNumber = PodaciRefundacije(1)
                            invoiceRequest.ReferentDocumentDT = PodaciRefundacije(2)

                            Try
                                invoiceRequest.BuyerId = PodaciRefundacije(3)
                            Catch exx As Exception

                            End Try

                        Catch ex As Exception

                            objreader.Close()
                            IzbrisiFajl(putanja)
                            PokaziToolTip("LANLADOR", "Refundacija mora imati referentni broj! Greška: 5200.", ToolTipIcon.Error, 5000)
                            Dim greska As New List(Of String)

                            greska.Add("Refundacija mora imati referentni broj! Greška: 5200.")

                            ZapisiOdgovorUFajlu(greska, FILENAME)

                            UpisiLog("ERR", ex.Message, invoiceRequest.InvoiceNumber)
                            Exit Sub

                        End Try

                    ElseIf KomandnaLinija = "#REFUNDACIJAK" Then

                        ' Copy refund, with the same field rules and error 5200.
                        Dim PodaciRefundacije = Red.Split(vbTab)

                        invoiceRequest.InvoiceType = InvoiceType.Copy
                        invoiceRequest.TransactionType = TransactionType.Refund

                        Try

                            invoiceRequest.ReferentDocumentNumber = PodaciRefundacije(1)
                            invoiceRequest.ReferentDocumentDT = PodaciRefundacije(2)

                            Try
                                invoiceRequest.BuyerId = PodaciRefundacije(3)

                            Catch exx As Exception

                            End Try


                        Catch ex As Exception
                            objreader.Close()
                            IzbrisiFajl(putanja)
                            PokaziToolTip("LANLADOR", "Refundacija mora imati referentni broj! Greška: 5200.", ToolTipIcon.Error, 5000)

                            Dim greska As New List(Of String)

                            greska.Add("Refundacija mora imati referentni broj! Greška: 5200.")

                            ZapisiOdgovorUFajlu(greska, FILENAME)

                            UpisiLog("ERR", ex.Message, invoiceRequest.InvoiceNumber)

                            Exit Sub

                        End Try

                    ElseIf KomandnaLinija = "#REFUNDACIJAP" Then

                        ' Pro forma refund, with the same field rules and error 5200.
                        Dim PodaciRefundacije = Red.Split(vbTab)

                        invoiceRequest.InvoiceType = InvoiceType.ProForma
                        invoiceRequest.TransactionType = TransactionType.Refund

                        Try

                            invoiceRequest.ReferentDocumentNumber = PodaciRefundacije(1)
                            invoiceRequest.ReferentDocumentDT = PodaciRefundacije(2)

                            Try
                                invoiceRequest.BuyerId = PodaciRefundacije(3)

                            Catch exx As Exception

                            End Try

                        Catch ex As Exception

                            objreader.Close()
                            IzbrisiFajl(putanja)
                            PokaziToolTip("LANLADOR", "Refundacija mora imati referentni broj! Greška: 5200.", ToolTipIcon.Error, 5000)

                            Dim greska As New List(Of String)

                            greska.Add("Refundacija mora imati referentni broj! Greška: 5200.")

                            ZapisiOdgovorUFajlu(greska, FILENAME)

                            UpisiLog("ERR", ex.Message, invoiceRequest.InvoiceNumber)
                            Exit Sub

                        End Try

                    ElseIf KomandnaLinija = "#REFUNDACIJAO" Then

                        ' Training refund, with the same field rules and error 5200.
                        Dim PodaciRefundacije = Red.Split(vbTab)

                        invoiceRequest.InvoiceType = InvoiceType.Training
                        invoiceRequest.TransactionType = TransactionType.Refund

                        Try

                            invoiceRequest.ReferentDocumentNumber = PodaciRefundacije(1)
                            invoiceRequest.ReferentDocumentDT = PodaciRefundacije(2)

                            Try
                                invoiceRequest.BuyerId = PodaciRefundacije(3)

                            Catch exx As Exception

                            End Try


                        Catch ex As Exception

                            objreader.Close()
                            IzbrisiFajl(putanja)
                            PokaziToolTip("LANLADOR", "Refundacija mora imati referentni broj! Greška: 5200.", ToolTipIcon.Error, 5000)

                            Dim greska As New List(Of String)

                            greska.Add("Refundacija mora imati referentni broj! Greška: 5200.")

                            ZapisiOdgovorUFajlu(greska, FILENAME)

                            UpisiLog("ERR", ex.Message, invoiceRequest.InvoiceNumber)

                            Exit Sub
                        End Try

                    ElseIf KomandnaLinija = "#AVANSV" Then

                        invoiceRequest.InvoiceType = InvoiceType.Advance
                        invoiceRequest.TransactionType = TransactionType.Sale

                        Dim Avans = Red.Split(vbTab)

                        Try
                            ' Field 1 becomes the issue date and time. If it is missing or cannot
                            ' be assigned, the file is rejected.
                            invoiceRequest.DateAndTimeOfIssue = Avans(1)

                        Catch ex As Exception
                            objreader.Close()
                            IzbrisiFajl(putanja)
                            UpisiLog("ERR", ex.Message, invoiceRequest.InvoiceNumber)
                            PokaziToolTip("LANLADOR", "Komanda AvansV mora imati vreme uplate!", ToolTipIcon.Error, 5000)
                            Dim greska As New List(Of String)
                            greska.Add("Komanda AvansV mora imati vreme uplate!")
                            ZapisiOdgovorUFajlu(greska, FILENAME)
                            Exit Sub
                        End Try

                        ' Nasavlja se dodajanje artikala, koji može da bude samo jedan
                        KOPIJAREFUNDACIJA = False

                    End If

                    'Opcioni kupac na racunu, sledeći red
                    If Red = "#OPCIONO" Then

                        ' Like the markers below, this one matches the whole line and takes its
                        ' value from the next line, which is consumed here.
                        Dim OpcioniKupac = objreader.ReadLine()

                        invoiceRequest.BuyerCostCenterId = OpcioniKupac

                    End If

                    If Red = "#REFBROJ" Then

                        ' The receipt database is opened only for #REFBROJ. The next line is the
                        ' receipt ID, and it is also stored as the reference number.
                        Dim Con As New SQLiteConnection("Data Source=" & sqlLiteFajlRacuni & "; Integrated Security=true; datetimeformat=CurrentCulture")

                        Dim Sifra = objreader.ReadLine()
                        invoiceRequest.ReferentDocumentNumber = Sifra

                        Dim Dt As New DataTable
                        ' The ID is passed as a parameter, not pasted into the SQL. Column order
                        ' matters: Item(2) below is VrstaRacuna.
                        Dim Adapter As New SQLiteDataAdapter("SELECT Uplaceno, Porez, VrstaRacuna FROM RACUN WHERE ID_RACUNA = @IdRacuna", Con)
                        Adapter.SelectCommand.Parameters.AddWithValue("@IdRacuna", Sifra)

                        Try
                            ' Fill opens and closes the connection itself. A query failure lands
                            ' in the outer Catch as error 5650, and an ID with no row is rejected
                            ' as error 5600.
                            Adapter.Fill(Dt)
                            If Dt.Rows.Count > 0 Then
                                Try

                                    ' This reads InvoiceType as set so far, so #REFBROJ must
                                    ' follow the command line to have effect. AvansUplaceno and
                                    ' AvansPDV are loaded only when the type is Normal and
                                    ' VrstaRacuna ends in "АР". Otherwise they keep their earlier
                                    ' values, since this method never resets them. A VrstaRacuna
                                    ' shorter than two characters throws and is swallowed.
                                    If invoiceRequest.InvoiceType = InvoiceType.Normal Then

                                        If Dt.Rows(0).Item(2).ToString.Substring(Dt.Rows(0).Item(2).ToString.Length - 2, 2) = "АР" Then

                                            AvansUplaceno = Dt.Rows(0)("Uplaceno")
                                            AvansPDV = Dt.Rows(0)("Porez")

                                        End If
                                    End If

                                Catch ex As Exception

                                End Try
                            Else

                                ' The reference must exist locally. An unknown ID rejects the file
                                ' before anything is sent.
                                Dim greska As New List(Of String)

                                greska.Add("Referentni račun nije nađen u ESIR bazi!")

                                PokaziToolTip("LANLADOR", "Referentni račun nije nađen u ESIR bazi! Greška: 5600", ToolTipIcon.Error, 5000)

                                ZapisiOdgovorUFajlu(greska, Replace(FILENAME, ".txt", ".ERR"))
                                objreader.Close()
                                IzbrisiFajl(putanja)
                                Exit Sub
                            End If
                        Catch ex As Exception

                            ' Covers failures in opening or querying the database. The response
                            ' again uses the ".ERR" name.
                            Dim greska As New List(Of String)

                            greska.Add("Došlo je do greške prilikom čitanja iz ESIR baze!")

                            PokaziToolTip("LANLADOR", "Došlo je do greške prilikom čitanja iz ESIR baze! Greška: 5650", ToolTipIcon.Error, 5000)

                            ZapisiOdgovorUFajlu(greska, Replace(FILENAME, ".txt", ".ERR"))
                            objreader.Close()
                            IzbrisiFajl(putanja)
                            Exit Sub
                        End Try

                    End If

                    If Red = "#REFVREME" Then

                        ' Sets only the reference time. Placed after a command that also sets it,
                        ' this value wins, because lines are applied in file order.
                        Dim Vreme = objreader.ReadLine()
                        invoiceRequest.ReferentDocumentDT = Vreme
                    End If

                    If Red = "#KUPAC" Then

                        Dim OpcioniKupac = objreader.ReadLine()

                        ' Overwrites any buyer set by #RACUN or a refund command if it comes later
                        ' in the file.
                        invoiceRequest.BuyerId = OpcioniKupac

                    End If

                    If Red = "#OPERATER" Then
                        Dim Operater = objreader.ReadLine()
                        ' The operator value is mandatory. A next line starting with "#" is taken
                        ' as a missing value. This path closes the reader and returns without
                        ' deleting the file or writing a response.
                        If Operater.StartsWith("#") Then
                            MsgBox("POLJE OPERATER JE OBAVEZNO")
                            objreader.Close()
                            Exit Sub
                        End If

                        invoiceRequest.Cashier = Operater
                    End If

                    If Red = "#IB" Then

                        Dim ib = objreader.ReadLine()
                        ' The number read is suffixed with the device number: "125" with EsirBroj
                        ' "3" becomes "125/3".
                        invoiceRequest.InvoiceNumber = ib & "/" & EsirBroj
                    End If

                    ' Every line after #ARTIKLI up to #PLACANJA becomes an item, even a line
                    ' starting with "#" such as "#KUPAC". Header markers must therefore appear
                    ' before #ARTIKLI.
                    If Red = "#ARTIKLI" Then

                        boolDaLiSuArtikliPocela = True

                    ElseIf Red = "#PLACANJA" Then

                        boolDaLiSuArtikliPocela = False

                        Try
                            'Format padanja
                            'TIP PLACANJA    IZNOS
                            Dim P = objreader.ReadLine()

                            ' Fields are read as type and amount pairs:
                            ' "Cash<TAB>500<TAB>Card<TAB>200" adds Cash 500 and Card 200. Unknown
                            ' names are skipped, and only this one line after #PLACANJA is read.
                            Dim RazdvojeniRed = P.Split(vbTab)


                            For iii = 0 To RazdvojeniRed.Count - 1

                                If RazdvojeniRed(iii) = "Cash" Then


                                    Dim pay As New Payment

                                    pay.PaymentType = PaymentType.Cash
                                    ' A type name in the last field has no amount. Indexing past
                                    ' the end throws, and the Catch keeps the payments added so
                                    ' far.
                                    pay.Amount = RazdvojeniRed(iii + 1)

                                    invoiceRequest.Payment.Add(pay)

                                ElseIf RazdvojeniRed(iii) = "Card" Then

                                    Dim pay As New Payment

                                    pay.PaymentType = PaymentType.Card
                                    pay.Amount = RazdvojeniRed(iii + 1)

                                    invoiceRequest.Payment.Add(pay)

                                ElseIf RazdvojeniRed(iii) = "Check" Then

                                    Dim pay As New Payment

                                    pay.PaymentType = PaymentType.Check
                                    pay.Amount = RazdvojeniRed(iii + 1)

                                    invoiceRequest.Payment.Add(pay)

                                ElseIf RazdvojeniRed(iii) = "Voucher" Then

                                    Dim pay As New Payment

                                    pay.PaymentType = PaymentType.Voucher
                                    pay.Amount = RazdvojeniRed(iii + 1)

                                    invoiceRequest.Payment.Add(pay)

                                ElseIf RazdvojeniRed(iii) = "WireTransfer" Then

                                    Dim pay As New Payment

                                    pay.PaymentType = PaymentType.WireTransfer
                                    pay.Amount = RazdvojeniRed(iii + 1)

                                    invoiceRequest.Payment.Add(pay)

                                ElseIf RazdvojeniRed(iii) = "MobileMoney" Then

                                    Dim pay As New Payment

                                    pay.PaymentType = PaymentType.MobileMoney
                                    pay.Amount = RazdvojeniRed(iii + 1)

                                    invoiceRequest.Payment.Add(pay)

                                End If

                            Next

                        Catch ex As Exception

                        End Try


                    Else

                        ' Items are numbered from 1 in file order. The final count is kept in
                        ' zadnjiBrojArtikalaNaRacunu after the loop.
                        If boolDaLiSuArtikliPocela = True Then
                            brojacArtikala += 1
                            invoiceRequest.Items.Add(VratiArtikl(Red, brojacArtikala))

                        End If

                    End If

                    If Red = "#A4STAMPA" Then

                        ' The next two lines are the A4 print type and its variant.
                        A4.TipA4Stampe = objreader.ReadLine()

                        A4.VarijantaA4Stampe = objreader.ReadLine()

                        A4Stampa = True
                        ' NacinStampe is form-level and is not reset at the start of this method.
                        ' A4 printing therefore also switches later files to the DOCUMENT print
                        ' path.
                        NacinStampe = "DOCUMENT"

                    End If

                    If Red = "#KUPACA4" Then

                        ' The buyer block is exactly eight lines in this fixed order. A shorter
                        ' block makes the following marker lines get read as buyer fields.
                        a4Podaci.idkupac = objreader.ReadLine()
                        a4Podaci.kupac = objreader.ReadLine()
                        a4Podaci.postanskiBrIGrad = objreader.ReadLine()
                        a4Podaci.Adresa = objreader.ReadLine()
                        a4Podaci.kontakt = objreader.ReadLine()
                        a4Podaci.pib = objreader.ReadLine()
                        a4Podaci.maticnibroj = objreader.ReadLine()
                        a4Podaci.telefon = objreader.ReadLine()

                    End If

                    If Red = "#ISPORUKAA4" Then

                        ' The delivery block is exactly four lines: recipient, address, city,
                        ' contact.
                        a4Podaci.ImePrimaocaIsporuke = objreader.ReadLine()
                        a4Podaci.AdresaZaIsporuku = objreader.ReadLine()
                        a4Podaci.GradZaIsporuku = objreader.ReadLine()
                        a4Podaci.KontaktZaIsporuku = objreader.ReadLine()


                    End If

                    ' Reassigned on every line, so modA4PODACI holds the a4Podaci of this file
                    ' even when the loop ends early.
                    modA4PODACI = a4Podaci

                    If Red = "#OPCIONAPOLJAA4" Then

                        Try

                            ' The optional fields are six lines in order. They reach the form
                            ' through modOPCIONAPOLJAA4 only after the loop ends normally.
                            op.polje1 = objreader.ReadLine()
                            op.polje2 = objreader.ReadLine()
                            op.polje3 = objreader.ReadLine()
                            op.polje4 = objreader.ReadLine()
                            op.polje5 = objreader.ReadLine()
                            op.polje6 = objreader.ReadLine()

                        Catch ex As Exception

                        End Try


                    End If

                    If Red = "#MEMORANDUM" Then

                        Try
                            ' The memorandum is six lines, one per printed header line.
                            a4Podaci.Memorandum1Linija = objreader.ReadLine()
                            a4Podaci.Memorandum2Linija = objreader.ReadLine()
                            a4Podaci.Memorandum3Linija = objreader.ReadLine()
                            a4Podaci.Memorandum4Linija = objreader.ReadLine()
                            a4Podaci.Memorandum5Linija = objreader.ReadLine()
                            a4Podaci.Memorandum6Linija = objreader.ReadLine()

                        Catch ex As Exception

                        End Try

                    End If

                    If Red = "#VALUTA" Then

                        ' #VALUTA, #ZIRORACUNI and #POZIVNABROJ each take exactly one following
                        ' line into the optional fields.
                        op.Valuta = objreader.ReadLine()

                    End If

                    If Red = "#ZIRORACUNI" Then

                        op.ZiroRacuni = objreader.ReadLine()

                    End If

                    If Red = "#POZIVNABROJ" Then

                        op.PozivNaBroj = objreader.ReadLine()

                    End If

                End While

                ' Reached only when the whole file is read without an early exit, so a rejected
                ' file never replaces the previous optional fields.
                modOPCIONAPOLJAA4 = op

                objreader.Close()
                ' Records the number of items on this receipt for use elsewhere on the form.
                zadnjiBrojArtikalaNaRacunu = brojacArtikala

                ' The request is handed on with the original file name, so any response files
                ' follow the order file's name.
                IzaberiIPosaljiPFRu(invoiceRequest, FILENAME)

            End If

        Else

        End If

    End Sub


End Class
End Namespace
