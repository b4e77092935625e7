' Runs an export after checking the license. RunIMS_AIOCD reads the company name and gets the
' registration number from mpGetRegistrationNo. It then maps the Vendor value in ExportDetail_AI
' to an export name and passes both values to pmsLoadIMS_AIOCD. That method may run an online
' authorisation check, then hands off to a clsConvert routine or to Json_FileGenerate_Upload. All
' database work uses the shared connections clsConvert.G_DtoleCon (OLE DB) and G_con (ADO). When
' clsConvert.CallingSource is False, problems are shown in message boxes; when it is True, they
' are logged and the program ends.
Imports System.Data.OleDb

Partial Module Module17
    Public ProjectType As String
    Dim log As New clsPmsErrorLog
    Public Sub RunIMS_AIOCD()
        Try
            log.LogMessage("Step-1", "RunIMS_AIOCD", "Convert.vb", False, "pmspatch")
            Dim CompanyName As String = ""
            Dim G_DtCompany As New DataTable
            Using com As New OleDbDataAdapter("Select * from [company]", clsConvert.G_DtoleCon)
                com.Fill(G_DtCompany)
            End Using

            ' An empty company table leaves CompanyName empty, and it is used only in the messages
            ' below.
            If G_DtCompany.Rows.Count > 0 Then
                CompanyName = G_DtCompany.Rows(0)("name").ToString
            End If
            log.LogMessage("Step-2", "RunIMS_AIOCD", "Convert.vb", False, "pmspatch")
            Dim REGNO As String = mpGetRegistrationNo()

            ' mpGetRegistrationNo returns Nothing when it fails, and VB treats Nothing = "" as
            ' True, so a failed lookup also takes this branch.
            If REGNO = "" Then
                If clsConvert.CallingSource = False Then
                    MsgBox("Registration No (License No) Not Found For Your Firm " & CompanyName & "." & vbCrLf & "Please Register Firm Then Use This Utility.", MsgBoxStyle.Exclamation, "License Validation")
                Exit Sub
                ElseIf clsConvert.CallingSource = True Then
                    log.LogMessage("Registration No (License No) Not Found For Your Firm " & CompanyName & ".", "RunIMS_AIOCD", "Convert.vb", False, "pmspatch")
                    ' End stops the whole program at once, so both shared connections are closed
                    ' first.
                    If G_con.State = ConnectionState.Open Then
                        G_con.Close()
                    End If
                    If clsConvert.G_DtoleCon.State = ConnectionState.Open Then
                        clsConvert.G_DtoleCon.Close()
                    End If
                    End
                End If
            End If
            '--------------------3 DT OLEDB DECLARE3--------------
            Dim dt As New DataTable
            Dim da As New OleDbDataAdapter
            '--------------------END--------------
            Dim sb As String = ""
            sb = "select ExportType,Vendor from ExportDetail_AI"
            da = New OleDbDataAdapter(sb, clsConvert.G_DtoleCon)
            da.Fill(dt)
            ' Only the first row is read. A NULL Vendor counts as 0. An empty table makes Rows(0)
            ' throw, and the Catch below handles it.
            Dim VendorType As Integer = If(IsDBNull(dt.Rows(0)("Vendor")) = True, 0, CInt(dt.Rows(0)("Vendor")))
            Dim ss As String = ""
            ' Vendor 0, 1 and 2 map to AIOCD, ARTERIA and ALKEM. Any other value leaves ss empty,
            ' and then no export branch in pmsLoadIMS_AIOCD matches.
            If VendorType = 0 Then
                ss = "AIOCD"
            ElseIf VendorType = 1 Then
                ss = "ARTERIA"
            ElseIf VendorType = 2 Then
                ss = "ALKEM"
            End If

            pmsLoadIMS_AIOCD(REGNO, ss)
        Catch ex As Exception
            ' When not started by another program, any error here is shown to the user.
            If clsConvert.CallingSource = True Then
                If clsConvert.G_DtoleCon.State = ConnectionState.Open Then
                    clsConvert.G_DtoleCon.Close()
                End If
                If G_con.State = ADODB.ObjectStateEnum.adStateOpen Then
                    G_con.Close()
                End If
                End
            Else
                MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, "Export")
            End If
        End Try
    End Sub
    Private Function DatabaseHasSavedCompanyWiseSelection() As Boolean
        Try
            ' COUNT(*) over the saved company-wise rows; the connection is opened here if it is
            ' closed and is left open afterwards.
            Using checkCmd As New OleDb.OleDbCommand("SELECT COUNT(*) FROM ExportDetail_AI_WithCompanyDetail", clsConvert.G_DtoleCon)
                If clsConvert.G_DtoleCon.State = ConnectionState.Closed Then clsConvert.G_DtoleCon.Open()
                Dim Pcnt As Integer = Convert.ToInt32(checkCmd.ExecuteScalar())
                Return Pcnt > 0
            End Using
        Catch
            Return False
        End Try
    End Function
    Private Function ShouldUseCompanyWiseRoute(exportType As Integer) As Boolean
        ' The company-wise route needs both export type 1 and at least one saved row. For example,
        ' type 1 with a count of 3 gives True, and type 0 gives False without querying.
        Return exportType = 1 AndAlso DatabaseHasSavedCompanyWiseSelection()
    End Function

    ''' <summary>
    ''' Ignores REGNO and tp and runs the AIOCD export with Nothing dates and process type 0.
    ''' </summary>
    Public Sub pmsLoadIMS_AIOCD_G071020(ByVal REGNO As String, ByVal tp As String)
        Dim fdate As Date = Nothing
        Dim ToDate As Date = Nothing
        Dim PrcType As Integer = 0
        clsConvert.OpenTableAIOCD_DtOleDbAll(fdate, ToDate, PrcType, "")

    End Sub
    Public Sub pmsLoadIMS_AIOCD(ByVal REGNO As String, ByVal tp As String)
        Dim st As String = "Select * from parameter2 where ucase(fieldname1)='IMSAIOCDCHECK' AND FIELDVALUE1=1"
        Dim dtCheckScheduleN As New DataTable
        Dim daCheckScheduleN As New OleDbDataAdapter
        daCheckScheduleN = New OleDbDataAdapter(st, clsConvert.G_DtoleCon)
        daCheckScheduleN.Fill(dtCheckScheduleN)
        daCheckScheduleN.Dispose()
        Dim PrcType As Integer
        ' A parameter2 row with IMSAIOCDCHECK set to 1 skips the online authorisation check
        ' entirely.
        If dtCheckScheduleN.Rows.Count > 0 Then
            dtCheckScheduleN.Dispose()
        Else
            ' Only IMS and AIOCD set a process type. For every other tp, PrcType stays 0 when it
            ' is sent to the service.
            If tp = "IMS" Then
                PrcType = 2
            ElseIf tp = "AIOCD" Then
                PrcType = 3
            End If
            Try
                Dim ObjSMS As org.telsavia.pmsDcrService = New org.telsavia.pmsDcrService
                Dim ResponseSev As String = ""
                Dim str As String = ""
                ' Today's date is sent as text in day/month/year form. The service answers with
                ' the literal "FAILED" to refuse, and any other answer lets the export go on.
                ResponseSev = ObjSMS.asWSCheckServices(PrcType, REGNO, Format(Now, "dd/MM/yyyy"), True)
                If ResponseSev = "FAILED" Then
                    If clsConvert.CallingSource = False Then MsgBox("Authorisation To Access " & tp & " Utility Not Activated. Please PMS Contact Central Support Center.", MsgBoxStyle.Exclamation, tp & " Authorisation")
                Exit Sub
                End If
            Catch ex As Exception
                ' A failed connection is told apart from other errors only by its exact message
                ' text. Either way the export does not run.
                If ex.Message = "Unable to connect to the remote server" Then
                    If clsConvert.CallingSource = False Then MsgBox("Failed To Check Your " & tp & " Utility Authorisation Due To Closed Internet Connection." & vbCrLf & "Please Check Your Internet Connection.", MsgBoxStyle.Exclamation, "Internet Connection")
                Exit Sub
                Else
                    If clsConvert.CallingSource = False Then MsgBox(ex.Message.ToString)
                    Exit Sub
                End If
            End Try
        End If 'Check Form Utilisation complete
        ''================================================================
        If tp = "IMS" Then
            clsConvert.OpenTableIMS_DtOleDbAll()
        ElseIf tp = "AIOCD" Then
            Dim fdate As Date = Nothing
            Dim ToDate As Date = Nothing
            Dim AiocdPrcType As Integer = 0
            clsConvert.OpenTableAIOCD_DtOleDbAll(fdate, ToDate, AiocdPrcType, "")
        ElseIf tp = "AIOCDDBF" Then
            clsConvert.OpenTableAIOCD_DtOleDbAll_Dbf()
        ElseIf tp = "ARTERIA" Or tp = "ALKEM" Then
            ' Json_FileGenerate_Upload takes the vendor from ExportDetail_AI and does not read its
            ' argument.
            Json_FileGenerate_Upload(0)
        End If

    End Sub
    ''' <summary>
    ''' Tries three sources in order and stops at the first non-empty result: the license number
    ''' from the registration object, then the decrypted registry key, then the USESMS row in
    ''' parameter2.
    ''' </summary>
    Function mpGetRegistrationNo() As String
        Dim ObjRegisterKey As Object
        Dim FiledUsedName As String
        Try
            Dim RegNo As String = ""
            ObjRegisterKey = New PmsGuidSourceNet4.main
            ObjRegisterKey.main(G_con)
            RegNo = ObjRegisterKey.getLicenceNo
            If RegNo = "" Then
                ObjRegisterKey = New PmsGuidSourceNet4.JK_KeyRegistration
                Dim ObjPMSEncrDecr As New PmsGuidSourceNet4.Encrypt
                FiledUsedName = ObjRegisterKey.JK_ReadRegKeys(, G_con.Properties(7).Value)
                FiledUsedName = ObjPMSEncrDecr.decryption(FiledUsedName)
                Dim ArrMsg() As String
                ' The decrypted text must contain at least one "::". For example, "ABC::X" gives
                ' "ABC", and text with no separator gives an empty number.
                ArrMsg = Split(FiledUsedName, "::")
                If UBound(ArrMsg) > 0 Then
                    RegNo = ArrMsg(0)
                Else
                    RegNo = ""
                End If
            End If
            ''-----USE SMS
            If RegNo = "" Then
                Dim Rs = New ADODB.Recordset
                Dim str As String = "Select FiledUsedName from parameter2 where ucase(fieldname1)='USESMS'"
                ' A closed ADO connection is replaced and reopened before the recordset query.
                If G_con.State = 0 Then
                    G_con = New ADODB.Connection
                    G_con.ConnectionString = mpReturnDynamicConstrOledb(FILE, DatabaseType)
                    G_con.Open()
                End If
                ' A static cursor is used so that RecordCount gives a real count.
                Rs.Open(str, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
                Dim Rscnt As Integer = Rs.RecordCount
                If Rscnt > 0 Then
                    If IsDBNull(Rs.Fields("FiledUsedName").Value) = False Then
                        RegNo = Rs.Fields("FiledUsedName").Value
                    End If
                End If
                If Not Rs Is Nothing Then
                    Rs.Close()
                End If
                Rs = Nothing
                Rscnt = 0
            End If
            '_-------------------------------------------
            Return RegNo
        Catch ex As Exception
        End Try
        ' Reached only when an exception was swallowed, so the caller gets Nothing rather than an
        ' empty string.
        Return Nothing
    End Function

End Module
