' The MDI parent window, which opens the shared data connections on load and shows the firm title
' and registration number. It routes menu commands to the IMS/AIOCD loaders, and the active IMS
' entry requires a registration number first. Closing the window closes the shared connections and
' the company picker forms, which ends the program. The connections opened in Load are shared
' state that the handlers below rely on, such as G_DtoleCon in the parameter2 query.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports Ionic.Zip
Imports System.Security.Permissions
Imports PmsPatch.com.telsavia
Friend Class MDIForm1
    Inherits System.Windows.Forms.Form
    Private Sub MDIForm1_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Errors are ignored so that a connection that is not open or is already closed does not
        ' skip the remaining teardown steps.
        On Error Resume Next

        db.Close()


        dbfcon.Close()
        dbfcon = Nothing


        G_DtoleCon.Close()
        G_DtoleCon = Nothing

        G_con.Close()
        G_con = Nothing

        ' With no arguments, FileClose closes every file opened through the VB FileOpen functions.
        FileClose()
        ' The hidden company picker is the application's main form: closing it ends the program.
        Application.OpenForms.OfType(Of CompFilesSh)().ToList().ForEach(Sub(f) f.Close())
    End Sub

    Public Sub mnusaleexportinvoice_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnusaleexportinvoice.Click

    End Sub

    Public Sub mnusaleexporttotxt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnusaleexporttotxt.Click

    End Sub

    Public Sub mnusaleimportinvoice_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnusaleimportinvoice.Click

    End Sub


    ''' <summary>
    ''' No Handles clause binds this variant. It reads the firm name from the first record, then
    ''' calls OpenTableIMS_DtOleDbAll_Dbf without any registration check.
    ''' </summary>
    Public Sub mnusaleinsertims_Click_g190620(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim firmname As String = ""
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            firmname = Mytable1000_.Fields("name").Value
        End If
        OpenTableIMS_DtOleDbAll_Dbf()
    End Sub

    ''' <summary>
    ''' This is the licence gate. The firm name is used only in the warning text, an empty
    ''' registration number stops here, and otherwise pmsLoadIMS_AIOCD gets the number plus
    ''' "AIOCDDBF".
    ''' </summary>
    Public Sub mnusaleinsertims_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnusaleinsertims.Click
        Dim firmname As String = ""
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            firmname = Mytable1000_.Fields("name").Value
        End If

        Dim regno As String = mpGetRegistrationNo()
        If regno = "" Then
            MessageBox.Show(Me, "Registration No (License No) Not Found For Your Firm " & firmname & "." & vbCrLf & "Please Register Firm Then Use This Utility.",
                     "License Validation",
                     MessageBoxButtons.OK,
                     MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            pmsLoadIMS_AIOCD(regno, "AIOCDDBF")
        End If
    End Sub
    ''' <summary>
    ''' No Handles clause binds this variant. If parameter2 has an IMSAIOCDCHECK row (name compared
    ''' upper-cased) with value 1, the registration and web-service checks are skipped. Otherwise a
    ''' registration number and a reply other than "FAILED" are both required before AIOCD loading.
    ''' </summary>
    Private Sub NewPatchToolStripMenuItem_Click_g190620(ByVal sender As Object, ByVal e As EventArgs)
        Dim firmname As String = ""
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            firmname = Mytable1000_.Fields("name").Value
        End If

        Dim sql = "Select * from parameter2 where ucase(fieldname1)='IMSAIOCDCHECK' AND FIELDVALUE1=1"
        Dim dt As New System.Data.DataTable
        Dim da As New OleDb.OleDbDataAdapter

        da = New OleDb.OleDbDataAdapter(sql, G_DtoleCon)

        da.Fill(dt)
        da.Dispose()
        If dt.Rows.Count > 0 Then
            dt.Dispose()
        Else
            Dim regno As String = mpGetRegistrationNo()
            If regno = "" Then
                MessageBox.Show(Me, "Registration No (License No) Not Found For Your Firm " & firmname & "." & vbCrLf & "Please Register Firm Then Use This Utility.",
                         "License Validation",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Exclamation)
                Exit Sub
            Else


                Try
                    Dim objws As New PmsPatch.org.telsavia.pmsDcrService
                    Dim Msg As String = "", firm As String = ""
                    ' Today's date is sent as dd/MM/yyyy, so 5 March 2024 becomes "05/03/2024".
                    Msg = objws.asWSCheckServices(2, regno, Format(Now(), "dd/MM/yyyy"), True)
                    If Msg = "FAILED" Then
                        MessageBox.Show(Me, "Authorisation To Access IMS Utility Not Activated. Please PMS Contact Central Support Center.",
                                     "Authorisation",
                                     MessageBoxButtons.OK,
                                     MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                Catch ex As Exception
                    ' Failures are told apart only by the exception message text, and both
                    ' branches exit before OpenTableAIOCD_DtOleDbAll runs.
                    If ex.Message = "Unable to connect to the remote server" Then
                        MessageBox.Show(Me, "Failed To Check Your IMS Utility Authorisation Due To Closed Internet Connection." & vbCrLf & "Please Check Your Internet Connection.",
                       "Internet Connection",
                       MessageBoxButtons.OK,
                       MessageBoxIcon.Exclamation)
                        Exit Sub
                    Else
                        MsgBox(ex.Message.ToString)
                        Exit Sub
                    End If

                End Try


            End If
        End If

        ' These locals start at their defaults (Date's zero value, 0 and an empty string) when
        ' they are passed to OpenTableAIOCD_DtOleDbAll.
        Dim dtServiceStart As New Date
        Dim dtServiceExpire As New Date
        Dim servicenotice As Integer = 0
        Dim servicestatus As String = ""
        OpenTableAIOCD_DtOleDbAll(dtServiceStart, dtServiceExpire, servicenotice, servicestatus)
        Exit Sub
    End Sub
    Private Sub NewPatchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewPatchToolStripMenuItem.Click

        RunIMS_AIOCD()

    End Sub

    Private Sub MDIForm1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        tssPrj.Text = ProjectType
        Form2 = Nothing

        ' Both connections are opened before the firm record and registration number are read.
        DbopenAdo()
        OpenOleConnection()
        menu1 = 0
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            ' With a title of "PMS" and companyinfo "ABC", the caption becomes "PMS ( ABC )".
            Text = My.Application.Info.Title & " ( " + Mytable1000_.Fields("companyinfo").Value + " )"
        End If

        Dim regno As String = mpGetRegistrationNo()
        ' Tag keeps the raw number, which is empty when unregistered, while Text shows the display
        ' form.
        tssRegNo.Tag = regno
        If regno <> "" Then
            tssRegNo.Text = "Reg No: " & regno
        Else
            tssRegNo.Text = "Reg No: Not Registered"
        End If
    End Sub

    Public Sub mnupurexit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnupurexit.Click

        On Error Resume Next
        ' menu1 is set to 107 before closing. Me.Close raises FormClosed, which runs the teardown,
        ' and End then stops the process at once.
        menu1 = 107
        Me.Close()
        End
    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        ' The default FrmUpload instance opens modeless, owned by and centred over this window.
        FrmUpload.Owner = Me
        FrmUpload.StartPosition = FormStartPosition.CenterParent
        FrmUpload.Show()
    End Sub
End Class
