Imports System.Data.SQLite
Imports PrinterUtility
Imports LANLADOR.VSDCRequestSubmitter
Imports LANLADOR.VSDCRequestSubmitter.Proxies
Imports LANLADOR.VSDCRequestSubmitter.Models
Imports System.IO
Imports System.IO.Ports
Imports ESCPOS_NET
Imports ESCPOS_NET.Utilities
Imports QRCoder
Imports System.Drawing.Imaging
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.NetworkInformation
Imports System.Threading

Namespace LANLADOR
Partial Public Class frmMain

    Inherits System.Windows.Forms.Form


    Private Sub SnimiRacunUBazu(invoice As Root, ZahtevPodaci As InvoiceRequest)
        Dim conn As New SQLiteConnection("Data Source=" & sqlLiteFajlRacuni & "; Integrated Security=true")
        Dim PorezUkupno As Decimal = 0
        For Each stavka In invoice.taxItems
            PorezUkupno = PorezUkupno + stavka.amount
        Next
        Dim IznosUplaceno As Decimal = 0
        For Each uplata In ZahtevPodaci.Payment
            IznosUplaceno = IznosUplaceno + uplata.Amount
        Next
        Dim cmd As New SQLiteCommand("INSERT INTO Racun (
                      ID_Racuna,
                      Datum,
                      Porez,
                      Iznos,
                      Uplaceno,
                      qr,
                      VrstaRacuna,
                      PFR,
                      QRURL,
                      DatumF
                  )
                  VALUES (
                      @ID_Racuna,
                      @Datum,
                      @Porez,
                      @Iznos,
                      @Uplaceno,
                      @qr,
                      @VrstaRacuna,
                      @PFR,
                      @QRURL,
                      @DatumF
                  );", conn)
        cmd.Parameters.AddWithValue("@ID_Racuna", invoice.invoiceNumber)
        cmd.Parameters.AddWithValue("@Datum", invoice.sdcDateTime.ToString("yyyy/MM/dd HH:mm:ss"))
        cmd.Parameters.AddWithValue("@Porez", CStr(Math.Round(PorezUkupno, 2)))
        cmd.Parameters.AddWithValue("@Iznos", CStr(invoice.totalAmount))
        cmd.Parameters.AddWithValue("@Uplaceno", IznosUplaceno.ToString("n2"))
        cmd.Parameters.AddWithValue("@qr", invoice.verificationQRCode)
        cmd.Parameters.AddWithValue("@VrstaRacuna", invoice.invoiceCounter)
        cmd.Parameters.AddWithValue("@PFR", rezimRadaVPFRLPFR.ToString)
        cmd.Parameters.AddWithValue("@QRURL", invoice.verificationUrl)
        cmd.Parameters.AddWithValue("@DatumF", invoice.sdcDateTime.ToString("yyyyMMdd"))
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            UpisiLog("ERR", "Neuspešno upisivanje podataka u tabelu Racun. Greška: " & ex.Message, invoice.invoiceNumber)
        Finally
            conn.Close()
        End Try

        For Each item In ZahtevPodaci.Items
            cmd = New SQLiteCommand("INSERT INTO Racun_detalji (
                              ID_Racuna,
                              NazivArtikla,
                              PoreskaGrupa,
                              Kolicina,
                              Cena,
                              UkupnaCena
                          )
                          VALUES (
                              @ID_Racuna,
                              @NazivArtikla,
                              @PoreskaGrupa,
                              @Kolicina,
                              @Cena,
                              @UkupnaCena
                          );", conn)
            cmd.Parameters.AddWithValue("@ID_Racuna", invoice.invoiceNumber)
            cmd.Parameters.AddWithValue("@NazivArtikla", item.Name)
            cmd.Parameters.AddWithValue("@PoreskaGrupa", CStr(item.Labels(0)))
            cmd.Parameters.AddWithValue("@Kolicina", item.Quantity.ToString())
            cmd.Parameters.AddWithValue("@Cena", item.UnitPrice.ToString())
            cmd.Parameters.AddWithValue("@UkupnaCena", item.TotalAmount.ToString())
            Try
                conn.Open()
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                UpisiLog("ERR", "Neuspešno upisivanje podataka u tabelu Racun_detalj. Greška: " & ex.Message, invoice.invoiceNumber)
            Finally
                conn.Close()
            End Try
        Next

    End Sub

    Private Sub btnSnimiPodesavanjaStampe_Click(sender As Object, e As EventArgs) Handles btnSnimiPodesavanjaStampe.Click
        Dim logobase64 As String = ""
        Dim logoA4base64 As String = ""
        Try
            logobase64 = ImageToBase64(picBoxLogo.BackgroundImage, ImageFormat.Png)
            logoA4base64 = ImageToBase64(picBoxLogoA4.BackgroundImage, ImageFormat.Png)



        Catch ex As Exception

        End Try

        Dim conn As New SQLiteConnection("Data Source=" & sqlLiteFajl & "; Integrated Security=true")
        Dim cmd As New SQLiteCommand("UPDATE Stampa
   SET PosStampac = @PosStampac,
   A4Stampac = @A4Stampac,
       VelicinaStampe = @VelicinaStampe,
       NacinPovezivanja = @NacinPovezivanja,
       COM = @COM,
       baudrate = @baudrate,
       brojkaraktera = @brojkaraktera,
       NacinStampe = @NacinStampe,
       A4 = @A4,
       PosaljiSlikuUmestoQR = @PosaljiSlikuUmestoQR,
       LogoSlika = @LogoSlika,
       LogoA4 = @LogoA4,
       stampajlogo = @stampajlogo,
       CentrirajStampu = @CentrirajStampu 
 WHERE ID = 0;
", conn)
        cmd.Parameters.AddWithValue("@PosStampac", cmbPos.Text)
        cmd.Parameters.AddWithValue("@A4Stampac", cmbA4Stampac.Text)
        cmd.Parameters.AddWithValue("@VelicinaStampe", cmbVelicinaStampe.Text)
        cmd.Parameters.AddWithValue("@NacinPovezivanja", cmbUSBCOM.Text)
        cmd.Parameters.AddWithValue("@COM", cmbComNaziv.Text)
        cmd.Parameters.AddWithValue("@baudrate", cmbBaudRate.Text)
        cmd.Parameters.AddWithValue("@brojkaraktera", cmbBrojKaraktera.Text)
        cmd.Parameters.AddWithValue("@NacinStampe", cmbNacinStampe.Text)
        cmd.Parameters.AddWithValue("@A4", chkA4.Checked)
        cmd.Parameters.AddWithValue("@PosaljiSlikuUmestoQR", chkBoxQR.Checked)
        cmd.Parameters.AddWithValue("@LogoSlika", logobase64)
        cmd.Parameters.AddWithValue("@LogoA4", logoA4base64)
        cmd.Parameters.AddWithValue("@stampajlogo", CStr(chkStampajLogo.Checked))
        cmd.Parameters.AddWithValue("@CentrirajStampu", chkCentriraj.Checked)
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
            MsgBox("Podešavanja su uspešno snimljena.")
            UcitavanjePodesavanja()
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom snimanja podešavanja štampe: " & ex.Message, MsgBoxStyle.Critical)
        Finally
            conn.Close()
        End Try

    End Sub
    Public Shared Function Decryptt(cipherText As String) As String

        Dim EncryptionKey As String = "ENCRYPTION_KEY_PLACEHOLDER"
        cipherText = cipherText.Replace(" ", "+")
        Dim cipherBytes As Byte() = Convert.FromBase64String(cipherText)
        Using encryptor As Aes = Aes.Create()
            Dim pdb = New Rfc2898DeriveBytes(EncryptionKey, New Byte() {&H0, &H0, &H0, &H0, &H0, &H0,
                &H0, &H0, &H0, &H0, &H0, &H0,
                &H0})
            encryptor.Key = pdb.GetBytes(32)
            encryptor.IV = pdb.GetBytes(16)

            Using ms As IO.MemoryStream = New IO.MemoryStream()

                Using cs As CryptoStream = New CryptoStream(ms, encryptor.CreateDecryptor(), CryptoStreamMode.Write)

                    cs.Write(cipherBytes, 0, cipherBytes.Length)
                    cs.Close()

                End Using
                cipherText = Encoding.Unicode.GetString(ms.ToArray())

            End Using

        End Using

        Return cipherText

    End Function
    Private Sub PribaviLicencuOnline()
        Try
            Dim dt As New DataTable
            Dim adapt As New MySqlDataAdapter("SELECT ENKRIPTOVANISTRING FROM LICENCE WHERE " & MacAdrese(True), mysqlconn)
            adapt.Fill(dt)
            If dt.Rows.Count > 0 Then
                txtLicenca.Text = dt.Rows(0)(0)
                azurirajLicencniFajl(True)
                InicijalizujLicencu()
            Else
                azurirajLicencniFajl(False)

                If Not txtCertificateName.Text = "" Then
                    PosaljiZahtevZaRegistraciju()
                Else
                    MsgBox("Da bi poslali zahtev za registraciju programa, molimo Vas da u sekciji Prodavac podešavanja popunite sva polja.")
                End If

            End If
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom preuzimanja licence: " & ex.Message)
            Me.ShowInTaskbar = True

        End Try

    End Sub
    Private Sub azurirajLicencniFajl(LicencaNadjena As Boolean)
        If LicencaNadjena Then
            IO.File.WriteAllText(System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\" & "licenca.txt", txtLicenca.Text)

        Else
            IO.File.WriteAllText(System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\" & "licenca.txt", "Ne postoji licenca na serveru.")
        End If

    End Sub
    Private Sub btnProveriLicencu_Click(sender As Object, e As EventArgs) Handles btnProveriLicencu.Click
        PribaviLicencuOnline()
    End Sub
    Private Sub btnSnimiciLicencu_Click(sender As Object, e As EventArgs) Handles btnSnimiciLicencu.Click
        azurirajLicencniFajl(True)

    End Sub
    Private Sub PosaljiZahtevZaRegistraciju()
        Dim adapt As New MySqlDataAdapter("SELECT * FROM ZAHTEVI WHERE MAC = @MAC", mysqlconn)
        adapt.SelectCommand.Parameters.AddWithValue("@MAC", MacAdrese(False))
        Dim dt As New DataTable
        adapt.Fill(dt)
        If dt.Rows.Count > 0 Then
            Exit Sub
        End If
        Dim cmd As New MySqlCommand("INSERT INTO ZAHTEVI (Naziv, Mac, DatumZahteva, PIB, SN) VALUES (@Naziv, @Mac, @DatumZahteva, '', '')", mysqlconn)
        cmd.Parameters.AddWithValue("@Naziv", txtCertificateName.Text)
        cmd.Parameters.AddWithValue("@Mac", MacAdrese(False))
        cmd.Parameters.AddWithValue("@DatumZahteva", Date.Now.ToString("yyyyMMddHHmmss"))
        Try
            mysqlconn.Open()
            cmd.ExecuteNonQuery()

            MsgBox("Licenca za ovaj racunar ne postoji na serveru. Poslat je zahtev za novu licencu.")
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom slanja zahteva za novu licencu: " & ex.Message)

        Finally
            mysqlconn.Close()
        End Try
    End Sub
    Private Sub InicijalizujLicencu()
        If System.IO.File.Exists(System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\" & "licenca.txt") Then
            Dim licencafajl As New StreamReader(System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\" & "licenca.txt")

            Dim textcrypted As String = licencafajl.ReadToEnd
            licencafajl.Close()
            LicencaPodaci = New modelLicenca
            If textcrypted.Length > 0 Then
                If textcrypted.Length < 40 Then 'Ukoliko trenutno ne postoji licenca
                    dtIstekLicence.Value = Date.Now.AddDays(-2000) ' Postavljamo istek licence na 2000 dana u prošlosti.
                    txtLicencirano.Text = ""
                    txtLicenca.Text = textcrypted
                Else
                    Try

                        LicencaPodaci = JsonConvert.DeserializeObject(Of modelLicenca)(Decryptt(textcrypted))
                        dtIstekLicence.Value = LicencaPodaci.istekLicence.Value
                        txtLicencirano.Text = LicencaPodaci.NazivProdavnice
                        txtLicenca.Text = textcrypted
                    Catch ex As Exception
                        ' Ukoliko je format zapisa promenjen u odnosu na poslednju definiciju modela licence.
                        dtIstekLicence.Value = Date.Now.AddDays(-2000)
                        txtLicencirano.Text = ""
                        txtLicenca.Text = textcrypted
                    End Try

                End If
            Else
                dtIstekLicence.Value = Date.Now.AddDays(-2000)
                txtLicencirano.Text = ""
                txtLicenca.Text = "Licenca nije valjana."
            End If
            LicencaPodaci.istekLicence = dtIstekLicence.Value
        Else
            PribaviLicencuOnline()
            InicijalizujLicencu()
        End If
    End Sub
    Private Function proveriDaLiJeLicencaValidna() As Boolean
        Dim IstekLicenceOffline As Date = LicencaPodaci.istekLicence.Value.AddDays(dozvoljenoPrekoracenjeLicence)
        If Date.Now > IstekLicenceOffline Then
            PribaviLicencuOnline()
            InicijalizujLicencu()
            If Date.Now > LicencaPodaci.istekLicence.Value Then
                lblLicencaStatus.Invoke(Sub() lblLicencaStatus.Visible = True)
                lblLicencaStatus.Invoke(Sub() lblLicencaStatus.Text = "Licenca je istekla.")
                PokaziToolTip("LANLADOR", "Licenca je istekla", ToolTipIcon.Error, 5000)
                Return False
            Else
                lblLicencaStatus.Invoke(Sub() lblLicencaStatus.Visible = False)

                Return True
            End If

        Else
            If Date.Now > LicencaPodaci.istekLicence.Value Then

                lblLicencaStatus.Invoke(Sub() lblLicencaStatus.Visible = True)
                lblLicencaStatus.Invoke(Sub() lblLicencaStatus.Text = "Licenca je istekla. Imate na raspolaganju još " & IstekLicenceOffline.Subtract(Date.Now).Days.ToString & " dana da produžite licencu.")
                PokaziToolTip("LANLADOR", "Licenca je istekla. Imate na raspolaganju još " & IstekLicenceOffline.Subtract(Date.Now).Days.ToString & " dana da produžite licencu.", ToolTipIcon.Error, 5000)
            Else
                lblLicencaStatus.Invoke(Sub() lblLicencaStatus.Visible = False)
            End If
            Return True
        End If

    End Function

    Private Function ZadnjiDatumRacuna() As Date
        Dim cnc As New SQLiteConnection()
        cnc.ConnectionString = "Data Source=" & sqlLiteFajlRacuni & "; New=False;Compress=True; datetimeformat=CurrentCulture"

        Try
            cnc.Open()
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom povezivanja na bazu. Greška: " & ex.Message, MsgBoxStyle.Critical)

        End Try
        Dim dt As New DataTable
        Dim adapter As New SQLiteDataAdapter("SELECT Datum FROM Racun ORDER BY Datum desc LIMIT 1", cnc)

        Try
            adapter.Fill(dt)


            If dt.Rows.Count > 0 Then

                Dim Datum As Date = Convert.ToDateTime(dt.Rows(0).Item(0))
                Return Datum
            Else

                Return Date.Now.AddHours(-1)
            End If
        Catch ex As Exception
            Dim Datum As Date = Date.Now.AddHours(-1)
            MsgBox("Došlo je do greške prilikom čitanja tabele Racun. Greška: " & ex.Message, MsgBoxStyle.Critical)
            Return Datum
        Finally

            cnc.Close()

        End Try
    End Function

    Private Function DatumNijeMenjan() As Boolean
        If ZadnjiDatumRacuna() > Date.Now Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Shared Function MacAdrese(zaSql As Boolean) As String
        Dim WherePart As String = ""
        Dim macAdresa As String = ""
        Dim nics() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces()
        For Each nic As NetworkInterface In nics
            Dim FilterCounter As Integer = 0
            If nic.OperationalStatus = OperationalStatus.Up Then
                If nic.NetworkInterfaceType = NetworkInterfaceType.Ethernet Or
                   nic.NetworkInterfaceType = NetworkInterfaceType.Wireless80211 Then
                    If FilterCounter > 0 Then
                        WherePart = WherePart & " or MAC = '" & nic.GetPhysicalAddress.ToString & "'"
                    Else
                        macAdresa = nic.GetPhysicalAddress.ToString
                        WherePart = "MAC = '" & nic.GetPhysicalAddress.ToString & "'"
                    End If
                End If
            End If
        Next
        If zaSql Then
            If WherePart = "" Then
                WherePart = "MAC = ''"
            End If
            Return WherePart
        Else
            Return macAdresa
        End If

    End Function
    Private Sub btnStampa_Click(sender As Object, e As EventArgs)


    End Sub
    Private Sub cmbUSBCOM_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUSBCOM.SelectedIndexChanged
        If cmbUSBCOM.SelectedItem = "USB" Then
            USBStampac()
        Else
            COMStampac()
        End If
    End Sub
    Private Sub COMStampac()
        cmbComNaziv.Visible = True
        cmbBaudRate.Visible = True
        cmbUSBCOM.Text = "COM"
        cmbUSBCOM.Width = 52
        cmbPos.Enabled = False
        chkA4.Enabled = False
        cmbNacinStampe.Enabled = False
        cmbNacinStampe.Text = "ESC"
    End Sub
    Private Sub USBStampac()
        cmbUSBCOM.Text = "USB"
        cmbComNaziv.Visible = False
        cmbBaudRate.Visible = False
        cmbUSBCOM.Width = 228
        cmbPos.Enabled = True
        chkA4.Enabled = True
        cmbNacinStampe.Enabled = True
    End Sub
    Private Sub chkLPFR_CheckedChanged(sender As Object, e As EventArgs) Handles chkLPFR.CheckedChanged
        ProveriPFRPriPokretanjuIPoveziSe()
    End Sub
    Private Function ProveriSaKojimFiskalnimProcesoromRadi() As String
        If lblRadSa.InvokeRequired Then
            If rezimRadaVPFRLPFR = 0 Then '0 Vpfr, a 1 lpfr
                lblRadSa.Invoke(New Action(Of String)(AddressOf ProveriSaKojimFiskalnimProcesoromRadi), "Status: VPFR")
                StatusPFRa = "VPFR"
            Else
                lblRadSa.Invoke(New Action(Of String)(AddressOf ProveriSaKojimFiskalnimProcesoromRadi), "Status: LPFR")
                StatusPFRa = "LPFR"
            End If

        Else
            If rezimRadaVPFRLPFR = 0 Then '0 Vpfr, a 1 lpfr
                lblRadSa.Text = "Status: VPFR"
                StatusPFRa = "VPFR"
            Else
                lblRadSa.Text = "Status: LPFR"
                StatusPFRa = "LPFR"
            End If

        End If
        Return StatusPFRa

    End Function
    Private Function posaljiPinKod(pinkod As String) As String
        Dim rez As String = ""

        If ProveriStatusLPFR(LPFRAdresa) Then
            If Status.isPinRequired Then

                Try

                    Dim proxy As VSDCApiProxy = New VSDCApiProxy("", SertifikovanoIme, PAC, Jezik, 1)
                    rez = proxy.ExecutePIN(pinkod)
                    Thread.Sleep(1000)
                    Return rez
                Catch ex As Exception
                    Return "2900" 'GRESKA
                End Try
            Else
                Return "0000"
            End If
        Else
            Try
                Dim proxy As VSDCApiProxy = New VSDCApiProxy("", SertifikovanoIme, PAC, Jezik, 1)
                rez = proxy.ExecutePIN(pinkod)
                Return rez
            Catch ex As Exception
                Return "2900" 'GRESKA
            End Try
        End If

    End Function
    Private Function ProveriStatusLPFR(adresaPFR As String) As Boolean
        Status = New StatusTakse
        Try

            Dim proxy As VSDCApiProxy = New VSDCApiProxy("", SertifikovanoIme, PAC, Jezik, 1)
            Dim cert = proxy.LoadMyCertificate(SertifikovanoIme)
            If IsNothing(cert) Then
                PokaziToolTip("LANLADOR", "Nije instaliran sertifikat pod nazivom: " & SertifikovanoIme & " . Greška: 5400", ToolTipIcon.Error, 5000)
                Return False
            End If
            Dim rezultat As String = proxy.StatusItakse(adresaPFR)
            Status = JsonConvert.DeserializeObject(Of StatusTakse)(rezultat)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        If Me.WindowState = FormWindowState.Minimized Then
            NotifyIcon1.Visible = True
            NotifyIcon1.Icon = Me.Icon
            Me.ShowInTaskbar = False

        End If

    End Sub

    Public Sub PokaziToolTip(naslov As String, poruka As String, toolicon As ToolTipIcon, Optional DuzinaTrajanjaBaloncica As Integer = 1000)
        If Me.WindowState = FormWindowState.Normal Then
            MsgBox(poruka, vbOKOnly, naslov)
        Else

            NotifyIcon1.BalloonTipIcon = toolicon
            NotifyIcon1.BalloonTipTitle = naslov
            NotifyIcon1.BalloonTipText = poruka
            NotifyIcon1.ShowBalloonTip(DuzinaTrajanjaBaloncica)
        End If
        UpisiLog("ERR", poruka, "")
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        NotifyIcon1.Visible = False
        Me.ShowInTaskbar = True
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        IskljuciLANLADOR = True
        Application.Exit()
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If IskljuciLANLADOR = False Then
            e.Cancel = True
            Me.WindowState = FormWindowState.Minimized
            Me.Visible = False
        End If
    End Sub

    Private Sub btnPokazi_Click(sender As Object, e As EventArgs) Handles btnPokazi.Click
        Dim cnc As New SQLiteConnection()
        cnc.ConnectionString = "Data Source=" & sqlLiteFajlRacuni & "; New=False;Compress=True; datetimeformat=CurrentCulture"

        Dim dt As New DataTable

        Dim adapter As New SQLiteDataAdapter("SELECT id_racuna, Datum, Porez,Iznos, QR, QRURL, VrstaRacuna from Racun where DatumF between '" & dateOD.Value.ToString("yyyyMMdd") & "' and '" & DateDo.Value.ToString("yyyyMMdd") & "'", cnc)
        adapter.Fill(dt)

        gridRacuni.DataSource = dt
        Dim iznosUkupno As Decimal = 0
        For Each red As DataGridViewRow In gridRacuni.Rows
            iznosUkupno += red.Cells("Iznos").Value

        Next
        txtUkupno.Text = iznosUkupno
    End Sub

    Private Sub gridRacuni_MouseClick(sender As Object, e As MouseEventArgs) Handles gridRacuni.MouseClick


        If gridRacuni.SelectedRows.Count > 0 Then
            picQR.Image = Base64ToImage(gridRacuni.SelectedRows(0).Cells("QR").Value)
            lblURL.Text = gridRacuni.SelectedRows(0).Cells("QRUrl").Value
            lblIzabraniRacun.Text = gridRacuni.SelectedRows(0).Cells("ID").Value
        End If


    End Sub

    Private Sub picQR_Click(sender As Object, e As EventArgs) Handles picQR.Click
        If lblURL.Text.Length > 0 Then
            System.Diagnostics.Process.Start(lblURL.Text)
        End If
    End Sub

    Private Sub VratiStatus()
        IO.File.WriteAllText(System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\" & "status.txt", "")


    End Sub
End Class

End Namespace
