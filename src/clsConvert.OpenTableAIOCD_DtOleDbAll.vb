' Builds the AIOCD export for one date range from the OLE DB database G_DtoleCon. It writes four
' pipe-delimited text files: sales lines, pincode-wise sales, a customer master, and a
' sale-and-stock file with three header, detail and footer sections plus a final line. It then
' zips them and passes the archive to uploadFile. A prompted run (CallingSource False) asks for
' confirmation, a date range and a set of companies, and reports through message boxes; a
' scheduled run reads its frequency and last upload date from ExportDetail_AI, lets
' AioCdDateRangePolicy plan a one-month chunk, and ends the whole process with End at most exits.
' The globals cdt1 and cdt2 carry the range into every query, file name and header line, while
' ToComId ends up as a subquery text placed inside each IN (...) filter. After an accepted upload
' the new boundary date is saved to ExportDetail_AI, and a scheduled run jumps back to
' AioCdRetryLoop for the next chunk or, after a failure, for one current-month attempt.
Imports System.IO
Imports System.Text

Partial Module clsConvert

    Sub OpenTableAIOCD_DtOleDbAll(Optional aFromDate As Date = Nothing, Optional aToDate As Date = Nothing, Optional wM As Integer = 0, Optional ByRef getval As String = "")
        ' The stopwatch is started once per call and never restarted, so every ElapsedMs value
        ' logged later, including those on second and later passes through AioCdRetryLoop, is the
        ' total time since entry rather than the time of the current chunk.
        Dim aioCdWatch = System.Diagnostics.Stopwatch.StartNew()
        ' The entry record captures CallingSource and FILE, the two globals that decide which
        ' branch runs and which second database a prompted run updates at the end.
        Call AutoUploadDiagnostics.Log("AIOCD.All", "Entered; CallingSource=" & CallingSource.ToString() & "; FILE=" & FILE, Nothing)
        ' CloseAll runs here at entry and again just before zipping, so the writer set starts
        ' closed before any of this run's files are deleted or started afresh.
        Call AioCdBufferedFileWriter.CloseAll()
        ' Up to the upload, a runtime error goes to Label1, which shows it and ends the run, so no
        ' partial package is uploaded and the saved date stays. Set again at AioCdRetryLoop.
        On Error GoTo Label1
        ' Dialog collects text for the scheduled history file: the company codes, the last upload
        ' date and the planned range. It is placed in front of the outcome line when the history
        ' entry is appended near the end.
        Dim Dialog As String = ""
        Dim CurrentAppDate As Date = Today
        ' Canbgrun is a local, but the GoTo back to AioCdRetryLoop stays inside this call, so its
        ' value survives between passes; it makes the frequency due-check below run only on the
        ' first pass.
        Dim Canbgrun As Boolean = False
        ' These three flags also keep their values across the jump back to AioCdRetryLoop.
        ' Together they decide whether the next pass plans a further catch-up month, or one
        ' current-month attempt after a historical chunk failed.
        Dim MoreAutoUploadChunks As Boolean = False
        Dim RetryCurrentMonthAfterFailure As Boolean = False
        Dim UsingCurrentMonthFallback As Boolean = False
        Dim dt As Integer
        Dim pos1 As Integer
        ' DefaultButton2 makes No the default answer, so pressing Enter at the prompt declines,
        ' and the run returns before anything is read or written.
        If CallingSource = False Then
            Dim a As MsgBoxResult
            a = MsgBox("Do You Want To Write AIOCD File?", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
            If a = vbNo Then
                Exit Sub
            End If
        End If
        ' The Step-N messages trace progress in the patch log. The row loops below also log their
        ' index every 400 rows, so the last number logged before a failure shows how far the run
        ' got.
        log.LogMessage("Step-1", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
        Dim ToComId As String = ""
        Dim Ml_OParty As String = ""
        Dim Dtestcom As New DataTable
AioCdRetryLoop:
        ' A pass that reaches this point through a GoTo comes from after the upload, where On
        ' Error Resume Next is active; re-arming Label1 here restores the stop-on-error behaviour
        ' for the new chunk.
        On Error GoTo Label1
        ' The settings are read afresh on every pass, so a later pass sees the LastUploadDateTime
        ' that the previous pass saved and plans from it.
        Using Sqladaptertestcom As New OleDb.OleDbDataAdapter("select * from ExportDetail_AI where UserIdEx<>''", G_DtoleCon)

            ' Dtestcom is replaced by a new table rather than refilled, so the schema and rows of
            ' the previous pass do not carry into this fill.
            Dtestcom.Clear()
            Dtestcom = New DataTable
            Sqladaptertestcom.Fill(Dtestcom)
        End Using
        ' DescribeSettings records the table exactly as read on this pass, before any check runs,
        ' so each stop logged just after can be matched against the values that caused it.
        Call AutoUploadDiagnostics.Log("AIOCD.All.Settings", AutoUploadDiagnostics.DescribeSettings(Dtestcom), Nothing)
        ' With no settings row, a prompted run returns quietly, while a scheduled run closes
        ' G_DtoleCon, closes G_con if open, and End terminates the process without returning to
        ' its caller.
        If Dtestcom.Rows.Count = 0 Then
            Call AutoUploadDiagnostics.LogDecision("AIOCD.All", "Settings available", "Stop", "ExportDetail_AI has no usable rows")
            If CallingSource = False Then
                Exit Sub
            Else
                G_DtoleCon.Close()
                If G_con.State = ConnectionState.Open Then
                    G_con.Close()
                End If
                End
            End If
        End If
        ' Only the first settings row is used. The stockist code read here becomes the UserId of
        ' every customer row and the StockistCode of the H1, H2 and H3 lines in the sale-and-stock
        ' file.
        Ml_OParty = Dtestcom.Rows(0).Item("stockistscode").ToString

        ' A blank stockist code stops the run in the same way as a missing settings row: a quiet
        ' return when prompted, closed connections and End when scheduled.
        If Ml_OParty = "" Then
            Call AutoUploadDiagnostics.LogDecision("AIOCD.All", "Stockist code available", "Stop", "stockistscode is blank")
            If CallingSource = False Then
                Exit Sub
            Else
                G_DtoleCon.Close()
                If G_con.State = ConnectionState.Open Then
                    G_con.Close()
                End If
                End
            End If
        End If

        If CallingSource = False Then

            ' cdt1 and cdt2 are seeded one day before yearfrom and one day after yearto from the
            ' Mytable1000_ recordset before the date dialog opens.
            cdt1 = Mytable1000_.Fields("yearfrom").Value
            cdt1 = cdt1.AddDays(-1)
            cdt2 = Mytable1000_.Fields("yearto").Value
            cdt2 = cdt2.AddDays(1)
            My.Forms.Dialog.ShowDialog()
            Dim AioCdRangeError As String = ""
            ' The validation reads cdt1 and cdt2 as they stand once the dialog has closed. On a
            ' false result AioCdRangeError holds the reason, which is both logged and shown, and
            ' nothing is written.
            If Not AioCdDateRangePolicy.ValidateSingleCalendarMonth(cdt1, cdt2, AioCdRangeError) Then
                Call AutoUploadDiagnostics.LogDecision("AIOCD.All.Schedule", "Manual date range", "Stop", AioCdRangeError)
                MsgBox("AIOCD data must be generated one calendar month at a time." & vbCrLf & vbCrLf & AioCdRangeError, MsgBoxStyle.Exclamation, "AIOCD Date Range")
                Exit Sub
            End If

        Else
            ' CompanyCodes only feeds the Dialog text for the history file; for scheduled runs the
            ' company filter used by the queries is replaced further down by a party subquery.
            ToComId = Dtestcom.Rows(0).Item("CompanyCodes").ToString
            Dialog = ToComId & vbCrLf
            Dim AutoUploadFrequ As Integer = 0
            ' Val converts the stored text, so a blank or non-numeric frequency becomes 0 and
            ' stops the run at the next check.
            AutoUploadFrequ = Val(Dtestcom.Rows(0).Item("AutoUploadFrequency").ToString)
            ' =========================
            ' CHECK FREQUENCY
            ' =========================
            If AutoUploadFrequ = 0 Then
                ' This stop returns with Exit Sub and leaves both connections as they are, whereas
                ' the other scheduled stops close them and end the process.
                Call AutoUploadDiagnostics.LogDecision("AIOCD.All.Schedule", "Frequency configured", "Stop", "AutoUploadFrequency=0")
                Exit Sub
            End If
            ' Without a last upload date the planner has no starting point, so the scheduled run
            ' closes the connections and ends the process here.
            If IsDBNull(Dtestcom.Rows(0).Item("LastUploadDateTime")) Then
                Call AutoUploadDiagnostics.LogDecision("AIOCD.All.Schedule", "Last upload date configured", "Stop", "LastUploadDateTime is NULL")
                G_DtoleCon.Close()
                If G_con.State = ConnectionState.Open Then
                    G_con.Close()
                End If
                End
            End If
            Dim LastUploaddate As Date = Convert.ToDateTime(Dtestcom.Rows(0).Item("LastUploadDateTime"))

            ' The frequency, the saved boundary and today's date are logged before any due-check,
            ' so a stopped run still shows which values it compared.
            Call AutoUploadDiagnostics.Log("AIOCD.All.Schedule", "Frequency=" & AutoUploadFrequ.ToString() & "; LastUpload=" & LastUploaddate.ToString("yyyy-MM-dd") & "; Today=" & Today.ToString("yyyy-MM-dd"), Nothing)
            Dialog = Dialog & "Last Update Date: " & Format(LastUploaddate, "dd/MM/yy") & vbCrLf
            ' Both sides are formatted as dd/MM/yy, so a stored time of day is ignored and any
            ' value dated today counts as already uploaded. This test is outside the Canbgrun
            ' guard, so it also runs on later passes: if the boundary saved by the previous pass
            ' equals today's date, the process ends here.
            If Format(LastUploaddate, "dd/MM/yy") = Format(Now.Date, "dd/MM/yy") Then
                Call AutoUploadDiagnostics.LogDecision("AIOCD.All.Schedule", "Upload due", "Stop", "Already uploaded today")
                G_DtoleCon.Close()
                If G_con.State = ConnectionState.Open Then
                    G_con.Close()
                End If
                End
            End If
            ' A stored boundary later than today also closes the connections and ends the process,
            ' before any frequency rule is applied.
            If LastUploaddate > Now.Date Then
                Call AutoUploadDiagnostics.LogDecision("AIOCD.All.Schedule", "Last upload date valid", "Stop", "Last upload date is in the future")
                G_DtoleCon.Close()
                If G_con.State = ConnectionState.Open Then
                    G_con.Close()
                End If
                End
            End If
            ' =========================
            ' SET DAYS AS PER FREQUENCY
            ' =========================
            Dim aioCdFrequencyName As String = ""
            ' The frequency name is used only in log and history text; the due-check below and the
            ' chunk planner decide what runs.
            If AutoUploadFrequ = 1 Then
                aioCdFrequencyName = "Daily"
            ElseIf AutoUploadFrequ = 2 Then
                aioCdFrequencyName = "Weekly"
            ElseIf AutoUploadFrequ = 3 Then
                aioCdFrequencyName = "Monthly"
            ElseIf AutoUploadFrequ = 4 Then
                aioCdFrequencyName = "Quarterly"
            ElseIf AutoUploadFrequ = 5 Then
                aioCdFrequencyName = "Half Yearly"
            ElseIf AutoUploadFrequ = 6 Then
                aioCdFrequencyName = "Fortnightly"
            End If

            ' =========================
            ' EXIT IF ALREADY UPLOADED
            ' =========================
            If Canbgrun = 0 Then
                ' This block runs only on the first pass, because Canbgrun is set just after it.
                ' Daily: a last upload dated today or later ends the process, so any earlier date
                ' is due; the same-day case was already caught above.
                If AutoUploadFrequ = 1 Then
                    If LastUploaddate >= CurrentAppDate Then
                        Call AutoUploadDiagnostics.LogDecision(
            "AIOCD.All.Schedule",
            "Upload due",
            "Stop",
            "Daily next due after " & LastUploaddate.ToString("yyyy-MM-dd"))
                        End

                    End If
                ElseIf AutoUploadFrequ = 2 Then
                    ' Weekly uses a strict comparison: with today on day 20 of a month the limit
                    ' is day 13, so a last upload on day 14 ends the process, while one on day 13
                    ' is not greater and lets the run continue.
                    If LastUploaddate > CurrentAppDate.AddDays(-7) Then
                        Call AutoUploadDiagnostics.LogDecision(
            "AIOCD.All.Schedule",
            "Upload due",
            "Stop",
            "Weekly next due=" & LastUploaddate.AddDays(7).ToString("yyyy-MM-dd"))
                        End

                    End If
                ElseIf AutoUploadFrequ = 3 Then
                    ' Monthly compares against one month back: with today on day 9, a last upload
                    ' on day 10 of the previous month still ends the process, and one on day 9 is
                    ' due.
                    If LastUploaddate > CurrentAppDate.AddMonths(-1) Then
                        Call AutoUploadDiagnostics.LogDecision(
            "AIOCD.All.Schedule",
            "Upload due",
            "Stop",
            "Monthly next due=" & LastUploaddate.AddMonths(1).ToString("yyyy-MM-dd"))
                        End

                    End If
                ElseIf AutoUploadFrequ = 4 Then
                    ' Quarterly and half-yearly follow the same strict test three and six months
                    ' back. AddMonths clamps to the month's last day, so from day 31 three months
                    ' back into a 30-day month the limit becomes day 30.
                    If LastUploaddate > CurrentAppDate.AddMonths(-3) Then
                        Call AutoUploadDiagnostics.LogDecision(
            "AIOCD.All.Schedule",
            "Upload due",
            "Stop",
            "Quarterly next due=" & LastUploaddate.AddMonths(3).ToString("yyyy-MM-dd"))
                        End

                    End If
                ElseIf AutoUploadFrequ = 5 Then
                    If LastUploaddate > CurrentAppDate.AddMonths(-6) Then
                        Call AutoUploadDiagnostics.LogDecision(
            "AIOCD.All.Schedule",
            "Upload due",
            "Stop",
            "Half-yearly next due=" & LastUploaddate.AddMonths(6).ToString("yyyy-MM-dd"))
                        End

                    End If
                ElseIf AutoUploadFrequ = 6 Then
                    ' Fortnightly compares with 15 days back, so a last upload exactly 15 days
                    ' before today is due and one 14 days before is not.
                    If LastUploaddate > CurrentAppDate.AddDays(-15) Then
                        Call AutoUploadDiagnostics.LogDecision(
            "AIOCD.All.Schedule",
            "Upload due",
            "Stop",
            "15-day next due=" & LastUploaddate.AddDays(15).ToString("yyyy-MM-dd"))
                        End

                    End If
                Else
                    ' Any other value, for example 7, has no rule here; it is logged as
                    ' unsupported and the process ends.
                    Call AutoUploadDiagnostics.LogDecision(
            "AIOCD.All.Schedule",
            "Frequency supported",
            "Stop",
            "Unexpected AutoUploadFrequency=" & AutoUploadFrequ.ToString())
                    End
                End If
                ' Canbgrun is Boolean, so 1 is stored as True; later passes through AioCdRetryLoop
                ' skip the whole due-check block and go straight to chunk planning.
                Canbgrun = 1
            End If

            Dim AioCdAttemptMode As String = ""
            ' After a historical chunk failed, the next pass takes this branch: it plans only a
            ' current-month range and forces MoreAutoUploadChunks to False, so no further catch-up
            ' follows that single attempt.
            If UsingCurrentMonthFallback Then
                ' On a false result AioCdAttemptMode carries the reason, which is logged before
                ' End stops the process; on success the same text is extended with a prefix for
                ' the log.
                If Not AioCdDateRangePolicy.TryPlanCurrentMonthAttempt(CurrentAppDate, cdt1, cdt2, AioCdAttemptMode) Then
                    Call AutoUploadDiagnostics.LogDecision("AIOCD.All.Schedule", "Current-month fallback planning", "Stop", AioCdAttemptMode)
                    End
                End If
                MoreAutoUploadChunks = False
                AioCdAttemptMode = "One current-month attempt after historical failure; " & AioCdAttemptMode
            Else
                ' Normal path: the planner derives the next chunk from the saved boundary
                ' LastUploaddate and today. Every query, file name and header below uses whatever
                ' cdt1 and cdt2 hold after this call, and a false result ends the process with the
                ' reason text in AioCdAttemptMode.
                If Not AioCdDateRangePolicy.TryPlanAutomaticChunk(LastUploaddate, CurrentAppDate, cdt1, cdt2, AioCdAttemptMode) Then
                    Call AutoUploadDiagnostics.LogDecision("AIOCD.All.Schedule", "Monthly chunk planning", "Stop", AioCdAttemptMode)
                    End
                End If
                ' The flag is computed from the chunk end before any upload, but it is read only
                ' after an accepted upload, where it decides whether the run jumps back for the
                ' next month.
                MoreAutoUploadChunks = AioCdDateRangePolicy.HasMoreAutomaticChunks(cdt2, CurrentAppDate)
            End If

            ' Dialog now holds three lines: the company codes, the last update date, and the
            ' frequency name with the range in dd/MM/yy form, which head the history entry written
            ' after the upload.
            Dialog = Dialog & aioCdFrequencyName & ": " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy") & vbCrLf
            Call AutoUploadDiagnostics.LogDecision("AIOCD.All.Schedule", "Upload due", "Run monthly chunk", "Frequency=" & aioCdFrequencyName & "; " & AioCdAttemptMode & "; MoreChunks=" & MoreAutoUploadChunks.ToString())
            ' The scope text matches the party subquery that replaces ToComId for scheduled runs
            ' further down.
            Call AutoUploadDiagnostics.Log("AIOCD.All.Prepare", "Data preparation started; From=" & cdt1.ToString("yyyy-MM-dd") & "; To=" & cdt2.ToString("yyyy-MM-dd") & "; Scope=All eligible companies", Nothing)
            log.LogMessage("Step-1-0:" & Dialog, "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        End If


        log.LogMessage("Step-2", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")


        Dim RS As New ADODB.Recordset
        Dim Mytable16 As New DataTable
        Dim Mytable18 As New DataTable
        Dim Mytable17 As New DataTable
        Dim Mytable62 As New DataTable
        Dim Mytable11 As New DataTable
        Dim Mytable12 As New DataTable
        Dim Mytable61 As New DataTable
        Dim StockArray() As DataRow
        Dim RS101sql As New ADODB.Recordset
        Dim rs102sql As New ADODB.Recordset
        Dim pos14 As Integer = 0
        Dim htstock As String = String.Empty
        Dim Sql As String = ""
        Dim Wd As String = ""
        Dim Ht As String = ""
        Dim Ch As String = ""
        If CallingSource = False Then

            ' Prompted runs list the parties with accounttype 2 for selection; the chosen codes
            ' end up in temp333, which the queries read through a subquery.
            Sql = "select pname,pcode from party where accounttype=2 order by pname"
            Wd = "1,1"
            Ht = "4500,1000"
            Ch = "COMPANY NAME,NO "
            ' The call fills SK_FrmCusparty with that list; the lines after it read the form's
            ' checkbox and grid once it returns.
            Sk_LoadCusparty(Sql, 0, Ch, Ht, Wd, 1, G_con, 1, "", "", Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", "1", "0", "NG", "OD", "Select The Range")
            ' An unchecked cbCheckReject ends the run before temp333 is touched or any file is
            ' written.
            If SK_FrmCusparty.cbCheckReject.CheckState = CheckState.Unchecked Then Exit Sub
            Dim DateEffect As Integer = 0
            Dim tar_effect As Integer = 0
            pos1 = 0
            ' A grid holding only its header row lists no parties, so there is nothing to export
            ' and the run returns.
            If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then Exit Sub
            Dim Clickposs34 As Boolean = False
            pos1 = 0
            If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then Exit Sub
            Using Sqlcommanddetail As New OleDb.OleDbCommand
                Dim SqlDeletesqldetail As String = ""
                ' temp333 is emptied first, so the IN filter sees only this run's selection and
                ' nothing left from an earlier run.
                SqlDeletesqldetail = "delete from temp333"
                With Sqlcommanddetail
                    .Connection = G_DtoleCon
                    .CommandType = CommandType.Text
                    .CommandText = SqlDeletesqldetail
                    ' The connection is opened here only if it is closed; the insert commands
                    ' below reuse it without checking its state again.
                    If .Connection.State = ConnectionState.Closed Then
                        .Connection.Open()
                    End If

                    .ExecuteNonQuery()
                End With

            End Using
            ' Row 0 of the grid is its header, so the loop starts at 1. Column 1 holds the tick,
            ' compared with 1, and column 3 the code that is inserted.
            For tar_effect = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                If SK_FrmCusparty.MSHFlexGrid1.TextMatrix(tar_effect, 1) = 1 Then

                    Using Sqlcommand2412 As New OleDb.OleDbCommand
                        Dim Sqlinsert2 As String = ""
                        ' Val turns the code in column 3 into a number before it is joined into
                        ' the SQL text, so the value is written as a numeric literal; non-numeric
                        ' text becomes 0.
                        Sqlinsert2 = "insert into temp333(dlong) values(" & Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(tar_effect, 3)) & ")"
                        With Sqlcommand2412
                            .Connection = G_DtoleCon
                            .CommandType = CommandType.Text
                            .CommandText = Sqlinsert2
                            .ExecuteNonQuery()
                        End With

                    End Using

                    pos1 = pos1 + 1
                End If
            Next
            ' When no row was ticked, every listed party is inserted instead, so the export then
            ' covers all of them.
            If pos1 = 0 Then
                For tar_effect = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                    If ToComId = "" Then
                        ToComId = 0
                    End If
                    Using Sqlcommand41 As New OleDb.OleDbCommand
                        Dim Sqlinsert As String = ""
                        Sqlinsert = "insert into temp333(dlong) values(" & Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(tar_effect, 3)) & ")"
                        With Sqlcommand41
                            .Connection = G_DtoleCon
                            .CommandType = CommandType.Text
                            .CommandText = Sqlinsert
                            .ExecuteNonQuery()
                        End With

                    End Using

                Next
            End If
            ' ToComId now holds a subquery rather than a list of codes; every query below places
            ' it inside IN (...), so the database evaluates the company filter against temp333
            ' itself.
            ToComId = "select dlong from temp333"


        Else
            ' Scheduled runs filter by every accounttype 2 party through the same subquery form;
            ' the CompanyCodes value read earlier plays no part in this filter.
            ToComId = "select pcode from party where accounttype=2 order by pname"
        End If


        log.LogMessage("Step-3", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        Dim WAreaSaleStock As String = ""
        Dim WArea1 As String = ""
        Dim WAreaCustomer As String = ""
        Dim WAreaPinWiseSales As String = ""
        Dim Xcy As String = ""
        Dim Xcy1 As String = ""
        Dim Xcy2 As String = ""
        Dim Xcy3 As String = ""
        ' The four file names share one stamp: cdt1's day, cdt2's day, cdt2's month and cdt2's
        ' two-digit year. A range from day 01 to day 31 of month 03 gives S013103yy.txt,
        ' P013103yy.txt, C013103yy.txt and PC013103yy.txt, with yy being the year digits.
        Xcy = Format(cdt1, "dd")
        If Xcy.Trim.Length < 2 Then
            Xcy = "0" & Xcy
        End If

        Xcy1 = Format(cdt2, "dd")
        If Xcy1.Trim.Length < 2 Then
            Xcy1 = "0" & Xcy1
        End If
        Xcy2 = Format(cdt2, "MM")
        If Xcy2.Trim.Length < 2 Then
            Xcy2 = "0" & Xcy2
        End If
        Xcy3 = Format(cdt2, "yy")

        If Xcy3.Trim.Length < 2 Then
            Xcy3 = "0" & Xcy3
        End If
        ' As the writes below show, S holds the sale-and-stock sections, P the sales and return
        ' lines, C the customer master and PC the pincode-wise sales.
        WAreaSaleStock = "S" & Xcy & Xcy1 & Xcy2 & Xcy3 & ".txt"

        WArea1 = "P" & Xcy & Xcy1 & Xcy2 & Xcy3 & ".txt"
        WAreaCustomer = "C" & Xcy & Xcy1 & Xcy2 & Xcy3 & ".txt"
        WAreaPinWiseSales = "PC" & Xcy & Xcy1 & Xcy2 & Xcy3 & ".txt"

        ' Files left by an earlier run of the same range are deleted before any header is written,
        ' so none of their content remains in the new files or the archive.
        If System.IO.File.Exists(WArea & "\" & WAreaSaleStock) Then
            System.IO.File.Delete(WArea & "\" & WAreaSaleStock)
        End If

        If System.IO.File.Exists(WArea & "\" & WArea1) Then
            System.IO.File.Delete(WArea & "\" & WArea1)
        End If

        If System.IO.File.Exists(WArea & "\" & WAreaCustomer) Then
            System.IO.File.Delete(WArea & "\" & WAreaCustomer)
        End If
        If System.IO.File.Exists(WArea & "\" & WAreaPinWiseSales) Then

            System.IO.File.Delete(WArea & "\" & WAreaPinWiseSales)
        End If


        Dim dtfrom1, dtto1 As String
        dtfrom1 = ""
        dtto1 = ""

        ' Access SQL date literals take the #month/day/year# form; InvariantCulture keeps the
        ' slash as separator under any regional setting. BETWEEN includes both ends, so the
        ' documents of cdt1 and cdt2 themselves are counted.
        dtfrom1 = "#" & cdt1.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#"

        dtto1 = "#" & cdt2.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#"

        Dim sql9 As String = ""


        If CallingSource = False Then

            ' Progress bars are shown only in prompted runs; a scheduled run has no window to
            ' update.
            JK_ShowProgressbar("AIOCD", "Getting Information", Nothing, 0, 0, "Fetching Data From Product....")

        End If
        ' The product and batch rows returned here go into Mytable17, which is only counted in the
        ' diagnostics log; it is replaced by the batch list built for Header-2 further down.
        sql9 = "Select distinct  product.pno1, product.company, product.pack1, product.pack2, product.pno," &
               " s.batchno, s.salerate As pts, s.traderate As ptr, s.mrp As smrp, s.expdate " &
               " from  ((sale left join saledetail On sale.invno=saledetail.invno)" &
               "left join product On saledetail.pno1= product.pno1)" &
               "left join stock As s On saledetail.pno1=s.pno1 And saledetail.batchno=s.batchno" _
                & " where product.company In (" & ToComId & ") And sale.invdate between " & dtfrom1 & " And " & dtto1
        Mytable17 = mpReturnDatatable(sql9, G_DtoleCon)

        If CallingSource = False Then

            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Data From Sale....", -1)

        End If
        Dim sql92 As String = ""
        ' The left join to taxplan gives one row per tax component of the line's tax name;
        ' grouping by the line's own columns folds them back into one row and sums percent, so
        ' components of 9 and 9 give taxpercent 18. party.pname and sale.gross are carried along
        ' for the Header-3 section.
        sql92 = "Select sd.invno, sale.invdate,sale.pcode,party.pincode,party.pname, sd.pno1, sd.Quantity, sd.FreeQuantity, sd.Rate, sd.amount, sd.batchno," _
       & " sd.taxper, stock.expdate , sale.gross, sum(percent) As taxpercent " _
       & " from ((((sale left join saledetail As sd On sale.invno=sd.invno) " _
         & " left join product On sd.pno1=product.pno1 ) left join stock" _
         & " On sd.pno1=stock.pno1 And sd.batchno=stock.batchno) left join taxplan On sd.taxper=taxplan.taxname) " _
         & " left join party On sale.pcode=party.pcode " _
         & " where product.company In (" & ToComId & ") And sale.invdate between " & dtfrom1 & " And " & dtto1 _
         & " group by sd.invno, sd.pno1, sd.Quantity, sd.FreeQuantity, sd.Rate, sd.amount, sd.batchno," _
         & " sd.taxper, stock.expdate, sale.invdate,sale.pcode,party.pincode,party.pname,sale.gross"
        ' Mytable18 feeds three outputs: the sales lines of the P file, the sales lines of the PC
        ' file and the T3 invoice lines of the S file.
        Mytable18 = mpReturnDatatable(sql92, G_DtoleCon)

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '+++++++++++++++++++++++++ Writing Sale File ++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Dim nm As Integer = 0
        Dim pcode As String = ""
        Dim ITEMNAME As String = ""
        Dim INVNO As String = ""
        Dim INVDATE As String = ""
        Dim QUANTITY As String = ""
        Dim FREEQUANTITY As String = ""
        Dim PTR As String = ""
        Dim AMOUNT As String = ""
        Dim batch_no As String = ""
        Dim EXPDATE As String = ""
        Dim TAXPER As String = ""
        Dim CL_Ac As String = ""
        Dim SalesHeader As String = ""
        Dim OUTSTRING As String = ""
        Dim AioCdHeader As New StringBuilder()
        SalesHeader = "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType"
        ' The first write to each of the four files passes False and every later write passes
        ' True; the deletes above run before it.
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WArea1, SalesHeader & vbCrLf, False)


        log.LogMessage("Step-4", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
        nm = 0
        ' One P-file line is written per sale detail row, in the order in which the query returned
        ' the rows.
        While nm < Mytable18.Rows.Count
            If CallingSource = False Then
                JK_ReSetProgressbar("AIOCD", "Sale", Mytable18.Rows.Count, nm + 1, "Writing Sales Records....", -1)

            End If
            ' DoEvents every 400 rows lets the window process its messages during long exports;
            ' rows 0, 400, 800 and so on trigger it.
            If (nm Mod 400 = 0) Then
                Application.DoEvents()
            End If

            pcode = Mytable18.Rows(nm)("pcode").ToString
            INVNO = Mytable18.Rows(nm)("invno").ToString
            ' The ddMMyyyy pattern gives eight digits with no separators, for example day 5 of
            ' month 3 as 0503 followed by the four-digit year.
            INVDATE = Format(Mytable18.Rows(nm)("invdate"), "ddMMyyyy")
            ITEMNAME = Mytable18.Rows(nm)("pno1").ToString
            QUANTITY = Mytable18.Rows(nm)("quantity").ToString
            FREEQUANTITY = Mytable18.Rows(nm)("freequantity").ToString
            PTR = Mytable18.Rows(nm)("rate").ToString
            AMOUNT = Mytable18.Rows(nm)("amount").ToString
            batch_no = Mytable18.Rows(nm)("batchno").ToString
            EXPDATE = ""
            ' A NULL expiry leaves the field empty. Otherwise the date is moved to the last day of
            ' its month: day 15 of month 04 becomes 3004 plus the year, and month 02 gets day 28
            ' or 29 through DaysInMonth.
            If IsDBNull(Mytable18.Rows(nm)("expdate")) = True Then
                EXPDATE = ""
            Else
                Dim aioCdExpDate As New DateTime()
                Dim aioCdExpDateSource As Date = Mytable18.Rows(nm)("expdate")
                aioCdExpDate = New DateTime(aioCdExpDateSource.Year, aioCdExpDateSource.Month, Date.DaysInMonth(aioCdExpDateSource.Year, aioCdExpDateSource.Month))
                EXPDATE = Format(aioCdExpDate, "ddMMyyyy")
            End If
            TAXPER = Mytable18.Rows(nm)("taxpercent").ToString
            ' Every sales line carries TranType S. PadRight in the line below only widens a field,
            ' so a value longer than its width is written whole and shifts the later columns;
            ' dates and GST are not padded at all.
            CL_Ac = "S"

            'BUYERCODE|PRODUCTCODE|BILLNUMBER|BILLDATE|QUANTITY|FREEQUANTITY|RATE|AMOUNT|BATCH|EXPIRYDATE|GST|TRANTYPE
            OUTSTRING = pcode.PadRight(15) & "|" &
                      ITEMNAME.PadRight(50) & "|" &
                      INVNO.PadRight(20) & "|" &
                      INVDATE & "|" &
                      QUANTITY.PadRight(100) & "|" &
                      FREEQUANTITY.PadRight(100) & "|" &
                      PTR.PadRight(8) & "|" &
                      AMOUNT.PadRight(50) & "|" &
                      batch_no.PadRight(50) & "|" &
                      EXPDATE & "|" &
                      TAXPER & "|" &
                      CL_Ac.PadRight(1)
            Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WArea1, OUTSTRING & vbCrLf, True)
            OUTSTRING = ""

            nm = nm + 1
        End While

        log.LogMessage("Step-5", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        AioCdHeader.Clear()
        OUTSTRING = ""
        Dim Mytable_CN As New DataTable
        Dim cnsql As String = ""
        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Data From Sales Return....", -1)
        End If

        ' Credit lines with status P are left out. Tax components are summed per line as in the
        ' sales query. No party name is selected, since returns appear only in the P and PC files
        ' and not in the T3 invoice section.
        cnsql = "Select cd.creditno,c.creditdate,c.pcode, party.pincode,cd.pno1,cd.Quantity,cd.quantityfree,cd.rate1,cd.amount,cd.batchno,cd.taxtype,cd.[status], stock.expdate , sum(percent) As taxpercent  from ((((credit As c left join creditdetail As cd On c.creditno=cd.creditno)  left join product On cd.pno1=product.pno1)  left join stock On cd.pno1=stock.pno1 And cd.batchno=stock.batchno) left join taxplan On cd.taxtype=taxplan.taxname)  left join party On c.pcode=party.pcode  where cd.status Not In('P') and product.company in (" & ToComId & ") and c.creditdate between " & dtfrom1 & " And  " & dtto1 & " group by cd.creditno,cd.pno1,cd.Quantity,cd.quantityfree,cd.rate1,cd.amount,cd.batchno,cd.taxtype,cd.[status], stock.expdate,c.creditdate,c.pcode, party.pincode"

        ' Mytable_CN feeds both the return lines of the P file and the return lines of the PC
        ' file.
        Mytable_CN = mpReturnDatatable(cnsql, G_DtoleCon)
        ' The three row counts and the elapsed time are logged once, after the return query, while
        ' the P file so far holds only sales lines.
        Call AutoUploadDiagnostics.Log("AIOCD.All.QueryRows", "Products=" & Mytable17.Rows.Count.ToString() & "; Sales=" & Mytable18.Rows.Count.ToString() & "; SalesReturns=" & Mytable_CN.Rows.Count.ToString() & "; ElapsedMs=" & aioCdWatch.ElapsedMilliseconds.ToString(), Nothing)
        log.LogMessage("Step-6", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        nm = 0
        Dim mpd As String = ""
        ' Returns are appended to the same P file after all sales lines, using the same column
        ' layout and widths.
        While nm < Mytable_CN.Rows.Count
            If CallingSource = False Then
                JK_ReSetProgressbar("AIOCD", "Sales Return", Mytable_CN.Rows.Count, nm + 1, "Writing Sales Return Records....", -1)

            End If
            If (nm Mod 400 = 0) Then
                Application.DoEvents()
                log.LogMessage(nm.ToString, "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
            End If

            pcode = Mytable_CN.Rows(nm)("pcode").ToString
            ITEMNAME = Mytable_CN.Rows(nm)("pno1").ToString
            INVNO = Mytable_CN.Rows(nm)("creditno").ToString
            INVDATE = Format(Mytable_CN.Rows(nm)("creditdate"), "ddMMyyyy")
            QUANTITY = Mytable_CN.Rows(nm)("quantity").ToString
            FREEQUANTITY = Mytable_CN.Rows(nm)("quantityfree").ToString
            PTR = Mytable_CN.Rows(nm)("rate1").ToString
            AMOUNT = Mytable_CN.Rows(nm)("amount").ToString
            batch_no = Mytable_CN.Rows(nm)("batchno").ToString
            If IsDBNull(Mytable_CN.Rows(nm)("expdate")) = True Then
                EXPDATE = ""
            Else
                Dim aioCdExpDate As New DateTime()
                Dim aioCdExpDateSource As Date = Mytable_CN.Rows(nm)("expdate")
                aioCdExpDate = New DateTime(aioCdExpDateSource.Year, aioCdExpDateSource.Month, Date.DaysInMonth(aioCdExpDateSource.Year, aioCdExpDateSource.Month))
                EXPDATE = Format(aioCdExpDate, "ddMMyyyy")
            End If
            TAXPER = Mytable_CN.Rows(nm)("taxpercent").ToString
            ' TranType comes from the credit status: F is written as N, and any other status, for
            ' example E, is written unchanged.
            mpd = Mytable_CN.Rows(nm)("status").ToString
            If mpd.ToUpper = "F" Then
                CL_Ac = "N"
            Else
                CL_Ac = mpd
            End If
            ' Unlike the sales line, the type here is not padded, so a status longer than one
            ' character is written whole.
            OUTSTRING = pcode.PadRight(15) & "|" &
                      ITEMNAME.PadRight(50) & "|" &
                      INVNO.PadRight(20) & "|" &
                      INVDATE & "|" &
                      QUANTITY.PadRight(100) & "|" &
                      FREEQUANTITY.PadRight(100) & "|" &
                      PTR.PadRight(8) & "|" &
                      AMOUNT.PadRight(50) & "|" &
                      batch_no.PadRight(50) & "|" &
                      EXPDATE & "|" &
                      TAXPER & "|" &
                      CL_Ac
            ' Return lines go to the P file path, the same one the sales lines used.
            Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WArea1, OUTSTRING & vbCrLf, True)
            OUTSTRING = ""
            nm = nm + 1
        End While
        JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "", -1)

        log.LogMessage("Step-7", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
        Dim pincode As String = ""
        Dim ProdCodePin As String = ""
        Dim CRREFNO As String = ""
        Dim QtyPin As String = ""
        Dim QUANTITYFREE As String = ""
        Dim RatePin As String = ""
        Dim AmountPin As String = ""
        Dim BatchPin As String = ""
        Dim ExpDateCn1 As String = ""
        Dim TaxPin As String = ""
        Dim TT As String = ""
        Dim PcodePin As String = ""
        Dim PinHeader As String = ""
        Dim PinLine As String = ""
        Dim streamwriterPin As New StringBuilder
        ' The PC file has no party code, bill number, rate or amount: pincode, product,
        ' quantities, batch, expiry, GST and type.
        PinHeader = "Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType"
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaPinWiseSales, PinHeader & vbCrLf, False)

        nm = 0
        ' A second pass over Mytable18 writes the same sales lines again in pincode form, which is
        ' why the sales query selects party.pincode.
        While nm < Mytable18.Rows.Count
            If CallingSource = False Then
                JK_ReSetProgressbar("AIOCD", "Sale", Mytable18.Rows.Count, nm + 1, "Writing Pincode Wise Sales Records....", -1)

            End If
            If (nm Mod 400 = 0) Then
                Application.DoEvents()
                log.LogMessage(nm.ToString, "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
            End If
            CRREFNO = Mytable18.Rows(nm)("invno").ToString
            PcodePin = Mytable18.Rows(nm)("pcode").ToString
            ProdCodePin = Mytable18.Rows(nm)("pincode").ToString
            pincode = Mytable18.Rows(nm)("pincode").ToString
            ' The product column of the PC line carries pno1.
            ProdCodePin = Mytable18.Rows(nm)("pno1").ToString
            QtyPin = Mytable18.Rows(nm)("quantity").ToString
            QUANTITYFREE = Mytable18.Rows(nm)("freequantity").ToString
            RatePin = Mytable18.Rows(nm)("rate").ToString
            AmountPin = Mytable18.Rows(nm)("amount").ToString
            BatchPin = Mytable18.Rows(nm)("batchno").ToString
            If IsDBNull(Mytable18.Rows(nm)("expdate")) = True Then
                ExpDateCn1 = ""
            Else
                Dim aioCdExpDate As New DateTime()
                Dim aioCdExpDateSource As Date = Mytable18.Rows(nm)("expdate")
                aioCdExpDate = New DateTime(aioCdExpDateSource.Year, aioCdExpDateSource.Month, Date.DaysInMonth(aioCdExpDateSource.Year, aioCdExpDateSource.Month))
                ExpDateCn1 = Format(aioCdExpDate, "ddMMyyyy")
            End If
            TaxPin = Mytable18.Rows(nm)("taxpercent").ToString
            ' Pincode is padded to 6 characters; a longer value is kept whole and shifts the
            ' remaining columns.
            TT = "S"
            'Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType
            PinLine = pincode.PadRight(6) & "|" &
                  ProdCodePin.PadRight(50) & "|" &
                  QtyPin.PadRight(100) & "|" &
                  QUANTITYFREE.PadRight(100) & "|" &
                  BatchPin.PadRight(50) & "|" &
                  ExpDateCn1 & "|" &
                  TaxPin & "|" &
                  TT.PadRight(1)

            Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaPinWiseSales, PinLine & vbCrLf, True)
            PinLine = ""
            nm = nm + 1
        End While
        log.LogMessage("Step-8", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
        streamwriterPin.Clear()
        PinLine = ""
        nm = 0
        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "", -1)

        End If
        Dim OpenDate26 As String = ""

        ' Returns follow the sales in the PC file, mirroring the order used in the P file.
        While nm < Mytable_CN.Rows.Count
            If CallingSource = False Then
                JK_ReSetProgressbar("AIOCD", "Sales Return", Mytable_CN.Rows.Count, nm + 1, "Writing Pincode Wise Sales Return Records....", -1)

            End If
            If (nm Mod 400 = 0) Then
                Application.DoEvents()
                log.LogMessage(nm.ToString, "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
            End If

            CRREFNO = Mytable_CN.Rows(nm)("creditno").ToString
            PcodePin = Mytable_CN.Rows(nm)("pcode").ToString
            ' DataRow column lookup ignores case, so PINCODE matches the pincode column selected
            ' by the return query.
            pincode = Mytable_CN.Rows(nm)("PINCODE").ToString
            ProdCodePin = Mytable_CN.Rows(nm)("pno1").ToString
            QtyPin = Mytable_CN.Rows(nm)("quantity").ToString
            QUANTITYFREE = Mytable_CN.Rows(nm)("quantityfree").ToString
            RatePin = Mytable_CN.Rows(nm)("rate1").ToString
            AmountPin = Mytable_CN.Rows(nm)("amount").ToString
            BatchPin = Mytable_CN.Rows(nm)("batchno").ToString
            If IsDBNull(Mytable_CN.Rows(nm)("expdate")) = True Then
                ExpDateCn1 = ""
            Else
                Dim aioCdExpDate As New DateTime()
                Dim aioCdExpDateSource As Date = Mytable_CN.Rows(nm)("expdate")
                aioCdExpDate = New DateTime(aioCdExpDateSource.Year, aioCdExpDateSource.Month, Date.DaysInMonth(aioCdExpDateSource.Year, aioCdExpDateSource.Month))
                ExpDateCn1 = Format(aioCdExpDate, "ddMMyyyy")
            End If
            TaxPin = Mytable_CN.Rows(nm)("taxpercent").ToString
            OpenDate26 = Mytable_CN.Rows(nm)("status").ToString
            ' The same status mapping as in the P file applies: F becomes N, anything else is
            ' written as it is.
            If OpenDate26.ToUpper = "F" Then
                TT = "N"
            Else
                TT = OpenDate26
            End If
            PinLine = pincode.PadRight(6) & "|" &
                  ProdCodePin.PadRight(50) & "|" &
                  QtyPin.PadRight(100) & "|" &
                  QUANTITYFREE.PadRight(100) & "|" &
                  BatchPin.PadRight(50) & "|" &
                  ExpDateCn1 & "|" &
                  TaxPin & "|" &
                  TT.PadRight(1)
            Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaPinWiseSales, PinLine & vbCrLf, True)
            PinLine = ""

            nm = nm + 1
        End While
        log.LogMessage("Step-9", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
        If CallingSource = False Then

            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Data From Party....", -1)
        End If

        Dim sql03 As String = ""
        ' Only parties with a sale of a selected company's product inside the range are exported,
        ' each once thanks to DISTINCT over party.*.
        sql03 = "select distinct party.* from ((sale left join saledetail on sale.invno=saledetail.invno) left join party on sale.pcode=party.pcode)" _
                & "left join product on saledetail.pno1=product.pno1 where product.company in (" & ToComId & ") and sale.invdate between " & dtfrom1 & " And  " & dtto1
        Mytable16 = mpReturnDatatable(sql03, G_DtoleCon)


        Dim k As Integer = 0
        Dim CRZAREACODE As String = ""
        Dim PartyCode As String = ""
        Dim PARTY_NAME1 As String = ""
        Dim address11 As String = ""
        Dim MOBILE1 As String = ""
        Dim PHONE11 As String = ""
        Dim city As String = ""
        Dim state As String = ""
        Dim area As String = ""
        Dim pincode1 As String = ""
        Dim contactperson As String = ""
        Dim mobile As String = ""
        Dim phone2 As String = ""
        Dim ttt As String = ""
        Dim vr_no1 As String = ""
        Dim vr_no2 As String = ""
        Dim ccode As String = ""
        Dim phone3 As String = ""
        Dim phone4 As String = ""
        Dim fax1 As String = ""
        Dim PANNO As String = ""
        Dim GSTNNO As String = ""
        Dim PartyHeader As String = ""
        Dim PartyLine As String = ""
        Dim streamwriterok1 As New StringBuilder
        PartyHeader = "UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN"
        ' The C file header names 22 columns; every customer line below writes the same 22 fields
        ' in that order.
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaCustomer, PartyHeader & vbCrLf, False)

        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Data From Entries For Quantity....", -1)
        End If
        Dim Mytable124 As New DataTable
        Dim sql20 As String = ""
        ' Each union member sums one movement type per product over the range, tagged in tp:
        ' sales, credit notes, expiry returns (credit status E), purchases, debit notes, breakage,
        ' shortage and surplus. Credit rows count quantity plus free in qt2, so a line of 10 plus
        ' 2 free gives qt2 12 and Fqt2 2, while ExiparyIn rows count quantity only.
        sql20 = "SELECT 'sale' as tp,saledetail.pno1,sum(saledetail.quantity) as qt2, sum(freequantity) As Fqt2" _
            & " from (sale left join saledetail on sale.invno=saledetail.invno)" _
            & "left join product  on saledetail.pno1=product.pno1 where product.company in (" & ToComId & ") and sale.invdate between " & dtfrom1 & " And " & dtto1 & "" _
            & " group by saledetail.pno1 " _
            & " union " _
            & " Select 'credit' as tp,creditdetail.pno1, sum(quantity+quantityfree) As qt2, sum(quantityfree) As Fqt2" _
            & " from (credit left join creditdetail on credit.creditno=creditdetail.creditno)" _
            & "left join product  on creditdetail.pno1=product.pno1 where product.company in (" & ToComId & ") and credit.creditdate between " & dtfrom1 & " And " & dtto1 & "" _
            & " group by creditdetail.pno1 " _
            & " union " _
            & " Select 'ExiparyIn' as tp,creditdetail.pno1, sum(quantity) As qt2, sum(quantityfree) As Fqt2" _
            & " from (credit left join creditdetail on credit.creditno=creditdetail.creditno)" _
            & "left join product  on creditdetail.pno1=product.pno1 where product.company in (" & ToComId & ") and credit.creditdate between " & dtfrom1 & " And " & dtto1 & " And creditdetail.status='E'" _
            & " group by creditdetail.pno1 " _
            & " union " _
            & " Select 'PurchaseQty' as tp,purchasedetail.pno1, sum(qtybilled) As qt2, sum(qtyfree) As Fqt2" _
            & " from (purchase left join purchasedetail on purchase.sno=purchasedetail.sno)" _
            & "left join product  on purchasedetail.pno1=product.pno1  where product.company in (" & ToComId & ") and purchase.sdate between " & dtfrom1 & " And " & dtto1 _
            & " group by purchasedetail.pno1 " _
            & " union " _
            & " Select 'dbnoteorPurReturn' as tp,debitdetail.pno1, sum(quantity) As qt2, sum(quantityfree) As Fqt2" _
            & " from (debitdetail left join debit On debitdetail.creditno = debit.creditno)" _
            & "left join product  on debitdetail.pno1=product.pno1  where product.company in (" & ToComId & ") and debit.creditdate between " & dtfrom1 & " And " & dtto1 & " " _
            & " group by debitdetail.pno1 " _
            & " union " _
            & " Select 'ExiparyOut' as tp,breakagedetail.pno1, sum(quantity) As qt2, sum(freequantity)As Fqt2" _
            & " from (breakagedetail left join breakage On breakagedetail.invno = breakage.invno)" _
            & "left join product  on breakagedetail.pno1=product.pno1 where product.company in (" & ToComId & ") and breakage.invdate between " & dtfrom1 & " And " & dtto1 _
            & " group by breakagedetail.pno1 " _
            & " union " _
            & " Select 'ShortageQty' as tp,shortagedetail.pno1, sum(quantity) As qt2, sum(freequantity) As Fqt2" _
            & " from (shortagedetail left join shortage On shortagedetail.invno = shortage.invno)" _
            & "left join product  on shortagedetail.pno1=product.pno1 where product.company in (" & ToComId & ") and shortage.invdate between " & dtfrom1 & " And " & dtto1 _
            & " group by shortagedetail.pno1 " _
            & " union " _
            & " Select 'SurplsQty' as tp,surplusdetail.pno1, sum(quantity) As qt2, sum(freequantity) As Fqt2" _
            & " from (surplusdetail left join surplus On surplusdetail.invno = surplus.invno)" _
            & "left join product  on surplusdetail.pno1=product.pno1 where product.company in (" & ToComId & ") and surplus.invdate between " & dtfrom1 & " And " & dtto1 _
            & " group by surplusdetail.pno1 "

        ' The outer query groups by tp and pno1, so the Select calls in the Header-1 loop find at
        ' most one row for each product and movement type.
        sql20 = "Select tp,pno1,sum(qt2) as qt1,sum(Fqt2) as Fqt1 from (" & sql20 & ") group by tp,pno1"
        Mytable124 = mpReturnDatatable(sql20, G_DtoleCon)

        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Opening Stock....", -1)

        End If

        Mytable62 = MR_ReturnOpeningStock_04092019(cdt1, G_DtoleCon, True, "", "")

        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Closing Stock....", -1)

        End If
        ' The day after cdt2 is passed, so the opening figures of that day serve as each batch's
        ' closing quantity; Header-2 looks them up by product, batch and company name.
        Mytable11 = MR_ReturnOpeningStock_04092019(cdt2.AddDays(1), G_DtoleCon, True, "", "")
        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Product Wise Opening Stock....", -1)

        End If

        ' The product-wise variants fill Mytable12 at cdt1 and Mytable61 at the day after cdt2,
        ' read in Header-1 as opening and closing stock. They take G_con's connection string and
        ' an ADODB recordset rather than G_DtoleCon.
        MR_ReturnOpeningStockProdwsie_04092019(cdt1, G_con.ConnectionString, RS101sql, True, "", "", Mytable12)
        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Product Wise Closing Stock....", -1)

        End If

        MR_ReturnOpeningStockProdwsie_04092019(cdt2.AddDays(1), G_con.ConnectionString, rs102sql, True, "", "", Mytable61)

        log.LogMessage("Step-10", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        If CallingSource = False Then

            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "", -1)
        End If
        k = 0

        ' One C-file line is written per party row in Mytable16.
        While k < Mytable16.Rows.Count
            If CallingSource = False Then
                JK_ReSetProgressbar("AIOCD", "Customer Master Data", Mytable16.Rows.Count, k, "Writing Customer Master Records....", -1)
            End If
            If (k Mod 400 = 0) Then
                Application.DoEvents()
                log.LogMessage(k.ToString, "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
            End If

            'UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN
            CRZAREACODE = Ml_OParty   'UserId padright(10)
            ' Every customer line carries the stockist code from ExportDetail_AI as its UserId.
            PartyCode = Mytable16.Rows(k)("pcode")  'Code padright(20)
            PARTY_NAME1 = Mytable16.Rows(k)("pname").ToString    ' name padright(50)
            ' Address lines are cut to 50 characters and then padded to 100, so these three fields
            ' are always exactly 100 characters wide.
            address11 = IIf(IsDBNull(Mytable16.Rows(k)("address1")), "", Mytable16.Rows(k)("address1").ToString)   ' Address1 padright(100)
            If (address11.Length > 50) Then
                address11 = address11.Substring(0, 50)
            End If
            MOBILE1 = IIf(IsDBNull(Mytable16.Rows(k)("address2")), "", Mytable16.Rows(k)("address2").ToString)  ' address2 padright(100)
            If (MOBILE1.Length > 50) Then
                MOBILE1 = MOBILE1.Substring(0, 50)
            End If
            PHONE11 = IIf(IsDBNull(Mytable16.Rows(k)("address3")), "", Mytable16.Rows(k)("address3").ToString)  'address3 padright(100)
            If (PHONE11.Length > 50) Then
                PHONE11 = PHONE11.Substring(0, 50)
            End If
            city = IIf(IsDBNull(Mytable16.Rows(k)("city")), "", Mytable16.Rows(k)("city").ToString)  'City padright(50)
            state = IIf(IsDBNull(Mytable16.Rows(k)("state")), "", Mytable16.Rows(k)("state").ToString)  'State padright(50)
            ' The Area column carries the city value.
            area = IIf(IsDBNull(Mytable16.Rows(k)("city")), "", Mytable16.Rows(k)("city").ToString)    ' area padright(50)
            pincode1 = IIf(IsDBNull(Mytable16.Rows(k)("pincode")), "", Mytable16.Rows(k)("pincode").ToString)   ' pincode padright(10)
            contactperson = IIf(IsDBNull(Mytable16.Rows(k)("contactperson")), "", Mytable16.Rows(k)("contactperson").ToString)   ' KeyPerson padright(50)
            mobile = IIf(IsDBNull(Mytable16.Rows(k)("phone1")), "", Mytable16.Rows(k)("phone1").ToString)     ' cell padright(100)
            phone2 = IIf(IsDBNull(Mytable16.Rows(k)("phone2")), "", Mytable16.Rows(k)("phone2").ToString)     ' Phone padright(100)
            ttt = IIf(IsDBNull(Mytable16.Rows(k)("email")), "", Mytable16.Rows(k)("email").ToString)      ' Email padright(100)
            vr_no1 = Mytable16.Rows(k)("dlno").ToString     'DrugLic1 padright(20)
            vr_no2 = Mytable16.Rows(k)("dlno2").ToString    'DrugLic2 padright(20)
            ' DrugLic3 to DrugLic6 are always blank, written as 20 spaces each.
            ccode = ""     'DrugLic3 padright(20)
            phone3 = ""    'DrugLic4 padright(20)
            phone4 = ""    'DrugLic5 padright(20)
            fax1 = ""     'DrugLic6 padright(20)
            PANNO = Mytable16.Rows(k)("pancardno").ToString     'PAN padright(20)
            ' GSTN comes from the bstno column and PAN from pancardno.
            GSTNNO = Mytable16.Rows(k)("bstno").ToString     'GSTNNO padright(20)

            PartyLine = CRZAREACODE.PadRight(10) & "|" &
                        PartyCode.PadRight(20) & "|" &
                        PARTY_NAME1.PadRight(50) & "|" &
                        address11.PadRight(100) & "|" &
                             MOBILE1.PadRight(100) & "|" &
                             PHONE11.PadRight(100) & "|" &
                             city.PadRight(50) & "|" &
                             state.PadRight(50) & "|" &
                             area.PadRight(50) & "|" &
                             pincode1.PadRight(10) & "|" &
                        contactperson.PadRight(50) & "|" &
                             mobile.PadRight(100) & "|" &
                             phone2.PadRight(100) & "|" &
                             ttt.PadRight(100) & "|" &
                             vr_no1.PadRight(20) & "|" &
                             vr_no2.PadRight(20) & "|" &
                             ccode.PadRight(20) & "|" &
                             phone3.PadRight(20) & "|" &
                             phone4.PadRight(20) & "|" &
                             fax1.PadRight(20) & "|" &
                             PANNO.PadRight(20) & "|" &
                        GSTNNO.PadRight(20)

            ' Each customer line is appended to the C file with vbCrLf.
            Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaCustomer, PartyLine & vbCrLf, True)
            OUTSTRING = ""
            k = k + 1
        End While

        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "Fetching Stock And Sales Data For Header-1....", -1)
        End If
        Dim Sql22 As String = ""
        Dim Mytable53 As New DataTable
        Dim Cmd42 As String = ""
        Dim pp1 As String = ""
        Dim pp2 As String = ""
        Dim pp3 As String = ""
        Dim pp4 As String = ""
        Dim pp As String
        Dim pp5 As String
        Dim pp6 As String
        Dim pp7 As String
        Dim pp8 As String
        Dim pp9 As String
        Dim pp10 As String
        Dim pp11 As String
        Dim pp12 As String
        Dim pp13 As String
        Dim pp14 As String
        Dim pp15 As String
        Dim pp16 As String
        Dim pp17 As String
        Dim pp18 As String
        Dim pp19 As String
        Dim pp20 As String
        Dim pp21 As String
        'Company Code|Company Name|Product Id|Product Description|Pack|Mrp|Pts|Ptr|Invoice Discount|
        pp = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
             & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
             & " from ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=prodstockopening.batchno and party.pcode in (" & ToComId & ") "

        ' Each ppN query lists the product and batch rows touched by one kind of document, and pp
        ' covers opening stock. STOCK is joined on product only, and the WHERE clause keeps the
        ' stock row whose batch matches the document line. None filters by date, so Header-2 lists
        ' every batch of the selected companies that any such document ever used, not only those
        ' moved between cdt1 and cdt2.
        pp1 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
            & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
            & " from (((saledetail left join sale on sale.invno=saledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALEDETAIL.PNO1)" _
            & " LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=SALEDETAIL.batchno and party.pcode in (" & ToComId & ")  "


        pp2 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
        & " from (((purchasedetail left join purchase on purchase.sno=purchasedetail.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=PURCHASEDETAIL.batchno and party.pcode in (" & ToComId & ")  "


        ' Credit, debit and the return-type documents count only lines with status F.
        pp3 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
        & " from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=creditdetail.batchno and  creditdetail.status='F' and party.pcode in (" & ToComId & ")  "

        pp4 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
        & " from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=DEBitdetail.batchno and debitdetail.status='F' and party.pcode in (" & ToComId & ")  "

        '----------transferin------------------
        pp5 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
        & " from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where  STOCK.batchno=TRANSFERINDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp6 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
           & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
           & " from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=SURPLUSDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp7 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
            & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
            & " from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=TRANSFEROUTDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp8 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
        & " from (((sampledetail left join sample on sample.invno=sampledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=SAMPLEDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp9 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
        & " from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=SHORTAGEDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp10 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
        & " from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=breakagedetail.batchno and party.pcode in (" & ToComId & ")  "

        pp11 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
       & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
       & " from (((holddetail left join hold on hold.invno=holddetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=holddetail.batchno and party.pcode in (" & ToComId & ")  "

        pp12 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
     & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
     & " from (((challandetail left join challan on challandetail.sno=challan.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=CHALLANDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        ''-----------Return Entry-------------------
        pp13 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
         & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
         & " from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where SALESRETURNDETAIL.status='F' and STOCK.batchno=SALESRETURNDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp14 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
         & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
         & " from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where TOUTRETURNDETAIL.status='F' and STOCK.batchno=TOUTRETURNDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp15 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
            & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
            & " from (((releasedetail left join release on release.invno=releasedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=RELEASEDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp16 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
        & " from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where REPLACEINDETAIL.status='F' and STOCK.batchno=REPLACEINDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        ' Pack and pack-return documents count only rows where convert is false.
        pp17 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
& " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate   from (((packdetail left join pack on packdetail.invno=pack.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where convert=false and STOCK.batchno=packdetail.batchno and party.pcode in (" & ToComId & ")  "

        pp18 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
          & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
          & " from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=replaceoutdetail.batchno and party.pcode in (" & ToComId & ")  "

        pp19 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
          & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate" _
          & " from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where TinReturnDetail.status='F' and STOCK.batchno=TinReturnDetail.batchno and party.pcode in (" & ToComId & ")  "

        pp20 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
          & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp,stock.expdate   from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where PurReturnDetail.status='F' and STOCK.batchno=PurReturnDetail.batchno and party.pcode in (" & ToComId & ")  "

        pp21 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno," _
          & " (stock.salerate) As pts, (stock.traderate) As ptr,(stock.MRP) As smrp,stock.expdate" _
          & " from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where packreturndetail.status='F' and convert=false and STOCK.batchno=packreturndetail.batchno and party.pcode in (" & ToComId & ") "

        ' UNION ALL keeps duplicate rows across the 22 queries; the outer DISTINCT below removes
        ' them.
        Cmd42 = pp1 & " union all " & pp2 & " union all " & pp3 & " union all " & pp4 & " union all " & pp5 & " union all " & pp7 & " union all " & pp6 & " union all " & pp10 & " union all " & pp9 & " union all " & pp8 & " union all " & pp11 & " union all " & pp12 & " union all " & pp13 & " union all " & pp14 & " union all " & pp15 & " union all " & pp16 & " union all " & pp17 & " union all " & pp18 & " union all " & pp19 & " union all " & pp20 & " union all " & pp21 & " union all " & pp
        ' Ordering by pname makes the Header-2 rows, and with them their SrNo, follow the product
        ' name.
        Sql22 = " select distinct * from (" & Cmd42 & ") as dd order by dd.pname"

        ' Mytable17 is rebuilt from this batch list; the sales-based rows loaded earlier are
        ' discarded.
        Mytable17 = New DataTable
        Mytable17 = mpReturnDatatable(Sql22, G_DtoleCon)

        '********************************************** Start Query For Latest PTR *******************************************************************************
        pp = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
             & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
             & " from ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=prodstockopening.batchno and party.pcode in (" & ToComId & ") "

        ' The same 22 sources are queried again without batch and expiry, so rows for one product
        ' differ only in their rates.
        pp1 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
            & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
            & " from (((saledetail left join sale on sale.invno=saledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALEDETAIL.PNO1) LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=SALEDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp2 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
        & " from (((purchasedetail left join purchase on purchase.sno=purchasedetail.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=PURCHASEDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp3 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
        & " from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=creditdetail.batchno and  creditdetail.status='F' and party.pcode in (" & ToComId & ")  "

        pp4 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
        & " from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=DEBitdetail.batchno and debitdetail.status='F' and party.pcode in (" & ToComId & ")  "

        '----------transferin------------------
        pp5 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
        & " from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where  STOCK.batchno=TRANSFERINDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp6 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
           & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
           & " from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=SURPLUSDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp7 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
            & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
            & " from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=TRANSFEROUTDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp8 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
        & " from (((sampledetail left join sample on sample.invno=sampledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=SAMPLEDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp9 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
        & " from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=SHORTAGEDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp10 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
        & " from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=breakagedetail.batchno and party.pcode in (" & ToComId & ")  "

        pp11 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
       & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
       & " from (((holddetail left join hold on hold.invno=holddetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=holddetail.batchno and party.pcode in (" & ToComId & ")  "

        pp12 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
     & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
     & " from (((challandetail left join challan on challandetail.sno=challan.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=CHALLANDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        ''-----------Return Entry-------------------
        pp13 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
         & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
         & " from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where SALESRETURNDETAIL.status='F' and STOCK.batchno=SALESRETURNDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp14 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
         & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
         & " from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where TOUTRETURNDETAIL.status='F' and STOCK.batchno=TOUTRETURNDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp15 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
            & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
            & " from (((releasedetail left join release on release.invno=releasedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=RELEASEDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp16 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
        & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
        & " from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where REPLACEINDETAIL.status='F' and STOCK.batchno=REPLACEINDETAIL.batchno and party.pcode in (" & ToComId & ")  "

        pp17 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
& " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp   from (((packdetail left join pack on packdetail.invno=pack.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where convert=false and STOCK.batchno=packdetail.batchno and party.pcode in (" & ToComId & ")  "

        pp18 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
          & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
          & " from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=replaceoutdetail.batchno and party.pcode in (" & ToComId & ")  "

        pp19 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
          & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp " _
          & " from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where TinReturnDetail.status='F' and STOCK.batchno=TinReturnDetail.batchno and party.pcode in (" & ToComId & ")  "

        pp20 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
          & " (stock.salerate) As pts, (stock.traderate) As ptr, (stock.MRP) As smrp   from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where PurReturnDetail.status='F' and STOCK.batchno=PurReturnDetail.batchno and party.pcode in (" & ToComId & ")  "

        pp21 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company ," _
          & " (stock.salerate) As pts, (stock.traderate) As ptr,(stock.MRP) As smrp " _
          & " from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where packreturndetail.status='F' and convert=false and STOCK.batchno=packreturndetail.batchno and party.pcode in (" & ToComId & ") "

        Cmd42 = pp1 & " union all " & pp2 & " union all " & pp3 & " union all " & pp4 & " union all " & pp5 & " union all " & pp7 & " union all " & pp6 & " union all " & pp10 & " union all " & pp9 & " union all " & pp8 & " union all " & pp11 & " union all " & pp12 & " union all " & pp13 & " union all " & pp14 & " union all " & pp15 & " union all " & pp16 & " union all " & pp17 & " union all " & pp18 & " union all " & pp19 & " union all " & pp20 & " union all " & pp21 & " union all " & pp
        ' Grouping by the product fields leaves one row per product. LAST takes one pts, ptr and
        ' MRP for each product from the unioned rows, and these fill the PTS, PTR and MRP columns
        ' of Header-1.
        Cmd42 = " select pno1, pname, pack1, pack2,pno, prodpack,saletax, CompanyName,company ,LAST(pts) As pts1,LAST(ptr) As ptr1,LAST(smrp) As smrp1 from (" & Cmd42 & ") as dd GROUP BY pno1, pname, pack1, pack2,pno, prodpack,saletax, CompanyName,company order by dd.pname"

        '********************************************** End Query For Latest PTR *******************************************************************************

        If G_DtoleCon.State <> ConnectionState.Closed Then
            ' An open G_DtoleCon is closed and reopened right before the largest query; a closed
            ' one is not opened here.
            G_DtoleCon.Close()
            G_DtoleCon.Open()
        End If
        ' Mytable53 holds one row per product and drives the Header-1 loop.
        Mytable53 = mpReturnDatatable(Cmd42, G_DtoleCon)

        Dim dsexpiry As New DataSet
        Dim dsexpiry1 As New DataSet
        'Company Code|Company Name|Godown Code|Product Id|Product Description|Pack|Mrp|Pts|Ptr|Invoice Discount|Opening Quantity
        nm = 0
        Dim pcode3 As String = ""
        Dim pcode1 As String = ""
        Dim txt As String = ""
        Dim tempDate1 As String = ""
        Dim tempDate2 As String = ""
        Dim T1 As String = ""
        Dim prod_No As String = ""
        Dim company As String = ""
        Dim COMPANYNAME As String = ""
        Dim pno1 As String = ""
        Dim item_name As String = ""
        Dim PACK As String = ""
        Dim PUpc As String = ""
        Dim Pts1 As String = ""
        Dim PTR1 As String = ""
        Dim Mrp1pts As String = ""
        Dim qtys1 As String = ""
        Dim qty11 As String = ""
        Dim pt As String = ""
        Dim qty21 As String = ""
        Dim qty31 As String = ""
        Dim TaxStr As String = ""
        Dim cProdPack As String = ""
        Dim qty41 As String = ""
        Dim qty51 As String = ""
        Dim qty61 As String = ""
        Dim ClosingStk1 As String = ""
        Dim qty1 As String = ""
        Dim qsd As String = ""
        Dim ExpDate1 As String = ""
        Dim qty22F As String = ""
        Dim qty32F As String = ""
        Dim qty62F As String = ""
        Dim qty12F As String = ""
        Dim qty42F As String
        Dim qty52F As String
        Dim HeaderText1 As String = ""
        Dim ColumnHeader1 As String = ""
        Dim H1Line As String = ""
        Dim T1Line As String = ""
        Dim qty72F As String = ""
        Dim qty82F As String = ""

        'header-1
        Dim streamwriterok As New StringBuilder
        HeaderText1 = "Header1|FormatVersion|StockistCode|FromDate|ToDate"
        tempDate1 = Format(cdt1, "ddMMyyyy")
        tempDate2 = Format(cdt2, "ddMMyyyy")
        ' The H1 line holds a fixed 1 as format version, the stockist code padded to 10 and both
        ' range dates as ddMMyyyy. This write passes False, so it starts the S file.
        H1Line = "H1|1|" & Ml_OParty.PadRight(10) & "|" & tempDate1.PadRight(8) & "|" & tempDate2.PadRight(8)
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, H1Line.ToString & vbCrLf, False)

        ' ColumnHeader1 names the T1 fields in the order in which the T1 line is assembled below.
        ColumnHeader1 = "Transactionrow|SrNo|Companycode|Companyname|Itemcode|Itemname|PACK|UPC|PTS|PTR|MRP|Openingstock|SalesQty|Bonusqty|SalesReturn|ExpiryIn|GST|HSNCode|PurchasesorReciepts|Purchasereturn|Expiryout|Adjustments|ClosingStock|InstitutionalSales"
        nm = 0
        pos14 = 0
        prod_No = 0
        Dim TimingTrace As String
        Dim STock As Integer
        Dim qty71 As String
        Dim qty81 As String
        Dim prsalestax As String
        Dim taxvalGst As Double

        ' One pass per product of Mytable53; a line is written only for products with some
        ' movement or non-zero stock.
        While nm < Mytable53.Rows.Count
            If CallingSource = False Then
                JK_ReSetProgressbar("AIOCD", "Sales And Stock (Header-1)", Mytable53.Rows.Count, nm + 1, "Writing Sales And Stock Records....", -1)
            End If
            If (nm Mod 400 = 0) Then
                Application.DoEvents()
            End If

            TimingTrace = "1: " & Format(Now().ToString, "")
            T1 = "T1"
            COMPANYNAME = Mytable53.Rows(nm)("companyname").ToString
            company = Mytable53.Rows(nm)("company").ToString
            pno1 = Mytable53.Rows(nm)("pno1").ToString
            ' CInt requires pno1 to be numeric text; anything else raises and sends the run to
            ' Label1.
            pos14 = CInt(Mytable53.Rows(nm)("PNO1").ToString)
            item_name = Mytable53.Rows(nm)("pname").ToString
            ' Str converts each pack value to a number and prefixes positive numbers with a space,
            ' which LTrim removes: pack1 10 and pack2 1 give 10x1. Non-numeric pack text raises.
            PACK = LTrim(Str(Mytable53.Rows(nm)("pack1").ToString)) & "x" & LTrim(Str(Mytable53.Rows(nm)("pack2").ToString))
            PUpc = Mytable53.Rows(nm)("pno").ToString

            ' Storing Val's number back in a string drops trailing zeros, so 12.50 is written as
            ' 12.5; the MRP goes through Str the same way, while PTR1 keeps the database text.
            Pts1 = Val(Mytable53.Rows(nm)("pts1").ToString)
            PTR1 = Mytable53.Rows(nm)("ptr1").ToString
            Mrp1pts = LTrim(Str(Mytable53.Rows(nm)("smrp1").ToString))

            ' Mytable12's company column is matched against the company name, with single quotes
            ' doubled for the filter syntax. Only the first match is read, and no match leaves the
            ' opening stock at 0.
            StockArray = Mytable12.Select("pno1=" & Val(Mytable53.Rows(nm)("pNO1").ToString) & " And company='" & Mytable53.Rows(nm)("companyname").ToString.Replace("'", "''") & "'")

            qtys1 = 0
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("QTY")) Then
                    qtys1 = Val(StockArray(0)("QTY").ToString)
                Else
                    qtys1 = 0
                End If
            End If
            TimingTrace = TimingTrace & vbCrLf & "3 Select-1: " & Format(Now().ToString, "")
            ' STock marks whether this product gets a line. prod_No counts only written products,
            ' so SrNo runs 1, 2, 3 without gaps even when products are skipped.
            STock = 0
            pt = "0"
            'Sales, Bonus, Expiry and other movement quantities
            StockArray = Mytable124.Select("pno1=" & Val(pos14) & " and tp='sale'")
            ' The sales quantity fills SalesQty, and the sales free quantity goes to Bonusqty
            ' through pt.
            qty11 = "0"
            qty12F = "0"
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("qt1")) Then
                    qty11 = StockArray(0)("qt1").ToString
                Else
                    qty11 = "0"
                End If
                If Not IsDBNull(StockArray(0)("Fqt1")) Then
                    qty12F = StockArray(0)("Fqt1").ToString
                Else
                    qty12F = "0"
                End If

                If STock = 0 Then
                    ' The string is compared with the number 0, so it is converted first: text
                    ' such as 0 or 0.0 leaves the product unmarked, while 3 marks it and advances
                    ' prod_No.
                    If qty11 <> 0 Then
                        STock = 1
                        prod_No = prod_No + 1
                    End If
                End If
                pt = qty12F
            End If
            ' Credit-note quantities, which already include free quantity, fill the SalesReturn
            ' column.
            StockArray = Mytable124.Select("pno1=" & Val(pos14) & " and tp='credit'")
            qty21 = "0"
            qty22F = "0"
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("qt1")) Then
                    qty21 = StockArray(0)("qt1").ToString
                Else
                    qty21 = "0"
                End If
                If Not IsDBNull(StockArray(0)("Fqt1")) Then
                    qty22F = StockArray(0)("Fqt1").ToString
                Else
                    qty22F = "0"
                End If

                If STock = 0 Then
                    If qty21 <> 0 Then
                        STock = 1
                        prod_No = prod_No + 1
                    End If
                End If

            End If
            ' Credit lines with status E fill the ExpiryIn column.
            StockArray = Mytable124.Select("pno1=" & Val(pos14) & " and tp='ExiparyIn'")
            qty31 = "0"
            qty32F = "0"
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("qt1")) Then
                    qty31 = StockArray(0)("qt1").ToString
                Else
                    qty31 = "0"
                End If
                If Not IsDBNull(StockArray(0)("Fqt1")) Then
                    qty32F = StockArray(0)("Fqt1").ToString
                Else
                    qty32F = "0"
                End If

                If STock = 0 Then
                    If qty31 <> 0 Then
                        STock = 1
                        prod_No = prod_No + 1
                    End If
                End If

            End If
            ' Purchased quantities fill PurchasesorReciepts.
            StockArray = Mytable124.Select("pno1=" & Val(pos14) & " and tp='PurchaseQty'")
            qty41 = "0"
            qty42F = "0"
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("qt1")) Then
                    qty41 = StockArray(0)("qt1").ToString
                Else
                    qty41 = "0"
                End If
                If Not IsDBNull(StockArray(0)("Fqt1")) Then
                    qty42F = StockArray(0)("Fqt1").ToString
                Else
                    qty42F = "0"
                End If

                If STock = 0 Then
                    If qty41 <> 0 Then
                        STock = 1
                        prod_No = prod_No + 1
                    End If
                End If

            End If
            ' Debit-note quantities fill Purchasereturn.
            StockArray = Mytable124.Select("pno1=" & Val(pos14) & " and tp='dbnoteorPurReturn'")
            qty51 = "0"
            qty52F = "0"
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("qt1")) Then
                    qty51 = StockArray(0)("qt1").ToString
                Else
                    qty51 = "0"
                End If
                If Not IsDBNull(StockArray(0)("Fqt1")) Then
                    qty52F = StockArray(0)("Fqt1").ToString
                Else
                    qty52F = "0"
                End If

                If STock = 0 Then
                    If qty51 <> 0 Then
                        STock = 1
                        prod_No = prod_No + 1
                    End If
                End If

            End If
            ' Breakage quantities fill Expiryout.
            StockArray = Mytable124.Select("pno1=" & Val(pos14) & " and tp='ExiparyOut'")
            qty61 = "0"
            qty62F = "0"
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("qt1")) Then
                    qty61 = StockArray(0)("qt1").ToString
                Else
                    qty61 = "0"
                End If
                If Not IsDBNull(StockArray(0)("Fqt1")) Then
                    qty62F = StockArray(0)("Fqt1").ToString
                Else
                    qty62F = "0"
                End If

                If STock = 0 Then
                    If qty61 <> 0 Then
                        STock = 1
                        prod_No = prod_No + 1
                    End If
                End If

            End If
            qty71 = "0"
            ' Shortage and, below, surplus quantities are not written as columns of their own;
            ' they only mark the product and are combined into Adjustments.
            StockArray = Mytable124.Select("pno1=" & Val(pos14) & " and tp='ShortageQty'")
            qty71 = "0"
            qty72F = "0"
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("qt1")) Then
                    qty71 = StockArray(0)("qt1").ToString
                Else
                    qty71 = "0"
                End If
                If Not IsDBNull(StockArray(0)("Fqt1")) Then
                    qty72F = StockArray(0)("Fqt1").ToString
                Else
                    qty72F = "0"
                End If

                If STock = 0 Then
                    If qty71 <> 0 Then
                        STock = 1
                        prod_No = prod_No + 1
                    End If
                End If

            End If
            qty81 = "0"
            StockArray = Mytable124.Select("pno1=" & Val(pos14) & " and tp='SurplsQty'")
            qty81 = "0"
            qty82F = "0"
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("qt1")) Then
                    qty81 = StockArray(0)("qt1").ToString
                Else
                    qty81 = "0"
                End If
                If Not IsDBNull(StockArray(0)("Fqt1")) Then
                    qty82F = StockArray(0)("Fqt1").ToString
                Else
                    qty82F = "0"
                End If

                If STock = 0 Then
                    If qty81 <> 0 Then
                        STock = 1
                        prod_No = prod_No + 1
                    End If
                End If

            End If

            prsalestax = ""
            ' GST is the sum of percent over every Mytable70_ row whose taxname equals the
            ' product's saletax: rows of 6 and 6 give 12, and an empty saletax gives 0.
            prsalestax = Mytable53.Rows(nm)("SALETAX").ToString
            If prsalestax = "" Then
                TaxStr = 0
            Else
                ' The filter is cleared after summing, so Mytable70_ is left unfiltered for its
                ' other readers.
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & prsalestax & "'"
                taxvalGst = 0
                While Not Mytable70_.EOF
                    taxvalGst = taxvalGst + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                End While

                Mytable70_.Filter = ""
                TaxStr = taxvalGst.ToString
            End If

            ' ProdPack fills the HSNCode column.
            cProdPack = Mytable53.Rows(nm)("ProdPack").ToString

            ClosingStk1 = ""
            ' Adjustments is surplus minus shortage, computed after converting both strings to
            ' numbers: surplus 5 and shortage 2 give 3, a shortage of 4 alone gives -4.
            ClosingStk1 = qty81 - qty71

            ' Closing stock is looked up the same way as opening stock, in the figures taken for
            ' the day after cdt2.
            StockArray = Mytable61.Select("pno1=" & Val(Mytable53.Rows(nm)("pNO1").ToString) & " And company='" & Mytable53.Rows(nm)("companyname").ToString.Replace("'", "''") & "'")

            qty1 = 0
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("QTY")) Then
                    qty1 = Val(StockArray(0)("QTY").ToString)
                Else
                    qty1 = 0
                End If
            End If

            ' A product without any movement still gets a line when its opening or closing stock
            ' is non-zero.
            If STock = 0 Then
                If qtys1 <> 0 Or qty1 <> 0 Then
                    STock = 1
                    prod_No = prod_No + 1
                End If
            End If

            ' InstitutionalSales is always written as 0.
            qsd = "0"

            ' After the item columns the T1 line writes opening qtys1, sales qty11, bonus pt,
            ' sales return qty21, expiry in qty31, GST, HSN from prodpack, purchases qty41,
            ' purchase return qty51, expiry out qty61, adjustments, closing qty1 and institutional
            ' 0.
            If STock = 1 Then

                T1Line = T1.PadRight(2) & "|" & prod_No.PadRight(5) & "|" & company.PadRight(10) & "|" & COMPANYNAME.PadRight(30) & "|" & pno1.PadRight(10) & "|" & item_name.PadRight(40) & "|" & PACK.PadRight(10) & "|" & PUpc.PadRight(16) &
                "|" & Pts1.PadRight(9) & "|" & PTR1.PadRight(9) & "|" & Mrp1pts.PadRight(9) & "|" & qtys1.PadRight(6) & "|" & qty11.PadRight(6) & "|" & pt.PadRight(6) & "|" & qty21.PadRight(6) &
                "|" & qty31.PadRight(6) & "|" & TaxStr.PadRight(5) & "|" & cProdPack.PadRight(8) & "|" & qty41.PadRight(6) & "|" & qty51.PadRight(6) & "|" & qty61.PadRight(6) & "|" & ClosingStk1.PadRight(6) &
                "|" & qty1.PadRight(6) & "|" & qsd.PadRight(6)
                ' Only marked products are appended, which keeps SrNo equal to the count of lines
                ' written so far.
                Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, T1Line.ToString & vbCrLf, True)
                TimingTrace = TimingTrace & vbCrLf & "Append: " & Format(Now().ToString, "")
            End If

            H1Line = ""

            nm = nm + 1
        End While

        log.LogMessage("Step-11", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        'F1|COMPLETED
        Dim F1 As String
        Dim F2 As String
        Dim Footer1Title As String = ""
        Dim Footer1Line As String = ""
        Dim streamwriterokfooter As New StringBuilder
        Footer1Title = "Footer1|COMPLETED"
        nm = 0
        F1 = "F1"
        F2 = "COMPLETED"
        ' AppendLine ends the footer with the system newline, CRLF on Windows, matching the vbCrLf
        ' used for the other lines.
        Footer1Line = "F1|" & F2.PadRight(9)
        streamwriterokfooter.AppendLine(Footer1Line)
        Footer1Line = ""

        ' After this append the S file holds H1, the T1 lines and F1, in that order.
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, streamwriterokfooter.ToString, True)
        log.LogMessage("Step-12", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")


        Dim date4 As String = ""
        Dim date5 As String = ""
        Dim date6 As String = ""
        Dim date7 As String = ""
        Dim date8 As String = ""
        Dim tm1 As String = ""
        Dim tm2 As String = ""
        Dim tm5 As String = ""
        Dim tm6 As String = ""
        Dim tm7 As String = ""
        Dim tm8 As String = ""
        Dim tm9 As String = ""
        Dim tm10 As String = ""
        Dim H21 As String = ""
        Dim H22 As String = ""
        Dim H23 As String = ""
        Dim H24 As String = ""

        Dim streamwriterok2 As New StringBuilder

        'Header-2
        H21 = "Header2|FormatVersion|StockistCode|FromDate|ToDate"
        tempDate1 = Format(cdt1, "ddMMyyyy")
        tempDate2 = Format(cdt2, "ddMMyyyy")
        ' H2 uses the same layout as H1, with the same stockist code and dates.
        H23 = "H2|1|" & Ml_OParty.PadRight(10) & "|" & tempDate1.PadRight(8) & "|" & tempDate2.PadRight(8)
        ' H2 is appended straight after F1 and opens the batch-level section.
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, H23 & vbCrLf, True)
        H22 = "Transactionrow|SrNo|Itemname|PACK|UPC|Batchnumber|Expirydate|Closingqty"
        nm = 0
        ' One T2 line per batch row of the rebuilt Mytable17. SrNo is the row index plus one, so
        ' every row is written, including those whose closing quantity is 0.
        While nm < Mytable17.Rows.Count
            If CallingSource = False Then
                JK_ReSetProgressbar("AIOCD", "Sales And Stock (Header-2)", Mytable17.Rows.Count, nm + 1, "Writing Sales And Stock Records....", -1)
            End If
            If (nm Mod 400 = 0) Then
                Application.DoEvents()
                log.LogMessage(nm.ToString, "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
            End If

            tm1 = "T2"
            tm2 = nm + 1
            tm5 = Mytable17.Rows(nm)("pname").ToString
            tm6 = LTrim(Str(Mytable17.Rows(nm)("pack1").ToString)) & "x" & LTrim(Str(Mytable17.Rows(nm)("pack2").ToString))
            tm7 = Mytable17.Rows(nm)("pno").ToString
            tm8 = Mytable17.Rows(nm)("batchno").ToString
            If IsDBNull(Mytable17.Rows(nm)("expdate")) = True Then
                tm9 = ""
            Else
                Dim aioCdExpDate As New DateTime()
                Dim aioCdExpDateSource As Date = Mytable17.Rows(nm)("expdate")
                aioCdExpDate = New DateTime(aioCdExpDateSource.Year, aioCdExpDateSource.Month, Date.DaysInMonth(aioCdExpDateSource.Year, aioCdExpDateSource.Month))
                tm9 = Format(aioCdExpDate, "ddMMyyyy")
            End If
            ' The closing quantity is looked up by product, batch and company name, each quoted
            ' value with doubled single quotes; no match writes 0.
            StockArray = Mytable11.Select("pno1=" & Val(Mytable17.Rows(nm)("pNO1").ToString) & " And batchno='" & tm8.Replace("'", "''") & "' And company='" & Mytable17.Rows(nm)("companyname").ToString.Replace("'", "''") & "'")

            tm10 = 0
            If StockArray.Length > 0 Then
                If Not IsDBNull(StockArray(0)("QTY")) Then
                    tm10 = Val(StockArray(0)("QTY").ToString)
                Else
                    tm10 = 0
                End If
            End If

            ' Item name, pack, UPC, batch, expiry date and quantity are padded to 40, 10, 16, 10,
            ' 8 and 6 characters; longer values are kept whole.
            H24 = tm1.PadRight(2) & "|" & tm2.PadRight(6) & "|" & tm5.PadRight(40) & "|" & tm6.PadRight(10) & "|" & tm7.PadRight(16) & "|" & tm8.PadRight(10) & "|" & tm9.PadRight(8) & "|" & tm10.PadRight(6)

            Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, H24 & vbCrLf, True)
            H24 = ""
            nm = nm + 1
        End While
        If CallingSource = False Then

            JK_ReSetProgressbar("AIOCD", "Querying", 0, 0, "", -1)
        End If

        'F2|COMPLETED
        log.LogMessage("Step-13", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
        Dim F21 As String
        Dim F22 As String
        Dim Footer2Title As String = ""
        Dim Footer2Line As String = ""
        Dim streamwriterokfooter2 As New StringBuilder
        Footer2Title = "Footer2|COMPLETED"
        nm = 0
        F21 = "F2"
        F22 = "COMPLETED"
        Footer2Line = "F2|" & F22.PadRight(9)
        streamwriterokfooter2.AppendLine(Footer2Line)
        ' F2 closes the batch section and is appended straight from Footer2Line with vbCrLf.
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, Footer2Line.ToString & vbCrLf, True)
        Footer2Line = ""

        Dim tn1 As String = ""
        Dim tn12 As String = ""
        Dim tn13 As String = ""
        Dim tn14 As String = ""
        Dim tn15 As String = ""
        Dim tn16 As String = ""
        Dim tn17 As String = ""
        Dim tn18 As String = ""
        Dim tn19 As String = ""
        Dim tn20 As String = ""
        Dim tn21 As String = ""
        Dim tn22 As String = ""
        Dim tn23 As String = ""
        Dim tn24 As String = ""
        Dim tn25 As String = ""
        Dim tn26 As String = ""
        Dim streamwriterok3 As New StringBuilder

        'Header-3
        tn23 = "Header1|FormatVersion|StockistCode|FromDate|ToDate"
        tempDate1 = Format(cdt1, "ddMMyyyy")
        tempDate2 = Format(cdt2, "ddMMyyyy")
        ' H3 follows the same layout as H1 and H2 and opens the invoice section.
        tn25 = "H3|1|" & Ml_OParty.PadRight(10) & "|" & tempDate1.PadRight(8) & "|" & tempDate2.PadRight(8)
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, tn25 & vbCrLf, True)
        tn24 = "Transactionrow|SrNo|Companycode|Companyname|InvoiceNumber|InvoiceDate|Invoiceamount"
        nm = 0
        ' One T3 line per sale detail row of Mytable18, so an invoice with three lines gives three
        ' T3 rows carrying the same gross amount.
        While nm < Mytable18.Rows.Count
            If CallingSource = False Then
                JK_ReSetProgressbar("AIOCD", "Sales And Stock (Header-3)", Mytable18.Rows.Count, nm + 1, "Writing Sales And Stock Records....", -1)
            End If
            If (nm Mod 400 = 0) Then
                Application.DoEvents()
                log.LogMessage(nm.ToString, "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
            End If

            tn16 = "T3"
            tn20 = Mytable18.Rows(nm)("invno").ToString
            tn17 = nm + 1
            tn18 = Mytable18.Rows(nm)("pcode").ToString
            tn19 = Mytable18.Rows(nm)("pname").ToString
            ' If() evaluates only the chosen branch, so a NULL invdate becomes an empty date
            ' field.
            tn21 = If(IsDBNull(Mytable18.Rows(nm)("invdate")), "", Format(Mytable18.Rows(nm)("invdate"), "ddMMyyyy"))
            tn22 = Mytable18.Rows(nm)("gross").ToString

            ' Party code is padded to 10, name to 30, invoice number to 15, date to 8 and gross to
            ' 9 characters.
            tn26 = tn16.PadRight(2) & "|" & tn17.PadRight(6) & "|" & tn18.PadRight(10) & "|" & tn19.PadRight(30) & "|" & tn20.PadRight(15) & "|" & tn21.PadRight(8) & "|" & tn22.PadRight(9)
            Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, tn26 & vbCrLf, True)
            tn26 = ""
            nm = nm + 1
        End While
        If CallingSource = False Then
            JK_ReSetProgressbar("AIOCD", "Finalizing", 0, 0, "", -1)
        End If

        log.LogMessage("Step-14", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        'F3|COMPLETED
        Dim F31 As String
        Dim F32 As String
        Dim Footer3Title As String = ""
        Dim Footer3Line As String = ""
        Dim streamwriterokfooter3 As New StringBuilder
        Footer3Title = "Footer3|COMPLETED"
        nm = 0
        F31 = "F3"
        F32 = "COMPLETED"
        Footer3Line = "F3|" & F32.PadRight(9)
        ' F3 closes the invoice section; only the FF line follows it in the S file.
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, Footer3Line.ToString & vbCrLf, True)
        Footer3Line = ""

        Dim FF1 As String
        Dim FF2 As String
        Dim F3 As String
        Dim FinalTitle As String = ""
        Dim FinalLine As String = ""
        Dim streamwriterfinallok As New StringBuilder

        FinalTitle = "Footer final|Vendor code|UplSchDate"
        FF1 = "FF"
        FF2 = "PMS01"

        Dim UplSchDate As String = Format(Now(), "ddMMyyyy")
        F3 = "DDP"
        ' The final line holds FF, the fixed FF2 value and the run date from Now in ddMMyyyy form,
        ' and closes the S file.
        FinalLine = "FF|" & FF2.PadRight(5).Trim & "|" & UplSchDate.PadRight(8).Trim
        Call AioCdBufferedFileWriter.WriteAllText(WArea & "\" & WAreaSaleStock, FinalLine.ToString & vbCrLf, True)
        FinalLine = ""

        If CallingSource = False Then
            JK_CloseProgressbar()
            ' In a prompted run this message appears before the upload starts, so it reports only
            ' that the four files were written.
            MsgBox("AIOCD Data Preparation And Writing Completed Successfuly.", vbInformation + vbOKOnly, "AIOCD")
        End If
        log.LogMessage("Step-15", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
        Dim StckFlNm As String
        ' The archive uses the S file's stamp without .txt; that name never carries an extension,
        ' so .zip is added and the archive sits beside the text files in WArea.
        StckFlNm = "S" & Xcy & Xcy1 & Xcy2 & Xcy3

        ' The writers are closed before the archive reads the four files.
        Call AioCdBufferedFileWriter.CloseAll()

        Dim zp As New Ionic.Zip.ZipFile
        ' The empty directory argument stores each file at the root of the archive.
        zp.AddFile(WArea & "\" & WAreaSaleStock, "")
        zp.AddFile(WArea & "\" & WArea1, "")
        zp.AddFile(WArea & "\" & WAreaCustomer, "")
        zp.AddFile(WArea & "\" & WAreaPinWiseSales, "")

        If StckFlNm.ToUpper.Contains(".ZIP") = False Then
            StckFlNm = StckFlNm & ".zip"
        End If
        StckFlNm = WArea & "\" & StckFlNm
        zp.Save(StckFlNm)
        zp.Dispose()

        ' DescribeFile records the archive and each of the four text files, so the log shows what
        ' was packed for this chunk.
        Call AutoUploadDiagnostics.Log("AIOCD.All.Archive", "Upload package prepared; ElapsedMs=" & aioCdWatch.ElapsedMilliseconds.ToString() & "; " & AutoUploadDiagnostics.DescribeFile(StckFlNm) & "; SaleStock=" & AutoUploadDiagnostics.DescribeFile(WArea & "\" & WAreaSaleStock) & "; Sales=" & AutoUploadDiagnostics.DescribeFile(WArea & "\" & WArea1) & "; Customers=" & AutoUploadDiagnostics.DescribeFile(WArea & "\" & WAreaCustomer) & "; PincodeSales=" & AutoUploadDiagnostics.DescribeFile(WArea & "\" & WAreaPinWiseSales), Nothing)
        log.LogMessage("Step-16", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        ' getval is ByRef, so the caller also receives the service reply.
        getval = uploadFile(StckFlNm, G_DtoleCon)
        ' From the upload on, a failing step is skipped again: the update of the "ArAi"-less twin
        ' below fails where no such database exists, and the accepted upload is still reported.
        On Error Resume Next

        ' Empty or whitespace-only replies are logged as <empty>.
        Call AutoUploadDiagnostics.LogDecision(
    "AIOCD.All.Upload",
    "Upload service response",
    If(String.IsNullOrWhiteSpace(getval), "<empty>", getval),
    "TotalElapsedMs=" & aioCdWatch.ElapsedMilliseconds.ToString() & "; " & AutoUploadDiagnostics.DescribeFile(StckFlNm))
        log.LogMessage("Step-17", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")

        Dim getvaloktf As Integer = 0
        ' OK gives 1, a reply containing FILE ALREADY EXIST in any case gives 2, and anything
        ' else, including an empty reply, stays 0. Codes 1 and 2 both count as accepted.
        If getval = "OK" Then
            getvaloktf = 1
        ElseIf getval.ToUpper.Contains("FILE ALREADY EXIST") Then
            getvaloktf = 2
        End If

        If getvaloktf = 1 Or getvaloktf = 2 Then
            ' A prompted run saves cdt2, the end of its chosen range; a scheduled run lets
            ' GetStoredDateAfterSuccess derive the date from the chunk end and today.
            Dim storedLastUploadDateTime As Date = cdt2
            If CallingSource Then
                storedLastUploadDateTime =
                    AioCdDateRangePolicy.GetStoredDateAfterSuccess(cdt2, CurrentAppDate)
            End If

            ' Only a prompted run also updates the database derived from FILE; since Resume Next
            ' is active, a failure to open it skips these statements and the run goes on.
            If CallingSource = False Then
                ' The path is WArea\PmsArAi plus the last part of FILE, lower-cased with pms
                ' removed, plus .accdb: a FILE ending in \PMSABC gives WArea\PmsArAiabc.accdb.
                Dim defaultnameprin1012 As String = WArea & "\PmsArAi" & FILE.Substring(FILE.LastIndexOf("\") + 1, FILE.Length - FILE.LastIndexOf("\") - 1).ToLower.Replace("pms", "") & ".accdb"
                Dim defaultconstr As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & defaultnameprin1012 & ";Persist Security Info=False;Jet OLEDB:Database Password=" & D_pwd

                Dim defaultconnection1 As New OleDb.OleDbConnection
                defaultconnection1.ConnectionString = defaultconstr
                defaultconnection1.Open()

                Using command1RR_ As New OleDb.OleDbCommand
                    With command1RR_
                        .Connection = defaultconnection1
                        ' The update has no WHERE clause, so every row of ExportDetail_AI receives
                        ' the date, while the reads above take only row 0.
                        .CommandText = "update ExportDetail_AI set LastUploadDateTime=#" & Format(storedLastUploadDateTime, "MM/dd/yyyy") & "#"
                        .CommandType = CommandType.Text

                        .ExecuteNonQuery()
                    End With
                End Using
                defaultconnection1.Close()
                defaultconnection1.Dispose()

            End If
            ' G_DtoleCon is opened if closed, so the same update reaches the main database as
            ' well.
            If G_DtoleCon.State = ConnectionState.Closed Then
                G_DtoleCon.Open()
            End If
            log.LogMessage("Step-18", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
            Using commandDEFAULT As New OleDb.OleDbCommand
                With commandDEFAULT
                    .Connection = G_DtoleCon
                    .CommandText = "update ExportDetail_AI set LastUploadDateTime=#" & Format(storedLastUploadDateTime, "MM/dd/yyyy") & "#"
                    .CommandType = CommandType.Text
                    .ExecuteNonQuery()
                End With

            End Using
            ' G_DtoleCon is closed before a second connection opens the twin database.
            If G_DtoleCon.State = ConnectionState.Open Then
                G_DtoleCon.Close()
            End If
            ' Replace removes every occurrence of ArAi from the connection string, so a data
            ' source of WArea\PmsArAiabc.accdb becomes WArea\Pmsabc.accdb, with the other settings
            ' unchanged.
            Dim G_Con1_ As String = Replace(G_DtoleCon.ConnectionString, "ArAi", "")
            Dim _dbcon As New OleDb.OleDbConnection(G_Con1_)

            Using _command As New OleDb.OleDbCommand
                _dbcon.Open()
                With _command

                    .Connection = _dbcon
                    .CommandText = "update ExportDetail_AI set LastUploadDateTime=#" & Format(storedLastUploadDateTime, "MM/dd/yyyy") & "#"
                    .CommandType = CommandType.Text
                    .ExecuteNonQuery()
                    _dbcon.Close()
                End With
            End Using
            ' The saved date is logged next to the chunk end, so a scheduled boundary that differs
            ' from cdt2 can be traced.
            Call AutoUploadDiagnostics.LogDecision(
        "AIOCD.All.Upload",
        "Saved upload boundary",
        storedLastUploadDateTime.ToString("yyyy-MM-dd"),
        "CompletedChunkEnd=" & cdt2.ToString("yyyy-MM-dd") &
        "; MoreChunks=" & MoreAutoUploadChunks.ToString())
        Else
            ' A rejected upload leaves the saved boundary as it was, so the same chunk is planned
            ' again on a later run.
            Call AutoUploadDiagnostics.LogDecision(
        "AIOCD.All.Upload",
        "Last upload date",
        "Unchanged for this failed attempt",
        "A historical failure may still be followed by one current-month attempt")
        End If


        ' A prompted run shows success only for code 1; code 2 takes the failure message with the
        ' reply, although the date was saved above. Both then finish at Label10.
        If CallingSource = False Then
            If getvaloktf = 1 Then
                MsgBox("AIOCD Conversion And Upload Completed Successfully." & vbCrLf & "File Name: " & StckFlNm)
            Else
                MsgBox("AIOCD Conversion And Upload Failed." & vbCrLf & "File Name: " & StckFlNm & vbCrLf & vbCrLf & "Reason For Fail Upload: " & getval)
            End If
            GoTo Label10

        Else
            ' Scheduled runs record each outcome under OPERATION\PatchAutoUploadHistory in the
            ' startup folder, creating both folders when missing.
            Dim wawpth As String = Application.StartupPath & "\OPERATION"
            If Not Directory.Exists(wawpth) Then
                Directory.CreateDirectory(wawpth)
            End If
            wawpth = Application.StartupPath & "\OPERATION\PatchAutoUploadHistory"
            If Not Directory.Exists(wawpth) Then
                Directory.CreateDirectory(wawpth)
            End If
            ' One history file per day, named from today's ddMMyy; each run and each chunk appends
            ' its own entry.
            wawpth = Application.StartupPath & "\OPERATION\PatchAutoUploadHistory\AIODC_History_" & Format(Now.Date, "ddMMyy") & ".txt"
            Dim History As String = vbCrLf & "=========================================" & vbCrLf
            ' Each entry starts with the Dialog text, followed by a separator line and then the
            ' outcome.
            History = Dialog & History & vbCrLf
            If getvaloktf = 1 Then
                History = History & Format(Now, "dd/MM/yy hh:mm:ss tt") & ":     AIOCD Conversion And Uploaded Completed Successfully." & vbCrLf & "File Name: " & StckFlNm & vbCrLf & vbCrLf
            Else
                If getvaloktf = 2 Then
                    History = History & Format(Now, "dd/MM/yy hh:mm:ss tt") & ":     AIOCD package already existed on the server; boundary accepted." & vbCrLf & "File Name: " & StckFlNm & vbCrLf & vbCrLf
                Else
                    History = History & Format(Now, "dd/MM/yy hh:mm:ss tt") & ":     AIOCD Conversion And Uploaded Failed." & vbCrLf & "File Name: " & StckFlNm & vbCrLf & "Reason For Fail Upload: " & getval
                End If
            End If
            ' WriteAllText with True appends, and creates the file for the first entry of a day.
            My.Computer.FileSystem.WriteAllText(wawpth, History, True)

            ' A fallback is considered only after a rejected upload.
            Dim ShouldAutoFallbackToCurrentMonth As Boolean
            Select Case getvaloktf
                Case 1, 2
                    ShouldAutoFallbackToCurrentMonth = False
                Case Else
                    ' The current flag is passed in, so the policy sees whether a current-month
                    ' attempt has already run in this call.
                    ShouldAutoFallbackToCurrentMonth =
                        CallingSource AndAlso
                        AioCdDateRangePolicy.ShouldAttemptCurrentMonthAfterFailure(
                            cdt2, CurrentAppDate, RetryCurrentMonthAfterFailure)
            End Select

            If ShouldAutoFallbackToCurrentMonth Then
                ' Both flags are set before jumping: the next pass plans the current month, and
                ' the policy later sees that the fallback was used.
                RetryCurrentMonthAfterFailure = True
                UsingCurrentMonthFallback = True
                ' A full collection is forced between passes, because each pass builds all its
                ' tables afresh.
                Call System.GC.Collect()
                Call AutoUploadDiagnostics.LogDecision(
                    "AIOCD.All.Schedule",
                    "Historical monthly upload failed",
                    "Try current month once",
                    "FailedChunk=" & cdt1.ToString("yyyy-MM-dd") & ".." & cdt2.ToString("yyyy-MM-dd") &
                    "; Target=" & CurrentAppDate.ToString("yyyy-MM-dd") &
                    "; a successful current attempt will mark the target date successful")
                GoTo AioCdRetryLoop
            End If

            If getvaloktf = 1 Or getvaloktf = 2 Then
                Call System.GC.Collect()

                ' The chunk was accepted and its boundary saved, so the next pass re-reads that
                ' boundary and plans the following month.
                If MoreAutoUploadChunks Then
                    Call AutoUploadDiagnostics.LogDecision(
                        "AIOCD.All.Schedule",
                        "Monthly catch-up",
                        "Continue",
                        "Next cursor was saved; target=" & CurrentAppDate.ToString("yyyy-MM-dd")
                    )
                    GoTo AioCdRetryLoop
                End If

                ' No further chunk is due: Label14 closes the connections and ends the process.
                GoTo Label14
            Else
                GoTo Label10
            End If
        End If
Label14:
        ' Only a scheduled success reaches this point; End stops the application without returning
        ' to the caller.
        If CallingSource Then
            If G_DtoleCon.State = ConnectionState.Open Then G_DtoleCon.Close()
            If G_con.State = ConnectionState.Open Then G_con.Close()
            End
        End If
        Exit Sub
' Reached after any prompted run, after a scheduled failure with no fallback, and from Label1
' after an error. A scheduled run closes G_DtoleCon and ends the process.
Label10:
        log.LogMessage("Step-19", "OpenTableAIOCD_DtOleDbAll", "Convert.vb", False, "pmspatch")
        If System.IO.File.Exists(StckFlNm) Then
            dt = 1
        End If
        If CallingSource Then G_DtoleCon.Close() : End

        Exit Sub

Label1:
        If CallingSource = False Then
            ' Only a prompted run shows the error text; a scheduled run goes silently to Label10,
            ' which ends the process.
            JK_CloseProgressbar()
            MsgBox(Err.Description)

        End If

        ' Resume, unlike GoTo, leaves the error handler and clears Err, so Label10 then runs as
        ' ordinary code.
        Resume Label10
    End Sub


End Module
