' Shows a window that lists the companies from the main database's master table in a flex grid, so
' the user can pick one to open in Form2. When the first command-line argument contains the
' "|PMS|" delimiter, it instead runs unattended: it hides itself, derives the database path and
' password, and calls Module1.LoadPatch. The Load handler creates the operation\Errorlog folders,
' picks the database type from the files in the startup folder, then calls openPatch before
' filling the grid. The Activated handler repeats the same argument parsing, and the
' automaticCommandStarted flag keeps the unattended path to one run per form instance. Enter,
' double-click and Command2 all end in the key-press handler, which puts the chosen row's data
' file path into the shared FILE variable.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.IO

Friend Class CompFilesSh
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Error logger used to write step markers tagged "pmspatch" during command-line processing.
    ''' </summary>
    Dim log As New clsPmsErrorLog
    ''' <summary>
    ''' Guard shared by openPatch and CompFilesSh_Activated: Load calls openPatch before Activated
    ''' fires, and Activated can fire again whenever the form regains focus. Without it, the same
    ''' command line would run LoadPatch more than once.
    ''' </summary>
    Dim automaticCommandStarted As Boolean = False
	
    ''' <summary>
    ''' Passes a synthetic Enter key (13) to the grid's key-press handler, so the button opens the
    ''' selected row exactly as pressing Enter does.
    ''' </summary>
    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        On Error Resume Next
        MSHFlexGrid1_KeyPressEvent(MSHFlexGrid1, New AxMSHierarchicalFlexGridLib.DMSHFlexGridEvents_KeyPressEvent(System.Windows.Forms.Keys.Enter))
    End Sub
	
    ''' <summary>
    ''' Closes the form only after a Yes answer; any other answer leaves it open.
    ''' </summary>
    Private Sub Command3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command3.Click
        On Error Resume Next
        Dim Answer As MsgBoxResult = MsgBox("Close Program ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo)
        If Answer = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Repeats openPatch's argument handling on each activation but skips checkColumnNamePresent;
    ''' after Load has already handled an automatic argument, the flag check makes it exit at once.
    ''' </summary>
    Private Sub CompFilesSh_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        GlobalErrorHandler.InitGlobalErrorHandler()
        AutoUploadDiagnostics.StartSession("CompFilesSh_Activated")
        AutoUploadDiagnostics.Log("CompFilesSh_Activated", "Entered; CommandLineCount=" & My.Application.CommandLineArgs.Count.ToString() & "; CallingSource=" & clsConvert.CallingSource.ToString(), Nothing)
        Try

            ' No arguments means interactive mode: the current cell gets the lime highlight and
            ' CallingSource is cleared.
            If My.Application.CommandLineArgs.Count = 0 Then
                AutoUploadDiagnostics.LogDecision("CompFilesSh_Activated", "Command line present", "No - interactive company selection", "")

                Me.MSHFlexGrid1.CellBackColor = System.Drawing.Color.Lime
                clsConvert.CallingSource = False
            Else
                log.LogMessage("Step-1:", "CompFilesSh_Activated", "Frmdatafile.vb", False, "pmspatch")
                Dim FileName As String
                FileName = My.Application.CommandLineArgs(0).ToString

                ' Expected form is "<database>|PMS|<password>". Example: "D:\Pms\pms1.mdb|PMS|abc"
                ' is lowercased to "d:\pms\pms1.mdb", and every "pms" is replaced, giving FILE =
                ' "d:\PmsArAi\PmsArAi1.mdb" and D_pwd = "abc".
                If FileName.Contains("|PMS|") Then

                    If automaticCommandStarted Then
                        AutoUploadDiagnostics.LogDecision("CompFilesSh_Activated", "Automatic command already started", "Skip duplicate activation", "")
                        Exit Sub
                    End If

                    automaticCommandStarted = True
                    clsConvert.CallingSource = True
                    ' Hidden so that no grid appears while LoadPatch runs without a user.
                    Me.Hide()

                    FILE = Split(FileName, "|PMS|").GetValue(0).ToLower.Replace("pms", "PmsArAi")

                    ' Element 1 is the text between the first and second delimiter, so anything
                    ' after a second "|PMS|" is dropped; an argument ending in the delimiter gives
                    ' an empty password.
                    D_pwd = Split(FileName, "|PMS|").GetValue(1)
                    AutoUploadDiagnostics.LogDecision("CompFilesSh_Activated", "Automatic command recognized", "Run", "Database=" & FILE & "; PasswordPresent=" & (D_pwd.Length > 0).ToString())

                    log.LogMessage("Step-2:", "CompFilesSh_Activated", "Frmdatafile.vb", False, "pmspatch")

                    Module1.LoadPatch()

                Else
                    ' Without the delimiter, the whole argument is taken as the database password
                    ' and the form stays interactive.
                    D_pwd = FileName
                    clsConvert.CallingSource = False
                    AutoUploadDiagnostics.LogDecision("CompFilesSh_Activated", "Password-only command recognized", "Interactive", "PasswordPresent=" & (D_pwd.Length > 0).ToString())
                End If
            End If
        Catch ex As Exception
            ' In automatic mode, a failure closes whichever of the two shared connections is open
            ' and End stops the process, because no user is there to respond. In interactive mode
            ' the error is only logged and the form stays up.
            AutoUploadDiagnostics.Log("CompFilesSh_Activated", "Unhandled activation failure", ex)
            If clsConvert.CallingSource Then
                If clsConvert.G_DtoleCon.State = ConnectionState.Open Then
                    clsConvert.G_DtoleCon.Close()
                End If
                If G_con.State = ConnectionState.Open Then
                    G_con.Close()
                End If
                End
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Called from Load before the master table is read. It parses the command line the same way as
    ''' the Activated handler, but also passes the derived path to Module1.checkColumnNamePresent
    ''' before LoadPatch.
    ''' </summary>
    Public Sub openPatch()
        Try
            AutoUploadDiagnostics.Log("openPatch", "Entered; CommandLineCount=" & My.Application.CommandLineArgs.Count.ToString() & "; CallingSource=" & clsConvert.CallingSource.ToString(), Nothing)
            If My.Application.CommandLineArgs.Count = 0 Then
                Me.MSHFlexGrid1.CellBackColor = System.Drawing.Color.Lime
                clsConvert.CallingSource = False
            Else
                log.LogMessage("Step-1", "openPatch", "frmdatafile.vb", False, "pmspatch")

                Dim FileName As String
                FileName = My.Application.CommandLineArgs(0).ToString

                If FileName.Contains("|PMS|") Then
                    If automaticCommandStarted Then
                        AutoUploadDiagnostics.LogDecision("openPatch", "Automatic command already started", "Skip duplicate invocation", "")
                        Exit Sub
                    End If

                    automaticCommandStarted = True
                    clsConvert.CallingSource = True
                    Me.Hide()

                    FILE = Split(FileName, "|PMS|").GetValue(0).ToLower.Replace("pms", "PmsArAi")
                    D_pwd = Split(FileName, "|PMS|").GetValue(1)
                    AutoUploadDiagnostics.LogDecision("openPatch", "Automatic command recognized", "Run", "Database=" & FILE & "; PasswordPresent=" & (D_pwd.Length > 0).ToString())

                    Module1.checkColumnNamePresent(FILE)

                    Module1.LoadPatch()
                Else
                    D_pwd = FileName
                    clsConvert.CallingSource = False
                    AutoUploadDiagnostics.LogDecision("openPatch", "Password-only command recognized", "Interactive", "PasswordPresent=" & (D_pwd.Length > 0).ToString())
                End If
            End If
        Catch ex As Exception
            AutoUploadDiagnostics.Log("openPatch", "Unhandled command processing failure", ex)
            If clsConvert.CallingSource Then
                If clsConvert.G_DtoleCon.State = ConnectionState.Open Then
                    clsConvert.G_DtoleCon.Close()
                End If
                If G_con.State = ConnectionState.Open Then
                    G_con.Close()
                End If
                End
            End If
        End Try
    End Sub
    Private Sub CompFilesSh_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        GlobalErrorHandler.InitGlobalErrorHandler()
        AutoUploadDiagnostics.StartSession("CompFilesSh_Load")
        AutoUploadDiagnostics.Log("CompFilesSh_Load", "Form load entered", Nothing)

        ' From here, runtime errors jump to Err_Handler, which either retries the failing
        ' statement or skips it.
        On Error GoTo Err_Handler
        If Not Directory.Exists(Application.StartupPath & "\operation") Then
            Directory.CreateDirectory(Application.StartupPath & "\operation")
        End If
        If Not Directory.Exists(Application.StartupPath & "\operation\Errorlog") Then
            Directory.CreateDirectory(Application.StartupPath & "\operation\Errorlog")
        End If

        ' The save-error log is deleted at every load, so it holds only errors from the current
        ' run.
        If (System.IO.File.Exists(Application.StartupPath & "\operation\Errorlog\frmDataFileSaveErr.txt")) Then
            System.IO.File.Delete(Application.StartupPath & "\operation\Errorlog\frmDataFileSaveErr.txt")
        End If

        WArea = Application.StartupPath
        WAreaAppPath = WArea

        ' Dir returns "" when no file matches. Local.accdb or pms.accdb selects the accdb format
        ' with lock extension laccdb; if neither exists, mdb with ldb is assumed.
        If Dir(WArea & "\Local.accdb") <> "" Then
            DatabaseType = "accdb"
            LDatabaseType = "laccdb"

        Else
            If Dir(WArea & "\pms.accdb") <> "" Then
                DatabaseType = "accdb"
                LDatabaseType = "laccdb"
            Else
                DatabaseType = "mdb"
                LDatabaseType = "ldb"
            End If

        End If

        AutoUploadDiagnostics.Log("CompFilesSh_Load", "Database type selected; DatabaseType=" & DatabaseType & "; WArea=" & WArea, Nothing)

        Me.Text = "DataFile Information"


        Dim TStrin, TStrin1 As String
        Dim I, J, Intii, nx As Integer
        Dim rr, cc As Integer
        Dim MyConnection As New OleDb.OleDbConnection
        InitPwd()

        ' In automatic mode, LoadPatch runs inside this call with the form hidden; Load then still
        ' goes on to read the master table and fill the grid.
        openPatch()
        AutoUploadDiagnostics.Log("CompFilesSh_Load", "openPatch returned; CallingSource=" & clsConvert.CallingSource.ToString() & "; FILE=" & FILE, Nothing)
        ' mpOpenMainDB prepares MyConnection, and it is opened here only if that call left it
        ' closed.
        mpOpenMainDB(MyConnection)

        If MyConnection.State = ConnectionState.Closed Then MyConnection.Open()

        Dim Cmd1 As String

        Dim mtable As OleDb.OleDbDataAdapter

        Dim dt As New DataTable

        Cmd1 = ""

        ' Columns 0, 1 and 2 of master are read by position as name, number and data file, so the
        ' grid depends on that column order.
        Cmd1 = "select * from master order by companyno"

        mtable = New OleDb.OleDbDataAdapter(Cmd1, MyConnection)
        mtable.Fill(dt)
        MyConnection.Close()


        ' With no companies the grid is left unconfigured, and Enter then finds a blank path and
        ' asks the user to select a company.
        If dt.Rows.Count > 0 Then
            rr = dt.Rows.Count
            cc = dt.Columns.Count

            ' One extra row holds the fixed header. For example, 4 companies give 5 rows: the
            ' header in row 0 and the companies in rows 1 to 4.
            MSHFlexGrid1.Rows = rr + 1
            MSHFlexGrid1.Cols = 3
            MSHFlexGrid1.ColWidth(0) = 6000
            MSHFlexGrid1.ColWidth(1) = 800
            MSHFlexGrid1.ColWidth(2) = 6000
            MSHFlexGrid1.TextMatrix(0, 0) = "Name"
            MSHFlexGrid1.TextMatrix(0, 1) = "No"
            MSHFlexGrid1.TextMatrix(0, 2) = "DataFile"
            MSHFlexGrid1.FixedRows = 1
            MSHFlexGrid1.FixedCols = 0
            For nx = 0 To rr - 1
                Intii = 0
                Do While Intii <= 2
                    MSHFlexGrid1.Row = nx + 1
                    MSHFlexGrid1.Col = Intii
                    ' The stored data file value is appended directly to StartupPath, so it must
                    ' carry its own leading backslash; "\data1.mdb" becomes "<startup
                    ' folder>\data1.mdb".
                    If Intii = 2 Then
                        TStrin = Application.StartupPath
                        MSHFlexGrid1.Text = TStrin & dt.Rows.Item(nx).Item(Intii).ToString()
                    Else
                        MSHFlexGrid1.Text = dt.Rows.Item(nx).Item(Intii).ToString()
                    End If
                    Intii = Intii + 1
                Loop
            Next
            ' Selecting the first data row means Enter or Command2 acts on the first company if
            ' the user moves nowhere.
            MSHFlexGrid1.Col = 0
            MSHFlexGrid1.Row = 1
        End If
        Exit Sub

