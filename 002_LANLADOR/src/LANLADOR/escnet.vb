Imports System.IO.Ports
Imports System.Text

Namespace LANLADOR
''' <summary>
''' The thermal printer in ESC mode. It builds the ESC/POS bytes of a receipt or of a text in code
''' page 1251 and sends them to the COM port (COMSTAMPA) or to the POS printer by name, and it keeps
''' the printer's state in the flags that ProveriStampac reads before each invoice.
''' </summary>
Public Class escnet
    Private Shared ReadOnly kodnaStrana As Encoding = Encoding.GetEncoding(1251)
    Private Shared port As SerialPort

    ''' <summary>
    ''' Opens the COM port and asks the printer to report its state whenever it changes (GS a 255).
    ''' A port that can't be opened leaves the printer offline.
    ''' </summary>
    Public Sub InicijalizujStampac(comPort As String, baudRate As String)
        Try
            If port IsNot Nothing Then port.Close()
            port = New SerialPort(comPort, CInt(baudRate))
            AddHandler port.DataReceived, AddressOf PrimiStatus
            port.Open()
            port.Write(New Byte() {29, 97, 255}, 0, 3)
            ComGreskaStampaca = False
            isPrinterOnline = True
        Catch ex As Exception
            ComGreskaStampaca = True
            isPrinterOnline = False
            GreskaStampaca = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The automatic status is four bytes: the first holds offline (8) and cover open (32), the
    ''' third the paper near end (3) and paper end (12).
    ''' </summary>
    Private Sub PrimiStatus(sender As Object, e As SerialDataReceivedEventArgs)
        Dim status(3) As Byte
        Do While port.BytesToRead >= 4
            port.Read(status, 0, 4)
            isPrinterOnline = (status(0) And 8) = 0
            isCoverOpen = (status(0) And 32) <> 0
            isPaperLOW = (status(2) And 3) <> 0
            isPaperOut = (status(2) And 12) <> 0
        Loop
    End Sub

    ''' <summary>
    ''' Prints a receipt: the logo, the text up to its last line, the QR code, the signature line on
    ''' the copy of a refund, the text's last line and a cut.
    ''' </summary>
    Public Sub stampa(racun As String, verificationUrl As String, qrBase64 As String)
        ' ESC @ resets the printer and ESC t 46 selects code page 1251.
        Dim bajtovi As New List(Of Byte)({27, 64, 27, 116, 46})
        Dodaj(bajtovi, If(CentrirajStampu, eCentre, eLeft))
        If StampajLogo AndAlso LogoProdavca IsNot Nothing Then bajtovi.AddRange(Slika(DrawBitmapWithBorder(New Bitmap(LogoProdavca))))
        ' The last 42 characters are the closing line and its line break, printed after the QR code.
        Dodaj(bajtovi, eSmlText & racun.Remove(racun.Length - 42) & eCentre)
        If PosaljiSlikuUmestoESC Then
            bajtovi.AddRange(Slika(New Bitmap(Base64ToImage(qrBase64))))
        Else
            bajtovi.AddRange(QRKod(verificationUrl))
        End If
        If KOPIJAREFUNDACIJA Then Dodaj(bajtovi, vbNewLine & "Потпис купца: ____________________" & vbNewLine)
        Dodaj(bajtovi, racun.Substring(racun.Length - 42))
        bajtovi.AddRange({29, 86, 65, 0})
        Posalji(bajtovi.ToArray())
        KOPIJAREFUNDACIJA = False
    End Sub

    Public Sub StampajTekstPresekDnevni()
        Dim bajtovi As New List(Of Byte)({27, 64, 27, 116, 46})
        Dodaj(bajtovi, tekstPresekDnevni)
        bajtovi.AddRange({29, 86, 65, 0})
        Posalji(bajtovi.ToArray())
    End Sub

    Public Sub posaljiESCKomandu(komanda As String)
        Posalji(kodnaStrana.GetBytes(komanda))
    End Sub

    Private Sub Dodaj(bajtovi As List(Of Byte), tekst As String)
        bajtovi.AddRange(kodnaStrana.GetBytes(tekst))
    End Sub

    ''' <summary>
    ''' GS v 0: the picture as raster rows of 8 dots a byte; a dot is black when its weighted grey
    ''' value is under 127.
    ''' </summary>
    Private Function Slika(bmp As Bitmap) As Byte()
        Dim sirina As Integer = (bmp.Width + 7) \ 8
        Dim bajtovi As New List(Of Byte)({29, 118, 48, 0, sirina Mod 256, sirina \ 256, bmp.Height Mod 256, bmp.Height \ 256})
        For y As Integer = 0 To bmp.Height - 1
            For x As Integer = 0 To sirina * 8 - 1 Step 8
                Dim bajt As Integer = 0
                For bit As Integer = 0 To 7
                    If x + bit < bmp.Width Then
                        Dim boja As Color = bmp.GetPixel(x + bit, y)
                        If boja.A > 127 AndAlso boja.R * 0.3 + boja.G * 0.59 + boja.B * 0.11 < 127 Then bajt = bajt Or (128 >> bit)
                    End If
                Next
                bajtovi.Add(bajt)
            Next
        Next
        Return bajtovi.ToArray()
    End Function

    ''' <summary>
    ''' GS ( k: the printer draws the QR code of the text itself (model 2, module 6, level M).
    ''' </summary>
    Private Function QRKod(tekst As String) As Byte()
        Dim podaci As Byte() = Encoding.ASCII.GetBytes(tekst)
        Dim duzina As Integer = podaci.Length + 3
        Dim bajtovi As New List(Of Byte)({29, 40, 107, 4, 0, 49, 65, 50, 0,
                                          29, 40, 107, 3, 0, 49, 67, 6,
                                          29, 40, 107, 3, 0, 49, 69, 49,
                                          29, 40, 107, duzina Mod 256, duzina \ 256, 49, 80, 48})
        bajtovi.AddRange(podaci)
        bajtovi.AddRange({29, 40, 107, 3, 0, 49, 81, 48})
        Return bajtovi.ToArray()
    End Function

    ''' <summary>
    ''' A job goes to the COM port, opened again if it is closed, or to the POS printer by name.
    ''' </summary>
    Private Sub Posalji(bajtovi As Byte())
        Try
            If COMSTAMPA Then
                If port Is Nothing OrElse Not port.IsOpen Then InicijalizujStampac(ComPort, BaudRate)
                port.Write(bajtovi, 0, bajtovi.Length)
            Else
                isPrinterOnline = New RawPrinterHelper().SendBytesToPrinter(POSStampac, bajtovi)
            End If
        Catch ex As Exception
            isPrinterOnline = False
            GreskaStampaca = ex.Message
        End Try
    End Sub
End Class
End Namespace
