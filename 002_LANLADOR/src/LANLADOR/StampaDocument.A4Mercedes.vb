' Prints an A4 service invoice through a PrintPage handler: a letterhead with logo, the customer
' block, a grid of order and vehicle boxes, seller and fiscal data, an item table, totals with
' payments, a tax breakdown and a QR image, a fiscal footer, and finally summary rows, optional
' text fields and payment instructions. Everything is placed top-down by the shared vertical
' cursor offsetA4, which is reset to 20 on each call and then moved either directly or through
' calls to offset. The print framework calls the handler again for each page while HasMorePages is
' True, so the fields indArtikla, odstampaoArtikle and odstampaoPorezIfooter carry progress
' between calls. On every page the header part is drawn again, the item loop resumes at
' indArtikla, and the totals block is drawn only once. Item lines, payments and buyer fields come
' from zadnjiPoslatiRacun; totals, tax items, counters and seller data come from
' zadnjiVraceniRacunPFR; layout texts come from modA4PODACI and modOPCIONAPOLJAA4.
Imports System.Drawing.Printing

Namespace LANLADOR


Partial Public Class StampaDocument
    ''' <summary>
    ''' Each call draws one page. Page-break points exit early with HasMorePages = True, and only
    ''' the last statement sets HasMorePages to False.
    ''' </summary>
    Private Sub StampajA4Mercedes(sender As Object, e As PrintPageEventArgs)
        ' The cursor is reset on every call, so each page starts its header at the same height,
        ' whatever value the previous page left in offsetA4.
        offsetA4 = 20
        Dim CentriranjeStringFormat As New StringFormat(StringFormatFlags.NoClip)
        CentriranjeStringFormat.Alignment = StringAlignment.Center
        CentriranjeStringFormat.LineAlignment = StringAlignment.Center

        ' Left margin for most text. Full-width rules run from this x to PaperSize.Width minus the
        ' same margin, so they are centred on the paper.
        Dim offsetPocetak As Integer = 25

        ' Usable width: the paper width minus 60 (25 left, 35 right). With a width of 827 this
        ' gives 767, and the totals separator lines end at sirina + offsetPocetak = 792.
        Dim sirina As Integer = e.PageSettings.PaperSize.Width - (offsetPocetak + 35)
        Dim NearStringFormat As New StringFormat(StringFormatFlags.NoClip)
        NearStringFormat.Alignment = StringAlignment.Near
        NearStringFormat.LineAlignment = StringAlignment.Near

        Dim FarStringFormat As New StringFormat(StringFormatFlags.NoClip)
        FarStringFormat.Alignment = StringAlignment.Far

        ' One-unit black pen used for the rules that get a white gap for a centred title.
        Dim linijapen As New Pen(Brushes.Black)

        ' Stores the current event args in the shared field ev, so other members of the class can
        ' reach the same page.
        ev = e
#Region "Fontovi"
        ' The numbers in these names are not the point sizes: fnt12 is 9 pt regular, fnt12B 9 pt
        ' bold, font13 11 pt, font14 12 pt bold, fnt19 14 pt, and fnt8 7 pt.
        Dim fnt8 As New Drawing.Font("CorpoS", 7, System.Drawing.FontStyle.Regular, GraphicsUnit.Point)
        Dim fnt12 As New Drawing.Font("CorpoS", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point)
        Dim fnt12B As New Drawing.Font("CorpoS", 9, System.Drawing.FontStyle.Bold, GraphicsUnit.Point)
        Dim font13 As New Drawing.Font("CorpoS", 11, System.Drawing.FontStyle.Regular, GraphicsUnit.Point)
        Dim font14 As New Drawing.Font("CorpoS", 12, System.Drawing.FontStyle.Bold, GraphicsUnit.Point)
        Dim fnt19 As New Drawing.Font("CorpoS", 14, System.Drawing.FontStyle.Regular, GraphicsUnit.Point)
