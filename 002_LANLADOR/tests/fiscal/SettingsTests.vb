Imports LANLADOR

' Jobs B6 and B7: the settings tabs and the invoice list.
Public Class SettingsTests
    Public Sub New()
        Program.StartProcessor()
        Program.Start()
    End Sub

    <Fact>
    Public Sub ApplicationSettingsAreSavedAndReadAgainAtTheNextStart()
        Dim izlazna As String = Path.Combine(Program.Run, "export2")
        Program.OnUi(Sub()
                         Program.Find(Of TextBox)("txtIzlaznaPutanja").Text = izlazna
                         Program.Form.chkLPFR.Checked = True
                     End Sub)
        Program.Click("btnSnimiPodesavanjaAplikacije")
        Assert.Equal({izlazna, "True"}, Program.Values("LANLADOR", "SELECT IzlaznaPutanja, SamoLPFR FROM PodesavanjeAplikacije"))
        Assert.Contains("Podešavanja su uspešno snimljena.", Program.Messages)
        Program.Restart()
        Assert.Equal(izlazna, Program.Find(Of TextBox)("txtIzlaznaPutanja").Text)
        Assert.True(Program.Form.chkLPFR.Checked)
        Assert.True(Directory.Exists(izlazna))
    End Sub

    <Fact>
    Public Sub SellerSettingsAreSavedAndReadAgainAtTheNextStart()
        Program.OnUi(Sub()
                         Program.Find(Of TextBox)("txtPAC").Text = "NOVIPAC"
                         Program.Find(Of ComboBox)("comboBoxAcceptLanguage").Text = "en-US"
                         Program.Find(Of TextBox)("txtVSDCAddress").Text = "http://127.0.0.1:17557/api/v3"
                     End Sub)
        Program.Click("btnProdavacPodesavanjaSnimi")
        Assert.Equal({"NOVIPAC", "en-US", "http://127.0.0.1:17557/api/v3", "http://127.0.0.1:17555/api/v3"}, Program.Values("LANLADOR", "SELECT PAC, JEZIK, VPFR, LPFR FROM PodesavanjaProdavca"))
        Program.Restart()
        Assert.Equal("NOVIPAC", Program.Find(Of TextBox)("txtPAC").Text)
        Assert.Equal("NOVIPAC", modLANLADOR.PAC)
        Assert.Equal("en-US", modLANLADOR.Jezik)
        Assert.Equal("http://127.0.0.1:17557/api/v3", modLANLADOR.VPFRAdresa)
    End Sub

    <Fact>
    Public Sub PrintSettingsAreSavedAndReadAgainAtTheNextStart()
        Program.OnUi(Sub()
                         Program.Form.cmbVelicinaStampe.Text = "57"
                         Program.Form.cmbBrojKaraktera.Text = "36"
                         Program.Form.cmbNacinStampe.Text = "DOCUMENT"
                         Program.Form.chkBoxQR.Checked = False
                         Program.Form.chkCentriraj.Checked = True
                     End Sub)
        Program.Click("btnSnimiPodesavanjaStampe")
        Assert.Equal({"57", "36", "DOCUMENT", "False", "True", "USB"}, Program.Values("LANLADOR", "SELECT VelicinaStampe, BrojKaraktera, NacinStampe, PosaljiSlikuUmestoQR, CentrirajStampu, NacinPovezivanja FROM Stampa"))
        Program.Restart()
        Assert.Equal("57", Program.Form.cmbVelicinaStampe.Text)
        Assert.Equal(("57", "36", "DOCUMENT", False), (modLANLADOR.SirinaStampe, modLANLADOR.BrojKaraktera, modLANLADOR.NacinStampe, modLANLADOR.PosaljiSlikuUmestoESC))
    End Sub

    <Fact>
    Public Sub TheComUsbSwitchShowsThePortAndKeepsEscForCom()
        Program.OnUi(Sub()
                         Program.Form.TabControl1.SelectedTab = Program.Form.tabStampa
                         Program.Form.cmbNacinStampe.Text = "DOCUMENT"
                         Program.Form.cmbUSBCOM.SelectedItem = "COM"
                     End Sub)
        Assert.Equal((True, False, "ESC"), Program.Ui(Function() (Program.Form.cmbComNaziv.Visible, Program.Form.cmbNacinStampe.Enabled, Program.Form.cmbNacinStampe.Text)))
        Program.OnUi(Sub() Program.Form.cmbUSBCOM.SelectedItem = "USB")
        Assert.Equal((False, True), Program.Ui(Function() (Program.Form.cmbComNaziv.Visible, Program.Form.cmbNacinStampe.Enabled)))
    End Sub

    <Theory>
    <InlineData("btnIzaberi", "btnUvecajTermal", "btnSmanjiTermal", "lblRezolucijaTermal")>
    <InlineData("btnIzaberiA4", "btnUvecajA4", "btnUmanjiA4", "lblRezolucijaA4")>
    Public Sub ALogoIsChosenEnlargedAndShrunk(choose As String, enlarge As String, shrink As String, resolution As String)
        Dim slika As String = Path.Combine(Program.Run, "logo.png")
        Call New Bitmap(100, 100).Save(slika, Imaging.ImageFormat.Png)
        Program.OnDialog = Sub(f)
                               f.Controls.OfType(Of ComboBox).Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = slika
                               f.Controls.OfType(Of Button).Single(Function(b) b.Text = "Open").PerformClick()
                           End Sub
        Program.OnUi(Sub() Program.Form.chkStampajLogo.Checked = True)
        Program.Click(choose)
        Dim label As Label = Program.Find(Of Label)(resolution)
        Program.Click(enlarge)
        Dim once As String = Program.Ui(Function() label.Text)
        Dim side As Integer = CInt(once.Split("*"c)(0))
        Program.Click(enlarge)
        Assert.Equal((side + 10) & " * " & (side + 10), Program.Ui(Function() label.Text))
        Program.Click(shrink)
        Assert.Equal(once, Program.Ui(Function() label.Text))
    End Sub

    <Fact>
    Public Sub TheInvoiceListShowsReceiptsBetweenTwoDatesWithTheirTotal()
        Dim first As String() = Program.Order("#RACUN" & vbLf & OrderTests.Items)
        Program.Order("#RACUN" & vbLf & OrderTests.Items, "r2.txt")
        Program.OnUi(Sub()
                         Program.Form.dateOD.Value = Date.Today.AddDays(-1)
                         Program.Form.DateDo.Value = Date.Today
                     End Sub)
        Program.Click("btnPokazi")
        Assert.Equal(2, Program.Form.gridRacuni.Rows.Count)
        Assert.Equal("460", Program.Form.txtUkupno.Text)
        Program.OnUi(Sub() Program.Form.gridRacuni.CurrentCell = Program.Form.gridRacuni.Rows(0).Cells("Datum"))
        Assert.NotNull(Program.Form.picQR.Image)
        Assert.Equal(first(2), Program.Form.lblURL.Text)
        Program.Click("btnKopirajUKlipobord")
        Assert.Equal(first(1) & "#" & Program.Form.gridRacuni.Rows(0).Cells("Datum").Value.ToString() & "#1/1ПП#" & first(2), Program.Ui(Function() Clipboard.GetText()))

        Program.OnUi(Sub() Program.Form.DateDo.Value = Date.Today.AddDays(-1))
        Program.Click("btnPokazi")
        Assert.Equal(0, Program.Form.gridRacuni.Rows.Count)
    End Sub
End Class
