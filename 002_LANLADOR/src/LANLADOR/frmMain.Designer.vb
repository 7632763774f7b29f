Namespace LANLADOR
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabPodesavanja = New System.Windows.Forms.TabPage()
        Me.chkTest = New System.Windows.Forms.CheckBox()
        Me.lblVerzija = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkLPFR = New System.Windows.Forms.CheckBox()
        Me.btnSnimiPodesavanjaAplikacije = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtUlaznaPutanja = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtIzlaznaPutanja = New System.Windows.Forms.TextBox()
        Me.tabProdavacPodesavanja = New System.Windows.Forms.TabPage()
        Me.txtCertificateName = New System.Windows.Forms.ComboBox()
        Me.btnProdavacPodesavanjaSnimi = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtLPFRAdresa = New System.Windows.Forms.TextBox()
        Me.lblAcceptLanguage = New System.Windows.Forms.Label()
        Me.comboBoxAcceptLanguage = New System.Windows.Forms.ComboBox()
        Me.lblPAC = New System.Windows.Forms.Label()
        Me.txtPAC = New System.Windows.Forms.TextBox()
        Me.lblCertificateSubjectName = New System.Windows.Forms.Label()
        Me.txtCertificateName1 = New System.Windows.Forms.TextBox()
        Me.lblVSDCAddress = New System.Windows.Forms.Label()
        Me.txtVSDCAddress = New System.Windows.Forms.TextBox()
        Me.tabStampa = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmbA4Stampac = New System.Windows.Forms.ComboBox()
        Me.chkCentriraj = New System.Windows.Forms.CheckBox()
        Me.chkBoxQR = New System.Windows.Forms.CheckBox()
        Me.chkA4 = New System.Windows.Forms.CheckBox()
        Me.cmbBaudRate = New System.Windows.Forms.ComboBox()
        Me.cmbComNaziv = New System.Windows.Forms.ComboBox()
        Me.cmbBrojKaraktera = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbPos = New System.Windows.Forms.ComboBox()
        Me.cmbUSBCOM = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbVelicinaStampe = New System.Windows.Forms.ComboBox()
        Me.cmbNacinStampe = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnUmanjiA4 = New System.Windows.Forms.Button()
        Me.btnUvecajA4 = New System.Windows.Forms.Button()
        Me.lblRezolucijaA4 = New System.Windows.Forms.Label()
        Me.btnIzaberiA4 = New System.Windows.Forms.Button()
        Me.picBoxLogoA4 = New System.Windows.Forms.PictureBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.btnSnimiPodesavanjaStampe = New System.Windows.Forms.Button()
        Me.grpLogo = New System.Windows.Forms.GroupBox()
        Me.lblRezolucijaTermal = New System.Windows.Forms.Label()
        Me.btnSmanjiTermal = New System.Windows.Forms.Button()
        Me.chkStampajLogo = New System.Windows.Forms.CheckBox()
        Me.btnUvecajTermal = New System.Windows.Forms.Button()
        Me.btnIzaberi = New System.Windows.Forms.Button()
        Me.picBoxLogo = New System.Windows.Forms.PictureBox()
        Me.tabRacuni = New System.Windows.Forms.TabPage()
        Me.btnKopirajUKlipobord = New System.Windows.Forms.Button()
        Me.lblURL = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lblIzabraniRacun = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.gridRacuni = New System.Windows.Forms.DataGridView()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.btnPokazi = New System.Windows.Forms.Button()
        Me.DateDo = New System.Windows.Forms.DateTimePicker()
        Me.dateOD = New System.Windows.Forms.DateTimePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.picQR = New System.Windows.Forms.PictureBox()
        Me.tabLicenca = New System.Windows.Forms.TabPage()
        Me.txtLicencirano = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.dtIstekLicence = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnSnimiciLicencu = New System.Windows.Forms.Button()
        Me.btnProveriLicencu = New System.Windows.Forms.Button()
        Me.txtLicenca = New System.Windows.Forms.TextBox()
        Me.lblLicencaStatus = New System.Windows.Forms.Label()
        Me.lblRadSa = New System.Windows.Forms.Label()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtUkupno = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Datum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Porez = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Iznos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.QR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.QRURL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VrstaRacuna = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabControl1.SuspendLayout()
        Me.tabPodesavanja.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabProdavacPodesavanja.SuspendLayout()
        Me.tabStampa.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.picBoxLogoA4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLogo.SuspendLayout()
        CType(Me.picBoxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRacuni.SuspendLayout()
        CType(Me.gridRacuni, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picQR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabLicenca.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabPodesavanja)
        Me.TabControl1.Controls.Add(Me.tabProdavacPodesavanja)
        Me.TabControl1.Controls.Add(Me.tabStampa)
        Me.TabControl1.Controls.Add(Me.tabRacuni)
        Me.TabControl1.Controls.Add(Me.tabLicenca)
        Me.TabControl1.Location = New System.Drawing.Point(12, 6)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(850, 374)
        Me.TabControl1.TabIndex = 1
        '
        'tabPodesavanja
        '
        Me.tabPodesavanja.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tabPodesavanja.Controls.Add(Me.chkTest)
        Me.tabPodesavanja.Controls.Add(Me.lblVerzija)
        Me.tabPodesavanja.Controls.Add(Me.Label12)
        Me.tabPodesavanja.Controls.Add(Me.PictureBox1)
        Me.tabPodesavanja.Controls.Add(Me.chkLPFR)
        Me.tabPodesavanja.Controls.Add(Me.btnSnimiPodesavanjaAplikacije)
        Me.tabPodesavanja.Controls.Add(Me.Label4)
        Me.tabPodesavanja.Controls.Add(Me.txtUlaznaPutanja)
        Me.tabPodesavanja.Controls.Add(Me.Label5)
        Me.tabPodesavanja.Controls.Add(Me.txtIzlaznaPutanja)
        Me.tabPodesavanja.Location = New System.Drawing.Point(4, 24)
        Me.tabPodesavanja.Name = "tabPodesavanja"
        Me.tabPodesavanja.Size = New System.Drawing.Size(842, 346)
        Me.tabPodesavanja.TabIndex = 2
        Me.tabPodesavanja.Text = "Podešavanja aplikacije"
        Me.tabPodesavanja.UseVisualStyleBackColor = True
        '
        'chkTest
        '
        Me.chkTest.AutoSize = True
        Me.chkTest.Location = New System.Drawing.Point(8, 134)
        Me.chkTest.Name = "chkTest"
        Me.chkTest.Size = New System.Drawing.Size(47, 19)
        Me.chkTest.TabIndex = 82
        Me.chkTest.Text = "Test"
        Me.chkTest.UseVisualStyleBackColor = True
        Me.chkTest.Visible = False
        '
        'lblVerzija
        '
        Me.lblVerzija.AutoSize = True
        Me.lblVerzija.Location = New System.Drawing.Point(738, 90)
        Me.lblVerzija.Name = "lblVerzija"
        Me.lblVerzija.Size = New System.Drawing.Size(31, 15)
        Me.lblVerzija.TabIndex = 78
        Me.lblVerzija.Text = "1.02"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(667, 90)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(68, 15)
        Me.Label12.TabIndex = 77
        Me.Label12.Text = "LANLADOR Verzija:"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.cropped_cropped_Logo_jednobojni_bordo_3_1
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Location = New System.Drawing.Point(573, 9)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(251, 78)
        Me.PictureBox1.TabIndex = 76
        Me.PictureBox1.TabStop = False
        '
        'chkLPFR
        '
        Me.chkLPFR.AutoSize = True
        Me.chkLPFR.Location = New System.Drawing.Point(8, 99)
        Me.chkLPFR.Name = "chkLPFR"
        Me.chkLPFR.Size = New System.Drawing.Size(543, 19)
        Me.chkLPFR.TabIndex = 75
        Me.chkLPFR.Text = "Rad sa LPFR-om(Ukoliko opcija nije uključena, program će automatski birati fiskaln" &
    "i procesor)"
        Me.chkLPFR.UseVisualStyleBackColor = True
        '
        'btnSnimiPodesavanjaAplikacije
        '
        Me.btnSnimiPodesavanjaAplikacije.Location = New System.Drawing.Point(719, 295)
        Me.btnSnimiPodesavanjaAplikacije.Name = "btnSnimiPodesavanjaAplikacije"
        Me.btnSnimiPodesavanjaAplikacije.Size = New System.Drawing.Size(117, 45)
        Me.btnSnimiPodesavanjaAplikacije.TabIndex = 74
        Me.btnSnimiPodesavanjaAplikacije.Text = "Snimi"
        Me.btnSnimiPodesavanjaAplikacije.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 4)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 15)
        Me.Label4.TabIndex = 73
        Me.Label4.Text = "Ulazna putanja"
        '
        'txtUlaznaPutanja
        '
        Me.txtUlaznaPutanja.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtUlaznaPutanja.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.txtUlaznaPutanja.Location = New System.Drawing.Point(7, 20)
        Me.txtUlaznaPutanja.Margin = New System.Windows.Forms.Padding(2)
        Me.txtUlaznaPutanja.Name = "txtUlaznaPutanja"
        Me.txtUlaznaPutanja.Size = New System.Drawing.Size(483, 27)
        Me.txtUlaznaPutanja.TabIndex = 72
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(5, 51)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 15)
        Me.Label5.TabIndex = 71
        Me.Label5.Text = "Izlazna putanja"
        '
        'txtIzlaznaPutanja
        '
        Me.txtIzlaznaPutanja.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtIzlaznaPutanja.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.txtIzlaznaPutanja.Location = New System.Drawing.Point(7, 68)
        Me.txtIzlaznaPutanja.Margin = New System.Windows.Forms.Padding(2)
        Me.txtIzlaznaPutanja.Name = "txtIzlaznaPutanja"
        Me.txtIzlaznaPutanja.Size = New System.Drawing.Size(482, 27)
        Me.txtIzlaznaPutanja.TabIndex = 70
        '
        'tabProdavacPodesavanja
        '
        Me.tabProdavacPodesavanja.Controls.Add(Me.txtCertificateName)
        Me.tabProdavacPodesavanja.Controls.Add(Me.btnProdavacPodesavanjaSnimi)
        Me.tabProdavacPodesavanja.Controls.Add(Me.Label1)
        Me.tabProdavacPodesavanja.Controls.Add(Me.txtLPFRAdresa)
        Me.tabProdavacPodesavanja.Controls.Add(Me.lblAcceptLanguage)
        Me.tabProdavacPodesavanja.Controls.Add(Me.comboBoxAcceptLanguage)
        Me.tabProdavacPodesavanja.Controls.Add(Me.lblPAC)
        Me.tabProdavacPodesavanja.Controls.Add(Me.txtPAC)
        Me.tabProdavacPodesavanja.Controls.Add(Me.lblCertificateSubjectName)
        Me.tabProdavacPodesavanja.Controls.Add(Me.txtCertificateName1)
        Me.tabProdavacPodesavanja.Controls.Add(Me.lblVSDCAddress)
        Me.tabProdavacPodesavanja.Controls.Add(Me.txtVSDCAddress)
        Me.tabProdavacPodesavanja.Location = New System.Drawing.Point(4, 24)
        Me.tabProdavacPodesavanja.Name = "tabProdavacPodesavanja"
        Me.tabProdavacPodesavanja.Padding = New System.Windows.Forms.Padding(3)
        Me.tabProdavacPodesavanja.Size = New System.Drawing.Size(842, 346)
        Me.tabProdavacPodesavanja.TabIndex = 1
        Me.tabProdavacPodesavanja.Text = "Prodavac podesavanja"
        Me.tabProdavacPodesavanja.UseVisualStyleBackColor = True
        '
        'txtCertificateName
        '
        Me.txtCertificateName.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.txtCertificateName.FormattingEnabled = True
        Me.txtCertificateName.Location = New System.Drawing.Point(16, 21)
        Me.txtCertificateName.Name = "txtCertificateName"
        Me.txtCertificateName.Size = New System.Drawing.Size(610, 27)
        Me.txtCertificateName.TabIndex = 80
        '
        'btnProdavacPodesavanjaSnimi
        '
        Me.btnProdavacPodesavanjaSnimi.Location = New System.Drawing.Point(719, 295)
        Me.btnProdavacPodesavanjaSnimi.Name = "btnProdavacPodesavanjaSnimi"
        Me.btnProdavacPodesavanjaSnimi.Size = New System.Drawing.Size(117, 45)
        Me.btnProdavacPodesavanjaSnimi.TabIndex = 70
        Me.btnProdavacPodesavanjaSnimi.Text = "Snimi"
        Me.btnProdavacPodesavanjaSnimi.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 99)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 15)
        Me.Label1.TabIndex = 69
        Me.Label1.Text = "LPFR Adresa"
        '
        'txtLPFRAdresa
        '
        Me.txtLPFRAdresa.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtLPFRAdresa.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLPFRAdresa.Location = New System.Drawing.Point(16, 116)
        Me.txtLPFRAdresa.Margin = New System.Windows.Forms.Padding(2)
        Me.txtLPFRAdresa.Name = "txtLPFRAdresa"
        Me.txtLPFRAdresa.Size = New System.Drawing.Size(610, 27)
        Me.txtLPFRAdresa.TabIndex = 68
        '
        'lblAcceptLanguage
        '
        Me.lblAcceptLanguage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAcceptLanguage.AutoSize = True
        Me.lblAcceptLanguage.Location = New System.Drawing.Point(371, 200)
        Me.lblAcceptLanguage.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAcceptLanguage.Name = "lblAcceptLanguage"
        Me.lblAcceptLanguage.Size = New System.Drawing.Size(98, 15)
        Me.lblAcceptLanguage.TabIndex = 67
        Me.lblAcceptLanguage.Text = "Accept-Language" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.lblAcceptLanguage.Visible = False
        '
        'comboBoxAcceptLanguage
        '
        Me.comboBoxAcceptLanguage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboBoxAcceptLanguage.FormattingEnabled = True
        Me.comboBoxAcceptLanguage.Items.AddRange(New Object() {"default", "en-US", "sr-Cyrl-RS"})
        Me.comboBoxAcceptLanguage.Location = New System.Drawing.Point(374, 217)
        Me.comboBoxAcceptLanguage.Margin = New System.Windows.Forms.Padding(2)
        Me.comboBoxAcceptLanguage.Name = "comboBoxAcceptLanguage"
        Me.comboBoxAcceptLanguage.Size = New System.Drawing.Size(92, 23)
        Me.comboBoxAcceptLanguage.TabIndex = 66
        Me.comboBoxAcceptLanguage.Visible = False
        '
        'lblPAC
        '
        Me.lblPAC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPAC.AutoSize = True
        Me.lblPAC.Location = New System.Drawing.Point(632, 4)
        Me.lblPAC.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblPAC.Name = "lblPAC"
        Me.lblPAC.Size = New System.Drawing.Size(30, 15)
        Me.lblPAC.TabIndex = 65
        Me.lblPAC.Text = "PAC:"
        '
        'txtPAC
        '
        Me.txtPAC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtPAC.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPAC.Location = New System.Drawing.Point(635, 21)
        Me.txtPAC.Margin = New System.Windows.Forms.Padding(2)
        Me.txtPAC.Name = "txtPAC"
        Me.txtPAC.Size = New System.Drawing.Size(201, 27)
        Me.txtPAC.TabIndex = 64
        Me.txtPAC.Text = "YOUR_PAC"
        '
        'lblCertificateSubjectName
        '
        Me.lblCertificateSubjectName.AutoSize = True
        Me.lblCertificateSubjectName.Location = New System.Drawing.Point(12, 5)
        Me.lblCertificateSubjectName.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblCertificateSubjectName.Name = "lblCertificateSubjectName"
        Me.lblCertificateSubjectName.Size = New System.Drawing.Size(104, 15)
        Me.lblCertificateSubjectName.TabIndex = 63
        Me.lblCertificateSubjectName.Text = "Sertifikovano ime:"
        '
        'txtCertificateName1
        '
        Me.txtCertificateName1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtCertificateName1.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCertificateName1.Location = New System.Drawing.Point(40, 244)
        Me.txtCertificateName1.Margin = New System.Windows.Forms.Padding(2)
        Me.txtCertificateName1.Name = "txtCertificateName1"
        Me.txtCertificateName1.Size = New System.Drawing.Size(612, 27)
        Me.txtCertificateName1.TabIndex = 62
        Me.txtCertificateName1.Text = "MN6P Prireza agencija za kompjuterski inženjering"
        Me.txtCertificateName1.Visible = False
        '
        'lblVSDCAddress
        '
        Me.lblVSDCAddress.AutoSize = True
        Me.lblVSDCAddress.Location = New System.Drawing.Point(13, 51)
        Me.lblVSDCAddress.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblVSDCAddress.Name = "lblVSDCAddress"
        Me.lblVSDCAddress.Size = New System.Drawing.Size(75, 15)
        Me.lblVSDCAddress.TabIndex = 61
        Me.lblVSDCAddress.Text = "VPFR Adresa"
        '
        'txtVSDCAddress
        '
        Me.txtVSDCAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtVSDCAddress.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVSDCAddress.Location = New System.Drawing.Point(15, 68)
        Me.txtVSDCAddress.Margin = New System.Windows.Forms.Padding(2)
        Me.txtVSDCAddress.Name = "txtVSDCAddress"
        Me.txtVSDCAddress.Size = New System.Drawing.Size(821, 27)
        Me.txtVSDCAddress.TabIndex = 60
        Me.txtVSDCAddress.Text = "https://vsdc.sandbox.suf.purs.gov.rs/api/v3/invoices"
        '
        'tabStampa
        '
        Me.tabStampa.Controls.Add(Me.GroupBox1)
        Me.tabStampa.Controls.Add(Me.GroupBox2)
        Me.tabStampa.Controls.Add(Me.Button2)
        Me.tabStampa.Controls.Add(Me.btnSnimiPodesavanjaStampe)
        Me.tabStampa.Controls.Add(Me.grpLogo)
        Me.tabStampa.Location = New System.Drawing.Point(4, 24)
        Me.tabStampa.Name = "tabStampa"
        Me.tabStampa.Size = New System.Drawing.Size(842, 346)
        Me.tabStampa.TabIndex = 3
        Me.tabStampa.Text = "Štampa"
        Me.tabStampa.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbA4Stampac)
        Me.GroupBox1.Controls.Add(Me.chkCentriraj)
        Me.GroupBox1.Controls.Add(Me.chkBoxQR)
        Me.GroupBox1.Controls.Add(Me.chkA4)
        Me.GroupBox1.Controls.Add(Me.cmbBaudRate)
        Me.GroupBox1.Controls.Add(Me.cmbComNaziv)
        Me.GroupBox1.Controls.Add(Me.cmbBrojKaraktera)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.cmbPos)
        Me.GroupBox1.Controls.Add(Me.cmbUSBCOM)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.cmbVelicinaStampe)
        Me.GroupBox1.Controls.Add(Me.cmbNacinStampe)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(677, 160)
        Me.GroupBox1.TabIndex = 97
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "POS Štampa"
        '
        'cmbA4Stampac
        '
        Me.cmbA4Stampac.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbA4Stampac.FormattingEnabled = True
        Me.cmbA4Stampac.Location = New System.Drawing.Point(407, 44)
        Me.cmbA4Stampac.Name = "cmbA4Stampac"
        Me.cmbA4Stampac.Size = New System.Drawing.Size(175, 23)
        Me.cmbA4Stampac.TabIndex = 103
        '
        'chkCentriraj
        '
        Me.chkCentriraj.AutoSize = True
        Me.chkCentriraj.Location = New System.Drawing.Point(588, 75)
        Me.chkCentriraj.Name = "chkCentriraj"
        Me.chkCentriraj.Size = New System.Drawing.Size(75, 19)
        Me.chkCentriraj.TabIndex = 102
        Me.chkCentriraj.Text = "Centriraj"
        Me.chkCentriraj.UseVisualStyleBackColor = True
        '
        'chkBoxQR
        '
        Me.chkBoxQR.AutoSize = True
        Me.chkBoxQR.Location = New System.Drawing.Point(588, 106)
        Me.chkBoxQR.Name = "chkBoxQR"
        Me.chkBoxQR.Size = New System.Drawing.Size(72, 19)
        Me.chkBoxQR.TabIndex = 101
        Me.chkBoxQR.Text = "QR Slika"
        Me.chkBoxQR.UseVisualStyleBackColor = True
        '
        'chkA4
        '
        Me.chkA4.AutoSize = True
        Me.chkA4.Checked = True
        Me.chkA4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkA4.Location = New System.Drawing.Point(588, 46)
        Me.chkA4.Name = "chkA4"
        Me.chkA4.Size = New System.Drawing.Size(40, 19)
        Me.chkA4.TabIndex = 100
        Me.chkA4.Text = "A4"
        Me.chkA4.UseVisualStyleBackColor = True
        '
        'cmbBaudRate
        '
        Me.cmbBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaudRate.FormattingEnabled = True
        Me.cmbBaudRate.Items.AddRange(New Object() {"2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Me.cmbBaudRate.Location = New System.Drawing.Point(367, 15)
        Me.cmbBaudRate.Name = "cmbBaudRate"
        Me.cmbBaudRate.Size = New System.Drawing.Size(215, 23)
        Me.cmbBaudRate.TabIndex = 99
        '
        'cmbComNaziv
        '
        Me.cmbComNaziv.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbComNaziv.FormattingEnabled = True
        Me.cmbComNaziv.Location = New System.Drawing.Point(241, 15)
        Me.cmbComNaziv.Name = "cmbComNaziv"
        Me.cmbComNaziv.Size = New System.Drawing.Size(120, 23)
        Me.cmbComNaziv.TabIndex = 98
        '
        'cmbBrojKaraktera
        '
        Me.cmbBrojKaraktera.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBrojKaraktera.FormattingEnabled = True
        Me.cmbBrojKaraktera.Items.AddRange(New Object() {"36", "40"})
        Me.cmbBrojKaraktera.Location = New System.Drawing.Point(150, 130)
        Me.cmbBrojKaraktera.Name = "cmbBrojKaraktera"
        Me.cmbBrojKaraktera.Size = New System.Drawing.Size(432, 23)
        Me.cmbBrojKaraktera.TabIndex = 97
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 19)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(108, 15)
        Me.Label11.TabIndex = 96
        Me.Label11.Text = "Način povezivanja"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 133)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(86, 15)
        Me.Label10.TabIndex = 94
        Me.Label10.Text = "Broj karaktera"
        '
        'cmbPos
        '
        Me.cmbPos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPos.FormattingEnabled = True
        Me.cmbPos.Location = New System.Drawing.Point(150, 44)
        Me.cmbPos.Name = "cmbPos"
        Me.cmbPos.Size = New System.Drawing.Size(182, 23)
        Me.cmbPos.TabIndex = 76
        '
        'cmbUSBCOM
        '
        Me.cmbUSBCOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUSBCOM.FormattingEnabled = True
        Me.cmbUSBCOM.Items.AddRange(New Object() {"USB", "COM"})
        Me.cmbUSBCOM.Location = New System.Drawing.Point(150, 16)
        Me.cmbUSBCOM.Name = "cmbUSBCOM"
        Me.cmbUSBCOM.Size = New System.Drawing.Size(85, 23)
        Me.cmbUSBCOM.TabIndex = 95
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(142, 15)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Podrazumevani štampač"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 76)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(83, 15)
        Me.Label7.TabIndex = 83
        Me.Label7.Text = "Širina štampe"
        '
        'cmbVelicinaStampe
        '
        Me.cmbVelicinaStampe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVelicinaStampe.FormattingEnabled = True
        Me.cmbVelicinaStampe.Items.AddRange(New Object() {"57", "76"})
        Me.cmbVelicinaStampe.Location = New System.Drawing.Point(149, 73)
        Me.cmbVelicinaStampe.Name = "cmbVelicinaStampe"
        Me.cmbVelicinaStampe.Size = New System.Drawing.Size(433, 23)
        Me.cmbVelicinaStampe.TabIndex = 82
        '
        'cmbNacinStampe
        '
        Me.cmbNacinStampe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNacinStampe.FormattingEnabled = True
        Me.cmbNacinStampe.Items.AddRange(New Object() {"ESC", "DOCUMENT"})
        Me.cmbNacinStampe.Location = New System.Drawing.Point(149, 102)
        Me.cmbNacinStampe.Name = "cmbNacinStampe"
        Me.cmbNacinStampe.Size = New System.Drawing.Size(433, 23)
        Me.cmbNacinStampe.TabIndex = 86
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 105)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(101, 15)
        Me.Label9.TabIndex = 87
        Me.Label9.Text = "Priprema štampe"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(338, 47)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(71, 15)
        Me.Label13.TabIndex = 104
        Me.Label13.Text = "A4 štampač"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnUmanjiA4)
        Me.GroupBox2.Controls.Add(Me.btnUvecajA4)
        Me.GroupBox2.Controls.Add(Me.lblRezolucijaA4)
        Me.GroupBox2.Controls.Add(Me.btnIzaberiA4)
        Me.GroupBox2.Controls.Add(Me.picBoxLogoA4)
        Me.GroupBox2.Location = New System.Drawing.Point(345, 167)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(336, 119)
        Me.GroupBox2.TabIndex = 103
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Logo A4"
        '
        'btnUmanjiA4
        '
        Me.btnUmanjiA4.Location = New System.Drawing.Point(53, 45)
        Me.btnUmanjiA4.Name = "btnUmanjiA4"
        Me.btnUmanjiA4.Size = New System.Drawing.Size(29, 23)
        Me.btnUmanjiA4.TabIndex = 102
        Me.btnUmanjiA4.Text = "-"
        Me.btnUmanjiA4.UseVisualStyleBackColor = True
        '
        'btnUvecajA4
        '
        Me.btnUvecajA4.Location = New System.Drawing.Point(9, 45)
        Me.btnUvecajA4.Name = "btnUvecajA4"
        Me.btnUvecajA4.Size = New System.Drawing.Size(29, 23)
        Me.btnUvecajA4.TabIndex = 101
        Me.btnUvecajA4.Text = "+"
        Me.btnUvecajA4.UseVisualStyleBackColor = True
        '
        'lblRezolucijaA4
        '
        Me.lblRezolucijaA4.Location = New System.Drawing.Point(0, 95)
        Me.lblRezolucijaA4.Name = "lblRezolucijaA4"
        Me.lblRezolucijaA4.Size = New System.Drawing.Size(90, 18)
        Me.lblRezolucijaA4.TabIndex = 100
        Me.lblRezolucijaA4.Text = "Rezolucija"
        Me.lblRezolucijaA4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnIzaberiA4
        '
        Me.btnIzaberiA4.Location = New System.Drawing.Point(7, 16)
        Me.btnIzaberiA4.Name = "btnIzaberiA4"
        Me.btnIzaberiA4.Size = New System.Drawing.Size(75, 23)
        Me.btnIzaberiA4.TabIndex = 99
        Me.btnIzaberiA4.Text = "Izaberi..."
        Me.btnIzaberiA4.UseVisualStyleBackColor = True
        '
        'picBoxLogoA4
        '
        Me.picBoxLogoA4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picBoxLogoA4.Location = New System.Drawing.Point(88, 17)
        Me.picBoxLogoA4.Name = "picBoxLogoA4"
        Me.picBoxLogoA4.Size = New System.Drawing.Size(236, 98)
        Me.picBoxLogoA4.TabIndex = 98
        Me.picBoxLogoA4.TabStop = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(719, 54)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 101
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'btnSnimiPodesavanjaStampe
        '
        Me.btnSnimiPodesavanjaStampe.Location = New System.Drawing.Point(719, 295)
        Me.btnSnimiPodesavanjaStampe.Name = "btnSnimiPodesavanjaStampe"
        Me.btnSnimiPodesavanjaStampe.Size = New System.Drawing.Size(117, 45)
        Me.btnSnimiPodesavanjaStampe.TabIndex = 75
        Me.btnSnimiPodesavanjaStampe.Text = "Snimi"
        Me.btnSnimiPodesavanjaStampe.UseVisualStyleBackColor = True
        '
        'grpLogo
        '
        Me.grpLogo.Controls.Add(Me.lblRezolucijaTermal)
        Me.grpLogo.Controls.Add(Me.btnSmanjiTermal)
        Me.grpLogo.Controls.Add(Me.chkStampajLogo)
        Me.grpLogo.Controls.Add(Me.btnUvecajTermal)
        Me.grpLogo.Controls.Add(Me.btnIzaberi)
        Me.grpLogo.Controls.Add(Me.picBoxLogo)
        Me.grpLogo.Location = New System.Drawing.Point(4, 167)
        Me.grpLogo.Name = "grpLogo"
        Me.grpLogo.Size = New System.Drawing.Size(335, 119)
        Me.grpLogo.TabIndex = 100
        Me.grpLogo.TabStop = False
        Me.grpLogo.Text = "Logo 57 i 76mm"
        '
        'lblRezolucijaTermal
        '
        Me.lblRezolucijaTermal.Location = New System.Drawing.Point(4, 95)
        Me.lblRezolucijaTermal.Name = "lblRezolucijaTermal"
        Me.lblRezolucijaTermal.Size = New System.Drawing.Size(82, 20)
        Me.lblRezolucijaTermal.TabIndex = 103
        Me.lblRezolucijaTermal.Text = "Rezolucija"
        Me.lblRezolucijaTermal.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnSmanjiTermal
        '
        Me.btnSmanjiTermal.Location = New System.Drawing.Point(51, 67)
        Me.btnSmanjiTermal.Name = "btnSmanjiTermal"
        Me.btnSmanjiTermal.Size = New System.Drawing.Size(29, 23)
        Me.btnSmanjiTermal.TabIndex = 104
        Me.btnSmanjiTermal.Text = "-"
        Me.btnSmanjiTermal.UseVisualStyleBackColor = True
        '
        'chkStampajLogo
        '
        Me.chkStampajLogo.AutoSize = True
        Me.chkStampajLogo.Location = New System.Drawing.Point(10, 17)
        Me.chkStampajLogo.Name = "chkStampajLogo"
        Me.chkStampajLogo.Size = New System.Drawing.Size(98, 19)
        Me.chkStampajLogo.TabIndex = 102
        Me.chkStampajLogo.Text = "Štampaj logo"
        Me.chkStampajLogo.UseVisualStyleBackColor = True
        '
        'btnUvecajTermal
        '
        Me.btnUvecajTermal.Location = New System.Drawing.Point(7, 67)
        Me.btnUvecajTermal.Name = "btnUvecajTermal"
        Me.btnUvecajTermal.Size = New System.Drawing.Size(29, 23)
        Me.btnUvecajTermal.TabIndex = 103
        Me.btnUvecajTermal.Text = "+"
        Me.btnUvecajTermal.UseVisualStyleBackColor = True
        '
        'btnIzaberi
        '
        Me.btnIzaberi.Location = New System.Drawing.Point(7, 38)
        Me.btnIzaberi.Name = "btnIzaberi"
        Me.btnIzaberi.Size = New System.Drawing.Size(75, 23)
        Me.btnIzaberi.TabIndex = 99
        Me.btnIzaberi.Text = "Izaberi..."
        Me.btnIzaberi.UseVisualStyleBackColor = True
        '
        'picBoxLogo
        '
        Me.picBoxLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picBoxLogo.Location = New System.Drawing.Point(88, 38)
        Me.picBoxLogo.Name = "picBoxLogo"
        Me.picBoxLogo.Size = New System.Drawing.Size(194, 77)
        Me.picBoxLogo.TabIndex = 98
        Me.picBoxLogo.TabStop = False
        '
        'tabRacuni
        '
        Me.tabRacuni.Controls.Add(Me.Label18)
        Me.tabRacuni.Controls.Add(Me.txtUkupno)
        Me.tabRacuni.Controls.Add(Me.btnKopirajUKlipobord)
        Me.tabRacuni.Controls.Add(Me.lblURL)
        Me.tabRacuni.Controls.Add(Me.Label17)
        Me.tabRacuni.Controls.Add(Me.lblIzabraniRacun)
        Me.tabRacuni.Controls.Add(Me.Panel1)
        Me.tabRacuni.Controls.Add(Me.Label16)
        Me.tabRacuni.Controls.Add(Me.gridRacuni)
        Me.tabRacuni.Controls.Add(Me.Label15)
        Me.tabRacuni.Controls.Add(Me.Label14)
        Me.tabRacuni.Controls.Add(Me.btnPokazi)
        Me.tabRacuni.Controls.Add(Me.DateDo)
        Me.tabRacuni.Controls.Add(Me.dateOD)
        Me.tabRacuni.Controls.Add(Me.Label8)
        Me.tabRacuni.Controls.Add(Me.TextBox1)
        Me.tabRacuni.Controls.Add(Me.picQR)
        Me.tabRacuni.Location = New System.Drawing.Point(4, 24)
        Me.tabRacuni.Name = "tabRacuni"
        Me.tabRacuni.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRacuni.Size = New System.Drawing.Size(842, 346)
        Me.tabRacuni.TabIndex = 4
        Me.tabRacuni.Text = "Računi"
        Me.tabRacuni.UseVisualStyleBackColor = True
        '
        'btnKopirajUKlipobord
        '
        Me.btnKopirajUKlipobord.Location = New System.Drawing.Point(683, 289)
        Me.btnKopirajUKlipobord.Name = "btnKopirajUKlipobord"
        Me.btnKopirajUKlipobord.Size = New System.Drawing.Size(91, 30)
        Me.btnKopirajUKlipobord.TabIndex = 88
        Me.btnKopirajUKlipobord.Text = "Kopiraj račun"
        Me.btnKopirajUKlipobord.UseVisualStyleBackColor = True
        '
        'lblURL
        '
        Me.lblURL.AutoSize = True
        Me.lblURL.Location = New System.Drawing.Point(625, 311)
        Me.lblURL.Name = "lblURL"
        Me.lblURL.Size = New System.Drawing.Size(0, 15)
        Me.lblURL.TabIndex = 87
        Me.lblURL.Visible = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(703, 40)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(46, 15)
        Me.Label17.TabIndex = 86
        Me.Label17.Text = "QR kod"
        '
        'lblIzabraniRacun
        '
        Me.lblIzabraniRacun.AutoSize = True
        Me.lblIzabraniRacun.Location = New System.Drawing.Point(614, 18)
        Me.lblIzabraniRacun.Name = "lblIzabraniRacun"
        Me.lblIzabraniRacun.Size = New System.Drawing.Size(0, 15)
        Me.lblIzabraniRacun.TabIndex = 83
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Black
        Me.Panel1.Location = New System.Drawing.Point(607, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(2, 335)
        Me.Panel1.TabIndex = 82
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(610, 1)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(91, 15)
        Me.Label16.TabIndex = 81
        Me.Label16.Text = "Izabrani račun:"
        '
        'gridRacuni
        '
        Me.gridRacuni.AllowUserToAddRows = False
        Me.gridRacuni.AllowUserToDeleteRows = False
        Me.gridRacuni.AllowUserToResizeColumns = False
        Me.gridRacuni.AllowUserToResizeRows = False
        Me.gridRacuni.BackgroundColor = System.Drawing.Color.White
        Me.gridRacuni.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridRacuni.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Id, Me.Datum, Me.Porez, Me.Iznos, Me.QR, Me.QRURL, Me.VrstaRacuna})
        Me.gridRacuni.Location = New System.Drawing.Point(40, 70)
        Me.gridRacuni.Name = "gridRacuni"
        Me.gridRacuni.ReadOnly = True
        Me.gridRacuni.RowHeadersVisible = False
        Me.gridRacuni.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridRacuni.Size = New System.Drawing.Size(561, 220)
        Me.gridRacuni.TabIndex = 80
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(161, 10)
        Me.Label15.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(22, 15)
        Me.Label15.TabIndex = 79
        Me.Label15.Text = "Do"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(13, 13)
        Me.Label14.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(23, 15)
        Me.Label14.TabIndex = 78
        Me.Label14.Text = "Od"
        '
        'btnPokazi
        '
        Me.btnPokazi.Location = New System.Drawing.Point(326, 4)
        Me.btnPokazi.Name = "btnPokazi"
        Me.btnPokazi.Size = New System.Drawing.Size(75, 29)
        Me.btnPokazi.TabIndex = 77
        Me.btnPokazi.Text = "Pokaži"
        Me.btnPokazi.UseVisualStyleBackColor = True
        '
        'DateDo
        '
        Me.DateDo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateDo.Location = New System.Drawing.Point(189, 7)
        Me.DateDo.Name = "DateDo"
        Me.DateDo.Size = New System.Drawing.Size(131, 23)
        Me.DateDo.TabIndex = 76
        '
        'dateOD
        '
        Me.dateOD.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dateOD.Location = New System.Drawing.Point(40, 7)
        Me.dateOD.Name = "dateOD"
        Me.dateOD.Size = New System.Drawing.Size(117, 23)
        Me.dateOD.TabIndex = 75
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(5, 44)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(33, 15)
        Me.Label8.TabIndex = 74
        Me.Label8.Text = "Traži"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.TextBox1.Location = New System.Drawing.Point(42, 38)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(559, 27)
        Me.TextBox1.TabIndex = 73
        '
        'picQR
        '
        Me.picQR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picQR.Location = New System.Drawing.Point(616, 59)
        Me.picQR.Name = "picQR"
        Me.picQR.Size = New System.Drawing.Size(220, 220)
        Me.picQR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picQR.TabIndex = 85
        Me.picQR.TabStop = False
        '
        'tabLicenca
        '
        Me.tabLicenca.Controls.Add(Me.txtLicencirano)
        Me.tabLicenca.Controls.Add(Me.Label6)
        Me.tabLicenca.Controls.Add(Me.dtIstekLicence)
        Me.tabLicenca.Controls.Add(Me.Label3)
        Me.tabLicenca.Controls.Add(Me.btnSnimiciLicencu)
        Me.tabLicenca.Controls.Add(Me.btnProveriLicencu)
        Me.tabLicenca.Controls.Add(Me.txtLicenca)
        Me.tabLicenca.Location = New System.Drawing.Point(4, 24)
        Me.tabLicenca.Name = "tabLicenca"
        Me.tabLicenca.Padding = New System.Windows.Forms.Padding(3)
        Me.tabLicenca.Size = New System.Drawing.Size(842, 346)
        Me.tabLicenca.TabIndex = 0
        Me.tabLicenca.Text = "Licenca"
        Me.tabLicenca.UseVisualStyleBackColor = True
        '
        'txtLicencirano
        '
        Me.txtLicencirano.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.txtLicencirano.Location = New System.Drawing.Point(84, 6)
        Me.txtLicencirano.Name = "txtLicencirano"
        Me.txtLicencirano.Size = New System.Drawing.Size(283, 27)
        Me.txtLicencirano.TabIndex = 6
        Me.txtLicencirano.Text = "Prireza3"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(71, 15)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Licencirano"
        '
        'dtIstekLicence
        '
        Me.dtIstekLicence.Enabled = False
        Me.dtIstekLicence.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.dtIstekLicence.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtIstekLicence.Location = New System.Drawing.Point(560, 5)
        Me.dtIstekLicence.Name = "dtIstekLicence"
        Me.dtIstekLicence.Size = New System.Drawing.Size(158, 27)
        Me.dtIstekLicence.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(469, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 15)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Istek licence"
        '
        'btnSnimiciLicencu
        '
        Me.btnSnimiciLicencu.Location = New System.Drawing.Point(719, 295)
        Me.btnSnimiciLicencu.Name = "btnSnimiciLicencu"
        Me.btnSnimiciLicencu.Size = New System.Drawing.Size(117, 45)
        Me.btnSnimiciLicencu.TabIndex = 2
        Me.btnSnimiciLicencu.Text = "Snimi licencu"
        Me.btnSnimiciLicencu.UseVisualStyleBackColor = True
        '
        'btnProveriLicencu
        '
        Me.btnProveriLicencu.Location = New System.Drawing.Point(719, 5)
        Me.btnProveriLicencu.Name = "btnProveriLicencu"
        Me.btnProveriLicencu.Size = New System.Drawing.Size(117, 28)
        Me.btnProveriLicencu.TabIndex = 1
        Me.btnProveriLicencu.Text = "Proveri licencu"
        Me.btnProveriLicencu.UseVisualStyleBackColor = True
        '
        'txtLicenca
        '
        Me.txtLicenca.Location = New System.Drawing.Point(6, 39)
        Me.txtLicenca.Multiline = True
        Me.txtLicenca.Name = "txtLicenca"
        Me.txtLicenca.Size = New System.Drawing.Size(830, 250)
        Me.txtLicenca.TabIndex = 0
        '
        'lblLicencaStatus
        '
        Me.lblLicencaStatus.AutoSize = True
        Me.lblLicencaStatus.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicencaStatus.ForeColor = System.Drawing.Color.Red
        Me.lblLicencaStatus.Location = New System.Drawing.Point(23, 319)
        Me.lblLicencaStatus.Name = "lblLicencaStatus"
        Me.lblLicencaStatus.Size = New System.Drawing.Size(126, 19)
        Me.lblLicencaStatus.TabIndex = 7
        Me.lblLicencaStatus.Text = "Licenca je istekla!"
        Me.lblLicencaStatus.Visible = False
        '
        'lblRadSa
        '
        Me.lblRadSa.Location = New System.Drawing.Point(663, 9)
        Me.lblRadSa.Name = "lblRadSa"
        Me.lblRadSa.Size = New System.Drawing.Size(195, 18)
        Me.lblRadSa.TabIndex = 76
        Me.lblRadSa.Text = "Status: "
        Me.lblRadSa.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "LANLADOR"
        Me.NotifyIcon1.Visible = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(24, 338)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(64, 33)
        Me.Button1.TabIndex = 79
        Me.Button1.Text = "Izlaz"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtUkupno
        '
        Me.txtUkupno.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUkupno.Location = New System.Drawing.Point(467, 294)
        Me.txtUkupno.Name = "txtUkupno"
        Me.txtUkupno.ReadOnly = True
        Me.txtUkupno.Size = New System.Drawing.Size(134, 27)
        Me.txtUkupno.TabIndex = 89
        Me.txtUkupno.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(411, 300)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(49, 15)
        Me.Label18.TabIndex = 90
        Me.Label18.Text = "Ukupno"
        '
        'Id
        '
        Me.Id.DataPropertyName = "ID_Racuna"
        Me.Id.HeaderText = "Id"
        Me.Id.Name = "Id"
        Me.Id.ReadOnly = True
        Me.Id.Width = 190
        '
        'Datum
        '
        Me.Datum.DataPropertyName = "Datum"
        Me.Datum.HeaderText = "Datum"
        Me.Datum.Name = "Datum"
        Me.Datum.ReadOnly = True
        Me.Datum.Width = 140
        '
        'Porez
        '
        Me.Porez.DataPropertyName = "Porez"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle1.Format = "N2"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.Porez.DefaultCellStyle = DataGridViewCellStyle1
        Me.Porez.HeaderText = "Porez"
        Me.Porez.Name = "Porez"
        Me.Porez.ReadOnly = True
        '
        'Iznos
        '
        Me.Iznos.DataPropertyName = "Iznos"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.Format = "N2"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.Iznos.DefaultCellStyle = DataGridViewCellStyle2
        Me.Iznos.HeaderText = "Iznos"
        Me.Iznos.Name = "Iznos"
        Me.Iznos.ReadOnly = True
        Me.Iznos.Width = 110
        '
        'QR
        '
        Me.QR.DataPropertyName = "QR"
        Me.QR.HeaderText = "QR"
        Me.QR.Name = "QR"
        Me.QR.ReadOnly = True
        Me.QR.Visible = False
        '
        'QRURL
        '
        Me.QRURL.DataPropertyName = "QRURL"
        Me.QRURL.HeaderText = "QRURL"
        Me.QRURL.Name = "QRURL"
        Me.QRURL.ReadOnly = True
        Me.QRURL.Visible = False
        '
        'VrstaRacuna
        '
        Me.VrstaRacuna.DataPropertyName = "VrstaRacuna"
        Me.VrstaRacuna.HeaderText = "VrstaRacuna"
        Me.VrstaRacuna.Name = "VrstaRacuna"
        Me.VrstaRacuna.ReadOnly = True
        Me.VrstaRacuna.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(867, 392)
        Me.Controls.Add(Me.lblLicencaStatus)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblRadSa)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Prireza Fiscal Link"
        Me.TabControl1.ResumeLayout(False)
        Me.tabPodesavanja.ResumeLayout(False)
        Me.tabPodesavanja.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabProdavacPodesavanja.ResumeLayout(False)
        Me.tabProdavacPodesavanja.PerformLayout()
        Me.tabStampa.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.picBoxLogoA4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpLogo.ResumeLayout(False)
        Me.grpLogo.PerformLayout()
        CType(Me.picBoxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRacuni.ResumeLayout(False)
        Me.tabRacuni.PerformLayout()
        CType(Me.gridRacuni, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picQR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabLicenca.ResumeLayout(False)
        Me.tabLicenca.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
