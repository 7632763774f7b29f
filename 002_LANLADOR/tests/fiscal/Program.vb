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
    Public Shared ReadOnly Import As String = Path.Combine(Run, "import")
    Public Shared Form As frmMain
    ''' <summary>
    ''' The answers to the next message boxes, then Answer; the texts of those answered; what a user
    ''' does in the program's other dialogs.
    ''' </summary>
    Public Shared ReadOnly Answers As New Queue(Of DialogResult)
    Public Shared Answer As DialogResult = DialogResult.OK
    Public Shared ReadOnly Messages As New List(Of String)
    Public Shared OnDialog As Action(Of Form)
    Private Shared ReadOnly processors As New Dictionary(Of Integer, Process)
    Private Shared uiThread As Thread
    ''' <summary>
    ''' What the tests do on the program's thread, taken up there by a timer: Mono may miss the wake-up
    ''' of that thread for a call from another.
    ''' </summary>
    Private Shared ReadOnly calls As New Concurrent.ConcurrentQueue(Of Action)

    Shared Sub New()
        Dim answering As New Thread(AddressOf AnswerDialogs) With {.IsBackground = True}
        answering.Start()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                            StopProcessors()
                                                            Izlaz()
                                                        End Sub
    End Sub

    ''' <summary>
    ''' Fresh databases, folders and no licence file, then the program's start; the SQL given
    ''' changes the settings first.
    ''' </summary>
    Public Shared Sub Start(Optional settings As String = "")
        If Directory.Exists(Run) Then Directory.Delete(Run, True)
        Directory.CreateDirectory(Path.Combine(Run, "export"))
        Directory.CreateDirectory(Import)
        File.Delete(Path.Combine(Folder, "licenca.txt"))
        RawPrinterHelper.Folder = Path.Combine(Run, "printers")
        For Each baza In {"LANLADOR", "AFLR"}
            File.Delete(Path.Combine(Folder, baza & ".db"))
            Sql(baza, File.ReadAllText(Path.Combine(Folder, baza & ".sql")))
        Next
        Sql("LANLADOR", "UPDATE PodesavanjeAplikacije SET UlaznaPutanja = @value || '/import', IzlaznaPutanja = @value || '/export';
                         UPDATE PodesavanjaProdavca SET LPFR = 'http://127.0.0.1:17555/api/v3', VPFR = 'http://127.0.0.1:17556/api/v3';" & settings, Run)
        Restart()
    End Sub

    ''' <summary>Izlaz, the program's own exit, before this process ends.</summary>
    Public Shared Sub Izlaz()
        If Form Is Nothing OrElse Not uiThread.IsAlive Then Return
        calls.Enqueue(Sub() Form.Button1.PerformClick())
        uiThread.Join(10000)
        Form = Nothing
    End Sub

    ''' <summary>
    ''' The start on the databases as they are; returns when the main window has loaded. Mono's
    ''' Windows Forms holds to one program thread, so the first start is the program's own, and a
    ''' later one runs its window's Load again, which is the start's work.
    ''' </summary>
    Public Shared Sub Restart()
        ' What a new process would start with.
        modLANLADOR.IskljuciLANLADOR = False
        modLANLADOR.KOPIJAREFUNDACIJA = False
        modLANLADOR.isPrinterOnline = True
        SyncLock Messages
            Messages.Clear()
        End SyncLock
        Answers.Clear()
        Answer = DialogResult.OK
        OnDialog = Nothing
        File.Delete(Path.Combine(Import, "status.txt"))
        If Form IsNot Nothing Then
            Raise("frmMain_Load", EventArgs.Empty)
            Return
        End If
        uiThread = New Thread(Sub() Global.My.MyApplication.Main(New String() {}))
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        Wait(Function() File.Exists(Path.Combine(Import, "status.txt")))
        Form = Application.OpenForms.OfType(Of frmMain).Single()
        Form.Invoke(Sub()
                        Dim awake As New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
                        AddHandler awake.Tick, Sub()
                                                   Dim action As Action = Nothing
                                                   Do While calls.TryDequeue(action)
                                                       action()
                                                   Loop
                                               End Sub
                    End Sub)
    End Sub

    ''' <summary>A control of the main window by its name.</summary>
    Public Shared Function Find(Of T As Control)(name As String) As T
        Return Form.Controls.Find(name, True).OfType(Of T).Single()
    End Function

    ''' <summary>A click on a button of the main window, on its tab.</summary>
    Public Shared Sub Click(name As String)
        OnUi(Sub()
                 Dim button As Button = Find(Of Button)(name)
                 Dim page As Control = button.Parent
                 Do Until page Is Nothing OrElse TypeOf page Is TabPage
                     page = page.Parent
                 Loop
                 If page IsNot Nothing Then Form.TabControl1.SelectedTab = page
                 button.PerformClick()
             End Sub)
    End Sub

    ''' <summary>One of the main window's own handlers, called as its event would.</summary>
    Public Shared Sub Raise(handler As String, e As EventArgs)
        OnUi(Sub() GetType(frmMain).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Form, e}))
    End Sub

    ''' <summary>A value read, or an action done, on the program's thread.</summary>
    Public Shared Function Ui(Of T)(value As Func(Of T)) As T
        Dim result As T
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        calls.Enqueue(Sub()
                          Try
                              result = value()
                          Catch ex As Exception
                              failure = ex
                          End Try
                          done.Set()
                      End Sub)
        If Not done.Wait(60000) Then Throw New TimeoutException("The program's thread doesn't answer.")
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
        Return result
    End Function

    Public Shared Sub OnUi(action As Action)
        Ui(Function()
               action()
               Return True
           End Function)
    End Sub

    Public Shared Function Sql(baza As String, text As String, Optional value As String = "") As DataTable
        Using conn As New SQLiteConnection("Data Source=" & Path.Combine(Folder, baza & ".db"))
            Dim adapter As New SQLiteDataAdapter(text, conn)
            adapter.SelectCommand.Parameters.AddWithValue("@value", value)
            Dim table As New DataTable
            adapter.Fill(table)
            Return table
        End Using
    End Function

    ''' <summary>The first row of a query, as text.</summary>
    Public Shared Function Values(baza As String, text As String) As String()
        Return Sql(baza, text).Rows(0).ItemArray.Select(Function(v) v.ToString()).ToArray()
    End Function

    Public Shared Sub Wait(condition As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > until Then Throw New TimeoutException()
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' The fiscal processor stand-in: on 17555 it is the settings' LPFR, on 17556 their VPFR.
    ''' </summary>
    Public Shared Sub StartProcessor(Optional pin As String = "", Optional port As Integer = 17555)
        StopProcessor(port)
        processors(port) = Process.Start(New ProcessStartInfo("mono", "FiscalProcessor.exe " & port & " " & pin) With {
            .WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        processors(port).StandardOutput.ReadLine()
    End Sub

    Public Shared Sub StopProcessor(Optional port As Integer = 17555)
        If processors.ContainsKey(port) AndAlso Not processors(port).HasExited Then
            processors(port).Kill()
            processors(port).WaitForExit()
        End If
        processors.Remove(port)
    End Sub

    Public Shared Sub StopProcessors()
        For Each port In processors.Keys.ToArray()
            StopProcessor(port)
        Next
    End Sub

    ''' <summary>
    ''' An order file as the export folder would receive it, processed by the program behind its
    ''' date and licence checks ("|" stands for a tab); returns the reply file's extension and lines.
    ''' </summary>
    Public Shared Function Order(text As String, Optional name As String = "r1.txt") As String()
        Dim orders As String = Path.Combine(Run, "orders")
        Directory.CreateDirectory(orders)
        File.WriteAllText(Path.Combine(orders, name), text.Replace("|", vbTab))
        Form.ObradiTekstualniFajl(Path.Combine(orders, name))
        Return Reply(name)
    End Function

    ''' <summary>The reply to an order file, taken out of the import folder.</summary>
    Public Shared Function Reply(name As String) As String()
        Dim file As String = Directory.GetFiles(Import, Path.GetFileNameWithoutExtension(name) & ".*").SingleOrDefault()
        If file Is Nothing Then Return New String() {}
        Dim lines As String() = IO.File.ReadAllLines(file)
        IO.File.Delete(file)
        Return {Path.GetExtension(file)}.Concat(lines).ToArray()
    End Function

    ''' <summary>The jobs sent to the POS printer in ESC mode, as code page 1251 text.</summary>
    Public Shared Function Printed() As String()
        Dim printer As String = Path.Combine(Run, "printers", "PDF")
        If Not Directory.Exists(printer) Then Return New String() {}
        Return Directory.GetFiles(printer).OrderBy(Function(f) f).Select(Function(f) Text.Encoding.GetEncoding(1251).GetString(File.ReadAllBytes(f))).ToArray()
    End Function

    ''' <summary>The text of the PDF that the CUPS queue PDF leaves for what the action prints.</summary>
    Public Shared Function Pdf(action As Action) As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(folder)
        Dim before As String() = Directory.GetFiles(folder)
        action()
        Dim made As String = Nothing
        Wait(Function()
                 made = Directory.GetFiles(folder).Except(before).FirstOrDefault()
                 Return made IsNot Nothing
             End Function)
        Thread.Sleep(1000)
        Dim text As New Process With {.StartInfo = New ProcessStartInfo("pdftotext", "-layout """ & made & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}}
        text.Start()
        Dim result As String = text.StandardOutput.ReadToEnd()
        text.WaitForExit()
        File.Delete(made)
        Return result
    End Function

    ''' <summary>The log's messages, newest last.</summary>
    Public Shared Function Log() As String()
        Return Sql("LANLADOR", "SELECT LogPoruka FROM LOG").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
    End Function

    Private Shared Sub AnswerDialogs()
        Dim text As FieldInfo = Nothing
        Dim answered As New HashSet(Of Form)
        Do
            Thread.Sleep(200)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Visible AndAlso Not answered.Contains(o)).ToArray()
                    If f.GetType().Name = "MessageBoxForm" Then
                        If text Is Nothing Then text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        Dim result As DialogResult = If(Answers.Count > 0, Answers.Dequeue(), Answer)
                        SyncLock Messages
                            Messages.Add(text.GetValue(f))
                        End SyncLock
                        answered.Add(f)
                        f.BeginInvoke(Sub() f.DialogResult = result)
                    ElseIf f.Modal AndAlso OnDialog IsNot Nothing Then
                        answered.Add(f)
                        f.BeginInvoke(Sub() OnDialog(f))
                    End If
                Next
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Sub
End Class
