Imports System.Data.SQLite
Imports System.Reflection
Imports System.Threading
Imports LANLADOR

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The fiscal program, started in this process as it starts itself (My.Application on a thread of
''' its own), on fresh databases whose settings point at this run's folders and at the fiscal
''' processor stand-in; its message boxes are answered as a user would.
''' </summary>
Public Class Program
    Public Shared ReadOnly Folder As String = Path.GetDirectoryName(Application.ExecutablePath)
    Public Shared ReadOnly Run As String = Path.Combine(Folder, "run")
    Public Shared Form As frmMain
    ''' <summary>The answer to the message boxes, and the texts of those answered.</summary>
    Public Shared Answer As DialogResult = DialogResult.OK
    Public Shared ReadOnly Messages As New List(Of String)
    Private Shared processor As Process

    Shared Sub New()
        Dim answering As New Thread(AddressOf AnswerDialogs) With {.IsBackground = True}
        answering.Start()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() StopProcessor()
    End Sub

    ''' <summary>
    ''' Fresh databases and folders, then the program's own start; settings may be changed first.
    ''' </summary>
    Public Shared Sub Start(Optional settings As String = "")
        If Directory.Exists(Run) Then Directory.Delete(Run, True)
        Directory.CreateDirectory(Run)
        RawPrinterHelper.Folder = Path.Combine(Run, "printers")
        For Each baza In {"LANLADOR", "AFLR"}
            File.Delete(Path.Combine(Folder, baza & ".db"))
            Sql(baza, File.ReadAllText(Path.Combine(Folder, baza & ".sql")))
        Next
        Sql("LANLADOR", "UPDATE PodesavanjeAplikacije SET UlaznaPutanja = @run || '/import', IzlaznaPutanja = @run || '/export';
                         UPDATE PodesavanjaProdavca SET LPFR = 'http://127.0.0.1:17555/api/v3', VPFR = 'http://127.0.0.1:17556/api/v3';" & settings, Run)
        Restart()
    End Sub

    ''' <summary>
    ''' The program's start on the databases as they are; returns when the main window has loaded.
    ''' </summary>
    Public Shared Sub Restart()
        If Form IsNot Nothing Then Quit()
        Dim ui As New Thread(Sub() Global.My.MyApplication.Main(New String() {}))
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        Dim status As String = Path.Combine(Run, "import", "status.txt")
        Wait(Function() File.Exists(status))
        Form = Application.OpenForms.OfType(Of frmMain).Single()
        OnUi(Sub() Form.WindowState = FormWindowState.Minimized)
    End Sub

    ''' <summary>Izlaz, the program's own exit.</summary>
    Public Shared Sub Quit()
        OnUi(Sub() Form.Button1.PerformClick())
        Wait(Function() Not Application.OpenForms.OfType(Of frmMain).Any())
        Form = Nothing
    End Sub

    ''' <summary>A control of the main window by its name.</summary>
    Public Shared Function Find(Of T As Control)(name As String) As T
        Return Form.Controls.Find(name, True).OfType(Of T).Single()
    End Function

    Public Shared Sub OnUi(action As Action)
        Form.Invoke(action)
    End Sub

    Public Shared Function Sql(baza As String, text As String, Optional run As String = "") As DataTable
        Using conn As New SQLiteConnection("Data Source=" & Path.Combine(Folder, baza & ".db"))
            Dim adapter As New SQLiteDataAdapter(text, conn)
            adapter.SelectCommand.Parameters.AddWithValue("@run", run)
            Dim table As New DataTable
            adapter.Fill(table)
            Return table
        End Using
    End Function

    Public Shared Sub Wait(condition As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > until Then Throw New TimeoutException()
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' The fiscal processor stand-in on port 17555, as the settings' LPFR, optionally with a PIN.
    ''' </summary>
    Public Shared Sub StartProcessor(Optional pin As String = "", Optional port As Integer = 17555)
        StopProcessor()
        processor = Process.Start(New ProcessStartInfo("mono", "FiscalProcessor.exe " & port & " " & pin) With {
            .WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        processor.StandardOutput.ReadLine()
    End Sub

    Public Shared Sub StopProcessor()
        If processor IsNot Nothing AndAlso Not processor.HasExited Then processor.Kill()
        processor = Nothing
    End Sub

    ''' <summary>
    ''' An order file as the export folder would receive it, processed by the program behind its
    ''' date and licence checks; returns the reply file's lines from the import folder.
    ''' </summary>
    Public Shared Function Order(text As String, Optional name As String = "r1.txt") As String()
        Dim orders As String = Path.Combine(Run, "orders")
        Directory.CreateDirectory(orders)
        File.WriteAllText(Path.Combine(orders, name), text.Replace("|", vbTab))
        Form.ObradiTekstualniFajl(Path.Combine(orders, name))
        Dim reply As String = Directory.GetFiles(Path.Combine(Run, "import"), Path.GetFileNameWithoutExtension(name) & ".*").SingleOrDefault()
        If reply Is Nothing Then Return New String() {}
        Dim lines As String() = File.ReadAllLines(reply)
        File.Move(reply, reply & ".read")
        Return {Path.GetExtension(reply)}.Concat(lines).ToArray()
    End Function

    Private Shared Sub AnswerDialogs()
        Dim text As FieldInfo = Nothing
        Do
            Thread.Sleep(200)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                        If text Is Nothing Then text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        SyncLock Messages
                            Messages.Add(text.GetValue(f))
                        End SyncLock
                        f.Invoke(Sub() f.DialogResult = Answer)
                    End If
                Next
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Sub
End Class
