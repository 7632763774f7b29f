' Draws one page of an A4 invoice, with a signature that fits a PrintDocument PrintPage event; it
' sets e.HasMorePages to True when it needs another call for the next page. Each call redraws the
' company header, buyer data and seller fiscal data. It then continues from state held in class
' fields: indArtikla gives the next item row, and the flags odstampaoArtikle and
' odstampaoPorezIfooter skip the item table and the totals block once an earlier page has drawn
' them. The class field offsetA4 is the vertical cursor for the current page. The data is read
' from zadnjiPoslatiRacun, zadnjiVraceniRacunPFR, modA4PODACI and modOPCIONAPOLJAA4, which must be
' filled before printing starts.
Imports System.Drawing.Printing
Imports System.Windows.Forms.ListView
Imports QRCoder


Namespace LANLADOR
Partial Public Class StampaDocument

    ''' <summary>
    ''' A page ends in three places. The item loop ends a page when the cursor reaches 50 units
    ''' above the page-bounds height. The totals block moves to a new page when the table ends below
    ''' 800. The payment instructions move to a new page when the footer line ends below 1100. Each
    ''' continuation page repeats the header before it skips the parts already printed.
    ''' </summary>
    Private Sub StampajA4RacunPrireza(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)

        ' Every page, first or continuation, starts its cursor 20 units from the top edge.
        offsetA4 = 20

        Dim StringFormatCentar As New StringFormat(StringFormatFlags.NoClip)
        StringFormatCentar.Alignment = StringAlignment.Center
        StringFormatCentar.LineAlignment = StringAlignment.Center

        ' Left and right margin for rules and full-width text; rules run from 25 to the paper
        ' width minus 25.
        Dim offsetOpsteStampe As Integer = 25


        ' Right end of the thin rules in the totals block. For an A4 paper width of 827 hundredths
        ' of an inch this gives 827 - (25 + 35) = 767. It is also used as the width of
        ' left-aligned labels that start at 450 or 470, so those labels have room to run.
        Dim ZavrsnaPozicijaPorez As Integer = e.PageSettings.PaperSize.Width - (offsetOpsteStampe + 35)

        Dim StringFormatLevo As New StringFormat(StringFormatFlags.NoClip)
        StringFormatLevo.Alignment = StringAlignment.Near
        StringFormatLevo.LineAlignment = StringAlignment.Near

        Dim StringFormatDesno As New StringFormat(StringFormatFlags.NoClip)
        StringFormatDesno.Alignment = StringAlignment.Far

        ' Thin black pen for the single separator lines above the fiscal title and above the
        ' footer text.
        Dim pena_1 As Pen = New Pen(Brushes.Black)

        ' Keeps this page's event arguments in the class field ev, replaced on every call.
        ev = e

        'FONTOVI

        Dim font_6 As New Font("Century Gothic", 7, FontStyle.Regular, GraphicsUnit.Point)
        Dim font_8 As New Font("Century Gothic", 9, FontStyle.Regular, GraphicsUnit.Point)
        Dim font_8_bold As New Font("Century Gothic", 9, FontStyle.Bold, GraphicsUnit.Point)
        Dim font14 As New Font("Century Gothic", 14, FontStyle.Regular, GraphicsUnit.Point)
        ' Line height of the 9-point font. It is the unit for every row step and row-rectangle
        ' height below, except the fixed 13-unit rows in the tax summary.
        Dim ofsetKord As Decimal = font_8.GetHeight()

        ' Company contact line, centered 30 units above the bottom edge of the paper, on every
        ' page.
        e.Graphics.DrawString("www.agencija.example; e-mail: office@agencija.example; tel/fax +381 (0)11 000 000. 000001, 000 002 dokument izradio: 2", font_6, Brushes.Black, New Rectangle(offsetOpsteStampe, e.PageSettings.PaperSize.Height - 30, e.PageSettings.PaperSize.Width - 25, Convert.ToInt32(ofsetKord)), StringFormatCentar)


        ' The company text to the right of the logo uses its own cursor, so offsetA4 still points
        ' at the top when the logo is drawn. Only the logo height then moves offsetA4, so the
        ' height of this text block does not change where the rules below go.
        Dim offsetLogoTekst = offsetA4

        ' The title box at x 450..750 is two 9-point rows high, with the 14-point text centered in
        ' it.
        e.Graphics.DrawString("Agencija PRIREZA", font14, Brushes.Black, New Rectangle(450, offsetLogoTekst, 300, Convert.ToInt32(ofsetKord * 2)), StringFormatCentar)
        offsetLogoTekst += font14.GetHeight()

        e.Graphics.DrawString("Glavna 1 Grad tel: 011 000 000, 000 001", font_8, Brushes.Black, New Rectangle(450, offsetLogoTekst, 300, Convert.ToInt32(ofsetKord)), StringFormatCentar)
        offsetLogoTekst = Convert.ToInt32(offsetLogoTekst + ofsetKord)

        e.Graphics.DrawString("Matični br: 00000000, registracioni br: 00000/00", font_8, Brushes.Black, New Rectangle(450, offsetLogoTekst, 300, Convert.ToInt32(ofsetKord)), StringFormatCentar)
        offsetLogoTekst = Convert.ToInt32(offsetLogoTekst + ofsetKord)

        e.Graphics.DrawString("Šifra delatnosti: 6201 PIB: 100000000", font_8, Brushes.Black, New Rectangle(450, offsetLogoTekst, 300, Convert.ToInt32(ofsetKord)), StringFormatCentar)
        offsetLogoTekst = Convert.ToInt32(offsetLogoTekst + ofsetKord)

        e.Graphics.DrawString("Tekući račun: 000-0000000-00 Banka", font_8, Brushes.Black, New Rectangle(450, offsetLogoTekst, 300, Convert.ToInt32(ofsetKord)), StringFormatCentar)

        ' LogoA4 is drawn at its own size at the left margin, with its top at the starting cursor.
        e.Graphics.DrawImage(LogoA4, offsetOpsteStampe, offsetA4, LogoA4.Width, LogoA4.Height)
        offsetA4 += LogoA4.Height


        offset(ofsetKord - 10, False)

        e.Graphics.DrawLine(New Pen(Color.Black, 2), New Point(offsetOpsteStampe, offsetA4 + 12), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4 + 12))
        e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(offsetOpsteStampe, offsetA4 + 16), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4 + 16))

        offsetA4 += ofsetKord
        offsetA4 += ofsetKord

        ' The heading shows PozivNaBroj, the same value printed as "Poziv na broj" at the end of
        ' the document.
        e.Graphics.DrawString("INTERNI BROJ DOKUMENTA: " & modOPCIONAPOLJAA4.PozivNaBroj, font14, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, e.PageSettings.PaperSize.Width - offsetOpsteStampe, Convert.ToInt32(ofsetKord * 2)), StringFormatCentar)
        offsetA4 += ofsetKord
        offsetA4 += ofsetKord * 2


        Dim kupac_1 As Integer
        ' kupac_1 keeps the top of the buyer block so the delivery-address column at x 350 starts
        ' on the same row.
        kupac_1 = offsetA4

        offset(ofsetKord - 10, False)

        e.Graphics.DrawString("KUPAC: " & modA4PODACI.idkupac, font_8_bold, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord

        e.Graphics.DrawString(modA4PODACI.kupac, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord
        e.Graphics.DrawString(modA4PODACI.postanskiBrIGrad, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord

        e.Graphics.DrawString(modA4PODACI.Adresa, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord

        e.Graphics.DrawString("Kontakt:" & modA4PODACI.kontakt, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord

        e.Graphics.DrawString("PIB:" & modA4PODACI.pib & " Matični br: " & modA4PODACI.maticnibroj, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord

        e.Graphics.DrawString("Telefon: " & modA4PODACI.telefon, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        ' Two rows after the telephone line leave a blank row before the separator.
        offsetA4 += ofsetKord * 2

        ' The delivery column is drawn only when AdresaZaIsporuku is set. It advances kupac_1, not
        ' offsetA4, so the rest of the page is placed by the buyer block at the left alone.
        If Not IsNothing(modA4PODACI.AdresaZaIsporuku) Then
            e.Graphics.DrawString("ADRESA ZA ISPORUKU: " & modA4PODACI.idkupac, font_8_bold, Brushes.Black, New Rectangle(350, kupac_1, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            kupac_1 += ofsetKord

            e.Graphics.DrawString(modA4PODACI.ImePrimaocaIsporuke, font_8, Brushes.Black, New Rectangle(350, kupac_1, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            kupac_1 += ofsetKord
            e.Graphics.DrawString(modA4PODACI.GradZaIsporuku, font_8, Brushes.Black, New Rectangle(350, kupac_1, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            kupac_1 += ofsetKord

            e.Graphics.DrawString(modA4PODACI.AdresaZaIsporuku, font_8, Brushes.Black, New Rectangle(350, kupac_1, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            kupac_1 += ofsetKord

            e.Graphics.DrawString("Kontakt:" & modA4PODACI.KontaktZaIsporuku, font_8, Brushes.Black, New Rectangle(350, kupac_1, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            kupac_1 += ofsetKord

        End If


        ' A thin rule is drawn across the page and its middle is then painted white, so
        ' PrvaLinijaStampe appears inside a gap in the line.
        e.Graphics.DrawLine(pena_1, New Point(offsetOpsteStampe, offsetA4 + 9), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4 + 9))

        ' The gap is 180 wide when PrvaLinijaStampe has exactly 23 characters and 135 wide
        ' otherwise. Both gaps are centered near x 425, the center of the text rectangle 180..670:
        ' 335 + 90 = 425 and 360 + 67.5 = 427.5.
        If PrvaLinijaStampe.Length = 23 Then
            Dim fillrect2 As New Rectangle(335, offsetA4, 180, 20)
            e.Graphics.DrawRectangle(System.Drawing.Pens.White, fillrect2)
            e.Graphics.FillRectangle(System.Drawing.Brushes.White, fillrect2)
        Else
            Dim fillrect2 As New Rectangle(360, offsetA4, 135, 20)
            e.Graphics.DrawRectangle(System.Drawing.Pens.White, fillrect2)
            e.Graphics.FillRectangle(System.Drawing.Brushes.White, fillrect2)
        End If

        ' This row is 5 units taller than normal so the text fits in the gap.
        e.Graphics.DrawString(PrvaLinijaStampe, font_8, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(ofsetKord + 5)), StringFormatCentar)
        offsetA4 += ofsetKord + 5

        ' The seller's fiscal data comes from zadnjiVraceniRacunPFR, and each line takes one row.
        e.Graphics.DrawString("PIB: " & zadnjiVraceniRacunPFR.tin, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord
        e.Graphics.DrawString("Preduzeće: " & zadnjiVraceniRacunPFR.businessName, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord
        e.Graphics.DrawString("Mesto prodaje: " & zadnjiVraceniRacunPFR.locationName, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord
        e.Graphics.DrawString("Adresa: " & zadnjiVraceniRacunPFR.address, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offsetA4 += ofsetKord
        e.Graphics.DrawString("Opština: " & zadnjiVraceniRacunPFR.district, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)

        ' Cashier, BuyerId, BuyerCostCenterId, the reference number and date, and the issue time
        ' are each printed only when their value in zadnjiPoslatiRacun is not Nothing, so the
        ' block shrinks when they are missing.
        If Not IsNothing(zadnjiPoslatiRacun.Cashier) Then
            offsetA4 += ofsetKord
            e.Graphics.DrawString("Kasir: " & zadnjiPoslatiRacun.Cashier, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        End If

        offsetA4 += ofsetKord
        e.Graphics.DrawString("Esir broj: " & zadnjiPoslatiRacun.InvoiceNumber, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)

        If Not IsNothing(zadnjiPoslatiRacun.BuyerId) Then
            offset(ofsetKord, False)
            e.Graphics.DrawString("ID kupca: " & zadnjiPoslatiRacun.BuyerId, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        End If

        If Not IsNothing(zadnjiPoslatiRacun.BuyerCostCenterId) Then

            offset(ofsetKord, False)
            e.Graphics.DrawString("Opciono polje kupca: " & zadnjiPoslatiRacun.BuyerCostCenterId, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        End If
        If Not IsNothing(zadnjiPoslatiRacun.ReferentDocumentNumber) Then

            offset(ofsetKord, False)
            e.Graphics.DrawString("Referentni broj: " & zadnjiPoslatiRacun.ReferentDocumentNumber, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)

        End If

        If Not IsNothing(zadnjiPoslatiRacun.ReferentDocumentDT) Then

            offset(ofsetKord, False)
            e.Graphics.DrawString("Referentni datum: " & zadnjiPoslatiRacun.ReferentDocumentDT, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        End If
        If Not IsNothing(zadnjiPoslatiRacun.DateAndTimeOfIssue) Then

            offset(ofsetKord, False)
            e.Graphics.DrawString("Esir vreme: " & zadnjiPoslatiRacun.DateAndTimeOfIssue, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        End If
        offset(ofsetKord, False)


        ' VrstaRacunaTekst is centered in the same 180..670 rectangle as PrvaLinijaStampe.
        e.Graphics.DrawString(VrstaRacunaTekst, font_8, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(ofsetKord)), StringFormatCentar)
        offset(ofsetKord, False)

        ' Double rule above the item table header.
        e.Graphics.DrawLine(New Pen(Color.Black, 2), New Point(offsetOpsteStampe, offsetA4 + 12), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4 + 12))
        offset(ofsetKord - 10, False)
        e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(offsetOpsteStampe, offsetA4 + 12), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4 + 12))

        offset(ofsetKord, False)

        ' Item rows below are drawn at the same x positions as these headers, for example Cena at
        ' 490 with width 80 and Ukupno at 680 with width 100. A column moved here must be moved in
        ' the row code too.
        e.Graphics.DrawString("Red. br.", font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 52, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        e.Graphics.DrawString("ID", font_8, Brushes.Black, New Rectangle(75, offsetA4, 70, Convert.ToInt32(ofsetKord)), StringFormatCentar)
        e.Graphics.DrawString("Naziv", font_8, Brushes.Black, New Rectangle(145, offsetA4, 245, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        e.Graphics.DrawString("JM", font_8, Brushes.Black, New Rectangle(380, offsetA4, 60, Convert.ToInt32(ofsetKord)), StringFormatCentar)
        e.Graphics.DrawString("Količina", font_8, Brushes.Black, New Rectangle(430, offsetA4, 60, Convert.ToInt32(ofsetKord)), StringFormatDesno)
        e.Graphics.DrawString("Cena", font_8, Brushes.Black, New Rectangle(490, offsetA4, 80, Convert.ToInt32(ofsetKord)), StringFormatDesno)
        e.Graphics.DrawString("PDV %", font_8, Brushes.Black, New Rectangle(570, offsetA4, 50, Convert.ToInt32(ofsetKord)), StringFormatDesno)
        e.Graphics.DrawString("PDV", font_8, Brushes.Black, New Rectangle(610, offsetA4, 70, Convert.ToInt32(ofsetKord)), StringFormatDesno)
        e.Graphics.DrawString("Ukupno", font_8, Brushes.Black, New Rectangle(680, offsetA4, 100, Convert.ToInt32(ofsetKord)), StringFormatDesno)

        offset(ofsetKord + 3, False)

        ' Thin rule directly under the header row.
        e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(offsetOpsteStampe, offsetA4), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4))

        ' odstampaoheader is set on every call; this method never reads it.
        odstampaoheader = True

        ' This block is skipped on pages after the last item has been drawn. A continuation page
        ' that holds only totals or the footer therefore shows the table header with no item rows.
        If odstampaoArtikle = False Then

            ' Resume point: on a continuation page the loop starts at the item after the last one
            ' printed on the previous page.
            Dim pocetniIndex As Integer = If(indArtikla > 0, indArtikla, 0)
            For i As Integer = pocetniIndex To zadnjiPoslatiRacun.Items.Count - 1

                ' indArtikla follows the loop so the page-break code below can move past the
                ' current row.
                indArtikla = i
                ' Row numbers are 1-based and continue across pages because they come from the
                ' item index.
                e.Graphics.DrawString(i + 1, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 40, Convert.ToInt32(ofsetKord)), StringFormatCentar)

                ' The ID column shows the item GTIN. When the GTIN is Nothing, it shows the value
                ' VratiKatBroj returns for the 1-based row number.
                e.Graphics.DrawString(If(IsNothing(zadnjiPoslatiRacun.Items(indArtikla).GTIN), VratiKatBroj(i + 1), zadnjiPoslatiRacun.Items(indArtikla).GTIN), font_8, Brushes.Black, New Rectangle(75, offsetA4, 70, Convert.ToInt32(ofsetKord)), StringFormatCentar)

                Dim OstaliDelovi As String
                Dim cena As String
                ' The item name is split at its last "/". The part before it is printed as the
                ' name and the part after it goes in the JM column, so "Olovka HB/kom" prints
                ' "Olovka HB" and "kom". OstaliDelovi holds the index as a String, and Substring
                ' and Remove convert it back to a number.
                OstaliDelovi = zadnjiPoslatiRacun.Items(indArtikla).Name.LastIndexOf("/")
                cena = zadnjiPoslatiRacun.Items(indArtikla).Name.Substring(OstaliDelovi + 1, zadnjiPoslatiRacun.Items(indArtikla).Name.Length - (OstaliDelovi + 1))

                ' The name rectangle is three rows high, so a long name wraps onto up to three
                ' rows within x 145..390.
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).Name.Remove(OstaliDelovi), font_8, Brushes.Black, New Rectangle(145, offsetA4, 245, Convert.ToInt32(ofsetKord * 3)), StringFormatLevo)

                e.Graphics.DrawString(cena, font_8, Brushes.Black, New Rectangle(380, offsetA4, 60, Convert.ToInt32(ofsetKord)), StringFormatCentar)
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).Quantity.Value, font_8, Brushes.Black, New Rectangle(430, offsetA4, 60, Convert.ToInt32(ofsetKord)), StringFormatDesno)
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).UnitPrice.Value, font_8, Brushes.Black, New Rectangle(490, offsetA4, 80, Convert.ToInt32(ofsetKord)), StringFormatDesno)

                ' The tax rate comes from the item's first label through VratiPoreskuStopu and is
                ' shown as a plain percentage number.
                Dim StopaPoreza As Double = VratiPoreskuStopu(zadnjiPoslatiRacun.Items(indArtikla).Labels(0))

                e.Graphics.DrawString(StopaPoreza, font_8, Brushes.Black, New Rectangle(570, offsetA4, 40, Convert.ToInt32(ofsetKord)), StringFormatDesno)

                Dim cenasaPDVom = CType(zadnjiPoslatiRacun.Items(indArtikla).UnitPrice, Double?)
                Dim cenasaPDVomDOUBLE = CType(zadnjiPoslatiRacun.Items(indArtikla).UnitPrice, Double?)
                Dim cenaBezPDVadbl As Double?
                Dim cenaPDVkoji As Double
                Dim cenaBezPDV As Decimal


                ' The PDV column is the tax contained in one unit price: net = price / (1 + rate /
                ' 100) and tax = price - net. For a unit price of 120 at rate 20, 120 / 1.2 = 100,
                ' and the column shows 20 with two decimals. Quantity is not applied, so this is a
                ' per-unit amount.
                cenaPDVkoji = 1 + (StopaPoreza / 100)

                cenaBezPDVadbl = cenasaPDVomDOUBLE / cenaPDVkoji

                cenaBezPDV = cenasaPDVom - cenaBezPDVadbl


                e.Graphics.DrawString(cenaBezPDV.ToString("n2", SrbijaStandardFormatBrojeva), font_8, Brushes.Black, New Rectangle(610, offsetA4, 70, Convert.ToInt32(ofsetKord)), StringFormatDesno)
                ' TransactionType 1 prints the item total with a leading minus sign; the same
                ' value switches the totals label to "Ukupna refundacija".
                e.Graphics.DrawString(If(CType(zadnjiPoslatiRacun.TransactionType, Integer?) = 1, "-", "") & zadnjiPoslatiRacun.Items(indArtikla).TotalAmount, font_8, Brushes.Black, New Rectangle(680, offsetA4, 100, Convert.ToInt32(ofsetKord)), StringFormatDesno)

                ' A row holds 28 characters of the name, and a part row counts as a whole one. For
                ' example, a 40-character name takes 2 rows.
                Dim Brojredova As Integer = Math.Ceiling(zadnjiPoslatiRacun.Items(indArtikla).Name.Length / 28)
                ' An empty name gives 0 rows from the division, so at least one row is kept.
                If Brojredova < 1 Then Brojredova = 1

                offset(ofsetKord * Brojredova, False)

                ' When the cursor gets within 50 units of the printable height, the page ends.
                ' indArtikla moves past the current item so the next call resumes after it.
                If offsetA4 >= e.PageBounds.Height - 50 Then

                    indArtikla = i + 1
                    e.HasMorePages = True
                    offsetA4 = 40
                    Exit Sub
                End If
            Next
            ' This flag is set only after the loop finishes without a page break, so later calls
            ' skip the table.
            odstampaoArtikle = True
        End If

        ' Thick rule that closes the item table; it is also drawn on continuation pages that have
        ' no item rows.
        e.Graphics.DrawLine(New Pen(Color.Black, 2), New Point(offsetOpsteStampe, offsetA4 + 5), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4 + 5))


        ' If the table ended below 800, the totals block moves to a new page.
        ' odstampaoPorezIfooter is still False, so the next call draws the block there.
        If offsetA4 > 800 Then
            e.HasMorePages = True
            offsetA4 = 40
            Exit Sub
        End If

        Dim pozicijaporeza, pozicijaIznosaPoreza As Integer

        offset(10, False)

        ' Amounts in the totals block are right-aligned in a rectangle that starts at 470 with
        ' this width, so they end at 470 + 320 = 790.
        pozicijaIznosaPoreza = 320

        ' This block draws the totals, payments, tax table, PFR data and QR code.
        If odstampaoPorezIfooter = False Then

            ' pozicijaporeza keeps the top of the totals block, so the QR code drawn at its end
            ' sits to the left of the block.
            pozicijaporeza = offsetA4

            ' The total comes from zadnjiVraceniRacunPFR.totalAmount, and the label reads as a
            ' refund when TransactionType is 1.
            e.Graphics.DrawString(If(CType(zadnjiPoslatiRacun.TransactionType, Integer?) = 1, "Ukupna refundacija: ", "Ukupan iznos: "), font_8, Brushes.Black, New Rectangle(470, offsetA4, ZavrsnaPozicijaPorez, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.totalAmount.ToString("n2", SrbijaStandardFormatBrojeva), font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)
            offset(ofsetKord, False)


            ' Each payment of type Cash, Card, Check, Voucher or Other gets one labelled row; a
            ' payment of any other type adds nothing.
            For Each Pl As VSDCRequestSubmitter.Models.Payment In zadnjiPoslatiRacun.Payment

                If Pl.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Cash Then
                    e.Graphics.DrawString("Uplaćeno - Gotovina:", font_8, Brushes.Black, New Rectangle(450, offsetA4, ZavrsnaPozicijaPorez, Convert.ToInt32(ofsetKord)), StringFormatLevo)

                    e.Graphics.DrawString(Pl.Amount.ToString("n2", SrbijaStandardFormatBrojeva), font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)

                    offset(ofsetKord, False)
                End If
                If Pl.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Card Then
                    e.Graphics.DrawString("Uplaćeno - Kartica:", font_8, Brushes.Black, New Rectangle(450, offsetA4, ZavrsnaPozicijaPorez, Convert.ToInt32(ofsetKord)), StringFormatLevo)

                    e.Graphics.DrawString(Pl.Amount.ToString("n2", SrbijaStandardFormatBrojeva), font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)
                    offset(ofsetKord, False)
                End If
                If Pl.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Check Then
                    e.Graphics.DrawString("Uplaćeno - Ček:", font_8, Brushes.Black, New Rectangle(450, offsetA4, ZavrsnaPozicijaPorez, Convert.ToInt32(ofsetKord)), StringFormatLevo)

                    e.Graphics.DrawString(Pl.Amount.ToString("n2", SrbijaStandardFormatBrojeva), font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)
                    offset(ofsetKord, False)
                End If
                If Pl.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Voucher Then
                    e.Graphics.DrawString("Uplaćeno - Vaučer:", font_8, Brushes.Black, New Rectangle(450, offsetA4, ZavrsnaPozicijaPorez, Convert.ToInt32(ofsetKord)), StringFormatLevo)
                    e.Graphics.DrawString(Pl.Amount.ToString("n2", SrbijaStandardFormatBrojeva), font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)

                    offset(ofsetKord, False)
                End If
                If Pl.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Other Then
                    e.Graphics.DrawString("Uplaćeno - Ostali:", font_8, Brushes.Black, New Rectangle(450, offsetA4, ZavrsnaPozicijaPorez, Convert.ToInt32(ofsetKord)), StringFormatLevo)
                    e.Graphics.DrawString(Pl.Amount.ToString("n2", SrbijaStandardFormatBrojeva), font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)

                    offset(ofsetKord, False)
                End If
            Next
            offset(5, False)

            ' Thin rule under the payment rows, from 470 to the right end set above.
            e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(470, offsetA4), New Point(ZavrsnaPozicijaPorez, offsetA4))

            ' InvoiceType 0 or 4 adds nothing here. Any other type repeats PrvaLinijaStampe in the
            ' 14-point font above the tax table, then leaves two rows of space.
            If CType(zadnjiPoslatiRacun.InvoiceType, Integer?) = 0 Or CType(zadnjiPoslatiRacun.InvoiceType, Integer?) = 4 Then

            Else

                offset(ofsetKord, False)
                e.Graphics.DrawString(PrvaLinijaStampe, font14, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(ofsetKord + 5)), StringFormatCentar)
                offset(ofsetKord * 2, False)

            End If
            e.Graphics.DrawString("Oznaka", font_8, Brushes.Black, New Rectangle(470, offsetA4, 245, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            e.Graphics.DrawString("Ime poreske stope", font_8, Brushes.Black, New Rectangle(475, offsetA4, 220, Convert.ToInt32(ofsetKord)), StringFormatCentar)
            e.Graphics.DrawString("Stopa", font_8, Brushes.Black, New Rectangle(655, offsetA4, 60, Convert.ToInt32(ofsetKord)), StringFormatCentar)
            e.Graphics.DrawString("Porez", font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)

            offset(ofsetKord, False)

            Dim Ukupanporez As Decimal = 0.0

            ' Each tax item in the PFR response gets one row, and Ukupanporez adds up their
            ' amounts for the total line. Rate and amount are formatted with "n2" in the current
            ' culture, not with SrbijaStandardFormatBrojeva like the other amounts.
            For Each t As VSDCRequestSubmitter.Models.TaxItem In zadnjiVraceniRacunPFR.taxItems
                e.Graphics.DrawString(t.label, font_8, Brushes.Black, New Rectangle(470, offsetA4, 245, Convert.ToInt32(ofsetKord)), StringFormatLevo)
                e.Graphics.DrawString(t.categoryName, font_8, Brushes.Black, New Rectangle(475, offsetA4, 200, Convert.ToInt32(ofsetKord)), StringFormatCentar)
                e.Graphics.DrawString(t.rate.ToString("n2") & "%", font_8, Brushes.Black, New Rectangle(655, offsetA4, 60, Convert.ToInt32(ofsetKord)), StringFormatCentar)
                e.Graphics.DrawString(t.amount.ToString("n2"), font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)
                Ukupanporez += t.amount
                offset(ofsetKord, False)
            Next

            ' These summary rows use a fixed height of 13 instead of ofsetKord.
            e.Graphics.DrawString("Ukupan iznos poreza", font_8, Brushes.Black, New Rectangle(470, offsetA4, 485, 13), StringFormatLevo)
            e.Graphics.DrawString(Ukupanporez.ToString("n2"), font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, 13), StringFormatDesno)


            offset(ofsetKord, False)

            e.Graphics.DrawLine(New Pen(Color.Black, 0.5), New Point(470, offsetA4), New Point(ZavrsnaPozicijaPorez, offsetA4))

            ' PFR time, invoice number and invoice counter come from zadnjiVraceniRacunPFR.
            e.Graphics.DrawString("PFR Vreme:", font_8, Brushes.Black, New Rectangle(470, offsetA4, 485, 13), StringFormatLevo)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.sdcDateTime, font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)
            offset(ofsetKord, False)

            e.Graphics.DrawString("PFR broj računa:", font_8, Brushes.Black, New Rectangle(470, offsetA4, 485, 13), StringFormatLevo)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.invoiceNumber, font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)
            offset(ofsetKord, False)

            e.Graphics.DrawString("Brojač računa:", font_8, Brushes.Black, New Rectangle(470, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.invoiceCounter, font_8, Brushes.Black, New Rectangle(470, offsetA4, pozicijaIznosaPoreza, Convert.ToInt32(ofsetKord)), StringFormatDesno)
            offset(ofsetKord * 2, False)

            ' The image qr is scaled to 160 by 160 at x 95 (25 + 70), with its top level with the
            ' start of the totals block.
            e.Graphics.DrawImage(qr, New Rectangle(offsetOpsteStampe + 70, pozicijaporeza, 160, 160))
        End If


        ' This flag is set whether or not the block was drawn on this call, so any later page goes
        ' straight to the footer.
        odstampaoPorezIfooter = True

        ' KOPIJAREFUNDACIJA adds one signature line and is then cleared, so the line appears on
        ' one page only.
        If KOPIJAREFUNDACIJA = True Then
            offset(ofsetKord, False)
            e.Graphics.DrawString("Potpis kupca: _____________________________________  ", font_8, Brushes.Black, New Rectangle(180, offsetA4, 485, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            KOPIJAREFUNDACIJA = False
        End If

        offset(ofsetKord, False)

        ' InvoiceType 0 or 4 passes False to VratiFooterFiskalniNeFiskalniA4 and draws the rule 8
        ' below the cursor; other types pass True and draw it 12 below. Either way, the rule is
        ' broken by a white gap at 335..515 under the centered footer text.
        If CType(zadnjiPoslatiRacun.InvoiceType, Integer?) = 0 Or CType(zadnjiPoslatiRacun.InvoiceType, Integer?) = 4 Then
            e.Graphics.DrawLine(pena_1, New Point(offsetOpsteStampe, offsetA4 + 8), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4 + 8))

            Dim fillrect_2 As New Rectangle(335, offsetA4, 180, 20)

            e.Graphics.DrawRectangle(Pens.White, fillrect_2)
            e.Graphics.FillRectangle(Brushes.White, fillrect_2)

            e.Graphics.DrawString(VratiFooterFiskalniNeFiskalniA4(False), font_8, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(ofsetKord + 5)), StringFormatCentar)
        Else
            e.Graphics.DrawLine(pena_1, New Point(offsetOpsteStampe, offsetA4 + 12), New Point(e.PageSettings.PaperSize.Width - offsetOpsteStampe, offsetA4 + 12))
            Dim fillrect_2 As New Rectangle(335, offsetA4, 180, 20)

            e.Graphics.DrawRectangle(Pens.White, fillrect_2)
            e.Graphics.FillRectangle(Brushes.White, fillrect_2)
            e.Graphics.DrawString(VratiFooterFiskalniNeFiskalniA4(True), font_8, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(ofsetKord + 5)), StringFormatCentar)
        End If

        ' If the footer line ended below 1100, the payment instructions move to a new page. That
        ' page repeats the header, skips items and totals, and draws the footer line again before
        ' the instructions.
        If offsetA4 > 1100 Then
            e.HasMorePages = True
            offsetA4 = 40
            Exit Sub
        End If

        ' Three rows of space before the currency line.
        offset(ofsetKord, False)
        offset(ofsetKord * 2, False)
        e.Graphics.DrawString("Valuta: " & modOPCIONAPOLJAA4.Valuta, font_8_bold, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)

        offset(ofsetKord, False)

        ' The optional lines polje1 to polje6 are each printed only when not Nothing, and each
        ' takes one row.
        If Not IsNothing(modOPCIONAPOLJAA4.polje1) Then
            e.Graphics.DrawString(modOPCIONAPOLJAA4.polje1, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            offset(ofsetKord, False)
        End If

        If Not IsNothing(modOPCIONAPOLJAA4.polje2) Then
            e.Graphics.DrawString(modOPCIONAPOLJAA4.polje2, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            offset(ofsetKord, False)
        End If
        If Not IsNothing(modOPCIONAPOLJAA4.polje3) Then
            e.Graphics.DrawString(modOPCIONAPOLJAA4.polje3, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            offset(ofsetKord, False)
        End If
        If Not IsNothing(modOPCIONAPOLJAA4.polje4) Then
            e.Graphics.DrawString(modOPCIONAPOLJAA4.polje4, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            offset(ofsetKord, False)
        End If
        If Not IsNothing(modOPCIONAPOLJAA4.polje5) Then
            e.Graphics.DrawString(modOPCIONAPOLJAA4.polje5, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            offset(ofsetKord, False)
        End If
        If Not IsNothing(modOPCIONAPOLJAA4.polje6) Then
            e.Graphics.DrawString(modOPCIONAPOLJAA4.polje6, font_8, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)
            offset(ofsetKord, False)
        End If
        ' The document ends with ZiroRacuni and PozivNaBroj in bold.
        e.Graphics.DrawString("Uplatu izvršiti na račun: " & modOPCIONAPOLJAA4.ZiroRacuni, font_8_bold, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)
        offset(ofsetKord, False)

        e.Graphics.DrawString("Poziv na broj: " & modOPCIONAPOLJAA4.PozivNaBroj, font_8_bold, Brushes.Black, New Rectangle(offsetOpsteStampe, offsetA4, 600, Convert.ToInt32(ofsetKord)), StringFormatLevo)

        ' This ends the print job. indArtikla, odstampaoArtikle and odstampaoPorezIfooter stay as
        ' they were set, so they must be reset before this document is printed again; otherwise
        ' the item table and the totals are skipped.
        e.HasMorePages = False

    End Sub

End Class
End Namespace
