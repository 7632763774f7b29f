' Builds the pieces of a printed receipt. It moves the running A4 vertical offset, looks up a tax
' rate by its label, and picks title, header and footer strings from the type of the last sent
' invoice. It also renders the receipt text and QR image into one bitmap. The banner helpers
' choose a narrower or wider variant from BrojKaraktera. The drawing reads the shared tekst and qr
' fields, so both must be filled before IscrtajRacun runs.
Imports LANLADOR.VSDCRequestSubmitter.Core
Imports LANLADOR.VSDCRequestSubmitter.Models
Imports System.Net.Http
Imports System.Runtime.Serialization.Json
Imports Newtonsoft.Json

Namespace LANLADOR
Partial Public Class StampaDocument
#Region "offset"
    ''' <summary>
    ''' Adds the font height to offsetA4; with qr set it adds a fixed 250 instead, reserving room
    ''' for the QR block.
    ''' </summary>
    Private Sub offset(visinaFonta As Decimal, Optional qr As Boolean = False)
        If qr Then
            offsetA4 += 250
        Else
            offsetA4 += visinaFonta
        End If

    End Sub
#End Region
#Region "POMOĆNE FUNKCIJE"
    ''' <summary>
    ''' Walks every tax rate group, category and rate in order and returns the first rate whose
    ''' label equals chr; an unknown label yields 0.
    ''' </summary>
    Private Function VratiPoreskuStopu(chr As String) As Double
        For Each t In Status.allTaxRates
            For Each tc In t.taxCategories
                For Each tr In tc.taxRates
                    If tr.label = chr Then
                        Return tr.rate
                    End If
                Next
            Next
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Normal and Advance give the fiscal title; Copy, ProForma and Training give the non-fiscal
    ''' one. The two checks never both match, and any other type leaves the result empty.
    ''' </summary>
    Private Function PrvaLinijaStampe() As String
        Dim u As String = ""
        Dim f1 = modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Copy
        Dim f2 = modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.ProForma
        Dim f1Or = f1 OrElse f2

        Dim f3 = modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Training
        Dim f4 = f1Or OrElse f3

        If f4 Then
            u = "OVO NIJE FISKALNI RAČUN"
        End If

        Dim f5 = modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Normal
        Dim f6 = modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Advance
        Dim f7 = f5 OrElse f6
        If f7 Then
            u = "FISKALNI RAČUN"
        End If
        Return u

    End Function

    ''' <summary>
    ''' Any transaction type other than Sale takes the refund texts; for example, a Refund of type
    ''' Copy returns "KOPIJA REFUNDACIJA".
    ''' </summary>
    Private Function VrstaRacunaTekst() As String
        Dim u As String = ""
        If modLANLADOR.zadnjiPoslatiRacun.TransactionType = TransactionType.Sale Then
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Copy Then
                u = "KOPIJA PRODAJA"
            End If
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.ProForma Then
                u = "PREDRAČUN PRODAJA"
            End If
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Advance Then
                u = "AVANS PRODAJA"
            End If
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Normal Then
                u = "PROMET PRODAJA"
            End If
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Training Then
                u = "ОBUKA PRODAJA"
            End If
        Else
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Copy Then
                u = "KOPIJA REFUNDACIJA"
            End If
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.ProForma Then
                u = "PREDRAČUN REFUNDACIJA"
            End If
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Advance Then
                u = "AVANAS REFUNDACIJA"
            End If
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Normal Then
                u = "PROMET REFUNDACIJA"
            End If
            If modLANLADOR.zadnjiPoslatiRacun.InvoiceType = InvoiceType.Training Then
                u = "OBUKA REFUNDACIJA"
            End If
        End If
        Return u
    End Function

    Private Function VratiFooterFiskalniNeFiskalniA4(fiskalniIliNeFiskalni As Boolean) As String
        ' CInt(False) is 0 and CInt(True) is -1, so False selects the fiscal footer and True the
        ' non-fiscal one.
        If CInt(fiskalniIliNeFiskalni) = 0 Then
            Return "KRAJ FISKALNOG RAČUNA"
        Else
            Return "OVO NIJE FISKALNI RAČUN"
        End If
    End Function

    Private Function VratiFooterFiskalniNeFiskalni(fiskalniIliNeFiskalni As Boolean) As String
        If CInt(fiskalniIliNeFiskalni) = 0 Then
            ' BrojKaraktera is compared as the string "36", which selects the narrower banner; any
            ' other value uses the wider one.
            If BrojKaraktera = "36" Then
                Return "====== КРАЈ ФИСКАЛНОГ РАЧУНА ======="
            End If
            Return "======== КРАЈ ФИСКАЛНОГ РАЧУНА ========="
        Else
            If BrojKaraktera = "36" Then
                Return "===== ОВО НИЈЕ ФИСКАЛНИ РАЧУН ======"
            End If
            Return "======= ОВО НИЈЕ ФИСКАЛНИ РАЧУН ========="
        End If
    End Function

    Private Function VratiHeaderFiskalniNeFiskalni(fiskalniIliNeFiskalni As Boolean) As String
        ' Same flag rule as the footers: False gives the fiscal header and True the non-fiscal
        ' header, each sized by BrojKaraktera.
        If CInt(fiskalniIliNeFiskalni) = 0 Then
            If BrojKaraktera = "36" Then
                Return "========= ФИСКАЛНИ РАЧУН ==========="
            End If
            Return "============= ФИСКАЛНИ РАЧУН ==============="
        Else
            If BrojKaraktera = "36" Then
                Return "===== ОВО НИЈЕ ФИСКАЛНИ РАЧУН ======"
            End If
            Return "========= ОВО НИЈЕ ФИСКАЛНИ РАЧУН =========="
        End If
    End Function

    ''' <summary>
    ''' Returns a three-line boxed banner whose width follows BrojKaraktera, with lines joined by
    ''' vbNewLine.
    ''' </summary>
    Private Function VratiNeFiskalni() As String
        Dim s As String
        If BrojKaraktera = "36" Then
            s = "===========================" & vbNewLine
            s &= "= ОВО НИЈЕ ФИСКАЛНИ РАЧУН =" & vbNewLine
            s &= "==========================="
        Else
            s = "=================================" & vbNewLine
            s &= "==== ОВО НИЈЕ ФИСКАЛНИ РАЧУН ====" & vbNewLine
            s &= "================================="
        End If
        Return s
    End Function

