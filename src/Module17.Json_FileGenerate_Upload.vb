' Reads the first settings row from ExportDetail_AI, works out a date range and a set of party
' codes, has the vendor model picked by the Vendor column build and upload JSON data sets, then
' stamps LastUploadDateTime in up to three Access databases. clsConvert.CallingSource picks one of
' two paths. False is interactive, with message boxes, a range dialog and a party-selection grid
' whose choices go into temp333 and the CompanyCodes column. True is unattended: the range comes
' from the stored upload frequency and last upload date, and the process is terminated with End
' when nothing is due. An unattended pass that succeeds jumps back to Retry and rereads the row,
' so the stored date moves forward pass by pass until it reaches today.
Imports System.Data.OleDb

Imports Ionic.Zip
Imports System.IO

Partial Module Module17

    ''' <summary>
    ''' Being an Async Sub, this returns to its caller at the first Await that is still pending, and
    ''' the caller cannot wait for it or see its errors; failures are seen only by the Catch at the
    ''' end of this method.
    ''' </summary>
    Public Async Sub Json_FileGenerate_Upload(ByVal exportType As Integer)
        Dim parmonth As String = ""
        Dim CompanyCodes As String = ""
        Dim exportVendor As Integer = 0
        Try
            ' Start and end markers, plus one message per data set, go to the same log so that a
            ' pass can be followed step by step.
            log.LogMessage("Step-start:", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")
            Dim STOCKISTSCODE As String = ""
            Dim dtParty As New DataTable
Retry:
            ' Only rows with a non-empty UserIdEx are loaded, and every setting below is taken
            ' from the first of them. The table is rebuilt on each jump back to Retry, so the
            ' LastUploadDateTime written by the previous pass is the one seen now.
            Using da As New OleDbDataAdapter("select * from ExportDetail_AI where UserIdEx<>''", clsConvert.G_DtoleCon)
                dtParty.Clear()
                dtParty = New DataTable : da.Fill(dtParty)
            End Using
            Dim USerIDEX As String = "", PasswordEX As String = "", DeveloperID As String = "", DataListOfVendor As String = "", SaleUrl As String = "", PurchaseUrl As String = "", StockUrl As String = ""
            USerIDEX = IIf(IsDBNull(dtParty.Rows(0)("UserIDEX")) = True, "", dtParty.Rows(0)("UserIDEX"))
            PasswordEX = IIf(IsDBNull(dtParty.Rows(0)("PasswordEX")) = True, "", dtParty.Rows(0)("PasswordEX"))
            DeveloperID = IIf(IsDBNull(dtParty.Rows(0)("DeveloperID")) = True, "", dtParty.Rows(0)("DeveloperID"))
            ' Vendor decides which model runs later: 1 and 2 each have a branch, and any other
            ' value, or DBNull read as 0, exports nothing but still goes on to update the dates.
            exportVendor = If(IsDBNull(dtParty.Rows(0)("Vendor")) = True, 0, CInt(dtParty.Rows(0)("Vendor")))
            DataListOfVendor = IIf(IsDBNull(dtParty.Rows(0)("DataListOfVendor")) = True, "", dtParty.Rows(0)("DataListOfVendor"))
            SaleUrl = IIf(IsDBNull(dtParty.Rows(0)("SaleUrl")) = True, "", dtParty.Rows(0)("SaleUrl"))
            PurchaseUrl = IIf(IsDBNull(dtParty.Rows(0)("PurchaseUrl")) = True, "", dtParty.Rows(0)("PurchaseUrl"))
            StockUrl = IIf(IsDBNull(dtParty.Rows(0)("StockUrl")) = True, "", dtParty.Rows(0)("StockUrl"))
            Dim msgp As MsgBoxResult
            Dim lastupdated As Date
            ' False means a user is present, so confirmations, dialogs and a completion message
            ' are shown. True runs without prompts and ends the whole application with End when
            ' there is nothing to do.
            If clsConvert.CallingSource = False Then
                Dim sourceName As String = "" : Select Case exportVendor
                                                    Case 1 : sourceName = "Arteria"
                                                    Case 2 : sourceName = "Alkem"
                                                End Select
                ' vbDefaultButton2 makes No the default button. Answering No jumps to label 29 at
                ' the end of the Sub, so no data is read and no date is changed.
                msgp = MsgBox("Do You Want To Write " & sourceName & " File?", vbYesNo + vbInformation + vbDefaultButton2)
                If msgp = vbNo Then GoTo 29
            End If
            If dtParty.Rows.Count = 0 Then
                If clsConvert.CallingSource = False Then GoTo 29
                ' In unattended mode, a missing settings row closes both shared connections and
                ' then End terminates the process instead of returning to the caller.
                clsConvert.G_DtoleCon.Close() : If G_con.State = ConnectionState.Open Then G_con.Close()
                End
            Else
                ' The stockists code is only checked for being empty. An empty value stops the run
                ' in the same way as a missing row.
                STOCKISTSCODE = dtParty.Rows(0)("stockistscode").ToString
                If STOCKISTSCODE = "" Then
                    If clsConvert.CallingSource = False Then GoTo 29
                    clsConvert.G_DtoleCon.Close() : If G_con.State = ConnectionState.Open Then G_con.Close()
                    End

                End If
                If clsConvert.CallingSource = False Then
                    ' The financial-year bounds from Mytable1000_ are widened by one day on each
                    ' side before the modal Dialog opens. Whatever cdt1 and cdt2 hold after it
                    ' closes is used as the export range.
                    cdt1 = Mytable1000_.Fields("yearfrom").Value : cdt1 = cdt1.AddDays(-1)
                    cdt2 = Mytable1000_.Fields("yearto").Value : cdt2 = cdt2.AddDays(1)
                    Dialog.ShowDialog()
                Else
                    ' parmonth collects a text summary: the company codes, the last update date
                    ' and the period, each on its own line.
                    CompanyCodes = dtParty.Rows(0)("CompanyCodes").ToString : parmonth = CompanyCodes & vbCrLf
                    ' Val turns text that is empty or not numeric into 0. Frequency 0 then leaves
                    ' through label 29, returning normally instead of ending the process.
                    Dim frequency As Integer = 0 : frequency = Val(CStr(dtParty.Rows(0)("AutoUploadFrequency").ToString))
                    If frequency = 0 Then
                        GoTo 29
                    End If
                    ' Unattended runs need a LastUploadDateTime already stored. If it is null,
                    ' nothing can be derived and the process ends.
                    If IsDBNull(dtParty.Rows(0)("LastUploadDateTime")) = True Then
                        clsConvert.G_DtoleCon.Close() : If G_con.State = ConnectionState.Open Then G_con.Close()
                        End
                    End If
                    lastupdated = Convert.ToDateTime(dtParty.Rows(0)("LastUploadDateTime"))
                    parmonth = parmonth & "Last Update Date: " & Format(lastupdated, "dd/MM/yy") & vbCrLf
                    ' Comparing the dd/MM/yy strings tests for the same calendar day and ignores
                    ' the time. A date of today, or one in the future, ends the process, so the
                    ' rest runs only when the last upload was before today.
                    If Format(lastupdated, "dd/MM/yy") = Format(Now.Date, "dd/MM/yy") Then
                        clsConvert.G_DtoleCon.Close() : If G_con.State = ConnectionState.Open Then G_con.Close()
                        End
                    ElseIf lastupdated > Now.Date Then
                        clsConvert.G_DtoleCon.Close() : If G_con.State = ConnectionState.Open Then G_con.Close()
                        End
                    End If
                    ' Only the last assignment counts: cdt1 becomes the first day of the month of
                    ' the last upload. For example, a last upload on the 17th gives a period from
                    ' the 1st to the 17th of that month.
                    cdt1 = lastupdated.AddDays(1) : cdt1 = lastupdated : cdt1 = CStr(cdt1.Year) & "-" & CStr(cdt1.Month) & "-01"
                    cdt2 = lastupdated
                    Dim frequencystr As String = ""
                    If frequency = 1 Then
                        frequencystr = "Daily"
                    ElseIf frequency = 2 Then
                        frequencystr = "Weekly"
                    ElseIf frequency = 3 Then
                        frequencystr = "Monthly"
                    ElseIf frequency = 4 Then
                        frequencystr = "Quarterly"
                    ElseIf frequency = 5 Then
                        frequencystr = "Half Yearly"
                    ElseIf frequency = 6 Then
                        frequencystr = "Fortnightly"
                    End If
                    ' These checks end the process when the period since the last upload is too
                    ' short. Weekly ends if the last upload was within 7 days (5 days ago ends, 8
                    ' days ago goes on), Monthly within one month and Fortnightly within 15 days.
                    ' Quarterly and Half Yearly have no such check; they only push the end of the
                    ' period forward. Values outside 1 to 6 pass with an empty label.
                    If frequency = 1 Then
                        If lastupdated < Today Then

                        Else
                            End
                        End If
                    ElseIf frequency = 2 Then
                        If lastupdated > Today.AddDays(-7) Then
                            End
                        Else

                        End If
                    ElseIf frequency = 3 Then
                        If lastupdated > Today.AddMonths(-1) Then
                            End
                        Else

                        End If
                    ElseIf frequency = 6 Then
                        If lastupdated > Today.AddDays(-15) Then
                            End
                        End If
                    ElseIf frequency = 4 Then
                        ' Here the period end is 3 months after the last upload and can fall after
                        ' today. The next reread then sees a future date and ends the run.
                        cdt2 = lastupdated.AddMonths(3)
                    ElseIf frequency = 5 Then
                        cdt2 = lastupdated.AddMonths(6)
                    End If
                    ' The summary line uses the final cdt1 and cdt2, so it shows the period that
                    ' is actually exported.
                    parmonth = parmonth & frequencystr & ": " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy") & vbCrLf
                End If
                Dim js As Integer = 0, t As String = String.Empty
                Dim Jordan As String = ""
                Dim Stmd As String = ""
                Dim cname As String = ""
                Dim dliet As String = ""
                If clsConvert.CallingSource = False Then
                    ' The selection grid lists parties with account type 2 by name. Its column 1
                    ' marks a row as selected and its column 3 holds the code that is stored.
                    Jordan = "select pname,pcode from party where accounttype=2 order by pname"
                    Stmd = "1,1"
                    cname = "4500,1000"
                    dliet = "COMPANY NAME,NO "

                    SK_LoadCusparty(Jordan, 0, dliet, cname, Stmd, 1, G_con, 1, "", "", Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", "1", "0", "NG", "OD", "Select The Range")
                    ' Leaving this check box unchecked counts as a cancel and skips everything,
                    ' dates included.
                    If SK_FrmCusparty.cbCheckReject.CheckState = CheckState.Unchecked Then GoTo 29

                    Dim first As Integer = 0, cus As Integer = 0, lsp As Integer = 0
                    ' A grid with one row has only its header row, so there are no parties and the
                    ' run stops.
                    If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then GoTo 29
                    Dim flg As Boolean = False
                    lsp = 0

                    If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then GoTo 29

                    Using ocmd As New OleDbCommand
                        Dim str As String = ""
                        ' temp333 is emptied before it is filled, so it holds exactly this run's
                        ' selection. The vendor models read it through the select text built after
                        ' these loops.
                        str = "delete from temp333"
                        With ocmd
                            .Connection = clsConvert.G_DtoleCon
                            .CommandType = CommandType.Text
                            .CommandText = str
                            .ExecuteNonQuery()
                        End With
                    End Using
                    Dim listofparty As String = ""
                    For cus = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                        If SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cus, 1) = 1 Then
                            Using ocmd1 As New OleDbCommand
                                Dim str1 As String = ""
                                ' Val makes the grid cell a number before it is joined into the
                                ' SQL, so text that is not numeric is stored as 0.
                                str1 = "insert into temp333(dlong) values(" & Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cus, 3)) & ")"
                                With ocmd1
                                    .Connection = clsConvert.G_DtoleCon
                                    .CommandType = CommandType.Text
                                    .CommandText = str1
                                    .ExecuteNonQuery()
                                End With
                            End Using
                            If listofparty = "" Then
                                listofparty = Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cus, 3))
                            Else
                                listofparty = listofparty & "," & Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cus, 3))
                            End If
                            ' lsp counts the selected rows. If none was ticked, the loop that
                            ' follows inserts every listed party.
                            lsp = lsp + 1
                        End If
                    Next
                    If lsp = 0 Then
                        For cus = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                            If CompanyCodes = "" Then CompanyCodes = 0
                            Using ocmd1 As New OleDbCommand
                                Dim str1 As String = ""
                                str1 = "insert into temp333(dlong) values(" & Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cus, 3)) & ")"
                                With ocmd1
                                    .Connection = clsConvert.G_DtoleCon
                                    .CommandType = CommandType.Text
                                    .CommandText = str1
                                    .ExecuteNonQuery()
                                End With
                            End Using
                            If listofparty = "" Then
                                listofparty = Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cus, 3))
                            Else
                                listofparty = listofparty & "," & Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cus, 3))
                            End If
                        Next
                    End If
                    ' The comma-separated codes are saved against this UserIDEX, so a later
                    ' unattended run can read them back. OleDb matches ? placeholders by position,
                    ' so the parameters must be added in the order the placeholders appear.
                    If listofparty <> "" Then
                        Using ocmd2 As New OleDbCommand
                            With ocmd2
                                .Connection = clsConvert.G_DtoleCon
                                If .Connection.State = ConnectionState.Closed Then .Connection.Open()
                                .CommandText = "UPDATE ExportDetail_AI SET CompanyCodes = ? WHERE UserIDEX = ?"
                                .CommandType = CommandType.Text
                                .Parameters.AddWithValue("@CompanyCodes", listofparty)
                                .Parameters.AddWithValue("@UserIDEX", USerIDEX)
                                Dim rowsUpdated As Integer = .ExecuteNonQuery()
                            End With
                        End Using
                        Using ocmd3 As New OleDbCommand
                            With ocmd3
                                ' The second database name comes from the last path segment of
                                ' FILE, lowercased and with "pms" removed, placed after "PmsArAi".
                                ' For example, a FILE ending in \PMS01 gives
                                ' WArea\PmsArAi01.accdb.
                                Dim fileName As String = WArea & "\PmsArAi" & FILE.Substring(FILE.LastIndexOf("\") + 1, FILE.Length - FILE.LastIndexOf("\") - 1).ToLower.Replace("pms", "") & ".accdb"
                                Dim ACCESSCON_STRING As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & fileName & ";Persist Security Info=False;Jet OLEDB:Database Password=" & D_pwd
                                Dim G_DtoleConaa As New OleDbConnection
                                G_DtoleConaa = New OleDbConnection : G_DtoleConaa.ConnectionString = ACCESSCON_STRING
                                .Connection = G_DtoleConaa
                                If .Connection.State = ConnectionState.Closed Then .Connection.Open()
                                .CommandText = "UPDATE ExportDetail_AI SET CompanyCodes = ? WHERE UserIDEX = ?"
                                .CommandType = CommandType.Text
                                .Parameters.AddWithValue("@CompanyCodes", listofparty)
                                .Parameters.AddWithValue("@UserIDEX", USerIDEX)
                                Dim rowsUpdated As Integer = .ExecuteNonQuery()
                                G_DtoleConaa.Close()
                            End With
                        End Using
                    End If
                    ' In interactive mode the vendor models get this select text. In unattended
                    ' mode they get the stored comma list read below, so they receive either form.
                    CompanyCodes = "select dlong from temp333"
                Else
                    Dim dtpart As New DataTable()

                    ' Use a Data Adapter to fill the DataTable with Company Codes
                    Using daaaa As New OleDbDataAdapter("SELECT CompanyCodes FROM ExportDetail_AI WHERE UserIDEX = ?", clsConvert.G_DtoleCon)
                        daaaa.SelectCommand.Parameters.AddWithValue("@UserIDEX", USerIDEX)
                        daaaa.Fill(dtpart)
                    End Using

                    ' Convert Company Codes to CompanyCodes variable
                    If Not dtpart Is Nothing Then
                        If dtpart.Rows.Count > 0 Then
                            If Not IsDBNull(dtpart.Rows(0)("CompanyCodes")) Then
                                ' If the settings row is missing, CompanyCodes keeps the value it
                                ' already had. If the column is null, it becomes an empty string.
                                CompanyCodes = dtpart.Rows(0)("CompanyCodes")
                            Else
                                ' Handle the case where Company Codes are NULL or DBNull
                                CompanyCodes = ""
                            End If
                        End If
                    End If
                End If

                Dim dtStart As String = ""
                Dim dtEnd As String = ""
                ' Mid cuts up the date's text in the current culture's short format. With a
                ' dd/MM/yyyy format this rearranges the parts into MM-dd-yyyy, so both bounds
                ' depend on that format.
                dtStart = Mid(CDate(cdt1), 4, 2) & "-" & Mid(CDate(cdt1), 1, 2) & "-" & Mid(CDate(cdt1), 7, 4) & "" : dtEnd = Mid(CDate(cdt2), 4, 2) & "-" & Mid(CDate(cdt2), 1, 2) & "-" & Mid(CDate(cdt2), 7, 4) & ""


                Dim CompanyName As String = ""
                Dim WhatsAppMessage As String = ""
                Dim CompanyNoList As String = ""

                Dim flagZIP As Boolean = False
                ''''''''''' START SALLING  WRITE
                If DataListOfVendor.Length > 0 Then
                    ' DataListOfVendor is split on commas without trimming. Only entries that are
                    ' exactly "1", "2" or "3" pick a data set, and anything else is skipped
                    ' without a message.
                    Dim splitagain() As String = DataListOfVendor.Split(",")
                    Dim flag_Multi_Files As Boolean = False
                    If exportVendor = 1 Then
                        ' The vendor-1 model works from the same database as G_DtoleCon and writes
                        ' its files under the startup path. That folder is created first if it
                        ' does not exist.
                        Dim objArteria As New importExportpms.Models.Arteria(clsConvert.G_DtoleCon.ConnectionString)
                        Dim path As String = Application.StartupPath & "\OPERATION\PMSPATCH\ARTERIA"
                        If Not Directory.Exists(path) Then
                            Directory.CreateDirectory(path)
                        End If
                        Dim arteriaFailed As Boolean = False
                        For Each lroopName In splitagain
                            ' Each Arteria data set has its own Try, so a failed set is logged and
                            ' the next set still runs; after the loop a failed set skips the date
                            ' updates. The Alkem calls have no such guard; their exceptions reach
                            ' the outer handler and skip the date updates.
                            Try
                                Select Case lroopName
                                    Case "1"
                                        log.LogMessage("Step-Arteria Data List:" & lroopName & " called", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")

                                        ' Each awaited call gets the codes, the MM-dd-yyyy bounds,
                                        ' the output folder, the credentials and the upload URL
                                        ' for its own data set.
                                        CompanyName = Await objArteria.GetSaleInvoiceItemJson(CompanyCodes, dtStart, dtEnd, path, True, USerIDEX, PasswordEX, SaleUrl)

                                    Case "2"
                                        log.LogMessage("Step-Arteria Data List:" & lroopName & " called", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")

                                        WhatsAppMessage = Await objArteria.GetPurchaseInvoiceItemJson(CompanyCodes, dtStart, dtEnd, path, True, "", USerIDEX, PasswordEX, PurchaseUrl)
                                    Case "3"
                                        log.LogMessage("Step-Arteria Data List:" & lroopName & " called", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")

                                        CompanyNoList = Await objArteria.GetStockInvoiceItemJson(CompanyCodes, dtStart, dtEnd, path, True, USerIDEX, PasswordEX, StockUrl)
                                End Select
                            Catch ex As Exception
                                log.LogMessage("Step-Arteria Data List:" & lroopName & " Exception:" & ex.Message, "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")
                                arteriaFailed = True
                            End Try

                        Next
                        If arteriaFailed Then Throw New Exception("Arteria data list export incomplete")

                    ElseIf exportVendor = 2 Then
                        Dim objAlkem As New importExportpms.Models.Alkem(clsConvert.G_DtoleCon.ConnectionString)
                        Dim Alkempath As String = Application.StartupPath & "\OPERATION\PMSPATCH\ALKEM"
                        If Not Directory.Exists(Alkempath) Then
                            Directory.CreateDirectory(Alkempath)
                        End If
                        ' Every vendor-2 call is made with the multi-file flag set. flagZIP is
                        ' overwritten by each call, so it keeps only the result of the last data
                        ' set that ran.
                        flag_Multi_Files = True
                        For Each lroopName In splitagain
                            Select Case lroopName
                                Case "1"
                                    Call log.LogMessage("Step-Alkem Data List:" & lroopName & " called", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")
                                    flagZIP = Await objAlkem.GetCustomerBatchInventoryJson(CompanyCodes, dtStart, dtEnd, Alkempath, flag_Multi_Files, USerIDEX, PasswordEX)
                                Case "2"
                                    Call log.LogMessage("Step-Alkem Data List:" & lroopName & " called", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")
                                    flagZIP = Await objAlkem.GetSecondaryInvoicePULL(CompanyCodes, dtStart, dtEnd, Alkempath, flag_Multi_Files, USerIDEX, PasswordEX)
                                Case "3"
                                    Call log.LogMessage("Step-Alkem Data List:" & lroopName & " called", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")
                                    flagZIP = Await objAlkem.GetGrn(CompanyCodes, dtStart, dtEnd, Alkempath, flag_Multi_Files, USerIDEX, PasswordEX)
                            End Select
                        Next
                    End If
                End If


                Dim INVOICENo As String = "" : Dim INVOICENo1 As Short = 0
                ' Only interactive runs write the period end into the PmsArAi database built from
                ' WArea and FILE. The UPDATE has no WHERE clause, so every row gets the date.
                If clsConvert.CallingSource = False Then
                    Dim fileName As String = WArea & "\PmsArAi" & FILE.Substring(FILE.LastIndexOf("\") + 1, FILE.Length - FILE.LastIndexOf("\") - 1).ToLower.Replace("pms", "") & ".accdb"
                    Dim ACCESSCON_STRING As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & fileName & ";Persist Security Info=False;Jet OLEDB:Database Password=" & D_pwd
                    Dim G_DtoleConaa As OleDbConnection
                    G_DtoleConaa = New OleDbConnection : G_DtoleConaa.ConnectionString = ACCESSCON_STRING
                    G_DtoleConaa.Open()
                    Using ocmdExistDetails As New OleDbCommand
                        With ocmdExistDetails
                            .Connection = G_DtoleConaa
                            .CommandText = "update ExportDetail_AI set LastUploadDateTime=#" & Format(cdt2, "MM/dd/yyyy") & "#"
                            .CommandType = CommandType.Text
                            .ExecuteNonQuery()
                        End With
                    End Using
                    G_DtoleConaa.Close()
                End If
                ' Unattended runs store one day past the period end. That makes the next reread
                ' start after the period just sent. For example, a daily run whose last upload was
                ' three days ago stores two days ago, then yesterday, then today, and then stops.
                If clsConvert.CallingSource = True Then cdt2 = cdt2.AddDays(1)
                If clsConvert.G_DtoleCon.State = ConnectionState.Closed Then clsConvert.G_DtoleCon.Open()
                Using ocmdExistOther As New OleDbCommand
                    With ocmdExistOther
                        .Connection = clsConvert.G_DtoleCon
                        .CommandText = "update ExportDetail_AI set LastUploadDateTime=#" & Format(cdt2, "MM/dd/yyyy") & "#"
                        .CommandType = CommandType.Text
                        .ExecuteNonQuery()
                    End With
                End Using
                ' Removing "ArAi" from the connection string points it at the matching database
                ' without that part in its name. For example, a path to PmsArAi01.accdb becomes
                ' one to Pms01.accdb, and the same date is written there.
                Dim cs As String = Replace(clsConvert.G_DtoleCon.ConnectionString, "ArAi", "")
                Dim oNewDbase As New OleDbConnection(cs)

                ' G_DtoleCon is closed before the other database is opened. The Fill at Retry
                ' opens it again when needed.
                If clsConvert.G_DtoleCon.State = ConnectionState.Open Then clsConvert.G_DtoleCon.Close()
                Using ocmdaa As New OleDbCommand
                    With ocmdaa
                        oNewDbase.Open()
                        .Connection = oNewDbase
                        .CommandText = "update ExportDetail_AI set LastUploadDateTime=#" & Format(cdt2, "MM/dd/yyyy") & "#"
                        .CommandType = CommandType.Text
                        .ExecuteNonQuery()
                        oNewDbase.Close()
                    End With
                End Using

                If clsConvert.CallingSource = False Then
                    Dim sourceName As String = ""
                    Select Case exportVendor
                        Case 1 : sourceName = "Arteria"
                        Case 2 : sourceName = "Alkem"
                    End Select
                    ' This message appears only once all data sets and date updates have gone
                    ' through. Errors go to the Catch, which shows nothing to the user.
                    MessageBox.Show(sourceName & " Conversion And Upload Completed Successfully.", "PMSWNET", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    log.LogMessage("Step-end:", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")
                    If msgp = vbNo Then GoTo 29
                Else
                    If clsConvert.CallingSource = True Then
                        log.LogMessage("Step-end:", "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")
                        ' lastupdated still holds the date read before this pass. While that date
                        ' is before today, control goes back to Retry, rereads the row and exports
                        ' the next period. The checks on the date and frequency above are what
                        ' finally end the loop.
                        If lastupdated < Now.Date Then
                            GoTo Retry
                        Else
                            ' This is the unattended end of a run: memory is collected, both
                            ' shared connections are closed if open, and the process terminates.
                            GC.Collect()
                            If clsConvert.G_DtoleCon.State = ConnectionState.Open Then clsConvert.G_DtoleCon.Close()
                            If G_con.State = ConnectionState.Open Then G_con.Close()
                            End
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Unattended runs close both connections and end the process, since nobody is present
            ' to see an error. Interactive runs only log the error and return, without updating
            ' any date.
            log.LogMessage("Automatic JSON upload failed: " & ex.Message, "Json_FileGenerate_Upload", "Convert.vb", False, "pmspatch")
            If clsConvert.CallingSource = True Then
                If clsConvert.G_DtoleCon.State = ConnectionState.Open Then clsConvert.G_DtoleCon.Close()
                If G_con.State = 1 Then G_con.Close()
                End
            End If
        End Try
29:
    End Sub
End Module
