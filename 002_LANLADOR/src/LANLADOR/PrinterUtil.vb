' Builds raw ESC/POS byte streams for receipt printers and sends them to named printers. stampa
' encodes receipt text in code page 1251, adds the QR image from qrcodee, a closing banner and a
' cut sequence, then writes the bytes to a temporary file that prn sends to the printer.
' ConvertImagetoBytes first calls GetBitmapData to turn the bitmap into a row-major grid of
' dark/light bits, then packs that grid into 24-dot-tall printable bands. StampaCustom prints no
' image and sends the encoded text plus the cut sequence through the Print extension.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32.SafeHandles
Imports System.Drawing.Imaging
Imports PrinterUtility
Namespace LANLADOR
Public Class PrinterUtil

    ''' <summary>
    ''' ESC/POS control sequences, each starting with ESC (character 27), for appending to a print
    ''' stream.
    ''' </summary>
    Public Const eCut As String = ChrW(27) + "i" + (vbCrLf) 'cut
    Public Const eClear As String = ChrW(27) + "@" ' Clear settings
    Public Const eCentre As String = ChrW(27) + "a" + Chr(49) 'centre align
    Public Const eLeft As String = ChrW(27) + "a" & Chr(48) 'left align
    Public Const eRight As String = ChrW(27) + "a" + Chr(50) 'right align
    Public Const eDrawer As String = ChrW(27) + "@" + Chr(27) + Chr(112) + Chr(0) + Chr(46) + Chr(125) ' Drawer Kick-Out
    Public Const eSmlText As String = ChrW(27) + "!" + Chr(1) 'small text
    Public Const eNmlText As String = ChrW(27) + "!" + Chr(0)

    Dim GS As String = Chr(29)
    Dim ESC As String = Chr(27)
    Dim COMMAND As String = ""
    Dim prn As New RawPrinterHelper

    Public Const eInit As String = ChrW(27) + "!" + Chr(0) + ChrW(13) + ChrW(27) + "c6" + ChrW(1) + ChrW(27) + "R3" + vbCrLf
    Public Const eBigCharOn As String = ChrW(27) + "!" + ChrW(56)
    Public Const eBigCharOff As String = ChrW(27) + "!" + ChrW(0)
    ''' <summary>
    ''' These initializers read ESC and GS, so they must stay below those fields; moved above, they
    ''' would concatenate Nothing and lose the prefix byte.
    ''' </summary>
    Public BoldOff As String = ESC & "E" & "0"
    Public BoldOn As String = ESC & "E" & "1"
    Public VelicinaFonta As String = GS & "!" & "5"


    Sub stampa(Racun As String, qrcodee As String)

        Dim cut As String
        ' GS V 65 0 is the ESC/POS feed-and-cut command; newl holds these bytes and is appended
        ' last, so the cut comes after the banner.
        cut = Convert.ToChar(29) + "V" + Convert.ToChar(65) + Convert.ToChar(0)
        Dim newl As Char() = cut.ToCharArray()

        Dim encoding = System.Text.Encoding.GetEncoding(1251)

        Dim prnter As PrinterUtility.EscPosEpsonCommands.EscPosEpson = New PrinterUtility.EscPosEpsonCommands.EscPosEpson(64)

        Dim retvalue As Byte() = encoding.GetBytes(String.Empty)
        retvalue = retvalue.AddBytes(eSmlText)
        retvalue = retvalue.AddBytes(prnter.FontSelect.FontB) ' Font B
        retvalue = retvalue.AddBytes(BoldOff)
        retvalue = retvalue.AddBytes(prnter.Alignment.Center)
        ' Drops the last 42 characters of Racun before printing; a string shorter than 42
        ' characters makes Remove throw ArgumentOutOfRangeException.
        retvalue = retvalue.AddBytes(encoding.GetBytes(Racun.Remove(Racun.Length - 42)))

        Dim bmp As System.Drawing.Bitmap = Base64ToImage(qrcodee)
        ' Pads the image with a 10-pixel white strip on the left, for example 100x100 becomes
        ' 110x100, with the original drawn at x = 10.
        Dim bmpResized As System.Drawing.Bitmap = New System.Drawing.Bitmap(bmp.Width + 10, bmp.Height)
        Dim g As Graphics = Graphics.FromImage(bmpResized)
        g.Clear(Color.White)
        g.DrawImage(bmp, 10, 0)
        g.Dispose()

        'Convert image to Bytes

        Dim newImageByte As Byte() = ConvertImagetoBytes(bmpResized)
        bmpResized.Dispose()
        bmp.Dispose()
        retvalue = retvalue.AddBytes(eCentre)
        retvalue = retvalue.AddBytes(newImageByte)
        retvalue = retvalue.AddBytes(prnter.Alignment.Center)

        retvalue = retvalue.AddBytes(eSmlText)

        retvalue = retvalue.AddBytes(prnter.CharSize.DoubleHeight2)
        retvalue = retvalue.AddBytes(prnter.CharSize.DoubleWidth2)
        retvalue = retvalue.AddBytes(encoding.GetBytes(("======== КРАЈ ФИСКАЛНОГ РАЧУНА =========")))
        retvalue = retvalue.AddBytes(encoding.GetBytes(newl))
        ' The old temporary file is deleted first so the printer receives only this receipt's
        ' bytes.
        If System.IO.File.Exists(".\tmpPrint.print") Then
            System.IO.File.Delete(".\tmpPrint.print")
        End If
        System.IO.File.WriteAllBytes(".\tmpPrint.print", retvalue)
        prn.SendFileToPrinter("EPSON TM-T20III Receipt", ".\tmpPrint.print")
    End Sub

    ''' <summary>
    ''' Scales to exactly 64x64 pixels and ignores the original aspect ratio.
    ''' </summary>
    Shared Function ResizeImage(InputImage As Image) As Image
        Return New Bitmap(InputImage, New Size(64, 64))
    End Function


    Sub StampaCustom(Racun As String)
        'CUSTOM Prnt
        COMMAND = ESC & "@"  ' Initialize printer
        COMMAND &= GS & "V0"

        Dim cut As String
        cut = Convert.ToChar(29) + "V" + Convert.ToChar(65) + Convert.ToChar(0)
        Dim newl As Char() = cut.ToCharArray()

        Dim encoding = System.Text.Encoding.GetEncoding(1251)
        Dim prnter As PrinterUtility.EscPosEpsonCommands.EscPosEpson = New PrinterUtility.EscPosEpsonCommands.EscPosEpson(64)

        Dim retvalue As Byte() = encoding.GetBytes(String.Empty)

        ' Unlike stampa, the whole text is encoded without trimming.
        retvalue = retvalue.AddBytes(encoding.GetBytes(Racun))
        retvalue = retvalue.AddBytes(encoding.GetBytes(newl))
        retvalue.Print("BIXOLON SRP-Q200")

    End Sub
    ''' <summary>
    ''' One bit per pixel in row-major order (index = y * Width + x), where True means a dark dot.
    ''' </summary>
    Private Class BitMapData

        Public Dots As Collections.BitArray

        Public Height As Short

        Public Width As Short

    End Class

    Public Function ConvertImagetoBytes(ByVal BM As System.Drawing.Bitmap) As Byte()
        Dim BMD As PrinterUtil.BitMapData = GetBitmapData(BM)

        'NOTICE : New line is reqired after printing graphics
        Dim ms As IO.MemoryStream = New IO.MemoryStream
        Dim binWriter As IO.BinaryWriter = New IO.BinaryWriter(ms)

        ' No ESC @ here: a reset would clear the alignment set just before the image.
        binWriter.Write(Chr(27))
        ' ESC 3 24 sets line spacing to 24 dots, so consecutive 24-dot bands print without gaps
        ' between them.
        binWriter.Write(Chr(51))
        binWriter.Write(CByte(24))

        Dim counter As Integer = 0

        While counter < BMD.Height
            binWriter.Write(Chr(27))
            binWriter.Write(Chr(42))
            ' ESC * 33 selects 24-dot double-density mode, so each column needs 3 bytes. The next
            ' two bytes give the column count, low byte first, for example width 138 gives 138, 0.
            binWriter.Write(CByte(33))

            Dim arr() As Byte = System.BitConverter.GetBytes(BMD.Width)

            binWriter.Write(arr(0))
            binWriter.Write(arr(1))

            For i As Integer = 0 To BMD.Width - 1 Step 1

                For l As Integer = 0 To 2 Step 1
                    Dim tmpValue As Byte = 0
                    For m As Integer = 0 To 7 Step 1
                        ' Finds the pixel row for bit m of byte l in this band. For counter = 24,
                        ' l = 1 and m = 2, the row is (3 + 1) * 8 + 2 = 34, and the index is 34 *
                        ' Width + i.
                        Dim dotValue As Integer = ((counter \ 8) + l) * 8
                        dotValue += m

                        Dim dotIndex As Integer = dotValue * BMD.Width
                        dotIndex += i

                        Dim b As Boolean = False
                        ' Rows below the image in the last band read as blank instead of going
                        ' past the end of the BitArray.
                        If dotIndex < BMD.Dots.Length Then
                            b = BMD.Dots.Item(dotIndex)
                        End If

                        ' The topmost dot of each group of 8 goes to the most significant bit.
                        tmpValue = tmpValue Or (If(b, 1, 0) << (7 - m))
                    Next
                    binWriter.Write(tmpValue)
                Next
            Next

            counter += 24

            ' CR LF prints the band and advances by the 24-dot spacing to the next band.
            binWriter.Write((Chr(13) & Chr(10)).ToCharArray())
        End While

        ' Sets line spacing to 30 dots so text printed after the image is spaced normally again.
        binWriter.Write(Chr(27))
        binWriter.Write(Chr(51))
        binWriter.Write(CByte(30))

        binWriter.Flush()
        ConvertImagetoBytes = ms.ToArray
    End Function

    Private Shared Function GetBitmapData(ByVal BM As System.Drawing.Bitmap) As PrinterUtil.BitMapData
        Dim threshold As Integer = 127
        Dim index As Integer = 0
        Dim dimensions As Integer = BM.Width * BM.Height
        Dim dots As Collections.BitArray = New Collections.BitArray(dimensions)
        Dim d As Integer
        For y As Integer = 0 To BM.Height - 1
            For x As Integer = 0 To BM.Width - 1
                Dim _color As Color = BM.GetPixel(x, y)
                ' Weighted luminance. Pure red (255, 0, 0) gives 76, which is below 127, so it
                ' prints as a dark dot; white gives 255 and stays blank.
                Dim luminence As Integer = CInt((_color.R * 0.3 + _color.G * 0.59 + _color.B * 0.11))
                If luminence < threshold Then
                    d = 1
                End If
                dots(index) = (luminence < threshold)
                index += 1
            Next
        Next

        Dim BMD As PrinterUtil.BitMapData = New PrinterUtil.BitMapData
        BMD.Dots = dots
        BMD.Height = BM.Height
        BMD.Width = BM.Width

        Return BMD
    End Function

End Class

End Namespace