#End Region

#Region "IstampajRacuneImageLevel"
    Private Function IscrtajRacun() As Bitmap
        Dim px As Integer = 20

        Dim sl As New StringFormat(StringFormatFlags.NoClip)
        sl.Alignment = StringAlignment.Near
        sl.LineAlignment = StringAlignment.Near

        ' Height comes from the number of 40-character lines. For 95 characters: 95 \ 40 = 2,
        ' visinaTeksta = 40, bitmap height = 280.
        Dim brojLinija = tekst.Length \ 40
        Dim visinaTeksta = brojLinija * px

        ' The width is fixed at 325 pixels; the extra 240 pixels of height hold the QR image and
        ' the closing line.
        Dim b As Bitmap = New Bitmap(325, visinaTeksta + 240)
        Dim g As Graphics = Graphics.FromImage(b)
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        ' Remove drops the last 42 characters of tekst before drawing, so tekst must be at least
        ' 42 characters long or this call throws. The text box is 30 pixels shorter than
        ' visinaTeksta.
        g.DrawString(tekst.Remove(tekst.Length - 42), New Font("Consolas", 8.0, FontStyle.Bold, GraphicsUnit.Point), Brushes.Black, New Rectangle(0, 0, 325, visinaTeksta - 30), sl)
        px += visinaTeksta

        ' The QR top sits 85 pixels above the running px, so it overlaps the bottom of the text
        ' rectangle. The closing line below it ends at visinaTeksta + 240, the bitmap's height.
        g.DrawImage(qr, New Rectangle(10, px - 105, 300, 300))
        px += 200

        g.DrawString("======== КРАЈ ФИСКАЛНОГ РАЧУНА =========", New Font("Consolas", 10.0, FontStyle.Bold, GraphicsUnit.Point), Brushes.Black, New Rectangle(0, px, 325, 20), sl)
        ' Only the Graphics is released here; the returned bitmap belongs to the caller.
        g.Dispose()

        Return b
    End Function
#End Region

End Class

End Namespace
