' Turns tab-separated item lines into Item objects and sends an InvoiceRequest to the virtual or
' local fiscal processor (VPFR or LPFR). It then turns the processor's JSON reply into a printed
' receipt, a database record and an OK or ERR reply file in the import folder. Control runs from
' IzaberiIPosaljiPFRu through ProveriStampac and PosaljiZahtev to PripremiTXTiStampu, which prints
' and saves on success and deletes the source file named by zadnjaPutanjaFajla. Module and form
' state carries decisions between calls: rezimRadaVPFRLPFR holds the processor mode,
' PreostaloPokusaja the PIN attempts and PonoviStampu the user's retry choice. Two button handlers
' save seller and application settings to SQLite and reload them.
Imports System.IO
Imports System.Data.SQLite
Imports LANLADOR.VSDCRequestSubmitter.Models
Imports LANLADOR.VSDCRequestSubmitter.Proxies
Imports Newtonsoft.Json

Namespace LANLADOR
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Makes up to three attempts to open putanja, waiting 500 ms after each of the first two
    ''' failures. If the third attempt also fails it returns Nothing, so callers must check for
    ''' Nothing, and they own and must dispose the reader they get.
    ''' </summary>
    Private Function OtvoriCitac(ByVal putanja As String) As StreamReader
        Dim sr As StreamReader

        Try
            sr = New StreamReader(putanja)
            Return sr
        Catch ex As Exception
            System.Threading.Thread.Sleep(500)
            Try
                sr = New StreamReader(putanja)
                Return sr
            Catch ex1 As Exception
                System.Threading.Thread.Sleep(500)
                Try
                    sr = New StreamReader(putanja)
                    Return sr
                Catch ex3 As Exception
                    Return Nothing
                End Try
            End Try
        End Try
    End Function


    ''' <summary>
    ''' Fields are read by index from the tab-split line: 0 is the GTIN, 1 the name, 2 the text
    ''' placed after "/", 3 the quantity, 5 the rate number, 6 the unit price and 7 the total; index
    ''' 4 is never read. A missing field or a non-numeric value throws, and the catch shows a
    ''' tooltip and returns Nothing.
    ''' </summary>
    Private Function VratiArtikl(ByVal ArtiklTXT As String, Optional ByVal rbr As Integer = 0) As Item
        Try
            ' The rate list is loaded on first use, whenever StopeOznaka is still Nothing.
            If IsNothing(StopeOznaka) Then
                modLANLADOR.izlistajStope()
            End If
            Dim artikl As Item

            Dim tmpArtikl As String() = ArtiklTXT.Split(vbTab)
            artikl = New Item


            ' A code shorter than 8 characters counts as no GTIN and leaves GTIN unset.
            If tmpArtikl(0).Length >= 8 Then
                artikl.GTIN = tmpArtikl(0).ToString()
            End If

            'Name
            If tmpArtikl(1).Contains("#") Then
                ' For "12#Milk", "12" is stored with rbr in katBroj and only "Milk" goes into the
                ' name. Text after a second "#" is dropped, because only ArtID(1) is used. With
                ' rate 0, field 2 "kom" and production mode, the name becomes "Milk (А)/kom".
                Dim ArtID As String() = tmpArtikl(1).Split("#")
                Dim katBrojStavke As New KatBrojPoRednomBroju
                katBrojStavke.rbr = rbr
                katBrojStavke.NazivID = ArtID(0)
                artikl.Name = ArtID(1) + " (" + vratiOznakuStope(CInt(tmpArtikl(5))) + ")/" + tmpArtikl(2)

                katBroj.Add(katBrojStavke)
            Else
                artikl.Name = tmpArtikl(1) + " (" + vratiOznakuStope(CInt(tmpArtikl(5))) + ")/" + tmpArtikl(2)
            End If
            'Quantity,UnitPrice,TotalAmount
            artikl.Quantity = CDec(tmpArtikl(3))
            artikl.UnitPrice = CDec(tmpArtikl(6))
            artikl.TotalAmount = CDec(tmpArtikl(7))

            ' Labels holds exactly one label, the same one that appears in the name.
            Dim ListaOznaka As New List(Of Char)
            ListaOznaka.Add(vratiOznakuStope(CInt(tmpArtikl(5))))
            artikl.Labels = ListaOznaka

            Return artikl
        Catch ex As Exception
            PokaziToolTip("Greška prilikom isčitavanja artikala iz fajla.", "Došlo je do greške prilikom isčitavanja artikala: " & ex.Message, ToolTipIcon.Error, 5000)
            Return Nothing
        End Try

    End Function


    'Ova funkcija vraca odgovarajucu oznaku iabse stope za artikl
    Private Function vratiOznakuStope(ByVal brstope As Integer) As Char
        ' chkTest chooses between two label sets. Rates 0, 1, 3 and 4 are mapped one by one, while
        ' 2 and every other number, including negatives, fall to the default label of the set.
        If chkTest.Checked Then
            If brstope = 0 Then
                Return "F"
            ElseIf brstope = 1 Then
                Return "N"
            ElseIf brstope = 3 Then
                Return "P"
            ElseIf brstope = 4 Then
                Return "E"
            Else
                Return "T"
            End If
        Else
            Try
                If brstope = 0 Then
                    Return "А"
                ElseIf brstope = 1 Then
                    Return "Г"
                ElseIf brstope = 3 Then
                    Return "Ђ"
                ElseIf brstope = 4 Then
                    Return "Е"
                Else
                    Return "C"
                End If
            Catch ex As Exception
                PokaziToolTip("LANLADOR", "Stope nisu učitane u ESIR.", ToolTipIcon.Error, 5000)
            End Try

        End If
    End Function

    ''' <summary>
    ''' The printer is checked before sending, so no request goes out while printing is blocked. If
    ''' the user chose to retry, this method calls itself and the printer prompt appears again. If
    ''' the user declines, an ERR file containing "STAMPAC" is written. VPFRiliLPFR 0 selects the
    ''' VPFR address; any other value selects the LPFR, and the matching mode number is passed on.
    ''' </summary>
    Private Sub IzaberiIPosaljiPFRu(ByVal invReq As InvoiceRequest, ByVal NazivFajla As String)
        If ProveriStampac() = True Then
            If VPFRiliLPFR = 0 Then
                PosaljiZahtev(invoiceRequest, NazivFajla, VPFRAdresa, 0)
            Else
                PosaljiZahtev(invoiceRequest, NazivFajla, LPFRAdresa, 1)
            End If
        ElseIf modLANLADOR.PonoviStampu = True Then
            IzaberiIPosaljiPFRu(invReq, NazivFajla)
        Else
            ZapisiOdgovorSTAMPACNEDOSTUPAN("STAMPAC", NazivFajla)
        End If
    End Sub
    ''' <summary>
    ''' Asks for the VPFR status with an empty base address and stores the deserialized status in
    ''' modLANLADOR.Status. It returns "200" only when a non-empty uid came back, and a null or
    ''' empty uid gives "0". Callers compare the result only against "200".
    ''' </summary>
    Private Function ProveriDaLiJeVPFRDostupan() As String

        Try
            Dim VSDCAC As New VSDCApiProxy("", SertifikovanoIme, PAC, Jezik, 1)

            Dim odgovor As String = VSDCAC.StatusItakse(VPFRAdresa)
            modLANLADOR.Status = JsonConvert.DeserializeObject(Of StatusTakse)(odgovor)
            If Not IsNothing(modLANLADOR.Status.uid) Then
                If modLANLADOR.Status.uid <> "" Then
                    Return "200"
                Else
                    Return "0"
                End If
            End If
        Catch ex As Exception
            Return False
        End Try

        Return "0"
    End Function
    ''' <summary>
    ''' Checks reference numbers, chooses the VPFR or LPFR, sends the request and hands the raw
    ''' reply to PripremiTXTiStampu. ProveriSaKojimFiskalnimProcesoromRadi runs after every send
    ''' attempt, whether it succeeded or failed, but not after the early exits for missing
    ''' references.
    ''' </summary>
    Private Sub PosaljiZahtev(ByVal invReq As InvoiceRequest, ByVal NazivFajla As String, ByVal PFRADRESA As String, ByVal VPRFiliLPFR As Integer)
        ' A missing reference number writes an ERR file, shows a tooltip and drops the file; the
        ' request is not sent.
        If (invReq.InvoiceType = InvoiceType.Copy) Then
            If IsNothing(invReq.ReferentDocumentNumber) OrElse invReq.ReferentDocumentNumber = "" Then
                PokaziToolTip("LANLADOR", "Kopija računa mora imati referentni broj! Greška: 5100", ToolTipIcon.Error, 5000)
                Dim objekatFajla As New List(Of String)
                objekatFajla.Add("Kopija računa mora imati referentni broj! Greška: 5100")
                ZapisiOdgovorUFajlu(objekatFajla, Replace(NazivFajla, "txt", "ERR"))
                IzbrisiFajl(zadnjaPutanjaFajla)
                Exit Sub
            End If


        ElseIf (invReq.TransactionType = TransactionType.Refund) Then
            ' VB compares Nothing as equal to "", so a refund whose reference is Nothing is
            ' rejected here too.
            If invReq.ReferentDocumentNumber = "" Then
                PokaziToolTip("LANLADOR", "Refundacija mora imati referentni broj! Greška: 5200", ToolTipIcon.Error, 5000)
                Dim objekatFajla As New List(Of String)
                objekatFajla.Add("Refundacija mora imati referentni broj! Greška: 5200")

                ZapisiOdgovorUFajlu(objekatFajla, Replace(NazivFajla, "txt", "ERR"))
                IzbrisiFajl(zadnjaPutanjaFajla)
                Exit Sub
            End If
        End If
        ' In LPFR mode, unless chkLPFR locks the program to the LPFR, every send first probes the
        ' VPFR. A "200" switches this send and all later ones back to the VPFR.
        If rezimRadaVPFRLPFR Then
            If chkLPFR.Checked = False Then
                If ProveriDaLiJeVPFRDostupan() = "200" Then
                    PFRADRESA = VPFRAdresa
                    VPFRiliLPFR = 0
                    rezimRadaVPFRLPFR = False
                End If
            End If
        End If
        Dim odgovorVPFR As String = Nothing
        Try

            ' When rezimRadaVPFRLPFR is False, the given PFRADRESA is used; when it is True,
            ' LPFRAdresa is used whatever was passed in. Both branches pass mode 0 to
            ' PripremiTXTiStampu.
            If rezimRadaVPFRLPFR = False Then
                Dim VSDCAC As New VSDCApiProxy(PFRADRESA & "/invoices", SertifikovanoIme, PAC, Jezik, 1)
                ' odgovorVPFR is set only after the call returns, so a Nothing value in the catch
                ' means the processor was not reached, as opposed to a failure while handling its
                ' reply.
                odgovorVPFR = VSDCAC.ExecuteRequest(invReq)
                PripremiTXTiStampu(odgovorVPFR, NazivFajla, 0, invReq, PFRADRESA)
                rezimRadaVPFRLPFR = False
            Else
                PFRADRESA = LPFRAdresa
                Dim VSDCAC As New VSDCApiProxy(PFRADRESA & "/invoices", SertifikovanoIme, PAC, Jezik, 1)
                PripremiTXTiStampu(VSDCAC.ExecuteRequest(invReq), NazivFajla, 0, invReq, PFRADRESA)
                rezimRadaVPFRLPFR = True
            End If
        Catch ex As Exception
            ' If the VPFR can't be reached, the request is retried once on the LPFR, passing 1 so
            ' the result is recorded as LPFR, and LPFR mode stays on. If the LPFR fails, the VPFR
            ' fallback fails, or handling the VPFR's answer fails, only the ERR file is written.
            If VPFRiliLPFR = 0 AndAlso odgovorVPFR Is Nothing Then
                Try
                    PFRADRESA = LPFRAdresa
                    Dim VSDCAC As New VSDCApiProxy(PFRADRESA & "/invoices", SertifikovanoIme, PAC, Jezik, 1)
                    PripremiTXTiStampu(VSDCAC.ExecuteRequest(invReq), NazivFajla, 1, invReq, PFRADRESA)
                    rezimRadaVPFRLPFR = True
                Catch ex1 As Exception
                    ZapisiOdgovorPFRNEDOSTUPAN(ex1.Message, NazivFajla)
                    PokaziToolTip("LANLADOR", ex1.Message, ToolTipIcon.Error, 1000)
                End Try
            Else
                ZapisiOdgovorPFRNEDOSTUPAN(ex.Message, NazivFajla)
                PokaziToolTip("LANLADOR", "LPFR i VPFR su nedostunpni, nije moguće fiskalizovati račun. Greška: 5300", ToolTipIcon.Error, 5000)
            End If
        End Try
        ProveriSaKojimFiskalnimProcesoromRadi()
    End Sub
    ''' <summary>
    ''' Builds the receipt object from the raw reply and decides between error and success. It
    ''' writes the reply file, prints and saves the receipt on success, and finally deletes the
    ''' source file, except when a PIN retry resends the request and returns early.
    ''' </summary>
    Private Sub PripremiTXTiStampu(ByVal poruka As String, ByVal NazivFajla As String, ByVal VPFRiliLPFR As Integer, ByVal ZahtevPodaci As InvoiceRequest, ByVal PFRAdresa As String)
        Dim racun As New Root
        Dim error1 As Boolean

        Dim objekatFajla As New List(Of String)

        Dim ms As ModelState

        Try
            ' A reply of 7 characters or fewer is not parsed as JSON but wrapped as an error, with
            ' the quote-stripped text used as both property and error. For example, "\"2110\""
            ' becomes error 2110, which the code checks below then match.
            If poruka.Length > 7 Then

                racun = JsonConvert.DeserializeObject(Of Root)(poruka)

            Else
                racun.message = "Greška"
                ms = New ModelState
                ms.errors = New List(Of String)
                ms.errors.Add(poruka.Replace(Chr(34), ""))
                ms.property = poruka.Replace(Chr(34), "")
                racun.modelState = New List(Of ModelState)
                racun.modelState.Add(ms)
            End If
        Catch ex As Exception
            PokaziToolTip("LANLADOR", "Greška prilikom deserijalizacije.", ToolTipIcon.Error, 5000)
            ' A reply that isn't a receipt is answered as an error, like the processor's own.
            racun.message = "Greška prilikom deserijalizacije."
            racun.modelState = New List(Of ModelState)({New ModelState With {.[property] = "", .errors = New List(Of String)({ex.Message})}})
        End Try

        ' A non-null message marks the reply as an error; a successful receipt is expected to have
        ' message Nothing.
        If IsNothing(racun.message) = False Then
            error1 = True

            objekatFajla.Add(racun.message)
            If racun.modelState.Count > 0 Then

                ' Only the first model state is reported, and each of its errors is joined with a
                ' trailing space.
                objekatFajla.Add("Property: " & racun.modelState.Item(0).property)

                'obrada greski sa PFRa
                Dim errorMessages As String = ""
                ' Known processor codes each show a tooltip, and code 1500 starts the PIN entry
                ' loop.
                For Each itm As String In racun.modelState.Item(0).errors
                    errorMessages = errorMessages + itm + " "
                    If itm = "1300" Then
                        PokaziToolTip("LANLADOR", "Kartica nije umetnuta u LPFR. Račun neće biti fiskalizovan.", ToolTipIcon.Warning, 5000)
                    ElseIf itm = "1500" Then
                        ' The loop bound is read once at the start. Each round takes the PIN from
                        ' the stored PinKod or from frmPinKod, which fills UNOS, and an empty UNOS
                        ' means the user cancelled. A reply of "0000" or a quoted "0100" resets
                        ' the attempts to 3 and resends the whole request through PosaljiZahtev,
                        ' then returns, so this reply's file is never written. Starting at 3, two
                        ' wrong PINs bring the count to 1, the warning is shown, and the next
                        ' round exits.
                        For I = 0 To modLANLADOR.PreostaloPokusaja
                            If modLANLADOR.PreostaloPokusaja = 1 Then
                                PokaziToolTip("LANLADOR", "Pogrešan pin kod je nekoliko puta unešen. Kontaktirajte Prireza.", ToolTipIcon.Warning, 5000)
                                Exit For
                            End If

                            modLANLADOR.UNOS = ""
                            If automatskiUnesiPinKod = True Then
                                modLANLADOR.UNOS = modLANLADOR.PinKod
                            Else
                                Using frm As New frmPinKod
                                    frm.ShowDialog()
                                End Using
                            End If

                            If modLANLADOR.UNOS = "" Then
                                PokaziToolTip("LANLADOR", "Odustali ste od upisivanja pin koda, račun neće biti poslat PFR-u.", ToolTipIcon.Warning, 5000)
                                Exit For
                            Else
                                Dim Lozinka As String = posaljiPinKod(modLANLADOR.UNOS)

                                ' Ako je lozinka tačna, nastavi sa slanjem zahteva
                                If Lozinka = "0000" Or Lozinka = Chr(34) & "0100" & Chr(34) Then
                                    modLANLADOR.PreostaloPokusaja = 3 ' Resetuj broj pokušaja
                                    PosaljiZahtev(ZahtevPodaci, NazivFajla, PFRAdresa, VPFRiliLPFR)
                                    Exit Sub
                                Else
                                    modLANLADOR.PreostaloPokusaja -= 1
                                    If modLANLADOR.PreostaloPokusaja = 1 Then
                                        PokaziToolTip("LANLADOR", "Pogrešan pin kod je nekoliko puta unešen. Kontaktirajte Prireza.", ToolTipIcon.Warning, 5000)
                                    End If
                                End If
                            End If
                        Next


                    ElseIf itm = "1400" Then
                        PokaziToolTip("LANLADOR", "Neophodno je lokalno iščitavanje.", ToolTipIcon.Warning, 5000)
                    ElseIf itm = "2110" Then
                        PokaziToolTip("LANLADOR", "Kartica je zaključana. Nije moguće fiskalizovati račun putem LPFR-a. Greška: 2110", ToolTipIcon.Warning, 5000)
                    ElseIf itm = "2805" Then
                        PokaziToolTip("LANLADOR", "PFR je odbio zahtev. Greška: 2805", ToolTipIcon.Warning, 5000)
                    End If

                Next

                NazivFajla = Replace(NazivFajla, "txt", "ERR")
                objekatFajla.Add(errorMessages)

            End If
        End If

        ' Success requires messages to equal exactly "Success"; the OK file then lists the invoice
        ' number, verification URL, SDC time and counter, one per line. Printing and saving below
        ' depend only on error1, not on this check.
        If Not error1 Then
            If IsNothing(racun.messages) = False Then
                If racun.messages = "Success" Then
                    NazivFajla = Replace(NazivFajla, "txt", "OK")
                    objekatFajla.Add(racun.invoiceNumber)
                    objekatFajla.Add(racun.verificationUrl)
                    objekatFajla.Add(racun.sdcDateTime)
                    objekatFajla.Add(racun.invoiceCounter)
                End If
            End If
        End If

        If error1 = False Then
            ' The last receipt and its request are kept in the module before printing starts.
            modLANLADOR.zadnjiVraceniRacunPFR = racun
            modLANLADOR.zadnjiPoslatiRacun = ZahtevPodaci

            ' DOCUMENT mode prints through StampaDocument. Width "76" gives the 40-column text;
            ' otherwise it prints 36 columns when BrojKaraktera is 36 and the processor's journal
            ' when it isn't. All other modes go to PokreniStampu.
            If NacinStampe = "DOCUMENT" Then
                Dim doc = New StampaDocument
                If SirinaStampe = "76" Then
                    doc.pokrenistampu(VratiRacun40Karaktera(racun, ZahtevPodaci), Base64ToImage(racun.verificationQRCode), ZahtevPodaci, racun)
                Else
                    doc.pokrenistampu(If(BrojKaraktera = 36, VratiRacun36Karaktera(racun, ZahtevPodaci), racun.journal), Base64ToImage(racun.verificationQRCode), ZahtevPodaci, racun)
                End If
            Else
                If modLANLADOR.BrojKaraktera = "36" Then
                    PokreniStampu(racun, VratiRacun36Karaktera(racun, ZahtevPodaci))
                Else
                    PokreniStampu(racun, VratiRacun40Karaktera(racun, ZahtevPodaci))
                End If

            End If
            ' The advance amounts are reset after each successful receipt so they don't carry over
            ' to the next one.
            modLANLADOR.AvansUplaceno = 0
            modLANLADOR.AvansPDV = 0

            'Snimanje računa u bazu
            Try
                ' A database failure does not undo fiscalization; the user is told, and the flow
                ' goes on to write the reply file.
                SnimiRacunUBazu(racun, ZahtevPodaci)
            Catch ex As Exception
                MsgBox("Račun je uspešno fiskalizovan, ali ga nije bilo moguće snimiti u internu bazu podataka, molimo Vas obavestite Administratora u vezi nastale greške.", MsgBoxStyle.Critical)
            End Try

        End If
        Try
            ' The reply file is written for both errors and successes.
            ZapisiOdgovorUFajlu(objekatFajla, NazivFajla)
        Catch ex As Exception
            MsgBox("Račun je uspešno fiskalizovan, ali ga nije bilo moguće snimiti tekstualni odgovor u folderu Import, molimo Vas obavestite Administratora u vezi nastale greške.", MsgBoxStyle.Critical)
        End Try

        If error1 = False Then
            ' For a refund, KOPIJAREFUNDACIJA is set and the same source file is processed again
            ' before it is deleted.
            If REFUNDACIJA Then
                KOPIJAREFUNDACIJA = True
                ObradiTekstualniFajl(zadnjaPutanjaFajla)
                IzbrisiFajl(zadnjaPutanjaFajla)
            Else
                IzbrisiFajl(zadnjaPutanjaFajla)
            End If
            upisiStatus(modLANLADOR.StatusPFRa)
        Else
            IzbrisiFajl(zadnjaPutanjaFajla)
        End If
    End Sub
    ''' <summary>
    ''' File.Delete does not throw when the file doesn't exist, but it does throw for an empty or
    ''' invalid path.
    ''' </summary>
    Private Sub IzbrisiFajl(ByVal putanja As String)
        File.Delete(putanja)
    End Sub
    Private Sub ZapisiOdgovorPFRNEDOSTUPAN(ByVal odgovor As String, ByVal NazivFajla As String)
        ' Replace changes every "txt" in the name, not only the extension, so "txtA.txt" becomes
        ' "ERRA.ERR".
        NazivFajla = Replace(NazivFajla, "txt", "ERR")
        ' The ERR file is written directly into importFolder, with "0 " in front of the message.
        File.WriteAllText(importFolder & "\\" & NazivFajla, 0 & " " & odgovor)

        PokaziToolTip("LANLADOR", odgovor, ToolTipIcon.Error, 1000)
    End Sub
    ''' <summary>
    ''' Works like the method above but without the "0 " prefix; it is used when the printer is
    ''' unavailable.
    ''' </summary>
    Private Sub ZapisiOdgovorSTAMPACNEDOSTUPAN(ByVal odgovor As String, ByVal NazivFajla As String)
        NazivFajla = Replace(NazivFajla, "txt", "ERR")
        File.WriteAllText(importFolder & "\\" & NazivFajla, odgovor)

        PokaziToolTip("LANLADOR", odgovor, ToolTipIcon.Error, 1000)
    End Sub
    ''' <summary>
    ''' The reply is written in full under priprema next to the executable before it is moved into
    ''' importFolder.
    ''' </summary>
    Private Sub ZapisiOdgovorUFajlu(ByVal odgovor As List(Of String), ByVal nazivFajla As String)
        Dim path As String = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath) & "\priprema\"
        If My.Computer.FileSystem.FileExists(path & nazivFajla) Then
            System.IO.File.Delete(path & nazivFajla)
        End If
        System.IO.File.WriteAllLines(path & nazivFajla, odgovor)

        Try
            ' An earlier reply of the same name is replaced. If the move fails, the error is
            ' ignored and the priprema copy is deleted below either way.
            My.Computer.FileSystem.MoveFile(path & nazivFajla, importFolder + "/" + nazivFajla, True)
        Catch ex As Exception

        End Try
        If My.Computer.FileSystem.FileExists(path & nazivFajla) Then
            System.IO.File.Delete(path & nazivFajla)
        End If

    End Sub
    ''' <summary>
    ''' In ESC mode it prints the formatted text when that text is non-empty and the journal
    ''' otherwise; in any other mode it prints nothing.
    ''' </summary>
    Private Sub PokreniStampu(ByVal racun As Root, ByVal Stampa36kolumni As String)
        If NacinStampe = "ESC" Then
            If Stampa36kolumni.Length > 0 Then
                esc.stampa(Stampa36kolumni, racun.verificationUrl, racun.verificationQRCode)
            Else
                esc.stampa(racun.journal, racun.verificationUrl, racun.verificationQRCode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks, in this order, whether the printer is online, whether the cover is open and whether
    ''' paper is out, and asks the user about the first problem found. Answering Yes sets
    ''' PonoviStampu; any problem returns False either way. It returns True only when all three
    ''' checks pass, and then clears PonoviStampu.
    ''' </summary>
    Private Function ProveriStampac() As Boolean
        If modLANLADOR.isPrinterOnline = False Then
            If MsgBox("Štampač je nedostupan, nije moguće odštampati račun. Proverite da li je štampač uključen i povezan sa računarom. Da li želite da pokušate ponovno štampanje računa ?", vbYesNo) = vbYes Then
                modLANLADOR.PonoviStampu = True
                Return False
            Else
                modLANLADOR.PonoviStampu = False
                Return False
            End If
        End If

        If isCoverOpen = True Then
            If MsgBox("Poklopac štampača je otvoren. Molimo Vas zatvorite poklopac štampača i pokušajte ponovo sa štampom. Da li želite da pokušate ponovno štampanje računa ?", vbYesNo) = vbYes Then
                modLANLADOR.PonoviStampu = True
                Return False
            Else
                modLANLADOR.PonoviStampu = False
                Return False
            End If
        End If
        If isPaperOut = True Then
            If MsgBox("Nedostaje papira u štampaču. Molimo Vas ubacite papir. Da li želite da pokušate ponovno štampanje računa ?", vbYesNo) = vbYes Then
                modLANLADOR.PonoviStampu = True
                Return False
            Else
                modLANLADOR.PonoviStampu = False
                Return False
            End If
        End If
        modLANLADOR.PonoviStampu = False
        Return True
    End Function

    ''' <summary>
    ''' Saves the seller settings to row ID 0 through parameters and reloads them. The reconnect to
    ''' the PFR runs after the Try, so it also runs when the save failed.
    ''' </summary>
    Private Sub btnProdavacPodesavanjaSnimi_Click(sender As Object, e As EventArgs) Handles btnProdavacPodesavanjaSnimi.Click

        Dim SQLConn As New SQLiteConnection
        SQLConn.ConnectionString = "Data Source=" & sqlLiteFajl & "; Integrated Security=true"
        Dim sqlComm As New SQLiteCommand("UPDATE PodesavanjaProdavca
   SET CertificateNameCN = @CertificateNameCN,
       PAC = @PAC,
       JEZIK = @JEZIK,
       VPFR = @VPFR,
       LPFR = @LPFR
 WHERE ID = 0
", SQLConn)
        sqlComm.Parameters.AddWithValue("@CertificateNameCN", txtCertificateName.Text)
        sqlComm.Parameters.AddWithValue("@PAC", txtPAC.Text)
        sqlComm.Parameters.AddWithValue("@JEZIK", comboBoxAcceptLanguage.Text)
        sqlComm.Parameters.AddWithValue("@VPFR", txtVSDCAddress.Text)
        sqlComm.Parameters.AddWithValue("@LPFR", txtLPFRAdresa.Text)

        Try

            SQLConn.Open()
            sqlComm.ExecuteNonQuery()

            UcitavanjePodesavanja()

            MsgBox("Podešavanja su uspešno snimljena.", vbOKOnly)

        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom snimanja podešavanja prodavca: " & ex.Message, MsgBoxStyle.Critical)
        Finally
            SQLConn.Close()
        End Try
        ProveriPFRPriPokretanjuIPoveziSe()

    End Sub

    ''' <summary>
    ''' Saves the input and output paths and the LPFR-only flag to row ID 0. Unlike the seller
    ''' handler, it shows the success message before reloading the settings.
    ''' </summary>
    Private Sub btnSnimiPodesavanjaAplikacije_Click(sender As Object, e As EventArgs) Handles btnSnimiPodesavanjaAplikacije.Click
        Dim SQLConn As New SQLiteConnection
        SQLConn.ConnectionString = "Data Source=" & sqlLiteFajl & "; Integrated Security=true"
        Dim sqlComm As New SQLiteCommand("UPDATE PodesavanjeAplikacije
   SET UlaznaPutanja = @UlaznaPutanja,
       IzlaznaPutanja = @IzlaznaPutanja,
       SamoLPFR = " & chkLPFR.Checked & "
 WHERE ID = 0", SQLConn)
        sqlComm.Parameters.AddWithValue("@UlaznaPutanja", txtUlaznaPutanja.Text)
        sqlComm.Parameters.AddWithValue("@IzlaznaPutanja", txtIzlaznaPutanja.Text)

        Try

            SQLConn.Open()
            sqlComm.ExecuteNonQuery()

            MsgBox("Podešavanja su uspešno snimljena.", vbOKOnly)

            UcitavanjePodesavanja()
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom snimanja podešavanja aplikacije: " & ex.Message, MsgBoxStyle.Critical)
        Finally
            SQLConn.Close()
        End Try

    End Sub

End Class
End Namespace
