' Prints a fiscal receipt on A4 paper as a PrintPage handler that may be called for several pages.
' Each call redraws the title rule and the seller and document details from zadnjiVraceniRacunPFR
' and zadnjiPoslatiRacun. It then continues the item table from indArtikla, prints the totals,
' payments, tax summary and QR code, and ends with the footer. Progress between calls lives in the
' fields indArtikla, odstampaoArtikle and odstampaoPorezIfooter, which this handler sets but never
' clears, so a new job needs them at zero and False. When offsetA4 passes a limit, the handler
' sets HasMorePages and returns, and the next call resumes after the last finished section.
Imports System.Drawing.Printing
Imports LANLADOR.VSDCRequestSubmitter.Models

Namespace LANLADOR
Partial Public Class StampaDocument

#Region "Stampa A4 Racuna"

    Private Sub StampajA4RacunBezHeaderaIfootera(sender As Object, e As PrintPageEventArgs)

        ' offsetA4 is the running y position kept in a class field. It restarts at 40 on every
        ' page, and the later += 40 puts the title rule at y 80, so the header is redrawn on each
        ' page.
        offsetA4 = 40
        Dim rbrArtikla As Integer
        Dim _offset As Integer
        ' format1 centres text both ways, format2 anchors it top-left and format3 right-aligns it.
        ' NoClip lets text spill past its rectangle instead of being cut.
        Dim format1 As New StringFormat(StringFormatFlags.NoClip)
        format1.Alignment = StringAlignment.Center
        format1.LineAlignment = StringAlignment.Center
        Dim leftMargin As Integer = 25
        ' For A4, whose PaperSize width is 827 hundredths of an inch, this gives 827 - 60 = 767.
        ' It is used as the right end of the thin rules under the totals.
        Dim rightMargin As Integer = e.PageSettings.PaperSize.Width - (leftMargin + 35)

        Dim format2 As New StringFormat(StringFormatFlags.NoClip)
        format2.Alignment = StringAlignment.Near
        format2.LineAlignment = StringAlignment.Near

        Dim format3 As New StringFormat(StringFormatFlags.NoClip)
        format3.Alignment = StringAlignment.Far

        Dim p As New Pen(Brushes.Black)

        ' The current page's event args are stored in the field ev, which is overwritten on each
        ' call.
        ev = e
        Dim fontA4 As New Font("Century Gothic", 9, FontStyle.Regular, GraphicsUnit.Point)
        Dim fontA4Naslov As New Font("Century Gothic", 14, FontStyle.Regular, GraphicsUnit.Point)
        ' Visina is the line height of the 9-point font in page units, and nearly every row step
        ' below is a multiple of it.
        Dim Visina As Decimal = fontA4.GetHeight

        offsetA4 += 40
        e.Graphics.DrawLine(p, New Point(leftMargin, offsetA4 + 9), New Point(e.PageSettings.PaperSize.Width - leftMargin, offsetA4 + 9))
        ' The white box blanks the middle of the rule just drawn so the title can sit in a gap. A
        ' 23-character title gets the wider box, 335 to 515, and any other length gets 360 to 495.
        ' Both are centred near x 425, the middle of the 180 to 670 title rectangle.
        If PrvaLinijaStampe.Length = 23 Then
            Dim r As New Rectangle(335, offsetA4, 180, 20)
            e.Graphics.DrawRectangle(Pens.White, r)
            e.Graphics.FillRectangle(Brushes.White, r)
        Else
            Dim r = New Rectangle(360, offsetA4, 135, 20)
            e.Graphics.DrawRectangle(Pens.White, r)
            e.Graphics.FillRectangle(Brushes.White, r)
        End If


        ' The title is centred in x 180 to 670, over the blanked part of the rule.
        e.Graphics.DrawString(PrvaLinijaStampe(), fontA4, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(Visina + 5)), format1)

        offsetA4 += Visina + 5
        e.Graphics.DrawString("PIB: " & zadnjiVraceniRacunPFR.tin, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        offsetA4 += Visina
        e.Graphics.DrawString("Preduzeće: " & zadnjiVraceniRacunPFR.businessName, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        offsetA4 += Visina
        e.Graphics.DrawString("Mesto prodaje: " & zadnjiVraceniRacunPFR.locationName, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        offsetA4 += Visina
        e.Graphics.DrawString("Adresa: " & zadnjiVraceniRacunPFR.address, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        offsetA4 += Visina
        e.Graphics.DrawString("Opština: " & zadnjiVraceniRacunPFR.district, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)

        ' The cashier row appears only when Cashier is not Nothing. When it is Nothing no blank
        ' row is left, so the rows below move up.
        If IsNothing(zadnjiPoslatiRacun.Cashier) = False Then
            offsetA4 += Visina
            e.Graphics.DrawString("Kasir: " & zadnjiPoslatiRacun.Cashier, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        End If

        offsetA4 += Visina
        e.Graphics.DrawString("Esir broj: " & zadnjiPoslatiRacun.InvoiceNumber, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)

        ' The buyer ID, cost centre, reference number, reference date and issue time rows follow
        ' the same rule: each is drawn only when its value is not Nothing.
        If IsNothing(zadnjiPoslatiRacun.BuyerId) = False Then
            offset(Visina, False)
            e.Graphics.DrawString("ID kupca: " & zadnjiPoslatiRacun.BuyerId, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        End If

        If IsNothing(zadnjiPoslatiRacun.BuyerCostCenterId) = False Then
            offset(Visina, False)
            e.Graphics.DrawString("Opciono polje kupca: " & zadnjiPoslatiRacun.BuyerCostCenterId, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        End If

        If IsNothing(zadnjiPoslatiRacun.ReferentDocumentNumber) = False Then
            offset(Visina, False)
            e.Graphics.DrawString("Referentni broj: " & zadnjiPoslatiRacun.ReferentDocumentNumber, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        End If

        If IsNothing(zadnjiPoslatiRacun.ReferentDocumentDT) = False Then
            offset(Visina, False)
            e.Graphics.DrawString("Referentni datum: " & zadnjiPoslatiRacun.ReferentDocumentDT, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        End If

        If IsNothing(zadnjiPoslatiRacun.DateAndTimeOfIssue) = False Then
            offset(Visina, False)
            e.Graphics.DrawString("Esir vreme: " & zadnjiPoslatiRacun.DateAndTimeOfIssue, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 485, Convert.ToInt32(Visina)), format2)
        End If

        offset(Visina, False)
        e.Graphics.DrawString(VrstaRacunaTekst(), fontA4, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(Visina)), format1)

        offset(Visina, False)
        ' A 2-point rule and a 0.5-point rule, separated by a step of Visina - 10, form the double
        ' line above the column headings.
        e.Graphics.DrawLine(New Pen(Color.Black, 2.0F), New Point(leftMargin, offsetA4 + 12), New Point(e.PageSettings.PaperSize.Width - leftMargin, offsetA4 + 12))

        offset(Visina - 10, False)
        e.Graphics.DrawLine(New Pen(Color.Black, 0.5F), New Point(leftMargin, offsetA4 + 12), New Point(e.PageSettings.PaperSize.Width - leftMargin, offsetA4 + 12))

        offset(Visina, False)
        ' These column x positions, 25, 75, 145, 380, 430, 490, 570, 610 and 680, must stay in
        ' step with the rectangles used for each item row below.
        e.Graphics.DrawString("Red. br.", fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 52, Convert.ToInt32(Visina)), format2)
        e.Graphics.DrawString("ID", fontA4, Brushes.Black, New Rectangle(75, offsetA4, 70, Convert.ToInt32(Visina)), format1)
        e.Graphics.DrawString("Naziv", fontA4, Brushes.Black, New Rectangle(145, offsetA4, 245, Convert.ToInt32(Visina)), format2)
        e.Graphics.DrawString("JM", fontA4, Brushes.Black, New Rectangle(380, offsetA4, 60, Convert.ToInt32(Visina)), format1)
        e.Graphics.DrawString("Količina", fontA4, Brushes.Black, New Rectangle(430, offsetA4, 60, Convert.ToInt32(Visina)), format3)
        e.Graphics.DrawString("Cena", fontA4, Brushes.Black, New Rectangle(490, offsetA4, 80, Convert.ToInt32(Visina)), format3)
        e.Graphics.DrawString("PDV %", fontA4, Brushes.Black, New Rectangle(570, offsetA4, 50, Convert.ToInt32(Visina)), format3)
        e.Graphics.DrawString("PDV", fontA4, Brushes.Black, New Rectangle(610, offsetA4, 70, Convert.ToInt32(Visina)), format3)
        e.Graphics.DrawString("Ukupno", fontA4, Brushes.Black, New Rectangle(680, offsetA4, 100, Convert.ToInt32(Visina)), format3)

        offset(Visina + 3, False)

        e.Graphics.DrawLine(New Pen(Color.Black, 0.5F), New Point(leftMargin, offsetA4), New Point((e.PageSettings.PaperSize.Width - leftMargin), offsetA4))

        odstampaoheader = True 'Stampa itema

        If odstampaoArtikle = False Then
            ' Items resume from indArtikla, and a value of 0 or less starts at the first item.
            ' With three items and no page break, the loop runs over indexes 0 to 2 in a single
            ' call.
            For rbrArtikla = If(indArtikla > 0, indArtikla, 0) To zadnjiPoslatiRacun.Items.Count - 1
                ' indArtikla always holds the item being drawn, so a page break can point it at
                ' the next one.
                indArtikla = rbrArtikla
                Dim pdvStopaNaArtiklu As Double
                Dim cenaSaPdv As Nullable(Of Double)
                Dim cenaBezPorez As Nullable(Of Double)
                Dim iznosPDV As Decimal
                Dim stampaR As Integer
                e.Graphics.DrawString(rbrArtikla + 1, fontA4, Brushes.Black, New Rectangle(leftMargin, offsetA4, 40, Convert.ToInt32(Visina)), format1)
                e.Graphics.DrawString("123456789", fontA4, Brushes.Black, New Rectangle(75, offsetA4, 70, Convert.ToInt32(Visina)), format1)


                ' This is the index of the last slash, implicitly stored as a string and converted
                ' back when used. For the name "Hleb/kom" it is 4, so the JM column gets
                ' Substring(5, 3) = "kom" and the name column gets Remove(4) = "Hleb".
                Dim zadnjaKosaCrta As String = zadnjiPoslatiRacun.Items(indArtikla).Name.LastIndexOf("/")
                Dim takeVrednostArtikla As String = zadnjiPoslatiRacun.Items(indArtikla).Name.Substring(zadnjaKosaCrta + 1, zadnjiPoslatiRacun.Items(indArtikla).Name.Length - (zadnjaKosaCrta + 1))

                ' The name cell is 245 wide and three lines tall so a long name wraps inside it.
                ' The row advance below grows with the name length to keep the next item clear of
                ' the wrapped text.
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).Name.Remove(zadnjaKosaCrta), fontA4, Brushes.Black, New Rectangle(145, offsetA4, 245, Convert.ToInt32(Visina * 3)), format2)
                e.Graphics.DrawString(takeVrednostArtikla, fontA4, Brushes.Black, New Rectangle(380, offsetA4, 60, Convert.ToInt32(Visina)), format1)
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).Quantity, fontA4, Brushes.Black, New Rectangle(430, offsetA4, 60, Convert.ToInt32(Visina)), format3)
                e.Graphics.DrawString(zadnjiPoslatiRacun.Items(indArtikla).UnitPrice, fontA4, Brushes.Black, New Rectangle(490, offsetA4, 80, Convert.ToInt32(Visina)), format3)
                ' The VAT rate comes only from the item's first label. An item with several labels
                ' is shown with the rate of the first one.
                pdvStopaNaArtiklu = VratiPoreskuStopu(zadnjiPoslatiRacun.Items(indArtikla).Labels(0))
                e.Graphics.DrawString(pdvStopaNaArtiklu, fontA4, Brushes.Black, New Rectangle(570, offsetA4, 40, Convert.ToInt32(Visina)), format3)
                cenaSaPdv = zadnjiPoslatiRacun.Items(indArtikla).UnitPrice
                ' The price is treated as VAT-inclusive. At a unit price of 120 and a rate of 20,
                ' 120 / 1.20 = 100, so iznosPDV is 20.00.
                cenaBezPorez = zadnjiPoslatiRacun.Items(indArtikla).UnitPrice / (1 + (pdvStopaNaArtiklu / 100))
                iznosPDV = cenaSaPdv - cenaBezPorez
                ' The VAT figure comes from UnitPrice alone, so it is per unit and not multiplied
                ' by Quantity.
                e.Graphics.DrawString(iznosPDV.ToString("n2", modLANLADOR.SrbijaStandardFormatBrojeva), fontA4, Brushes.Black, New Rectangle(610, offsetA4, 70, Convert.ToInt32(Visina)), format3)
                ' For refunds, a minus sign is put before TotalAmount as text; the amount itself
                ' is printed as stored.
                e.Graphics.DrawString(If(zadnjiPoslatiRacun.TransactionType = VSDCRequestSubmitter.Models.TransactionType.Refund, "-", "") & zadnjiPoslatiRacun.Items(indArtikla).TotalAmount, fontA4, Brushes.Black, New Rectangle(680, offsetA4, 100, Convert.ToInt32(Visina)), format3)
                ' A row holds 35 characters of the name, and a part row counts as a whole one: 35
                ' characters take 1 row, 36 take 2. The name cell itself is three lines tall.
                stampaR = Math.Ceiling(zadnjiPoslatiRacun.Items(indArtikla).Name.Length / 35) ' prelazi red
                ' An empty name gives Ceiling(0 / 35) = 0, so this still reserves one row.
                If stampaR < 1 Then stampaR = 1
                offset(Visina * stampaR, False)
                ' Page break inside the item table. offsetA4 is reset for the next page and the
                ' loop is left before odstampaoArtikle is set, so the items continue from
                ' indArtikla, the item after this one.
                If offsetA4 >= e.PageBounds.Height - 50 Then
                    indArtikla = rbrArtikla + 1
                    e.HasMorePages = True
                    offsetA4 = 40

                    Exit Sub
                End If
            Next
            ' This is set only after the loop reaches the last item without breaking. Later calls
            ' then skip the item table entirely.
            odstampaoArtikle = True
        End If

        ' A thick rule closes the table. It is drawn on every call that gets this far, including
        ' pages that hold only totals or only the footer.
        e.Graphics.DrawLine(New Pen(Color.Black, 2.0F), New Point(leftMargin, offsetA4 + 5), New Point(e.PageSettings.PaperSize.Width - leftMargin, offsetA4 + 5))

        ' This limit is a fixed 800, not the page height. If the table ends below it, the totals
        ' move to the next page. That page redraws the header, skips the items and continues here.
        If offsetA4 > 800 Then
            e.HasMorePages = True
            offsetA4 = 40
            Exit Sub
        Else
            offset(10, False)
            'Porez footer
            Dim width As Integer = 450
            Dim widthr As Integer = 320

            ' The totals, payments, tax table, counters and QR code are guarded against being
            ' printed twice across pages.
            If odstampaoPorezIfooter = False Then
                ' _offset is local. It holds this y on the call that prints the totals. The QR
                ' image is drawn at this y, beside the totals.
                _offset = offsetA4
                ' The label and the amount share the same row. The label is drawn left-aligned in
                ' a wide rectangle, and the amount is right-aligned in the narrower one.
                e.Graphics.DrawString(If(zadnjiPoslatiRacun.TransactionType = VSDCRequestSubmitter.Models.TransactionType.Refund, "Ukupna refundacija: ", "Ukupan iznos: "), fontA4, Brushes.Black, New Rectangle(width, offsetA4, rightMargin, Convert.ToInt32(Visina)), format2)
                e.Graphics.DrawString(zadnjiVraceniRacunPFR.totalAmount.ToString("n2", modLANLADOR.SrbijaStandardFormatBrojeva), fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)

                offset(Visina, False)
                Dim _Taxes = zadnjiPoslatiRacun.Payment
                ' There is one row per payment. Only the cash, card, check, voucher and other
                ' types are drawn; any other type adds no row and no step.
                For Each _tax As Payment In _Taxes
                    If _tax.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Cash Then
                        e.Graphics.DrawString("Uplaćeno - Gotovina:", fontA4, Brushes.Black, New Rectangle(width, offsetA4, rightMargin, Convert.ToInt32(Visina)), format2)
                        e.Graphics.DrawString(_tax.Amount.ToString("n2", modLANLADOR.SrbijaStandardFormatBrojeva), fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
                        offset(Visina, False)
                    ElseIf _tax.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Card Then


                        e.Graphics.DrawString("Uplaćeno - Kartica:", fontA4, Brushes.Black, New Rectangle(width, offsetA4, rightMargin, Convert.ToInt32(Visina)), format2)
                        e.Graphics.DrawString(_tax.Amount.ToString("n2", modLANLADOR.SrbijaStandardFormatBrojeva), fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
                        offset(Visina, False)
                    ElseIf _tax.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Check Then
                        e.Graphics.DrawString("Uplaćeno - Ček:", fontA4, Brushes.Black, New Rectangle(width, offsetA4, rightMargin, Convert.ToInt32(Visina)), format2)
                        e.Graphics.DrawString(_tax.Amount.ToString("n2", modLANLADOR.SrbijaStandardFormatBrojeva), fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
                        offset(Visina, False)
                    ElseIf _tax.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Voucher Then
                        e.Graphics.DrawString("Uplaćeno - Vaučer:", fontA4, Brushes.Black, New Rectangle(width, offsetA4, rightMargin, Convert.ToInt32(Visina)), format2)
                        e.Graphics.DrawString(_tax.Amount.ToString("n2", modLANLADOR.SrbijaStandardFormatBrojeva), fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
                        offset(Visina, False)
                    ElseIf _tax.PaymentType = VSDCRequestSubmitter.Models.PaymentType.Other Then
                        e.Graphics.DrawString("Uplaćeno - Ostali:", fontA4, Brushes.Black, New Rectangle(width, offsetA4, rightMargin, Convert.ToInt32(Visina)), format2)
                        e.Graphics.DrawString(_tax.Amount.ToString("n2", modLANLADOR.SrbijaStandardFormatBrojeva), fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
                        offset(Visina, False)
                    End If
                Next

                offset(5, False)
                e.Graphics.DrawLine(New Pen(Color.Black, 0.5F), New Point(width, offsetA4), New Point(rightMargin, offsetA4))

                ' tipFakture is True only for Normal invoices.
                Dim tipFakture As Boolean = zadnjiPoslatiRacun.InvoiceType = InvoiceType.Normal

                ' For every invoice type except Normal and Advance, the title is repeated here in
                ' the 14-point font, followed by a two-row gap.
                If zadnjiPoslatiRacun.InvoiceType = InvoiceType.Advance OrElse tipFakture = True Then
                    'Prazno nista se ne radi
                Else
                    offset(Visina, False)
                    e.Graphics.DrawString(PrvaLinijaStampe(), fontA4Naslov, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(Visina + 5)), format1)
                    offset(Visina * 2, False)
                End If

            ' The tax summary header shares the x positions of the rows below: label at 450,
            ' category name centred from 470, rate centred from 650, and amount right-aligned to
            ' 770.
            e.Graphics.DrawString("Oznaka", fontA4, Brushes.Black, New Rectangle(width, offsetA4, 245, Convert.ToInt32(Visina)), format2)
            e.Graphics.DrawString("Ime poreske stope", fontA4, Brushes.Black, New Rectangle(470, offsetA4, 220, Convert.ToInt32(Visina)), format1)
            e.Graphics.DrawString("Stopa", fontA4, Brushes.Black, New Rectangle(650, offsetA4, 60, Convert.ToInt32(Visina)), format1)
            e.Graphics.DrawString("Porez", fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
            offset(Visina, False)
            Dim MRA As Decimal = 0
            ' There is one row per tax item from the returned receipt, and MRA accumulates their
            ' amounts. Two items of 20.00 and 3.50 give a total of 23.50.
            For Each tax As TaxItem In zadnjiVraceniRacunPFR.taxItems
                e.Graphics.DrawString(tax.label, fontA4, Brushes.Black, New Rectangle(width, offsetA4, 245, Convert.ToInt32(Visina)), format2)
                e.Graphics.DrawString(tax.categoryName, fontA4, Brushes.Black, New Rectangle(470, offsetA4, 200, Convert.ToInt32(Visina)), format1)
                ' Unlike the totals and payments above, these "n2" strings use no format provider,
                ' so they follow the current thread culture.
                e.Graphics.DrawString(tax.rate.ToString("n2") & "%", fontA4, Brushes.Black, New Rectangle(650, offsetA4, 60, Convert.ToInt32(Visina)), format1)
                e.Graphics.DrawString(tax.amount.ToString("n2"), fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
                MRA = CDec(MRA) + tax.amount
                offset(Visina, False)
            Next

            ' This row and the next two labels use a fixed height of 13 instead of Visina.
            e.Graphics.DrawString("Ukupan iznos poreza", fontA4, Brushes.Black, New Rectangle(width, offsetA4, 485, 13), format2)
            e.Graphics.DrawString(MRA.ToString("n2"), fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, 13), format3)


            offset(Visina, False)
            e.Graphics.DrawLine(New Pen(Color.Black, 0.5F), New Point(width, offsetA4), New Point(rightMargin, offsetA4))

            e.Graphics.DrawString("PFR Vreme:", fontA4, Brushes.Black, New Rectangle(width, offsetA4, 485, 13), format2)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.sdcDateTime, fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
            offset(Visina, False)
            e.Graphics.DrawString("PFR broj računa:", fontA4, Brushes.Black, New Rectangle(width, offsetA4, 485, 13), format2)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.invoiceNumber, fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
            offset(Visina, False)
            e.Graphics.DrawString("Brojač računa:", fontA4, Brushes.Black, New Rectangle(width, offsetA4, 485, Convert.ToInt32(Visina)), format2)
            e.Graphics.DrawString(zadnjiVraceniRacunPFR.invoiceCounter, fontA4, Brushes.Black, New Rectangle(width, offsetA4, widthr, Convert.ToInt32(Visina)), format3)
            ' A two-row step leaves space after the counter before the footer part.
            offset(Visina * 2, False)

            'QR kod
            e.Graphics.DrawImage(qr, New Rectangle(leftMargin + 70, _offset, 160, 160))
            ' Once set, later calls skip the whole totals, tax and QR block and go straight to the
            ' footer check.
            odstampaoPorezIfooter = True
            End If

            ' Past y 780 the footer is pushed to the next page. That call redraws the header and
            ' skips the items and totals because of the two flags, then prints only the footer.
            If offsetA4 > 780 Then
                e.HasMorePages = True
                offsetA4 = 40
            Else
                'footer

                offset(Visina, False)
                ' The customer signature line is printed once per raising of this flag. Clearing
                ' it here means a later print shows it only if the flag is set again.
                If modLANLADOR.KOPIJAREFUNDACIJA = True Then
                    offset(Visina, False)
                    e.Graphics.DrawString("Potpis kupca: _____________________________________  ", fontA4, Brushes.Black, New Rectangle(180, offsetA4, 485, Convert.ToInt32(Visina)), format2)
                    modLANLADOR.KOPIJAREFUNDACIJA = False
                End If

                offset(Visina, False)

                ' Normal and Advance invoices get the footer rule at +8 and
                ' VratiFooterFiskalniNeFiskalniA4(False). All other types get it at +12 with True.
                ' In both cases a white box blanks the middle of the rule behind the footer text.
                If zadnjiPoslatiRacun.InvoiceType = InvoiceType.Advance OrElse zadnjiPoslatiRacun.InvoiceType = InvoiceType.Normal Then
                    e.Graphics.DrawLine(p, New Point(leftMargin, offsetA4 + 8), New Point(e.PageSettings.PaperSize.Width - leftMargin, offsetA4 + 8))
                    Dim r As New Rectangle(335, offsetA4, 180, 20)
                    e.Graphics.DrawRectangle(Pens.White, r)
                    e.Graphics.FillRectangle(Brushes.White, r)
                    e.Graphics.DrawString(VratiFooterFiskalniNeFiskalniA4(False), fontA4, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(Visina + 5)), format1)
                Else
                    e.Graphics.DrawLine(p, New Point(leftMargin, offsetA4 + 12), New Point(e.PageSettings.PaperSize.Width - leftMargin, offsetA4 + 12))
                    Dim r = New Rectangle(335, offsetA4, 180, 20)
                    e.Graphics.DrawRectangle(Pens.White, r)
                    e.Graphics.FillRectangle(Brushes.White, r)
                    e.Graphics.DrawString(VratiFooterFiskalniNeFiskalniA4(True), fontA4, Brushes.Black, New Rectangle(180, offsetA4, 490, Convert.ToInt32(Visina + 5)), format1)
                End If


                ' This is the only place the handler sets HasMorePages to False, which ends the
                ' print job after the footer.
                e.HasMorePages = False


            End If

        End If
    End Sub


#End Region

End Class
End Namespace