' Builds a list of method names from the exception's stack frames for the log line written below.
Err_Handler:
        Dim st1 As System.Diagnostics.StackTrace
        Dim sf As System.Diagnostics.StackFrame
        Dim T, Str2 As String
        st1 = New System.Diagnostics.StackTrace(Err.GetException, True)
        ' The last 8 characters of the stack-trace text are written after "LN:" in the log entry.
        Str2 = Microsoft.VisualBasic.Right(st1.ToString, 8)
        T = ""
        For Each sf In st1.GetFrames
            T = T & sf.GetMethod.Name & vbCrLf
        Next
        ' Lock-type errors are logged, followed by a 2-second wait, and Resume retries the same
        ' statement; this repeats for as long as the lock persists. Any other error is logged and
        ' skipped with Resume Next.
        If Err.Description.Contains("currently locked") Or Err.Description.Contains("Could not update") Then
            My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\operation\Errorlog\frmDataFileSaveErr.txt", "  LN: -" & Str2 & Err.Number.ToString() & " -Run Time Ex:(" & Err.Description & ") Fun:" & T & vbCrLf, True)
            System.Threading.Thread.Sleep(2000)
            Resume
        Else
            My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\operation\Errorlog\frmDataFileSaveErr.txt", "  LN: -" & Str2 & Err.Number.ToString() & " -Run Time Ex:(" & Err.Description & ") Fun:" & T & vbCrLf, True)
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' Fills the same grid from the Mytable100 recordset instead of an OleDb query; it has no
    ''' Handles clause, so it runs only when called explicitly.
    ''' </summary>
    Private Sub CompFilesSh_Load_G04042019(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)


        On Error GoTo Err_Handler

        WArea = Application.StartupPath
        WAreaAppPath = WArea

        If Dir(WArea & "\Local.accdb") <> "" Then
            DatabaseType = "accdb"
            LDatabaseType = "laccdb"

        Else
            If Dir(WArea & "\pms.accdb") <> "" Then
                DatabaseType = "accdb"
                LDatabaseType = "laccdb"
            Else
                DatabaseType = "mdb"
                LDatabaseType = "ldb"
            End If

        End If

        Me.Text = "DataFile Information"

        If Mytable100.RecordCount > 0 Then

            ' The record count is read after moving to the last record, then MoveFirst rewinds
            ' before the copy loop.
            Mytable100.MoveLast()

            Dim TStrin, TStrin1 As String
            Dim I, J, Intii, nx As Integer
            Dim rr As Integer = Mytable100.RecordCount
            Dim cc As Integer = Mytable100.Fields.Count
            MSHFlexGrid1.Rows = rr + 1
            MSHFlexGrid1.Cols = 3
            MSHFlexGrid1.ColWidth(0) = 6000
            MSHFlexGrid1.ColWidth(1) = 800
            MSHFlexGrid1.ColWidth(2) = 6000
            MSHFlexGrid1.TextMatrix(0, 0) = "Name"
            MSHFlexGrid1.TextMatrix(0, 1) = "No"
            MSHFlexGrid1.TextMatrix(0, 2) = "DataFile"
            MSHFlexGrid1.FixedRows = 1
            MSHFlexGrid1.FixedCols = 0
            Mytable100.MoveFirst()
            For nx = 0 To rr - 1
                Intii = 0
                Do While Intii <= 2
                    MSHFlexGrid1.Row = nx + 1
                    MSHFlexGrid1.Col = Intii
                    If Intii = 2 Then
                        TStrin = Application.StartupPath
                        MSHFlexGrid1.Text = TStrin + Mytable100.Fields(Intii).Value
                    Else
                        MSHFlexGrid1.Text = Mytable100.Fields(Intii).Value
                    End If
                    Intii = Intii + 1
                Loop
                Mytable100.MoveNext()
            Next
            MSHFlexGrid1.Col = 0
            MSHFlexGrid1.Row = 1
        End If
        Exit Sub

