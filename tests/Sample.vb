Imports System.Diagnostics
Imports System.Net
Imports System.Windows.Forms

''' <summary>
''' The sample startup folder the tests run in (Application.StartupPath, where run.sh puts the
''' runner), the stand-in web service, and the answering of the message boxes and modal forms that
''' the program's code shows.
''' </summary>
Friend Module Sample

    ''' <summary>The program's startup folder, which is also the sample folder.</summary>
    Friend ReadOnly Property Folder As String
        Get
            Return Application.StartupPath
        End Get
    End Property

    ''' <summary>The repository root (tests/bin/Debug/net48 is four levels below it).</summary>
    Friend ReadOnly Property Root As String
        Get
            Return Path.GetFullPath(Path.Combine(Folder, "..", "..", "..", ".."))
        End Get
    End Property

    ''' <summary>The sample company's data file as master names it: no extension.</summary>
    Friend ReadOnly Property Company As String
        Get
            Return Folder & "\pms01"
        End Get
    End Property

    ''' <summary>Lays the sample databases and .dbf templates out anew in the startup folder.</summary>
    Friend Sub Reset()
        Run("bash", """" & Path.Combine(Root, "data", "make-sample.sh") & """ """ & Folder & """")
    End Sub

    ''' <summary>
    ''' Sets the globals the way CompFilesSh does for a picked company and opens the connections
    ''' the way MDIForm1_Load does (DbopenAdo, OpenOleConnection).
    ''' </summary>
    Friend Sub OpenCompany(Optional ByVal unattended As Boolean = False)
        PmsPatch.WArea = Folder
        PmsPatch.WAreaAppPath = Folder
        PmsPatch.DatabaseType = "mdb"
        PmsPatch.InitPwd()
        PmsPatch.FILE = Company
        PmsPatch.CallingSource = unattended
        ' MDIForm1's close releases the connection objects.
        If PmsPatch.G_DtoleCon Is Nothing Then PmsPatch.G_DtoleCon = Activator.CreateInstance(GetType(PmsPatch.MDIForm1).Assembly.GetType("System.Data.OleDb.OleDbConnection"))
        PmsPatch.DbopenAdo()
        PmsPatch.OpenOleConnection()
    End Sub

    Private serviceProcess As Process

    ''' <summary>The folder where the stand-in service stores what it receives.</summary>
    Friend ReadOnly Property Received As String
        Get
            Return Path.Combine(Folder, "received")
        End Get
    End Property

    ''' <summary>Starts the stand-in web service once for the whole run, with the sample's account.</summary>
    Friend Sub EnsureService()
        If serviceProcess IsNot Nothing AndAlso Not serviceProcess.HasExited Then Exit Sub
        Directory.CreateDirectory(Received)
        Dim exe = Path.Combine(Root, "stubs", "Service", "bin", "Debug", "net48", "PmsStubService.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & Received & """ 8765 PMSDEV:STK001:secret")
        info.UseShellExecute = False
        ' Its output is not the runner's, so the runner's pipe closes when the tests end.
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        serviceProcess = Process.Start(info)
        ' Ended with the tests: the runner unloads their domain (ProcessExit alone is not raised there).
        Dim stopService As EventHandler = Sub() If Not serviceProcess.HasExited Then serviceProcess.Kill()
        AddHandler AppDomain.CurrentDomain.ProcessExit, stopService
        AddHandler AppDomain.CurrentDomain.DomainUnload, stopService
        For i = 1 To 100
            Try
                Using c As New Sockets.TcpClient("127.0.0.1", 8765)
                End Using
                Exit Sub
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New InvalidOperationException("the stand-in service did not start")
    End Sub

    ''' <summary>Runs a program to its end and returns what it printed; fails on a non-zero exit.</summary>
    Friend Function Run(ByVal program As String, ByVal args As String, Optional ByVal env As Dictionary(Of String, String) = Nothing, Optional ByVal timeoutMs As Integer = 120000) As String
        Dim info As New ProcessStartInfo(program, args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        If env IsNot Nothing Then
            For Each kv In env
                info.EnvironmentVariables(kv.Key) = kv.Value
            Next
        End If
        Using p = Process.Start(info)
            Dim errTask = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            If Not p.WaitForExit(timeoutMs) Then
                p.Kill()
                Throw New TimeoutException(program & " " & args)
            End If
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(program & " " & args & " exited " & p.ExitCode & ": " & errTask.Result & out)
            Return out
        End Using
    End Function

    ''' <summary>
    ''' Answers the message boxes and modal forms the code shows, in order: each answer gets the
    ''' form that is open and on top when it comes up (other than the forms open when this was
    ''' called) and returns the text of the button to click, or Nothing to leave it for the next
    ''' tick. The texts of the message boxes seen are collected in Seen.
    ''' </summary>
    Friend Class Answerer
        Implements IDisposable

        Private ReadOnly answers As Queue(Of Func(Of Form, String))
        Private ReadOnly timer As New Timer With {.Interval = 200}
        Private ReadOnly before As New HashSet(Of Form)
        Friend ReadOnly Seen As New List(Of String)

        Friend Sub New(ParamArray answers() As Func(Of Form, String))
            Me.answers = New Queue(Of Func(Of Form, String))(answers)
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                before.Add(f)
            Next
            AddHandler timer.Tick, AddressOf Tick
            timer.Start()
        End Sub

        Private Sub Tick(sender As Object, e As EventArgs)
            Dim open = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso Not before.Contains(f)).ToList()
            If open.Count = 0 Then Exit Sub
            Dim top = open.Last()
            Dim text = FormText(top)
            If answers.Count = 0 Then
                Seen.Add(text)
                Click(top, "OK", "Yes", "Close")
                Exit Sub
            End If
            Dim button = answers.Peek()(top)
            If button Is Nothing Then Exit Sub
            answers.Dequeue()
            Seen.Add(text)
            Click(top, button)
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            timer.Stop()
            timer.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' The text a form shows: its labels, or for Mono's message box, which draws its text itself,
    ''' the text it was given.
    ''' </summary>
    Friend Function FormText(ByVal form As Form) As String
        Dim field = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If field IsNot Nothing Then Return CStr(field.GetValue(form))
        Return String.Join(" ", AllControls(form).OfType(Of Label).Select(Function(l) l.Text))
    End Function

    ''' <summary>
    ''' An answer for a message box: its text is noted and the button clicked. Nothing (wait) for
    ''' a form that is no message box.
    ''' </summary>
    Friend Function Box(ByVal f As Form, ByVal messages As List(Of String), Optional ByVal button As String = "OK") As String
        If f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) Is Nothing Then Return Nothing
        messages.Add(FormText(f))
        Return button
    End Function

    ''' <summary>An answer for the period dialog: November 2026, the sample month.</summary>
    Friend Function Period(ByVal f As Form) As String
        Dim d = TryCast(f, PmsPatch.Dialog)
        If d Is Nothing Then Return Nothing
        d.DTPicker1.Value = New Date(2026, 11, 1)
        d.DTPicker2.Value = New Date(2026, 11, 30)
        Return "OK"
    End Function

    ''' <summary>The rows a query gives on a sample database file, read directly with SQLite.</summary>
    Friend Function Query(ByVal db As String, ByVal sql As String) As Data.DataTable
        Dim table As New Data.DataTable
        Using con = Open(db), da As New Mono.Data.Sqlite.SqliteDataAdapter(sql, con)
            da.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>Runs statements on a sample database file directly with SQLite; the values bind to @p0, @p1, ...</summary>
    Friend Sub Execute(ByVal db As String, ByVal sql As String, ParamArray values() As Object)
        Using con = Open(db), cmd As New Mono.Data.Sqlite.SqliteCommand(sql, con)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Open(ByVal db As String) As Mono.Data.Sqlite.SqliteConnection
        Dim con As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & db & ";FailIfMissing=True")
        con.Open()
        Return con
    End Function

    ''' <summary>A form's controls, nested ones included.</summary>
    Friend Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Dim list As New List(Of Control)
        For Each c As Control In parent.Controls
            list.Add(c)
            list.AddRange(AllControls(c))
        Next
        Return list
    End Function

    ''' <summary>Clicks the first button of the form whose text (without &amp;) is one of those given.</summary>
    Friend Sub Click(ByVal form As Form, ParamArray texts() As String)
        For Each t In texts
            For Each b In AllControls(form).OfType(Of Button)()
                If b.Text.Replace("&", "") = t Then
                    b.PerformClick()
                    Exit Sub
                End If
            Next
        Next
        form.Close()
    End Sub

End Module
