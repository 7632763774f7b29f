' Prints fiscal receipts and a plain text report through System.Drawing.Printing. pokrenistampu
' clears the per-job fields and loads the QR image from the server response. It then picks a
' PrintPage handler (the roll layout or one of the A4 layouts), sizes a custom roll page from an
' estimated line count and sends the job to the configured printer. PokreniDocumentTextStampu does
' the same for tekstPresekDnevni with its own handler. The two handlers shown draw a single page,
' because they never set HasMorePages, and place each block by a running vertical offset, so the
' order of the drawing steps matters.
Imports System.Drawing.Printing


Namespace LANLADOR
Partial Public Class StampaDocument
    ''' <summary>
    ''' Per-job state that pokrenistampu resets before every print; tekst keeps the receipt text
    ''' passed in, and qr holds the decoded QR image that the roll handler draws.
    ''' </summary>
    Dim tekst As String
    Dim qr As Image
    Dim ev As PrintPageEventArgs
    Dim offsetA4 As Integer
    ''' <summary>
    ''' Item and tax indices and the four odstampao flags are zeroed or cleared at the start of each
    ''' pokrenistampu call, so a new job does not carry over the previous job's progress.
    ''' </summary>
    Dim indArtikla As Integer
    Dim indPoreza As Integer
    Dim odstampaoheader As Boolean
    Dim odstampaoArtikle As Boolean
    Dim odstampaoPorezIfooter As Boolean
    Dim odstampaoQRkod As Boolean


    ''' <summary>
    ''' No setup is done here; all job state is prepared by pokrenistampu.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Prints one receipt: it resets the job fields, decodes the response's base64
    ''' verificationQRCode into qr, chooses the page handler from A4Stampa and A4.TipA4Stampe, and
    ''' sizes the page. The roll height is estimated from the characters of both racunNizOdDvaSloga
    ''' parts, not from tekstRacuna.
    ''' </summary>
    Sub pokrenistampu(ByVal tekstRacuna As String, ByVal qrcode As Image, racun As VSDCRequestSubmitter.Models.InvoiceRequest, odgovor As VSDCRequestSubmitter.Models.Root)

        Dim font As Font
        Dim visinaStampe As Decimal
        ' The font is built only to read its line height, which the wider-paper height estimate
        ' below uses; 57 mm paper uses a fixed 19 per line instead.
        If SirinaStampe = "57" Then
            font = New Font("Consolas", 7.2, FontStyle.Bold, GraphicsUnit.Point)
            visinaStampe = font.GetHeight()
        Else
            font = New Font("Consolas", 8.4, FontStyle.Bold, GraphicsUnit.Point)
            visinaStampe = font.GetHeight()
        End If
        odstampaoArtikle = False
        odstampaoPorezIfooter = False
        odstampaoQRkod = False
        odstampaoheader = False
        indArtikla = 0
        indPoreza = 0
        tekst = tekstRacuna

        Dim QRGenerator = New QRCoder.QRCodeGenerator()
        Dim qrData = QRGenerator.CreateQrCode(odgovor.verificationUrl, QRCoder.QRCodeGenerator.ECCLevel.M)
        Dim qrCodet = New QRCoder.QRCode(qrData)
        Dim QRimg = qrCodet.GetGraphic(5)
        qr = Base64ToImage(odgovor.verificationQRCode)
        Dim pd As New PrintDocument()

        ' Roll printing always uses StampajRacunDocument_PrintPage; for A4, TipA4Stampe 0, 1 and 2
        ' select the plain, Prireza and Mercedes layouts.
        If A4Stampa = False Then
            AddHandler pd.PrintPage, AddressOf Me.StampajRacunDocument_PrintPage

        Else

            Select Case A4.TipA4Stampe

                Case 0
                    AddHandler pd.PrintPage, AddressOf Me.StampajA4RacunBezHeaderaIfootera
                Case 1
                    AddHandler pd.PrintPage, AddressOf Me.StampajA4RacunPrireza
                Case 2
                    AddHandler pd.PrintPage, AddressOf Me.StampajA4Mercedes
                Case 3

                Case 4

            End Select

        End If
        Dim ukupanTekst = racunNizOdDvaSloga(0).ToString + racunNizOdDvaSloga(1).ToString

        Dim brojNovihLinija As Integer

        Dim ukupnaFinalnaVisinaStampe As Decimal

        If SirinaStampe = "57" Then
            ' Line breaks are stripped and the length divided by 36 characters a line; CInt
            ' rounds, so 710 characters give 19.7, that is 20 lines, and 20 × 19 = 380 hundredths
            ' of an inch of paper. Non-fiscal receipts get 5 extra lines.
            brojNovihLinija = CInt(ukupanTekst.Replace(vbCrLf, String.Empty).Length / 36)
            If (ovoNijeFiskalniRacun = True) Then
                brojNovihLinija = brojNovihLinija + 5
            End If
            ukupnaFinalnaVisinaStampe = brojNovihLinija * 19
        Else
            ' Wider paper fits 40 characters a line and uses the font's line height plus 7.5 as
            ' the pitch for each line.
            brojNovihLinija = CInt(ukupanTekst.Replace(vbCrLf, String.Empty).Length / 40)
            If (ovoNijeFiskalniRacun = True) Then
                brojNovihLinija = brojNovihLinija + 5
            End If
            ukupnaFinalnaVisinaStampe = brojNovihLinija * (visinaStampe + 7.5)
        End If

        ' PaperSize works in hundredths of an inch: 250 wide for 57 mm paper, 270 otherwise. A4
        ' uses a fixed 827 by 1100 page whatever the text length.
        Dim ps As New papersize("Custom", 250, ukupnaFinalnaVisinaStampe)
        Dim psforFullDocument As New papersize("Custom", 270, ukupnaFinalnaVisinaStampe)
        Dim A4Size As New System.Drawing.Printing.PaperSize("A4", 827, 1100)

        If SirinaStampe = "57" Then
            pd.DefaultPageSettings.PaperSize = If(A4Stampa = True, A4Size, ps)
        Else
            pd.DefaultPageSettings.PaperSize = If(A4Stampa = True, A4Size, psforFullDocument)
        End If

        ' StandardPrintController sends the job without showing the printing progress dialog.
        pd.PrintController = New StandardPrintController
        pd.PrinterSettings.PrinterName = If(A4Stampa = True, A4Stampac, POSStampac)
        ' A failed print is reported to the user in a message box instead of being thrown to the
        ' caller.
        Try  'Zbog one piece system
            pd.Print()
        Catch ex As Exception
            MsgBox("Štampanje nije uspelo" & vbNewLine & ex.Message)
        Finally
            ' Runs whether printing succeeded or failed: if the main form's print-mode combo shows
            ' ESC, the shared NacinStampe is set back to ESC.
            If CType(Application.OpenForms("frmMain"), frmMain).cmbNacinStampe.Text = "ESC" Then
                NacinStampe = "ESC"
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Prints tekstPresekDnevni on the POS printer as one roll page. The line count is the text
    ''' length over 36, plus 7 in non-fiscal mode, and the page height is that count times the
    ''' height of a 7.2 pt Consolas line; for example, 1800 characters give 50 lines.
    ''' </summary>
    Public Sub PokreniDocumentTextStampu()

        Dim font As Font

        font = New Font("Consolas", 7.2, FontStyle.Bold, GraphicsUnit.Point)
        Dim visinaStampe As Decimal = font.GetHeight()


        Dim pd As New PrintDocument()


        AddHandler pd.PrintPage, AddressOf Me.StampajDOCUMENTtext_PrintPage

        Dim ukupnaFinalnaVisinaStampe As Decimal

        Dim brojNovihLinija = CInt(tekstPresekDnevni.Length / 36)

        If (ovoNijeFiskalniRacun = True) Then
            brojNovihLinija = brojNovihLinija + 7
        End If

        ukupnaFinalnaVisinaStampe = brojNovihLinija * visinaStampe

        Dim ps As New papersize("Custom", 250, ukupnaFinalnaVisinaStampe)

        pd.DefaultPageSettings.PaperSize = ps
        pd.PrintController = New StandardPrintController
        pd.PrinterSettings.PrinterName = POSStampac
        Try
            pd.Print()
        Catch ex As Exception
            MsgBox("Štampanje nije uspelo" & vbNewLine & ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Draws the whole of tekstPresekDnevni in bold Monoid into one box at y = 10. The regular
    ''' Monoid font, which is smaller on KinezStampac printers, only sets the line height used to
    ''' size that box.
    ''' </summary>
    Private Sub StampajDOCUMENTtext_PrintPage(sender As Object, e As Printing.PrintPageEventArgs)


        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        Dim fontOsnovni As Font

        Dim visinaStampe As Decimal
        If KinezStampac = True Then
            fontOsnovni = New Font("Monoid", 6.65, FontStyle.Regular, GraphicsUnit.Point)
        Else
            fontOsnovni = New Font("Monoid", 7.1, FontStyle.Regular, GraphicsUnit.Point)
        End If

        visinaStampe = fontOsnovni.GetHeight()

        Dim fontZaBold As Font = New Font("Monoid", 6.7, FontStyle.Bold, GraphicsUnit.Point)

        Dim leftTopStringFormat As New StringFormat(StringFormatFlags.NoClip)
        leftTopStringFormat.Alignment = StringAlignment.Near
        leftTopStringFormat.LineAlignment = StringAlignment.Near

        Dim ukupnaVisinaHeader As Decimal = 0

        Dim brLinija As Decimal = 0
        ' Unlike the job sizing, this count is not rounded and gets one extra line, so 1800
        ' characters give a box 51 lines tall.
        brLinija = tekstPresekDnevni.Length / 36

        ukupnaVisinaHeader = ((brLinija + 1) * visinaStampe)

        e.Graphics.DrawString(
  tekstPresekDnevni,
 fontZaBold,
    Brushes.Black,
   New Rectangle(0, 10, 325, System.Convert.ToInt32(ukupnaVisinaHeader)),
 leftTopStringFormat)

    End Sub
    ''' <summary>
    ''' Draws one roll receipt from top to bottom: the header line, racunNizOdDvaSloga(0), a
    ''' non-fiscal notice or a separator, racunNizOdDvaSloga(1) without its last 42 characters, the
    ''' QR image and a footer. Invoice and transaction types come from the shared
    ''' zadnjiPoslatiRacun.
    ''' </summary>
    Private Sub StampajRacunDocument_PrintPage(ByVal sender As System.Object, ByVal e As PrintPageEventArgs)

        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        Dim fontOsnovni As Font
        Dim qrSize As Integer
        Dim visinaStampe As Decimal
        ' 57 mm paper uses bold Consolas, smaller on KinezStampac printers, and a 180 QR; wider
        ' paper uses regular 8.4 pt and a 200 QR.
        If SirinaStampe = "57" Then


            If KinezStampac = True Then
                fontOsnovni = New Font("Consolas", 6.65, FontStyle.Bold, GraphicsUnit.Point)
            Else
                fontOsnovni = New Font("Consolas", 7.1, FontStyle.Bold, GraphicsUnit.Point)
            End If

            visinaStampe = fontOsnovni.GetHeight()


            qrSize = 180
        Else
            fontOsnovni = New Font("Consolas", 8.4, FontStyle.Regular, GraphicsUnit.Point)
            visinaStampe = fontOsnovni.GetHeight()
            qrSize = 200
        End If
        Dim fontZaBold As Font = New Font("Consolas", 8.4, FontStyle.Regular, GraphicsUnit.Point)

        Dim fontNaziva As Font = New Font("Consolas", 10, FontStyle.Regular, GraphicsUnit.Point)
        Dim fontUkupna As Font = New Font("Consolas", 9, FontStyle.Regular, GraphicsUnit.Point)

        Dim leftTopStringFormat As New StringFormat(StringFormatFlags.NoClip)
        leftTopStringFormat.Alignment = StringAlignment.Near
        leftTopStringFormat.LineAlignment = StringAlignment.Near

        ' Line breaks are removed so that only printable characters count toward the height
        ' estimates.
        Dim ukupanTekstZaStampu = racunNizOdDvaSloga(0).ToString.Replace(vbCrLf, "") + racunNizOdDvaSloga(1).ToString.Replace(vbCrLf, "")
        Dim zaglavlje = racunNizOdDvaSloga(0).ToString.Replace(vbCrLf, "")
        Dim ostatakTekstaPosleZaglavlja = racunNizOdDvaSloga(1).ToString.Replace(vbCrLf, "")
        Dim zaglavljeVelicina As Integer = zaglavlje.Length
        ' Remove throws unless this text still has at least 42 characters; the last 42 are left
        ' out of the estimate and of the printed body.
        Dim sablonString = ostatakTekstaPosleZaglavlja.Remove(ostatakTekstaPosleZaglavlja.Length - 42)
        Dim sablonVelicinaNova As Integer = sablonString.Length

        Dim brojLinijaZaglavlje As Decimal = 0
        brojLinijaZaglavlje = zaglavljeVelicina

        Dim brojLinijaSablon As Decimal = 0
        brojLinijaSablon = sablonVelicinaNova
        ' A non-fiscal receipt reserves one more full line, 36 or 40 characters, for its extra
        ' notice.
        If ovoNijeFiskalniRacun = True Then
            brojLinijaSablon = brojLinijaSablon + If(SirinaStampe = "57", 36, 40)
        End If

        Dim brLinijaZaglavlje As Decimal = 0
        Dim brLinija As Decimal = 0
        Dim ukupnaVisina As Decimal = 0


        If SirinaStampe = "57" Then
            brLinijaZaglavlje = brojLinijaZaglavlje / 36
            brLinija = brojLinijaSablon / 36
        Else
            brLinijaZaglavlje = brojLinijaZaglavlje / 40
            brLinija = brojLinijaSablon / 40
        End If
        ' Line counts get a 4 % margin and each height one more line. On 57 mm, a 360-character
        ' header gives 10 × 1.04 = 10.4 lines, so its box is 11.4 line heights tall.
        brLinijaZaglavlje = brLinijaZaglavlje * 1.04
        brLinija = brLinija * 1.04
        Dim ukupnaVisinaZaglavlja As Decimal = ((brLinijaZaglavlje + 1) * visinaStampe)
        Dim ukupnaVisinaHeader As Decimal = ((brLinija + 1) * visinaStampe)

        ' ProForma, Training and Copy invoices, the not-fiscal ones, use the True variant of the
        ' header. Every other type uses the False variant.
        If zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.ProForma Or zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Training Or zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Copy Then
            e.Graphics.DrawString(
              VratiHeaderFiskalniNeFiskalni(True),
 If(SirinaStampe = "57", fontOsnovni, fontZaBold),
    Brushes.Black,
   New Rectangle(0, 0, 325, 20),
 leftTopStringFormat)   'Promenia je sa 10 na 20

            ukupnaVisina = ukupnaVisina + 5
        Else

            e.Graphics.DrawString(
        VratiHeaderFiskalniNeFiskalni(False),
 If(SirinaStampe = "57", fontOsnovni, fontZaBold),
    Brushes.Black,
   New Rectangle(0, 0, 325, 20),
 leftTopStringFormat)   'Promenia je sa 10 na 20


        End If

        ' The first part is drawn with its line breaks kept, starting at y = 10.
        e.Graphics.DrawString(
  racunNizOdDvaSloga(0).ToString,
 fontOsnovni,
    Brushes.Black,
   New Rectangle(0, 10, 325, System.Convert.ToInt32(ukupnaVisinaZaglavlja)),
 leftTopStringFormat)   'Promenia je sa 10 na 20


        ' The next block starts at the first part's estimated height. Non-fiscal receipts draw
        ' their notice there and then skip three lines; fiscal receipts draw a separator whose
        ' width follows BrojKaraktera.
        If ovoNijeFiskalniRacun = True Then

            ukupnaVisina = ukupnaVisinaZaglavlja
            Dim NEfiskalni = VratiNeFiskalni()
            e.Graphics.DrawString(
                            NEfiskalni,
                    If(SirinaStampe = "57", fontUkupna, fontNaziva),
                    Brushes.Black,
                    New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 60),
                    leftTopStringFormat) ' promenio 60 sa 20
            ukupnaVisina = ukupnaVisinaZaglavlja + (visinaStampe * 3)
        Else
            ukupnaVisina = ukupnaVisinaZaglavlja

            ' The separator follows BrojKaraktera rather than SirinaStampe; these are two separate
            ' settings.
            If BrojKaraktera = "36" Then
                e.Graphics.DrawString(
                                "====================================" & vbCrLf,
                        fontZaBold,
                         Brushes.Black,
                        New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 60),
                        leftTopStringFormat) ' promenio 60 sa 20
            Else
                e.Graphics.DrawString(
                              "========================================" & vbCrLf,
                        fontOsnovni,
                         Brushes.Black,
                        New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 60),
                        leftTopStringFormat) ' promenio 60 sa 20
            End If

        End If

        ' Here Remove works on the raw text with its line breaks, so the raw second part must hold
        ' at least 42 characters. The body is drawn from the current offset.
        e.Graphics.DrawString(
  racunNizOdDvaSloga(1).ToString.Remove(racunNizOdDvaSloga(1).Length - 42),
 fontOsnovni,
    Brushes.Black,
   New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, System.Convert.ToInt32(brojLinijaSablon)),
 leftTopStringFormat)
        ' The QR offset is recomputed from the two estimated heights, header plus body, and not
        ' from where the drawn text actually ends; non-fiscal receipts add two more lines.
        ukupnaVisina = ukupnaVisinaZaglavlja + ukupnaVisinaHeader
        If ovoNijeFiskalniRacun = True Then
            ukupnaVisina = ukupnaVisina + (visinaStampe * 2)
        End If


        ' Square image of qrSize, indented 5 when BrojKaraktera is 36 and 29 otherwise.
        e.Graphics.DrawImage(
                       qr,
               New Rectangle(If(BrojKaraktera = "36", 5, 29),
                             System.Convert.ToInt32(ukupnaVisina),
                             qrSize,
                             qrSize))
        ' Moves past the QR by its size plus 5.
        If SirinaStampe = "57" Then
            ukupnaVisina = ukupnaVisina + 185
        Else
            ukupnaVisina = ukupnaVisina + 205
        End If
        ' On the Copy of a Refund, the customer signature line is printed only while
        ' KOPIJAREFUNDACIJA is set. The flag is cleared right after drawing, so a later page or
        ' copy does not repeat it.
        If zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Copy And zadnjiPoslatiRacun.TransactionType = VSDCRequestSubmitter.Models.TransactionType.Refund Then

            ' Both widths print the True footer variant; after a signature the offset grows by 12
            ' on 57 mm and by 20 on wider paper.
            If SirinaStampe = "57" Then
                If KOPIJAREFUNDACIJA = True Then
                    e.Graphics.DrawString(
                                        " Потпис купца: " & "____________________ ",
                        fontOsnovni,
                        Brushes.Black,
                        New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 20),
                        leftTopStringFormat)

                    ukupnaVisina = ukupnaVisina + If(SirinaStampe = "57", 12, 20)
                    KOPIJAREFUNDACIJA = False
                End If

                e.Graphics.DrawString(
                                            VratiFooterFiskalniNeFiskalni(True),
                            If(SirinaStampe = "57", fontOsnovni, fontZaBold),
                            Brushes.Black,
                            New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 20),
                            leftTopStringFormat)   'Promenia je sa 10 na 20
            Else
                If KOPIJAREFUNDACIJA = True Then
                    e.Graphics.DrawString(
                                    "  Потпис купца: " & "______________________  ",
                    fontOsnovni,
                    Brushes.Black,
                    New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 20),
                    leftTopStringFormat)

                    ukupnaVisina = ukupnaVisina + If(SirinaStampe = "57", 12, 20)
                    KOPIJAREFUNDACIJA = False
                End If
                e.Graphics.DrawString(
                                            VratiFooterFiskalniNeFiskalni(True),
                            If(SirinaStampe = "57", fontOsnovni, fontZaBold),
                            Brushes.Black,
                            New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 20),
                            leftTopStringFormat)   'Promenia je sa 10 na 20
            End If
        Else

            ' Reached only for ProForma, Training, or a Copy that is not a refund.
            If zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.ProForma Or zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Training Or zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Copy Then

                ' ProForma, Training and Copy footers start 12 units lower on 57 mm and 9 units
                ' lower on wider paper.
                ukupnaVisina = ukupnaVisina + If(SirinaStampe = "57", 12, 9)

                e.Graphics.DrawString(
                                     VratiFooterFiskalniNeFiskalni(True),
                 If(SirinaStampe = "57", fontOsnovni, fontZaBold),
                    Brushes.Black,
                    New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 20),
                    leftTopStringFormat)   'Promenia je sa 10 na 20

            Else
                ' Fiscal invoice types: on 57 mm a pending KOPIJAREFUNDACIJA signature is drawn
                ' and cleared before the footer. On wider paper no signature is drawn, and the
                ' footer moves down 10.
                If SirinaStampe = "57" Then
                    If KOPIJAREFUNDACIJA = True Then
                        e.Graphics.DrawString(
                                              "  Потпис купца: " & "______________________  ",
                                                          fontOsnovni,
                                                          Brushes.Black,
                                                          New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 20),
                                                          leftTopStringFormat)

                        ukupnaVisina = ukupnaVisina + If(SirinaStampe = "57", 12, 20)
                        KOPIJAREFUNDACIJA = False
                    End If

                    e.Graphics.DrawString(
                    VratiFooterFiskalniNeFiskalni(False),
                     fontOsnovni,
                        Brushes.Black,
                        New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 20),
                        leftTopStringFormat)   'Promenia je sa 10 na 20
                Else
                    ukupnaVisina = ukupnaVisina + If(SirinaStampe = "57", 10, 10)
                    e.Graphics.DrawString(
                       VratiFooterFiskalniNeFiskalni(False),
                        fontOsnovni,
                           Brushes.Black,
                           New Rectangle(0, System.Convert.ToInt32(ukupnaVisina), 325, 20),
                           leftTopStringFormat)   'Promenia je sa 10 na 20


                End If
            End If
        End If


    End Sub
End Class
End Namespace
