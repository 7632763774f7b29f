' Stand-in for the Windows spooler's raw printing, which this machine lacks: each job's bytes are
' written unchanged to a file of their own in a folder named after the printer, under Folder
' (/tmp/LANLADOR/printers by default).
Namespace LANLADOR
Public Class RawPrinterHelper
    Public Shared Folder As String = "/tmp/LANLADOR/printers"

    Public Function SendBytesToPrinter(szPrinterName As String, bytes As Byte()) As Boolean
        Dim stampac As String = IO.Path.Combine(Folder, szPrinterName)
        IO.Directory.CreateDirectory(stampac)
        IO.File.WriteAllBytes(IO.Path.Combine(stampac, Date.Now.ToString("yyyyMMdd-HHmmss-fffffff") & ".prn"), bytes)
        Return True
    End Function
End Class
End Namespace