Err_Handler:
        ' Any error here only shows its message and ends the method, so the grid may be left
        ' partly filled.
        MsgBox(Err.Description)
    End Sub

    Private Sub MSHFlexGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MSHFlexGrid1.DblClick
        On Error Resume Next
        MSHFlexGrid1_KeyPressEvent(MSHFlexGrid1, New AxMSHierarchicalFlexGridLib.DMSHFlexGridEvents_KeyPressEvent(System.Windows.Forms.Keys.Enter))
    End Sub
	
    ''' <summary>
    ''' Together with LeaveCell, this gives only the current cell the lime highlight.
    ''' </summary>
    Private Sub MSHFlexGrid1_EnterCell(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MSHFlexGrid1.EnterCell
        On Error Resume Next
        MSHFlexGrid1.CellBackColor = System.Drawing.Color.Lime
    End Sub
	
    ''' <summary>
    ''' Enter (13) opens the data file path in column 2 of the current row; Escape (27) and other
    ''' keys do nothing. A blank path shows a prompt and keeps this form visible. Otherwise the form
    ''' hides, FILE takes the path, and Form2 is shown.
    ''' </summary>
    Public Shadows Sub MSHFlexGrid1_KeyPressEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxMSHierarchicalFlexGridLib.DMSHFlexGridEvents_KeyPressEvent) Handles MSHFlexGrid1.KeyPressEvent
        On Error Resume Next
        If eventArgs.keyAscii = 13 Then
            Dim RowNo As Integer
            Dim File1 As String
            RowNo = MSHFlexGrid1.Row
            File1 = MSHFlexGrid1.TextMatrix(RowNo, 2)
            If File1.Trim = "" Then
                MsgBox("Please Select Company.")
                Exit Sub
            End If
            Me.Hide()
            FILE = File1
            Form2.Show()
        ElseIf eventArgs.keyAscii = 27 Then
        End If
    End Sub
	
    ''' <summary>
    ''' Restores white on the cell being left, so the lime highlight follows the selection.
    ''' </summary>
    Private Sub MSHFlexGrid1_LeaveCell(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MSHFlexGrid1.LeaveCell
        On Error Resume Next
        MSHFlexGrid1.CellBackColor = System.Drawing.Color.White
    End Sub
End Class