#End Region

        ' One row height is the line spacing of the 9-point font from Font.GetHeight. Nearly every
        ' vertical step below is a multiple of it, so changing fnt12 respaces the whole page.
        Dim visina_reda As Decimal = fnt12.GetHeight
        ' Contact footer, centred in a band 30 units above the bottom edge of the paper. It is
        ' placed from PaperSize, not from the cursor, so it sits at the same spot on every page.
        e.Graphics.DrawString("www.primer.example; e-mail: office@primer.example; tel/fax +381 (0)00 000 000. 000001, 000 002 dokument izradio: 2", fnt8, Brushes.Black, New Drawing.Rectangle(offsetPocetak, e.PageSettings.PaperSize.Height - 30, e.PageSettings.PaperSize.Width - 25, visina_reda), CentriranjeStringFormat)


        ' A second cursor only for the letterhead lines. It starts at the same height as the logo
        ' but moves separately, so the right-aligned lines sit next to the logo rather than under
        ' it.
        Dim OREZProgramiMemorandum = offsetA4

        ' Each of the six letterhead lines is drawn only when it is neither Nothing nor empty. A
        ' skipped line takes no space, so the lines after it move up. Each drawn line is
        ' right-aligned in a 200-wide box at x = 600 and moves the letterhead cursor down by one
        ' 11-pt line.
        If Not IsNothing(modLANLADOR.modA4PODACI.Memorandum1Linija) Then
            If modLANLADOR.modA4PODACI.Memorandum1Linija <> "" Then
                e.Graphics.DrawString(modLANLADOR.modA4PODACI.Memorandum1Linija, font13, Brushes.Black, New Rectangle(600, OREZProgramiMemorandum, 200, visina_reda * 2), FarStringFormat)
                OREZProgramiMemorandum = OREZProgramiMemorandum + font13.GetHeight
            End If
        End If
        If Not IsNothing(modLANLADOR.modA4PODACI.Memorandum2Linija) Then
            If modLANLADOR.modA4PODACI.Memorandum2Linija <> "" Then
                e.Graphics.DrawString(modLANLADOR.modA4PODACI.Memorandum2Linija, font13, Brushes.Black, New Rectangle(600, OREZProgramiMemorandum, 200, visina_reda * 2), FarStringFormat)
                OREZProgramiMemorandum = OREZProgramiMemorandum + font13.GetHeight
            End If
        End If
        If Not IsNothing(modLANLADOR.modA4PODACI.Memorandum3Linija) Then
            If modLANLADOR.modA4PODACI.Memorandum3Linija <> "" Then
                e.Graphics.DrawString(modLANLADOR.modA4PODACI.Memorandum3Linija, font13, Brushes.Black, New Rectangle(600, OREZProgramiMemorandum, 200, visina_reda * 2), FarStringFormat)
                OREZProgramiMemorandum = OREZProgramiMemorandum + font13.GetHeight
            End If
        End If
        If Not IsNothing(modLANLADOR.modA4PODACI.Memorandum4Linija) Then
            If modLANLADOR.modA4PODACI.Memorandum4Linija <> "" Then
                e.Graphics.DrawString(modLANLADOR.modA4PODACI.Memorandum4Linija, font13, Brushes.Black, New Rectangle(600, OREZProgramiMemorandum, 200, visina_reda * 2), FarStringFormat)
                OREZProgramiMemorandum = OREZProgramiMemorandum + font13.GetHeight
            End If
        End If
        If Not IsNothing(modLANLADOR.modA4PODACI.Memorandum5Linija) Then
            If modLANLADOR.modA4PODACI.Memorandum5Linija <> "" Then
                e.Graphics.DrawString(modLANLADOR.modA4PODACI.Memorandum5Linija, font13, Brushes.Black, New Rectangle(600, OREZProgramiMemorandum, 200, visina_reda * 2), FarStringFormat)
                OREZProgramiMemorandum = OREZProgramiMemorandum + font13.GetHeight
            End If
        End If
        If Not IsNothing(modLANLADOR.modA4PODACI.Memorandum6Linija) Then
            If modLANLADOR.modA4PODACI.Memorandum6Linija <> "" Then
                e.Graphics.DrawString(modLANLADOR.modA4PODACI.Memorandum6Linija, font13, Brushes.Black, New Rectangle(600, OREZProgramiMemorandum, 200, visina_reda * 2), FarStringFormat)
                OREZProgramiMemorandum = OREZProgramiMemorandum + font13.GetHeight
            End If
        End If
        ' Centres the logo horizontally. For a paper width of 827 and a logo 300 wide: 413.5 - 150
        ' = 263.5, which VB rounds to 264 when it converts to Integer.
        Dim LogoA4xpos As Integer = (e.PageSettings.PaperSize.Width / 2) - (modLANLADOR.LogoA4.Width / 2)
        e.Graphics.DrawImage(modLANLADOR.LogoA4, LogoA4xpos, offsetA4, modLANLADOR.LogoA4.Width, modLANLADOR.LogoA4.Height)
        ' The main cursor moves below the logo only. The height of the letterhead lines is not
        ' included.
        offsetA4 += modLANLADOR.LogoA4.Height


        ' The offset calls from here on are the other way the cursor moves. This one sits just
        ' above the double rule that follows.
        offset(visina_reda - 10, False)

        'IZMENA!
        e.Graphics.DrawLine(New Pen(Color.Black, 2), New Point(offsetPocetak, offsetA4 + 12), New Point((e.PageSettings.PaperSize.Width - (offsetPocetak)), offsetA4 + 12))
        e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(offsetPocetak, offsetA4 + 16), New Point((e.PageSettings.PaperSize.Width - (offsetPocetak)), offsetA4 + 16))
        ' Four row heights of blank space in total separate the double rule from the customer
        ' block.
        offsetA4 = offsetA4 + visina_reda

        offsetA4 = offsetA4 + visina_reda
        offsetA4 = offsetA4 + visina_reda * 2

        ' Remembers the top of the customer block, so the boxes in the right half of the page
        ' start level with the word "Kupac".
        Dim offsetZaPrveKolone As Integer = offsetA4
        offset(visina_reda - 10, False)
        e.Graphics.DrawString("Kupac: ", fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString(modLANLADOR.modA4PODACI.kupac, fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString(modLANLADOR.modA4PODACI.Adresa, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString(modLANLADOR.modA4PODACI.postanskiBrIGrad, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString("PIB:", fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        ' Values in the PIB and registration-number rows start 60 units right of their labels, so
        ' both rows share one value column.
        e.Graphics.DrawString(modLANLADOR.modA4PODACI.pib, fnt12B, Brushes.Black, New Rectangle((offsetPocetak + 60), offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString("Matični br: ", fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        e.Graphics.DrawString(modLANLADOR.modA4PODACI.maticnibroj, fnt12B, Brushes.Black, New Rectangle((offsetPocetak + 60), offsetA4, 485, visina_reda), NearStringFormat)
        ' Two row heights after the last customer row. The vehicle grid below is positioned from
        ' this cursor value.
        offsetA4 = offsetA4 + visina_reda * 2

        ' The order boxes start at half the paper width: 827 / 2 = 413.5, converted to 414. The
        ' first row has boxes 180, 130 and 80 wide, laid side by side by adding each width to
        ' offsetZaKolone.
        Dim offsetZaKolone As Integer = (e.PageSettings.PaperSize.Width / 2)
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 180, 30))
        e.Graphics.DrawString("INTERNI BR: 204042", font14, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 7), 220, 30), NearStringFormat)
        offsetZaKolone = offsetZaKolone + 180


        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 130, 30))
        ' Each box is 30 high, with a 7-pt caption at its top and the value in a 20-high band
        ' starting 13 below the top. The boxes in this grid follow the same pattern.
        e.Graphics.DrawString("Datum računa:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 130, 20))
        ' The invoice date is the fiscal timestamp of the response, printed with its default
        ' ToString format.
        e.Graphics.DrawString(modLANLADOR.zadnjiVraceniRacunPFR.sdcDateTime.ToString(), fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 130, 20), CentriranjeStringFormat)
        offsetZaKolone = offsetZaKolone + 130

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 80, 30))
        e.Graphics.DrawString("Valuta plaćanja:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 80, 20))
        e.Graphics.DrawString(modLANLADOR.modOPCIONAPOLJAA4.Valuta, fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 80, 20), CentriranjeStringFormat)
        ' Back to the half-page x for the second row of order boxes, which lies directly under the
        ' first row (offsetZaPrveKolone + 30).
        offsetZaKolone = (e.PageSettings.PaperSize.Width / 2)

        offsetZaPrveKolone = offsetZaPrveKolone + 30
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 70, 30))
        e.Graphics.DrawString("Radni nalog:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 70, 20))
        e.Graphics.DrawString("208641", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 70, 20), CentriranjeStringFormat)
        offsetZaKolone = offsetZaKolone + 70

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 190, 30))
        e.Graphics.DrawString("Datum i vreme prijema", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 190, 20))
        e.Graphics.DrawString("28/2/2022 11:59:11 AM", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 190, 20), CentriranjeStringFormat)
        offsetZaKolone = offsetZaKolone + 190

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 130, 30))
        e.Graphics.DrawString("Termin", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 130, 20))
        e.Graphics.DrawString("28/2/2022", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 130, 20), CentriranjeStringFormat)
        ' The vehicle grid starts 20 below the customer block, not below the order boxes. It spans
        ' the full width: four boxes 260, 140, 230 and 145 wide from x = 25, ending at x = 800.
        offsetZaPrveKolone = offsetA4 + 20
        offsetZaKolone = offsetPocetak
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 260, 30))
        e.Graphics.DrawString("Prijemni referent:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 260, 20))
        e.Graphics.DrawString("Primer Servis", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 260, 20), NearStringFormat)
        offsetZaKolone = offsetZaKolone + 260
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 140, 30))
        e.Graphics.DrawString("Reg. broj:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 140, 20))
        e.Graphics.DrawString("BG 1941DC", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 140, 20), NearStringFormat)
        offsetZaKolone = offsetZaKolone + 140

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 230, 30))
        e.Graphics.DrawString("Ident. broj vozila:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 230, 20))
        e.Graphics.DrawString("WDB89670251L939826", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 230, 20), NearStringFormat)
        offsetZaKolone = offsetZaKolone + 230

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 145, 30))
        e.Graphics.DrawString("Tip:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 145, 20))
        e.Graphics.DrawString("ATEGO", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 145, 20), NearStringFormat)
        ' Second grid row: the same four column widths, 30 lower, so its boxes line up under the
        ' first row.
        offsetZaKolone = offsetPocetak
        offsetZaPrveKolone = offsetZaPrveKolone + 30
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 260, 30))
        e.Graphics.DrawString("Kontakt vozača:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 260, 20))
        e.Graphics.DrawString("", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 260, 20), NearStringFormat)
        offsetZaKolone = offsetZaKolone + 260

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 140, 30))
        e.Graphics.DrawString("Stanje km", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 140, 20))
        e.Graphics.DrawString("598848", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 140, 20), NearStringFormat)
        offsetZaKolone = offsetZaKolone + 140

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 230, 30))
        e.Graphics.DrawString("Broj motora:", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 230, 20))
        e.Graphics.DrawString("934911C0028288", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 230, 20), NearStringFormat)
        offsetZaKolone = offsetZaKolone + 230

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 145, 30))
        e.Graphics.DrawString("Prva registracija", fnt8, Brushes.Black, New Rectangle(offsetZaKolone, offsetZaPrveKolone, 145, 20))
        e.Graphics.DrawString("15/09/2015", fnt12, Brushes.Black, New Rectangle(offsetZaKolone, (offsetZaPrveKolone + 13), 145, 20), NearStringFormat)

        ' Below the grid: second-row top plus 30 for the box height plus 20 for a gap.
        offsetA4 = offsetZaPrveKolone + 50
        e.Graphics.DrawLine(linijapen, New Point(offsetPocetak, offsetA4 + 9), New Point((e.PageSettings.PaperSize.Width - (offsetPocetak)), offsetA4 + 9))

        ' A white rectangle blanks the middle of the rule just drawn so the centred title sits in
        ' a gap. The title box runs from x = 180 with width 490, so its centre is 425. A
        ' 23-character title gets the 180-wide gap at 335 to 515 (centre 425); any other length
        ' gets the narrower 135-wide gap at 360 to 495.
        If PrvaLinijaStampe.Length = 23 Then
            Dim RectanguleSrediniPrveLinije = New Rectangle(335, offsetA4, 180, 20)
            e.Graphics.DrawRectangle(Pens.White, RectanguleSrediniPrveLinije)
            e.Graphics.FillRectangle(Brushes.White, RectanguleSrediniPrveLinije)
        Else
            Dim RectanguleSrediniPrveLinije = New Rectangle(360, offsetA4, 135, 20)
            e.Graphics.DrawRectangle(Pens.White, RectanguleSrediniPrveLinije)
            e.Graphics.FillRectangle(Brushes.White, RectanguleSrediniPrveLinije)
        End If
        e.Graphics.DrawString(PrvaLinijaStampe, fnt12, Brushes.Black, New Rectangle(offsetPocetak + 155, offsetA4, 490, visina_reda + 5), CentriranjeStringFormat)


        ' The title row is 5 taller than a normal row, matching the title box height.
        offsetA4 = offsetA4 + visina_reda + 5
        ' Seller rows, each prefixed with its label and drawn one row height apart.
        e.Graphics.DrawString("PIB: " + zadnjiVraceniRacunPFR.tin, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString("Preduzeće: " + zadnjiVraceniRacunPFR.businessName, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString("Mesto prodaje: " + zadnjiVraceniRacunPFR.locationName, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString("Adresa: " + zadnjiVraceniRacunPFR.address, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString("Opština: " + zadnjiVraceniRacunPFR.district, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        ' The cashier row appears only when Cashier is not Nothing. The cursor moves before the
        ' draw, so a missing cashier leaves no blank row.
        If Not IsNothing(zadnjiPoslatiRacun.Cashier) Then
            offsetA4 = offsetA4 + visina_reda
            e.Graphics.DrawString("Kasir: " + zadnjiPoslatiRacun.Cashier, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        End If
        offsetA4 = offsetA4 + visina_reda
        e.Graphics.DrawString("Esir broj: " + zadnjiPoslatiRacun.InvoiceNumber, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)

        ' Each optional buyer or reference row follows the same rule: move down only when the
        ' value is present, then draw. The reference date row uses the same condition as the
        ' reference number row.
        If Not IsNothing(zadnjiPoslatiRacun.BuyerId) Then
            offset(visina_reda, False)
            e.Graphics.DrawString("ID kupca: " + zadnjiPoslatiRacun.BuyerId, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        End If

        If Not IsNothing(zadnjiPoslatiRacun.BuyerCostCenterId) Then
            offset(visina_reda, False)
            e.Graphics.DrawString("Opciono polje kupca: " + zadnjiPoslatiRacun.BuyerCostCenterId, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        End If

        If Not IsNothing(zadnjiPoslatiRacun.ReferentDocumentNumber) Then
            offset(visina_reda, False)

            e.Graphics.DrawString("Referentni broj: " + zadnjiPoslatiRacun.ReferentDocumentNumber, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        End If

        If Not IsNothing(zadnjiPoslatiRacun.ReferentDocumentNumber) Then
            offset(visina_reda, False)

            e.Graphics.DrawString("Referentni datum: " + zadnjiPoslatiRacun.ReferentDocumentDT, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        End If
        If Not IsNothing(zadnjiPoslatiRacun.DateAndTimeOfIssue) Then
            offset(visina_reda, False)

            e.Graphics.DrawString("Esir vreme: " + zadnjiPoslatiRacun.DateAndTimeOfIssue, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 485, visina_reda), NearStringFormat)
        End If
        ' The invoice-type text is centred in the same 490-wide box as the title above.
        offset(visina_reda, False)
        e.Graphics.DrawString(VrstaRacunaTekst, fnt12, Brushes.Black, New Rectangle(offsetPocetak + 155, offsetA4, 490, visina_reda), CentriranjeStringFormat)
        offset(visina_reda, False)


        'IZMENA!
        e.Graphics.DrawLine(New Pen(Color.Black, 2), New Point(offsetPocetak, offsetA4 + 12), New Point((e.PageSettings.PaperSize.Width - (offsetPocetak)), offsetA4 + 12))
        ' The thick rule is at the cursor + 12 before this step; the thin rule is 12 below the
        ' moved cursor, so the two form a double rule.
        offset(visina_reda - 10, False)
        e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(offsetPocetak, offsetA4 + 12), New Point((e.PageSettings.PaperSize.Width - (offsetPocetak)), offsetA4 + 12))

        offset(visina_reda, False)
        ' Column x positions and widths of the item table: number 25/52, ID 75/70, name 145/245,
        ' unit 380/60, quantity 430/60, price 490/80, VAT % 570/50, VAT 620/80, total 690/100. The
        ' item rows below repeat these numbers, so a column change must be made in both places.
        e.Graphics.DrawString("Red. br.", fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 52, visina_reda), NearStringFormat)

        e.Graphics.DrawString("ID", fnt12, Brushes.Black, New Rectangle(75, offsetA4, 70, visina_reda), CentriranjeStringFormat)
        e.Graphics.DrawString("Naziv", fnt12, Brushes.Black, New Rectangle(75 + 70, offsetA4, 245, visina_reda), NearStringFormat)

        e.Graphics.DrawString("JM", fnt12, Brushes.Black, New Rectangle(380, offsetA4, 60, visina_reda), CentriranjeStringFormat)
        e.Graphics.DrawString("Količina", fnt12, Brushes.Black, New Rectangle(430, offsetA4, 60, visina_reda), FarStringFormat)
        e.Graphics.DrawString("Cena", fnt12, Brushes.Black, New Rectangle(490, offsetA4, 80, visina_reda), FarStringFormat)
        e.Graphics.DrawString("PDV %", fnt12, Brushes.Black, New Rectangle(570, offsetA4, 50, visina_reda), FarStringFormat)
        e.Graphics.DrawString("PDV", fnt12, Brushes.Black, New Rectangle(620, offsetA4, 80, visina_reda), FarStringFormat)
        e.Graphics.DrawString("Ukupno", fnt12, Brushes.Black, New Rectangle(690, offsetA4, 100, visina_reda), FarStringFormat)

        ' Three extra units so the thin line under the header does not touch the header text.
        offset(visina_reda + 3, False)

        e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(offsetPocetak, offsetA4), New Point(e.PageSettings.PaperSize.Width - offsetPocetak, offsetA4))

        ' Marks that the column header has been drawn. This handler sets the flag but does not
        ' read it.
        odstampaoheader = True


        ' The table rows are drawn only until every item has been printed. On later pages the code
        ' skips straight to the totals, while the header and column titles above are still drawn
        ' again.
        If odstampaoArtikle = False Then

            Dim startIndexStampe As Integer
            Dim oznaka As Double

            ' Page breaks inside the item loop leave indArtikla at the index after the last row
            ' handled. The next call of this handler starts the loop from that index instead of
            ' from the first item.
            If indArtikla > 0 Then
                startIndexStampe = indArtikla
            Else
                startIndexStampe = 0
            End If


            ' Runs from the resume index to the last item. An empty Items list draws no rows but
            ' still sets odstampaoArtikle to True.
            For i As Integer = startIndexStampe To zadnjiPoslatiRacun.Items.Count - 1
                Dim TrazenoSlovoNazivArtikla As String
                Dim StringNazivArtikla As String
                Dim i4 As Integer
                ' indArtikla tracks the row being drawn, and every field lookup in this iteration
                ' goes through it.
                indArtikla = i
                e.Graphics.DrawString((i + 1).ToString, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 40, visina_reda), CentriranjeStringFormat)
                ' The ID column shows the item's GTIN. When GTIN is Nothing it shows what
                ' VratiKatBroj returns for the 1-based row number.
                e.Graphics.DrawString(If(IsNothing(zadnjiPoslatiRacun.Items(indArtikla).GTIN), VratiKatBroj(i + 1), zadnjiPoslatiRacun.Items(indArtikla).GTIN), fnt12, Brushes.Black, New Rectangle(75, offsetA4, 70, visina_reda), CentriranjeStringFormat)

                ' The item name carries the unit after its last slash, and the position of that
                ' slash is held here as a String. Example: for "Filter ulja/kom" LastIndexOf gives
                ' 11, Remove(11) gives "Filter ulja" for the name column, and Substring(12, 3)
                ' gives "kom" for the unit column. A name with no slash makes Remove(-1) throw.
                TrazenoSlovoNazivArtikla = zadnjiPoslatiRacun.Items(indArtikla).Name.LastIndexOf("/")
                StringNazivArtikla = zadnjiPoslatiRacun.Items(indArtikla).Name.Substring(TrazenoSlovoNazivArtikla + 1, zadnjiPoslatiRacun.Items(indArtikla).Name.Length - (TrazenoSlovoNazivArtikla + 1))
                ' The name box is three rows high, so a long name can wrap within it. The real row
                ' advance is computed from the name length further down.
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).Name.Remove(TrazenoSlovoNazivArtikla), fnt12, Brushes.Black, New Rectangle((75 + 70), offsetA4, 245, visina_reda * 3), NearStringFormat)
                e.Graphics.DrawString(StringNazivArtikla, fnt12, Brushes.Black, New Rectangle(380, offsetA4, 60, visina_reda), CentriranjeStringFormat)

                ' Quantity and UnitPrice are read through .Value, so each item must have both set;
                ' a missing value throws.
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).Quantity.Value, fnt12, Brushes.Black, New Rectangle(430, offsetA4, 60, visina_reda), FarStringFormat)
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).UnitPrice.Value, fnt12, Brushes.Black, New Rectangle(490, offsetA4, 80, visina_reda), FarStringFormat)

                ' Only the first label of the item is used. VratiPoreskuStopu turns it into the
                ' rate percentage shown in the VAT % column and used in the VAT calculation below.
                oznaka = VratiPoreskuStopu(zadnjiPoslatiRacun.Items(indArtikla).Labels(0))
                e.Graphics.DrawString(oznaka, fnt12, Brushes.Black, New Rectangle(570, offsetA4, 40, visina_reda), FarStringFormat)

                ' VAT contained in one unit price, taken out of a gross price: price - price / (1
                ' + rate / 100). Example: unit price 120 at rate 20 gives 120 / 1.2 = 100, so the
                ' VAT column shows 20.00. The value is per unit and is not multiplied by the
                ' quantity.
                Dim PrviDeo As Double? = zadnjiPoslatiRacun.Items(indArtikla).UnitPrice
                Dim StopaZaRacunanje As Double? = zadnjiPoslatiRacun.Items(indArtikla).UnitPrice / (1.0 + (oznaka / 100))
                Dim ZaokruzenoPDV As Double? = PrviDeo - StopaZaRacunanje

                ' Converted to Decimal so it can be formatted with "n2" and the
                ' SrbijaStandardFormatBrojeva number format.
                Dim SaPDVom As Decimal = ZaokruzenoPDV

                e.Graphics.DrawString(SaPDVom.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(620, offsetA4, 80, visina_reda), FarStringFormat)

                ' For refund transactions (TransactionType.Refund) the line total gets a leading
                ' minus sign.
                e.Graphics.DrawString((If(zadnjiPoslatiRacun.TransactionType = VSDCRequestSubmitter.Models.TransactionType.Refund, "-", "")) & zadnjiPoslatiRacun.Items(indArtikla).TotalAmount, fnt12, Brushes.Black, New Rectangle(690, offsetA4, 100, visina_reda), FarStringFormat)

                ' The row count comes from the name length divided by 35, a part row counting as
                ' a whole one. For example, a 70-character name advances two row heights, and so
                ' does a 36-character one.
                i4 = Math.Ceiling(zadnjiPoslatiRacun.Items(indArtikla).Name.Length / 35)
                ' An empty name gives 0 / 35 = 0 rows, so the advance is raised to one row height.
                If i4 < 1 Then i4 = 1
                offset((visina_reda) * i4, False)
                ' The break test uses the page's height minus 50, as the page footer is placed from
                ' PaperSize.Height (Mono gives no PrintableArea).
                If offsetA4 >= e.PageBounds.Height - 50 Then
                    ' Resume at the next item on the following page. The item just drawn has
                    ' already been placed on this page, so it is not printed twice.
                    indArtikla = i + 1
                    e.HasMorePages = True
                    offsetA4 = 40
                    Exit Sub
                End If
            Next
            ' Reached only when the loop ends without a page break, so every item has been drawn.
            odstampaoArtikle = True
        End If


        'IZMENA!
        e.Graphics.DrawLine(New Pen(Color.Black, 2), New Point(offsetPocetak, offsetA4 + 5), New Point((e.PageSettings.PaperSize.Width - (offsetPocetak)), offsetA4 + 5))

        ' When the rule under the table lies below 800, the totals go to the next page. That page
        ' draws the header again, skips the item rows and then draws the totals.
        If offsetA4 > 800 Then
            e.HasMorePages = True
            offsetA4 = 40
            Exit Sub
        End If
        offset(10, False)
        ' Totals use two boxes from x = 470: labels left-aligned in a sirina-wide box, and amounts
        ' right-aligned in a 320-wide box whose right edge is x = 790, near the right edge of the
        ' table's Ukupno column.
        Dim sirinaKoloneIznosa As Integer = 320
        If odstampaoPorezIfooter = False Then

            Dim PocetniKraj As Integer

            ' Remembers the top of the totals block, so the QR image drawn at the end sits to the
            ' left of these rows at the same height.
            PocetniKraj = offsetA4
            ' Refund transactions use a different label for the total. The amount is the
            ' response's totalAmount, printed without a sign.
            e.Graphics.DrawString(If(zadnjiPoslatiRacun.TransactionType = VSDCRequestSubmitter.Models.TransactionType.Refund, "Ukupna refundacija: ", "Ukupan iznos: "), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.totalAmount.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
            offset(visina_reda, False)
            ' The advance rows appear only when an advance amount is set (non-zero), together with
            ' the VAT on that advance.
            If AvansUplaceno <> 0 Then
                e.Graphics.DrawString("Plaćeno avansom: ", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                e.Graphics.DrawString(AvansUplaceno.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                offset(visina_reda, False)

                e.Graphics.DrawString("PDV na avans: ", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                e.Graphics.DrawString(AvansPDV.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                offset(visina_reda, False)
            End If
            ' Sum of all payments of every type. It drives both the remaining-amount row and the
            ' change row below.
            Dim ukupnaNovcanicaSvaPlacanjaFiskalniIKupcu As Decimal = 0
            For Each placanje As VSDCRequestSubmitter.Models.Payment In zadnjiPoslatiRacun.Payment
                ukupnaNovcanicaSvaPlacanjaFiskalniIKupcu = ukupnaNovcanicaSvaPlacanjaFiskalniIKupcu + placanje.Amount
            Next

            If AvansUplaceno <> 0 Then
                ' Remaining = total - (advance + all payments). Example: total 10000.00, advance
                ' 4000.00 and payments 5000.00 leave 1000.00. The row is shown only together with
                ' the advance rows.
                Dim Preostalo As Decimal = zadnjiVraceniRacunPFR.totalAmount - CDbl(AvansUplaceno + ukupnaNovcanicaSvaPlacanjaFiskalniIKupcu)
                e.Graphics.DrawString("Preostalo za plaćanje: ", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                e.Graphics.DrawString(Preostalo.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                offset(visina_reda, False)
            End If
            ' One row per payment, labelled by type. A payment whose type matches none of these
            ' branches gets no row, but its amount still counts in the sum above.
            For Each placanje As VSDCRequestSubmitter.Models.Payment In zadnjiPoslatiRacun.Payment

                If placanje.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Cash Then
                    e.Graphics.DrawString("Uplaćeno - Gotovina:", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                    e.Graphics.DrawString(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                    offset(visina_reda, False)


                ElseIf placanje.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Card Then
                    e.Graphics.DrawString("Uplaćeno - Kartica:", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                    e.Graphics.DrawString(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                    offset(visina_reda, False)

                ElseIf placanje.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Check Then
                    e.Graphics.DrawString("Uplaćeno - Ček:", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                    e.Graphics.DrawString(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                    offset(visina_reda, False)

                ElseIf placanje.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Voucher Then
                    e.Graphics.DrawString("Uplaćeno - Vaučer:", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                    e.Graphics.DrawString(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                    offset(visina_reda, False)

                ElseIf placanje.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Other Then
                    e.Graphics.DrawString("Uplaćeno - Ostali:", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                    e.Graphics.DrawString(placanje.Amount.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                    offset(visina_reda, False)

                End If
            Next

            ' Change is printed only when the payments exceed the total. Example: total 980.00
            ' paid with 1000.00 cash gives change of 20.00.
            If CDbl(ukupnaNovcanicaSvaPlacanjaFiskalniIKupcu) > zadnjiVraceniRacunPFR.totalAmount Then
                Dim Povracaj As Decimal = CDbl(ukupnaNovcanicaSvaPlacanjaFiskalniIKupcu) - zadnjiVraceniRacunPFR.totalAmount
                e.Graphics.DrawString("Povraćaj: ", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirina, visina_reda), NearStringFormat)
                e.Graphics.DrawString(Povracaj.ToString("n2", SrbijaStandardFormatBrojeva), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
                offset(visina_reda, False)

            End If

            ' A short gap and a thin line from x = 470 to the right margin close the payment rows.
            offset(5, False)
            e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(470, offsetA4), New Point(sirina + offsetPocetak, offsetA4))

            ' For Normal and Advance invoices nothing is added here. Any other invoice type
            ' repeats the title text in 14-pt type between the payments and the tax table, with
            ' two rows of space after it.
            If zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Normal Or zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Advance Then
            Else
                offset(visina_reda, False)
                e.Graphics.DrawString(PrvaLinijaStampe, fnt19, Brushes.Black, New Rectangle(offsetPocetak + 155, offsetA4, 490, visina_reda + 5), CentriranjeStringFormat)
                offset(visina_reda * 2, False)
            End If

            ' Tax table with the same x boxes as the totals: label at 470, category name centred
            ' around 475 to 695, rate centred in 655 to 715, amount right-aligned to 790.
            e.Graphics.DrawString("Oznaka", fnt12, Brushes.Black, New Rectangle(470, offsetA4, 245, visina_reda), NearStringFormat)
            e.Graphics.DrawString("Ime poreske stope", fnt12, Brushes.Black, New Rectangle(475, offsetA4, 220, visina_reda), CentriranjeStringFormat)
            e.Graphics.DrawString("Stopa", fnt12, Brushes.Black, New Rectangle(655, offsetA4, 60, visina_reda), CentriranjeStringFormat)
            e.Graphics.DrawString("Porez", fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
            offset(visina_reda, False)
            ' Total tax is summed from the response's tax items, not computed from the item rows.
            ' Rates and amounts here are formatted with "n2" in the current culture, not with
            ' SrbijaStandardFormatBrojeva.
            Dim ukupanPorez As Decimal = 0
            For Each taxItem As VSDCRequestSubmitter.Models.TaxItem In zadnjiVraceniRacunPFR.taxItems
                e.Graphics.DrawString(taxItem.label, fnt12, Brushes.Black, New Rectangle(470, offsetA4, 245, visina_reda), NearStringFormat)
                e.Graphics.DrawString(taxItem.categoryName, fnt12, Brushes.Black, New Rectangle(475, offsetA4, 200, visina_reda), CentriranjeStringFormat)
                e.Graphics.DrawString(taxItem.rate.ToString("n2") & "%", fnt12, Brushes.Black, New Rectangle(655, offsetA4, 60, visina_reda), CentriranjeStringFormat)
                e.Graphics.DrawString(taxItem.amount.ToString("n2"), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)

                ukupanPorez += taxItem.amount

                offset(visina_reda, False)
            Next

            ' These label boxes have a fixed height of 13, unlike the row-height boxes used
            ' elsewhere.
            e.Graphics.DrawString("Ukupan iznos poreza", fnt12, Brushes.Black, New Rectangle(470, offsetA4, 485, 13), NearStringFormat)
            e.Graphics.DrawString(ukupanPorez.ToString("n2"), fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, 13), FarStringFormat)
            offset(visina_reda, False)
            e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(470, offsetA4), New Point(sirina + offsetPocetak, offsetA4))

            ' Fiscal timestamp, invoice number and counter from the response, each right-aligned
            ' in the amount column.
            e.Graphics.DrawString("PFR Vreme:", fnt12, Brushes.Black, New Rectangle(470, offsetA4, 485, 13), NearStringFormat)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.sdcDateTime, fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
            offset(visina_reda, False)
            e.Graphics.DrawString("PFR broj računa:", fnt12, Brushes.Black, New Rectangle(470, offsetA4, 485, 13), NearStringFormat)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.invoiceNumber, fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
            offset(visina_reda, False)

            e.Graphics.DrawString("Brojač računa:", fnt12, Brushes.Black, New Rectangle(470, offsetA4, 485, visina_reda), NearStringFormat)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.invoiceCounter, fnt12, Brushes.Black, New Rectangle(470, offsetA4, sirinaKoloneIznosa, visina_reda), FarStringFormat)
            ' Two row heights of space after the counter row, before the signature or footer.
            offset(visina_reda * 2, False)

            ' The QR image is drawn last but placed at the stored top of the totals block, 150 by
            ' 150 at x = 95, beside the totals column.
            e.Graphics.DrawImage(qr, New Rectangle(offsetPocetak + 70, PocetniKraj, 150, 150))
        End If

        ' Set even when the block above was skipped, so the totals and tax block are drawn on one
        ' page only.
        odstampaoPorezIfooter = True
        ' The signature line is drawn once. The flag is cleared right after, so a later page or a
        ' later call of this handler does not repeat it.
        If KOPIJAREFUNDACIJA Then

            offset(visina_reda, False)
            e.Graphics.DrawString("Potpis kupca: _____________________________________ " & ChrW(160), fnt12, Brushes.Black, New Rectangle(offsetPocetak + 155, offsetA4, 485, visina_reda), NearStringFormat)

            KOPIJAREFUNDACIJA = False
        End If

        offset(visina_reda, False)
        ' The fiscal footer: a full-width rule with a white gap from 335 to 515 for centred text.
        ' Normal and Advance invoices call VratiFooterFiskalniNeFiskalniA4 with False and have the
        ' rule 8 below the cursor; other types pass True and have the rule 12 below it.
        If zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Normal Or zadnjiPoslatiRacun.InvoiceType = VSDCRequestSubmitter.Models.InvoiceType.Advance Then

            'IZMENA!
            e.Graphics.DrawLine(linijapen, New Point(offsetPocetak, offsetA4 + 8), New Point((e.PageSettings.PaperSize.Width - (offsetPocetak)), offsetA4 + 8))

            Dim RectanguleSrediniPrveLinije = New Rectangle(335, offsetA4, 180, 20)
            e.Graphics.DrawRectangle(Pens.White, RectanguleSrediniPrveLinije)
            e.Graphics.FillRectangle(Brushes.White, RectanguleSrediniPrveLinije)

            e.Graphics.DrawString(VratiFooterFiskalniNeFiskalniA4(False), fnt12, Brushes.Black, New Rectangle(offsetPocetak + 155, offsetA4, 485, visina_reda + 5), CentriranjeStringFormat)

        Else

            'IZMENA!
            e.Graphics.DrawLine(linijapen, New Point(offsetPocetak, offsetA4 + 12), New Point((e.PageSettings.PaperSize.Width - (offsetPocetak)), offsetA4 + 12))

            Dim RectanguleSrediniPrveLinije = New Rectangle(335, offsetA4, 180, 20)
            e.Graphics.DrawRectangle(Pens.White, RectanguleSrediniPrveLinije)
            e.Graphics.FillRectangle(Brushes.White, RectanguleSrediniPrveLinije)

            e.Graphics.DrawString(VratiFooterFiskalniNeFiskalniA4(True), fnt12, Brushes.Black, New Rectangle(offsetPocetak + 155, offsetA4, 490, visina_reda + 5), CentriranjeStringFormat)

        End If




        ' When the footer ends below 1100, the summary rows move to a new page. That page skips
        ' the items and totals but has no flag for the footer, so the footer is drawn again there.
        If offsetA4 > 1100 Then
            e.HasMorePages = True
            offsetA4 = 40
            Exit Sub
        End If
        ' Two row heights of space between the footer and the summary rows.
        offset(visina_reda, False)


        offset(visina_reda, False)

        ' Summary rows: the label is left-aligned in a 600-wide box, and the amount is
        ' right-aligned in a 180-wide box, so it ends at x = 205 on the same line.
        e.Graphics.DrawString("Ukupno RAD:", fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
        e.Graphics.DrawString("20,000.00", fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 180, visina_reda), FarStringFormat)

        offset(visina_reda, False)
        e.Graphics.DrawString("Ukupno DELOVI:", fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
        e.Graphics.DrawString("5,000.00", fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 180, visina_reda), FarStringFormat)


        offset(visina_reda, False)
        e.Graphics.DrawString("Ukupno rabat:", fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
        e.Graphics.DrawString("1,000.00", fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 180, visina_reda), FarStringFormat)


        offset(visina_reda, False)
        ' Three row heights in total separate the last summary row from the optional fields.
        offset((visina_reda) * 2, False)
        ' Optional fields 1 to 5 are drawn only when neither Nothing nor empty, and a skipped
        ' field takes no space.
        If Not IsNothing(modOPCIONAPOLJAA4.polje1) Then
            If modOPCIONAPOLJAA4.polje1 <> "" Then
                e.Graphics.DrawString(modOPCIONAPOLJAA4.polje1, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
                offset(visina_reda, False)
            End If
        End If
        If Not IsNothing(modOPCIONAPOLJAA4.polje2) Then
            If modOPCIONAPOLJAA4.polje2 <> "" Then
                e.Graphics.DrawString(modOPCIONAPOLJAA4.polje2, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
                offset(visina_reda, False)
            End If
        End If
        If Not IsNothing(modOPCIONAPOLJAA4.polje3) Then
            If modOPCIONAPOLJAA4.polje3 <> "" Then
                e.Graphics.DrawString(modOPCIONAPOLJAA4.polje3, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
                offset(visina_reda, False)
            End If
        End If
        If Not IsNothing(modOPCIONAPOLJAA4.polje4) Then
            If modOPCIONAPOLJAA4.polje4 <> "" Then
                e.Graphics.DrawString(modOPCIONAPOLJAA4.polje4, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
                offset(visina_reda, False)
            End If
        End If
        If Not IsNothing(modOPCIONAPOLJAA4.polje5) Then
            If modOPCIONAPOLJAA4.polje5 <> "" Then
                e.Graphics.DrawString(modOPCIONAPOLJAA4.polje5, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
                offset(visina_reda, False)
            End If
        End If
        ' Field 6 is checked only for Nothing, so an empty string still takes a row.
        If Not IsNothing(modOPCIONAPOLJAA4.polje6) Then
            e.Graphics.DrawString(modOPCIONAPOLJAA4.polje6, fnt12, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
            offset(visina_reda, False)
        End If

        ' The bank account and the payment reference are always printed, after the optional
        ' fields.
        e.Graphics.DrawString("Uplatu izvršiti na račun: " + modOPCIONAPOLJAA4.ZiroRacuni, fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
        offset(visina_reda, False)

        e.Graphics.DrawString("Poziv na broj: " + modOPCIONAPOLJAA4.PozivNaBroj, fnt12B, Brushes.Black, New Rectangle(offsetPocetak, offsetA4, 600, visina_reda), NearStringFormat)
        ' The only place HasMorePages becomes False, which ends the print job after this page.
        e.HasMorePages = False




    End Sub

End Class

End Namespace
