' Startup for the main form. The load handler fixes the number and date formats, then reads
' settings from the local SQLite file into shared fields and form controls. It then prepares the
' printer and folders, lists the user's certificates, and connects to either the virtual or the
' local fiscal processor. UcitavanjePodesavanja must run before the folder, watcher, MySQL and
' processor steps, because it sets the paths, addresses and connection string they read. After
' that, each file created in the export folder is handed to SerijalizujTekstualniFajl by the
' folder watcher.
Imports System.Data.SqlClient
Imports ESCPOS_NET.Emitters
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.IO.Ports
Imports System.Globalization
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.SQLite
Imports System.Data.SqlTypes
Imports System.Net
Imports System.ComponentModel
Imports System.Reflection

Namespace LANLADOR
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One printer helper shared by the form, set up whenever COM printing is chosen.
    ''' </summary>
    Dim esc As New escnet
    ''' <summary>
    ''' Set by ProveriPFRPriPokretanjuIPoveziSe to 0 or 1 for the processor in use.
    ''' </summary>
    Dim VPFRiliLPFR As Integer = 0
    ''' <summary>
    ''' Kept as a field so the handler added in NadgledanjeFoldera keeps firing after that method
    ''' returns.
    ''' </summary>
    Dim FolderWatcher As System.IO.FileSystemWatcher

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Lets the form see key presses before the focused control does.
        Me.KeyPreview = True
        ' Outgoing HTTPS calls, including the virtual processor check, are limited to TLS 1.2.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        ' The application culture is switched to en-US and adjusted so that parsing and formatting
        ' use "." for decimals, "," for thousands, "/" in dates and a 24-hour time.
        My.Application.ChangeCulture("en-US")
        My.Application.Culture.NumberFormat.NumberDecimalSeparator = "."
        My.Application.Culture.NumberFormat.NumberGroupSeparator = ","

        My.Application.Culture.DateTimeFormat.DateSeparator = "/"
        My.Application.Culture.DateTimeFormat.LongTimePattern = "HH:mm:ss"

        ' A separate format for amounts: the en-US number format with its currency separators
        ' swapped, so 1234.5 shows as 1.234,50 with the currency pattern.
        SrbijaStandardFormatBrojeva = New CultureInfo("en-US", False).NumberFormat
        SrbijaStandardFormatBrojeva.CurrencyGroupSeparator = "."
        SrbijaStandardFormatBrojeva.CurrencyDecimalSeparator = ","
        PreostaloPokusaja = 3

        ' Both database files sit next to the executable.
        sqlLiteFajl = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\LANLADOR.db"
        sqlLiteFajlRacuni = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\AFLR.db"

        ' The printer and COM lists are filled first, so the stored names set by
        ' UcitavanjePodesavanja can match entries already in the combo boxes.
        PopuniCMBoxeveStampacima()
        'postavi dodatne osobine cmbboxova
        For Each s As String In My.Computer.Ports.SerialPortNames
            cmbComNaziv.Items.Add(s)
        Next

        UcitavanjePodesavanja()
        ' Val reads the leading number of each string, so a label of "2.1" against a stored "2.0"
        ' gives 2.1 > 2.0 and opens the update form.
        If Val(lblVerzija.Text) > Val(Verzija) Then
            ' A new form each time, as its update starts when it is first shown.
            Using azuriranje As New frmAzurirajBazu
                azuriranje.ShowDialog()
            End Using
        End If

        If COMSTAMPA = True Then
            esc.InicijalizujStampac(ComPort, BaudRate)
        End If

        ' CreateDirectory does nothing when the folder already exists.
        IO.Directory.CreateDirectory($"{IO.Path.GetDirectoryName(Application.ExecutablePath)}\\priprema")
        ' An empty path from settings is skipped rather than created.
        If Not exportFolder = "" Then IO.Directory.CreateDirectory(exportFolder)
        If Not importFolder = "" Then IO.Directory.CreateDirectory(importFolder)
        ' Files left in the export folder from an earlier run are removed at each start.
        If Not exportFolder = "" Then izbrisiFajlovePriPokretanju()
        ' The watcher's Path assignment throws on an empty or missing folder, so this step expects
        ' exportFolder to name an existing directory.
        NadgledanjeFoldera()
        ' The connection is only built here; nothing opens it at startup.
        mysqlconn = New MySqlConnection(mysqlKonekcioniString)
        izlistajSveSertifikate()

        ' Must come after UcitavanjePodesavanja, which sets chkLPFR and LPFRAdresa.
        ProveriPFRPriPokretanjuIPoveziSe()
        InicijalizujLicencu()
        izlistajStope()
        upisiStatus(StatusPFRa)
    End Sub
    Private Sub izlistajSveSertifikate()
        Try
            Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)
            ' Each certificate's subject is cut at "=" and the text of part 1, without ",
            ' SERIALNUMBER", is listed. For example, "CN=Shop, SERIALNUMBER=1" gives "Shop".
            For Each certificate As X509Certificate2 In store.Certificates
                Dim CertificateMain As String() = certificate.Subject.Split(New Char() {"="c})
                ' A subject with no "=" makes index 1 throw, which ends the loop and falls to the
                ' message below.
                txtCertificateName.Items.Add(CertificateMain(1).Replace(", SERIALNUMBER", ""))
            Next
            store.Close()
            ' The stored certificate name is applied after the list is filled, even if no listed
            ' entry matches it.
            txtCertificateName.Text = SertifikovanoIme
        Catch ex As Exception
            MsgBox("Nije uspelo izlistavanje sertifikata. " & ex.Message)
        End Try
    End Sub

    Private Sub izbrisiFajlovePriPokretanju()
        Dim filePaths = Directory.GetFiles(exportFolder)
        For Each filePath In filePaths
            Try
                ' Each delete is tried on its own, so one locked file shows a message and the loop
                ' goes on to the next.
                File.Delete(filePath)
            Catch ex As Exception
                MsgBox("Nije bilo moguće izbrisati fajlove pri prvom pokretanju.")
            End Try
        Next
    End Sub


    ''' <summary>
    ''' A checked chkLPFR means the local processor only. Otherwise the virtual one is used when it
    ''' answers "200", falling back to the local one. VPFRiliLPFR is 0 for virtual and 1 for local,
    ''' and rezimRadaVPFRLPFR is True for local.
    ''' </summary>
    Private Function ProveriPFRPriPokretanjuIPoveziSe() As String
        'provera da li VPFR ili LPFR
        If chkLPFR.Checked = True Then
            If ProveriStatusLPFR(LPFRAdresa) Then
                VPFRiliLPFR = 1
                rezimRadaVPFRLPFR = True
                StatusPFRa = ProveriSaKojimFiskalnimProcesoromRadi()
            Else
                Me.lblRadSa.Invoke(New MethodInvoker(Sub() lblRadSa.Text = "Status: Nije povezan sa PFR"))

                StatusPFRa = "Nije povezan"
            End If
        Else
            ' Only an exact "200" counts as reachable; any other answer tries the local processor
            ' next.
            If ProveriDaLiJeVPFRDostupan() = "200" Then
                rezimRadaVPFRLPFR = False
                VPFRiliLPFR = 0
                StatusPFRa = ProveriSaKojimFiskalnimProcesoromRadi()
            Else
                If ProveriStatusLPFR(LPFRAdresa) Then
                    rezimRadaVPFRLPFR = True
                    VPFRiliLPFR = 1
                    StatusPFRa = ProveriSaKojimFiskalnimProcesoromRadi()
                Else
                    Me.lblRadSa.Invoke(New MethodInvoker(Sub() lblRadSa.Text = "Status: Nije povezan sa PFR"))
                    StatusPFRa = "Nije povezan"
                End If
            End If
        End If
        ' Tax rates are listed again once the processor in use is known.
        izlistajStope()
        ' The same status is also kept in the shared StatusPFRa field.
        Return StatusPFRa
    End Function
    Sub UcitavanjePodesavanja()

        Dim conSQLLITE As New SQLiteConnection() With {.ConnectionString = "Data Source=" & sqlLiteFajl & "; New=False;Compress=True;"}

        Try
            ' A failed open only shows the message; the Fill calls below report their own errors.
            conSQLLITE.Open()
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom povezivanja na bazu. Greška: " + ex.Message, MsgBoxStyle.Critical)
        End Try

        'čitanje tabele PodesavanjaProdavca
        Dim tablePodesavanjeProdavca = New DataTable()
        Dim dataAdapter = New SQLiteDataAdapter("Select
    *
From
    PodesavanjaProdavca", conSQLLITE)
        Try
            dataAdapter.Fill(tablePodesavanjeProdavca)
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom čitanja tabele PodesavanjaProdavca. Greška: " + ex.Message, MsgBoxStyle.Critical)
            Application.Exit()
        End Try

        Dim tablePodesavanjeAplikacije = New DataTable()
        dataAdapter = New SQLiteDataAdapter("SELECT * FROM main.PodesavanjeAplikacije;
", conSQLLITE)
        Try
            dataAdapter.Fill(tablePodesavanjeAplikacije)
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom čitanja tabele PodesavanjaAplikacije. Greška: " + ex.Message, MsgBoxStyle.Critical)
            Application.Exit()
        End Try

        conSQLLITE.Close()

        ' Only the first row of each settings table is read, so each table must hold at least one
        ' row or Rows(0) throws.
        SertifikovanoIme = tablePodesavanjeProdavca.Rows(0)("CertificateNameCN")
        LPFRAdresa = tablePodesavanjeProdavca.Rows(0)("LPFR")
        VPFRAdresa = tablePodesavanjeProdavca.Rows(0)("VPFR")

        txtCertificateName.Text = tablePodesavanjeProdavca.Rows(0)("CertificateNameCN")
        txtVSDCAddress.Text = tablePodesavanjeProdavca.Rows(0)("VPFR")
        txtLPFRAdresa.Text = tablePodesavanjeProdavca.Rows(0)("LPFR")
        txtPAC.Text = tablePodesavanjeProdavca.Rows(0)("PAC")
        comboBoxAcceptLanguage.Text = tablePodesavanjeProdavca.Rows(0)("Jezik")
        PAC = tablePodesavanjeProdavca.Rows(0)("PAC")
        Jezik = tablePodesavanjeProdavca.Rows(0)("Jezik")
        PinKod = tablePodesavanjeProdavca.Rows(0)("PinKod")
        ' The stored values are assigned straight to fields and controls, relying on implicit
        ' conversion of each column's value.
        automatskiUnesiPinKod = tablePodesavanjeProdavca.Rows(0)("automatskoUnosenjePinKoda")

        Verzija = tablePodesavanjeAplikacije.Rows(0)("Verzija")
        importFolder = tablePodesavanjeAplikacije.Rows(0)("UlaznaPutanja")
        exportFolder = tablePodesavanjeAplikacije.Rows(0)("IzlaznaPutanja")
        ' The value for chkLPFR is read here, before ProveriPFRPriPokretanjuIPoveziSe, which
        ' depends on it.
        chkLPFR.Checked = tablePodesavanjeAplikacije.Rows(0)("SamoLPFR")
        mysqlKonekcioniString = tablePodesavanjeAplikacije.Rows(0)("MySqlKonekcija")
        dozvoljenoPrekoracenjeLicence = tablePodesavanjeAplikacije.Rows(0)("dozvoljenoPrekoracenjeLicence")
        BrojNakonKogTrebaProveritiLicencu = tablePodesavanjeAplikacije.Rows(0)("BrojNakonKogTrebaProveritiLicencu")
        'export import
        txtUlaznaPutanja.Text = tablePodesavanjeAplikacije.Rows(0)("UlaznaPutanja")
        txtIzlaznaPutanja.Text = tablePodesavanjeAplikacije.Rows(0)("IzlaznaPutanja")

        'dodela vrednosti varijablama.
        Dim tableStampa = New DataTable()

        dataAdapter = New SQLiteDataAdapter("SELECT *
  FROM Stampa;
", conSQLLITE)
        Try
            dataAdapter.Fill(tableStampa)
        Catch ex As Exception
            MsgBox("Došlo je do greške prilikom čitanja tabele PodesavanjaAplikacije. Greška: " + ex.Message, MsgBoxStyle.Critical)
            Application.Exit()
        End Try
        conSQLLITE.Close()

        PDFStampac = tableStampa.Rows(0)("PDFStampac")
        PodrazumevaniStampac = tableStampa.Rows(0)("PodrazumevaniStampac")
        POSStampac = tableStampa.Rows(0)("PosStampac")
        SirinaStampe = tableStampa.Rows(0)("VelicinaStampe")
        NacinStampe = tableStampa.Rows(0)("NacinStampe")
        BrojKaraktera = tableStampa.Rows(0)("BrojKaraktera")
        A4Stampa = tableStampa.Rows(0)("A4")
        A4Stampac = tableStampa.Rows(0)("A4Stampac")
        PosaljiSlikuUmestoESC = tableStampa.Rows(0)("PosaljiSlikuUmestoQR")
        StampajLogo = tableStampa.Rows(0)("StampajLogo")
        CentrirajStampu = tableStampa.Rows(0)("CentrirajStampu")
        'učitavanje logoa
        chkCentriraj.Checked = CentrirajStampu
        Try
            ' A logo that is missing or is not valid base64 is left out; the thermal and the A4
            ' logo are read apart.
            LogoProdavca = Base64ToImage(tableStampa.Rows(0)("LogoSlika"))
            ' Both sizes are kept so later printing can use the logo's width and height.
            picBoxLogo.BackgroundImage = LogoProdavca
            lblRezolucijaTermal.Text = LogoProdavca.Width & " * " & LogoProdavca.Height
            logoProdavcaSirina = LogoProdavca.Width
            logoProdavcaVisina = LogoProdavca.Height
        Catch ex As Exception
        End Try
        Try
            LogoA4 = Base64ToImage(tableStampa.Rows(0)("LogoA4"))
            picBoxLogoA4.BackgroundImage = LogoA4
            lblRezolucijaA4.Text = LogoA4.Width & " * " & LogoA4.Height
            logoA4Sirina = LogoA4.Width
            logoA4Visina = LogoA4.Height

        Catch ex As Exception

        End Try
        chkBoxQR.Checked = PosaljiSlikuUmestoESC
        chkA4.Checked = A4Stampa
        chkStampajLogo.Checked = StampajLogo
        cmbPos.Text = POSStampac
        cmbA4Stampac.Text = A4Stampac
        cmbVelicinaStampe.Text = SirinaStampe
        cmbNacinStampe.Text = NacinStampe
        cmbBrojKaraktera.Text = BrojKaraktera

        BaudRate = tableStampa.Rows(0)("BaudRate")
        ComPort = tableStampa.Rows(0)("COM")
        cmbComNaziv.Text = ComPort
        cmbBaudRate.Text = BaudRate

        ' Only the exact text "USB" selects a USB printer; any other value sets up a COM printer
        ' and initializes it at once with the stored port and baud rate.
        If tableStampa.Rows(0)("NacinPovezivanja") = "USB" Then
            COMSTAMPA = False
            USBStampac()
        Else
            COMSTAMPA = True
            COMStampac()
            esc.InicijalizujStampac(ComPort, BaudRate)
        End If

    End Sub
    Private Sub PopuniCMBoxeveStampacima()
        ' The same installed printer list feeds both the POS and the A4 printer choices.
        For Each Printer As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbPos.Items.Add(Printer)
            cmbA4Stampac.Items.Add(Printer)
        Next
    End Sub
    Sub NadgledanjeFoldera()
        Dim folder As String = exportFolder
        ' Held by the form, so the watcher lives as long as the program.
        FolderWatcher = New System.IO.FileSystemWatcher
        FolderWatcher.Path = folder
        ' Only file name changes are watched, and only the Created event is handled, so edits to
        ' existing files are ignored.
        FolderWatcher.NotifyFilter = IO.NotifyFilters.FileName
        AddHandler FolderWatcher.Created, AddressOf OnChanged
        FolderWatcher.EnableRaisingEvents = True
    End Sub
    Private Sub OnChanged(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        ' Raised on a worker thread, once for each new file, with the full path of that file.
        SerijalizujTekstualniFajl(e.FullPath)
    End Sub
End Class

End Namespace
