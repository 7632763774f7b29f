Imports System.Windows
Imports ESCPOS_NET
Imports ESCPOS_NET.Emitters
Imports QRCoder
Imports PrinterUtility

Namespace LANLADOR
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Private Sub btnIzaberi_Click(sender As Object, e As EventArgs) Handles btnIzaberi.Click

        Dim objfileopen As New OpenFileDialog

        With (objfileopen)
            .Title = "Otvorite sliku"
            .InitialDirectory = "C:\"
            .Filter = "Svi fajlovi (*.*)|*.*|Svi fajlovi (*.*)|*.*"
            .FilterIndex = 2
            .RestoreDirectory = True
        End With


        ' Nothing is loaded when the dialog is cancelled, and the current logo stays as it is.
        If (objfileopen.ShowDialog = Windows.Forms.DialogResult.OK) Then

            Dim imenaSlike As String
            imenaSlike = objfileopen.FileName

            Try
                Dim objNovaSlika As Image
                ' Image.FromFile keeps the file locked until the image is disposed, so the
                ' original is only needed long enough to produce the scaled copy.
                objNovaSlika = Image.FromFile(imenaSlike)
                ' The logo is scaled to the picture box's current height and width, and that
                ' scaled copy becomes the shared logo.
                picBoxLogo.BackgroundImage = modLANLADOR.ScaleImage(objNovaSlika, picBoxLogo.Height, picBoxLogo.Width)
                objNovaSlika.Dispose()
                ' The stored logo is the already scaled image, so later enlarge and shrink steps
                ' start from this size and not from the file.
                modLANLADOR.LogoProdavca = picBoxLogo.BackgroundImage



            Catch ex As Exception
                ' Any failure, such as a file that is not an image, only shows a message and
                ' leaves the previous logo in place.
                MsgBox("Došlo je do greške priliko učitavnja slike.")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The logo can only be chosen or shown while printing the logo is switched on.
    ''' </summary>
    Private Sub chkStampajLogo_CheckedChanged(sender As Object, e As EventArgs) Handles chkStampajLogo.CheckedChanged
        If (chkStampajLogo.Checked = True) Then
            btnIzaberi.Enabled = True
            picBoxLogo.Enabled = True

        Else
            btnIzaberi.Enabled = False
            picBoxLogo.Enabled = False

        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Sends the literal text "test" through the escnet helper, which gives a quick check of
        ' the printer link.
        Dim esc As New escnet
        esc.posaljiESCKomandu("test")

    End Sub


    Private Sub PostaviLabelRezoluciju()

    End Sub
    Private Sub btnUvecajTermal_Click(sender As Object, e As EventArgs) Handles btnUvecajTermal.Click

        Try
            tempSlikaTermal = LogoProdavca
        Catch ex As Exception

        End Try
        ' Nothing happens until a thermal logo has been loaded.
        If (Not IsNothing(tempSlikaTermal)) Then

            ' Width and height both grow by 10, so a 100 * 60 logo is requested at 110 * 70. The
            ' aspect ratio drifts slightly with each step.
            logoProdavcaSirina = logoProdavcaSirina + 10
            logoProdavcaVisina = logoProdavcaVisina + 10
            ' Rescaling always starts from LogoProdavca and not from the last result, so repeated
            ' steps do not compound scaling loss.
            tempSlikaTermal = modLANLADOR.ScaleImage(LogoProdavca, logoProdavcaVisina, logoProdavcaSirina)

            picBoxLogo.BackgroundImage = tempSlikaTermal
            ' The label shows the size of the image ScaleImage returned, not the requested
            ' numbers.
            lblRezolucijaTermal.Text = tempSlikaTermal.Width & " * " & tempSlikaTermal.Height
        End If

    End Sub

    Private Sub btnSmanjiTermal_Click(sender As Object, e As EventArgs) Handles btnSmanjiTermal.Click
        Try
            tempSlikaTermal = LogoProdavca
        Catch ex As Exception

        End Try
        If (Not IsNothing(tempSlikaTermal)) Then

            ' Mirrors the enlarge step: both sides shrink by 10 on each click, rescaled from the
            ' stored logo.
            logoProdavcaSirina = logoProdavcaSirina - 10
            logoProdavcaVisina = logoProdavcaVisina - 10
            tempSlikaTermal = modLANLADOR.ScaleImage(LogoProdavca, logoProdavcaVisina, logoProdavcaSirina)

            picBoxLogo.BackgroundImage = tempSlikaTermal
            Try
                lblRezolucijaTermal.Text = tempSlikaTermal.Width & " * " & tempSlikaTermal.Height
            Catch ex As Exception

            End Try
        End If

    End Sub


    Private Sub btnIzaberiA4_Click(sender As Object, e As EventArgs) Handles btnIzaberiA4.Click

        Dim objfileopen As New OpenFileDialog

        With (objfileopen)
            .Title = "Otvorite sliku"
            .InitialDirectory = "C:\"
            .Filter = "Svi fajlovi (*.*)|*.*|Svi fajlovi (*.*)|*.*"
            .FilterIndex = 2
            .RestoreDirectory = True
        End With


        If (objfileopen.ShowDialog = Windows.Forms.DialogResult.OK) Then

            Dim imenaSlike As String
            imenaSlike = objfileopen.FileName

            Try
                Dim objNovaSlika As Image
                objNovaSlika = Image.FromFile(imenaSlike)
                ' The A4 logo is stored separately in LogoA4 and drives only the A4 preview and
                ' its resize buttons.
                picBoxLogoA4.BackgroundImage = modLANLADOR.ScaleImage(objNovaSlika, picBoxLogo.Height, picBoxLogo.Width)
                objNovaSlika.Dispose()
                modLANLADOR.LogoA4 = picBoxLogoA4.BackgroundImage

            Catch ex As Exception
                MsgBox("Došlo je do greške priliko učitavnja slike.")
            End Try
        End If
    End Sub
    Private Sub btnUvecajA4_Click(sender As Object, e As EventArgs) Handles btnUvecajA4.Click

        Try
            tempSlikaA4 = LogoA4
        Catch ex As Exception

        End Try
        If (Not IsNothing(tempSlikaA4)) Then

            ' Uses its own size fields, so resizing the A4 logo never changes the thermal logo's
            ' size.
            logoA4Sirina = logoA4Sirina + 10
            logoA4Visina = logoA4Visina + 10
            tempSlikaA4 = modLANLADOR.ScaleImage(LogoA4, logoA4Visina, logoA4Sirina)

            picBoxLogoA4.BackgroundImage = tempSlikaA4
            lblRezolucijaA4.Text = tempSlikaA4.Width & " * " & tempSlikaA4.Height
        End If

    End Sub

    Private Sub btnUmanjiA4_Click(sender As Object, e As EventArgs) Handles btnUmanjiA4.Click
        Try
            tempSlikaA4 = LogoA4
        Catch ex As Exception

        End Try
        If (Not IsNothing(tempSlikaA4)) Then

            logoA4Sirina = logoA4Sirina - 10
            logoA4Visina = logoA4Visina - 10
            tempSlikaA4 = modLANLADOR.ScaleImage(LogoA4, logoA4Visina, logoA4Sirina)

            picBoxLogoA4.BackgroundImage = tempSlikaA4

            lblRezolucijaA4.Text = tempSlikaA4.Width & " * " & tempSlikaA4.Height
        End If

    End Sub
    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Modifiers must be exactly Control, so Ctrl+Shift+P does not match. Settings are reloaded
        ' only after the PIN dialog closes, so any changes made there take effect.
        If ((e.Modifiers = Keys.Control) AndAlso (e.KeyCode = Keys.P)) Then
            frmPodesavanjePinKod.ShowDialog()
            UcitavanjePodesavanja()

        End If
        ' Ctrl+T toggles the visibility of the test checkbox.
        If ((e.Modifiers = Keys.Control) AndAlso (e.KeyCode = Keys.T)) Then
            If chkTest.Visible = True Then
                chkTest.Visible = False
            Else
                chkTest.Visible = True
            End If

        End If

    End Sub
    Private Sub PokreniDOCUMENTStampu(text As String)
        ' In DOCUMENT mode the text is passed to the document printer only through the shared
        ' tekstPresekDnevni field, so it must be set before printing starts. The ESC path prints
        ' through esc without receiving the argument.
        If NacinStampe = "DOCUMENT" Then
            tekstPresekDnevni = text

            Dim Document As New StampaDocument
            Document.PokreniDocumentTextStampu()
        Else
            esc.StampajTekstPresekDnevni()
        End If

    End Sub

    Public Function VratisESCKomandu(komanda As String) As String
        Try
            ' These are ESC/POS sequences. ESC E n switches emphasis off (0) or on (1), and ESC !
            ' n sets the print mode, where 0 is normal and 16 is double height. "#1", unknown
            ' codes and errors all reset to normal text.
            Select Case komanda
                Case "#1"

                    Return Chr(27) & "E" & Chr(0) & Chr(27) & "!" & Chr(0)

                Case "#2"
                    Return Chr(27) & "E" & Chr(1)
                Case "#3"
                    Return Chr(27) & "!" & Chr(16)
                Case Else
                    Return Chr(27) & "E" & Chr(0) & Chr(27) & "!" & Chr(0)

            End Select

        Catch ex As Exception
            Return Chr(27) & "E" & Chr(0) & Chr(27) & "!" & Chr(0)

        End Try

    End Function

    Private Sub btnKopirajUKlipobord_Click(sender As Object, e As EventArgs) Handles btnKopirajUKlipobord.Click

        ' Without this check, SelectedRows(0) would throw when no invoice is selected.
        If gridRacuni.SelectedRows.Count = 0 Then
            MsgBox("Morate izabrati račun da bi ga kopirali.")
            Exit Sub
        End If

        ' Copies only the first selected row, as Id, Datum, VrstaRacuna and QRURL joined with "#".
        My.Computer.Clipboard.SetText(gridRacuni.SelectedRows(0).Cells("Id").Value & "#" & gridRacuni.SelectedRows(0).Cells("Datum").Value & "#" & gridRacuni.SelectedRows(0).Cells("VrstaRacuna").Value & "#" & gridRacuni.SelectedRows(0).Cells("QRURL").Value)


    End Sub

    Private Sub gridRacuni_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles gridRacuni.RowEnter

        If gridRacuni.SelectedRows.Count > 0 Then
            ' The QR column holds the code as a Base64 image, not as its URL. The URL is shown
            ' separately from QRUrl. The row entered is e.RowIndex; the selection still holds the
            ' row left.
            picQR.Image = modLANLADOR.Base64ToImage(gridRacuni.Rows(e.RowIndex).Cells("QR").Value)
            lblURL.Text = gridRacuni.Rows(e.RowIndex).Cells("QRUrl").Value
            lblIzabraniRacun.Text = gridRacuni.Rows(e.RowIndex).Cells("ID").Value
        End If

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components exists only when the designer created container-owned components, hence
            ' the null check.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally makes sure the base form is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
