' Exports one period's sales, sales returns, customers and per-batch stock movements into four
' pipe-delimited text files in WArea, zips them and hands the archive to uploadFile. It first
' reads a stockist code from ExportDetail_AI and sets the period in the module-level cdt1 and
' cdt2, then stops if the code is missing or cdt2 is later than a fixed cutoff. Row data comes
' from DataTables filled by mpReturnDatatable over G_DtoleCon, while invoice, return, party and
' tax details come from the shared ADO recordsets Mytable5_, Mytable18_, Mytable3_ and Mytable70_,
' each moved to its first row before a Find or Filter. The S file is built from blocks appended in
' a fixed order: H1/T1/F1, H2/T2/F2, H3/T3/F3 and a closing FF line. On Error Resume Next covers
' the whole body, so a failing statement is skipped and the run goes on with whatever values the
' variables already hold.
Imports ADODB
Imports System.IO

Partial Module clsConvert
    ''' <summary>
    ''' wM picks the mode. With 0 the user confirms the run and the period comes from the
    ''' financial-year record, so aFromDate and aToDate are ignored. With 1 the two arguments are
    ''' used as given, no confirmation is asked, and both connections are closed if the stockist
    ''' code is missing. The date defaults are the zero Date, so a wM=1 caller has to pass real
    ''' dates to get a meaningful range.
    ''' </summary>
    Public Sub OpenTableAIOCD_DtOleDbAll_G050919(Optional ByVal aFromDate As Date = #12:00:00 AM#, Optional ByVal aToDate As Date = #12:00:00 AM#, Optional ByVal wM As Integer = 0)
        On Error Resume Next
        Dim Rtbl As New ADODB.Recordset
        Dim int1, b As Integer
        Dim CoName, FN, SQLSTR As String

        Dim ToDat, FrDat, Str2, Str3 As String
        ' As New in a multi-name Dim gives each name its own empty DataTable. Most of them are
        ' later replaced outright by the table that mpReturnDatatable returns.
        Dim dtInvoices, dt, dtcredit, dtcust, dtstock As New DataTable
        Dim findok As Boolean
        Dim msgf As MsgBoxResult
        '----pk Data 
        Dim pkdt As New DataTable
        Dim PK As Integer = 0
        Dim CPNAME, CPCODE, FromDate, ToDate As String
        Dim dd1, dd2, mm2, yy2 As String
        Dim CRNO, CRDT1, CRDT2, S_ As String
        Dim PR_, PRDT1, PRDT2 As String
        Dim CT1, PR1, pur1, Dn1, Dn3, Dn4, Sh1, Sh2, BT1, BT2, Bbl1, BB, CQty, By_ As String
        Dim JoinStr, QCODE As String

        JoinStr = ""
        Dim dtstockistc As New DataTable
        Dim daOledb As New System.Data.OleDb.OleDbDataAdapter
        ' Only the first row of ExportDetail_AI is read. Its stockistscode becomes the
        ' StockistCode field of every H line and the UserId column of every customer row. If the
        ' table is empty, JoinStr stays "" and the check below ends the method.
        daOledb = New System.Data.OleDb.OleDbDataAdapter("select * from ExportDetail_AI", G_DtoleCon)
        daOledb.Fill(dtstockistc)
        daOledb.Dispose()
        If dtstockistc.Rows.Count > 0 Then
            JoinStr = dtstockistc.Rows(0)("stockistscode").ToString
        End If

        dtstockistc.Dispose()
        daOledb.Dispose()

        Dim Fname, BfName As String
        Dim DocNo, DocDate, TP1, ExpDat, Batch As String
        Dim Rate, Amount, TaxPer, GST1 As String
        Dim TRET As Double
        Dim pcode, dlno, Str1 As String
        Dim pno1, PName, SNo1, SNo2 As String
        Dim Qty, freeAMT As String
        Dim DlvChr, TRec, elssd As String
        Dim Area, pnn, ph1, pin, add1, add2, add3, vat As String
        Dim City, Stn, Ph2 As String
        Dim dthead2 As System.Text.StringBuilder
        Dim dssale, dsstock As DataSet
        ' The method returns before any file is touched, so earlier export files in WArea are left
        ' as they are. Only the unattended path (wM=1) closes G_con and G_DtoleCon here; the
        ' interactive path leaves them open.
        If JoinStr = "" Then
            MsgBox("Stockist Code Not Found. Please Fill The Stockist Code Then Try To Run.")
            If wM = 1 Then
                G_con.Close()
                G_DtoleCon.Close()
            End If
            Return
        End If

        ' DefaultButton2 makes No the default button, so pressing Enter cancels the run. The
        ' financial-year bounds are read from whatever record Mytable1000_ is positioned on, and
        ' each is pushed out by one day before a dialog is shown modally.
        If wM = 0 Then
            msgf = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
            If msgf = MsgBoxResult.No Then Exit Sub
            cdt1 = Mytable1000_.Fields("yearfrom").Value
            cdt1 = cdt1.AddDays(-1)
            cdt2 = Mytable1000_.Fields("yearto").Value
            cdt2 = cdt2.AddDays(1)

            Dialog.ShowDialog()
        Else
            cdt1 = aFromDate
            cdt2 = aToDate
        End If
        ' JoinStr is overwritten and then cleared in the next few steps, so the stockist code is
        ' kept here and copied back into JoinStr once the outlet search has finished.
        Dim StockistCode As String = JoinStr
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            JoinStr = IIf(IsDBNull(Mytable307_.Fields("batchno").Value) = True, "", Mytable307_.Fields("batchno").Value)
        End If

        JoinStr = ""

        ' The string literal is converted to a Date for the comparison. When cdt2 is later, the
        ' method returns silently: no message is shown, no file is deleted and no file is written.
        If cdt2 > "16/06/2020" Then
            Exit Sub
        End If
        CoName = WArea

        ' Every record of Mytable307_ is deleted, walking from the first record to EOF. This
        ' happens before any export work, so it happens even if a later step fails.
        If Mytable307_.RecordCount > 0 Then

            Mytable307_.MoveFirst()

            Do While Not Mytable307_.EOF
                Mytable307_.Delete()
                Mytable307_.MoveNext()
            Loop
        End If

        Dim sdt1, sdt2 As String
        sdt1 = ""
        sdt2 = ""
        ToDat = ""
        FrDat = ""
        dd1 = ""
        dd2 = ""
        yy2 = ""
        mm2 = ""
        ' The file names use cdt1's day together with cdt2's day, month and two-digit year; cdt1's
        ' month and year play no part. For example, with cdt1 on the 5th and cdt2 on the 20th of
        ' month 07 in a year ending 21, the stem is 05200721, which gives S05200721.txt,
        ' P05200721.txt, C05200721.txt and PC05200721.txt.
        dd1 = Format(cdt1, "dd")
        If dd1.Trim.Length < 2 Then
            dd1 = "0" & dd1
        End If
        dd2 = Format(cdt2, "dd")
        If dd2.Trim.Length < 2 Then
            dd2 = "0" & dd2
        End If
        mm2 = Format(cdt2, "MM")
        If mm2.Trim.Length < 2 Then
            mm2 = "0" & mm2
        End If

        yy2 = Format(cdt2, "yy")
        If yy2.Trim.Length < 2 Then
            yy2 = "0" & yy2
        End If
        '--------------Start Data Upload In File Format------------------
        sdt1 = "S" & dd1 & dd2 & mm2 & yy2 & ".txt"
        ' The S file takes the H1/H2/H3 blocks, the P file takes sale and return bill lines, the C
        ' file takes customers and the PC file takes the pin-code lines. The same stem, prefixed
        ' with S, names the zip at the end.
        sdt2 = "P" & dd1 & dd2 & mm2 & yy2 & ".txt"
        Dim cdt3 As String = "C" & dd1 & dd2 & mm2 & yy2 & ".txt"
        Dim pcdt1 As String = "PC" & dd1 & dd2 & mm2 & yy2 & ".txt"

        ' Old copies are removed first. If a later write is skipped by On Error Resume Next, the
        ' zip then fails to find the file rather than silently shipping one left over from an
        ' earlier run with the same name.
        If System.IO.File.Exists(WArea & "\" & sdt1) Then
            System.IO.File.Delete(WArea & "\" & sdt1)
        End If
        If System.IO.File.Exists(WArea & "\" & sdt2) Then
            System.IO.File.Delete(WArea & "\" & sdt2)
        End If
        If System.IO.File.Exists(WArea & "\" & cdt3) Then
            System.IO.File.Delete(WArea & "\" & cdt3)
        End If
        If System.IO.File.Exists(WArea & "\" & pcdt1) Then
            System.IO.File.Delete(WArea & "\" & pcdt1)
        End If
        SQLSTR = "select company.* from company"
        ' Only the name field of the first company record is read; it becomes Fname, and then FN
        ' for the outlet-name search below.
        Rtbl.Open(SQLSTR, G_con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
        Fname = Rtbl.Fields("name").Value
        Rtbl.Close()

        ' Entries 1 to 85 are the ones searched; element 0 and everything above 85 are never
        ' assigned.
        Dim FileName(200) As Object
        FileName(1) = "EXAMPLE OUTLET 1"
        FileName(2) = "EXAMPLE OUTLET 2"
        FileName(3) = "EXAMPLE OUTLET 3"
        FileName(4) = "EXAMPLE OUTLET 4"
        FileName(5) = "EXAMPLE OUTLET 5"
        FileName(6) = "EXAMPLE OUTLET 6"
        FileName(7) = "EXAMPLE OUTLET 7"
        FileName(8) = "EXAMPLE OUTLET 8"
        FileName(9) = "EXAMPLE OUTLET 9"
        FileName(10) = "EXAMPLE OUTLET 10"
        FileName(11) = "EXAMPLE OUTLET 11"
        FileName(12) = "EXAMPLE OUTLET 12"
        FileName(13) = "EXAMPLE OUTLET 13"
        FileName(14) = "EXAMPLE OUTLET 14"
        FileName(15) = "EXAMPLE OUTLET 15"
        FileName(16) = "EXAMPLE OUTLET 16"
        FileName(17) = "EXAMPLE OUTLET 17"
        FileName(18) = "EXAMPLE OUTLET 18"
        FileName(19) = "EXAMPLE OUTLET 19"
        FileName(20) = "EXAMPLE OUTLET 20"
        FileName(21) = "EXAMPLE OUTLET 21"
        FileName(22) = "EXAMPLE OUTLET 22"
        FileName(23) = "EXAMPLE OUTLET 23"
        FileName(24) = "EXAMPLE OUTLET 24"
        FileName(25) = "EXAMPLE OUTLET 25"
        FileName(26) = "EXAMPLE OUTLET 26"
        FileName(27) = "EXAMPLE OUTLET 27"
        FileName(28) = "EXAMPLE OUTLET 28"
        FileName(29) = "EXAMPLE OUTLET 29"
        FileName(30) = "EXAMPLE OUTLET 30"
        FileName(31) = "EXAMPLE OUTLET 31"
        FileName(32) = "EXAMPLE OUTLET 32"
        FileName(33) = "EXAMPLE OUTLET 33"
        FileName(34) = "EXAMPLE OUTLET 34"
        FileName(35) = "EXAMPLE OUTLET 35"
        FileName(36) = "EXAMPLE OUTLET 36"
        FileName(37) = "EXAMPLE OUTLET 37"
        FileName(38) = "EXAMPLE OUTLET 38"
        FileName(39) = "EXAMPLE OUTLET 39"
        FileName(40) = "EXAMPLE OUTLET 40"
        FileName(41) = "EXAMPLE OUTLET 41"
        FileName(42) = "EXAMPLE OUTLET 42"
        FileName(43) = "EXAMPLE OUTLET 43"
        FileName(44) = "EXAMPLE OUTLET 44"
        FileName(45) = "EXAMPLE OUTLET 45"
        FileName(46) = "EXAMPLE OUTLET 46"
        FileName(47) = "EXAMPLE OUTLET 47"
        FileName(48) = "EXAMPLE OUTLET 48"
        FileName(49) = "EXAMPLE OUTLET 49"
        FileName(50) = "EXAMPLE OUTLET 50"
        FileName(51) = "EXAMPLE OUTLET 51"
        FileName(52) = "EXAMPLE OUTLET 52"
        FileName(53) = "EXAMPLE OUTLET 53"
        FileName(54) = "EXAMPLE OUTLET 54"
        FileName(55) = "EXAMPLE OUTLET 55"
        FileName(56) = "EXAMPLE OUTLET 56"
        FileName(57) = "EXAMPLE OUTLET 57"
        FileName(58) = "EXAMPLE OUTLET 58"
        FileName(59) = "EXAMPLE OUTLET 59"
        FileName(60) = "EXAMPLE OUTLET 60"
        FileName(61) = "EXAMPLE OUTLET 61"
        FileName(62) = "EXAMPLE OUTLET 62"
        FileName(63) = "EXAMPLE OUTLET 63"
        FileName(64) = "EXAMPLE OUTLET 64"
        FileName(65) = "EXAMPLE OUTLET 65"
        FileName(66) = "EXAMPLE OUTLET 66"
        FileName(67) = "EXAMPLE OUTLET 67"
        FileName(68) = "EXAMPLE OUTLET 68"
        FileName(69) = "EXAMPLE OUTLET 69"
        FileName(70) = "EXAMPLE OUTLET 70"
        FileName(71) = "EXAMPLE OUTLET 71"
        FileName(72) = "EXAMPLE OUTLET 72"
        FileName(73) = "EXAMPLE OUTLET 73"
        FileName(74) = "EXAMPLE OUTLET 74"
        FileName(75) = "EXAMPLE OUTLET 75"
        FileName(76) = "EXAMPLE OUTLET 76"
        FileName(77) = "EXAMPLE OUTLET 77"
        FileName(78) = "EXAMPLE OUTLET 78"
        FileName(79) = "EXAMPLE OUTLET 79"
        FileName(80) = "EXAMPLE OUTLET 80"
        FileName(81) = "EXAMPLE OUTLET 81"
        FileName(82) = "EXAMPLE OUTLET 82"
        FileName(83) = "EXAMPLE OUTLET 83"
        FileName(84) = "EXAMPLE OUTLET 84"
        FileName(84) = "EXAMPLE OUTLET 85"
        FileName(85) = "EXAMPLE OUTLET 86"

        FN = Fname
        ' SK_FindString is tried against each entry in turn, and the loop leaves at the first
        ' entry for which it returns True. If nothing matches, findok is False after the loop.
        For int1 = 1 To 85
            findok = SK_FindString(FileName(int1), FN)
            If findok Then Exit For
            If JoinStr <> "" Then MsgBox("Database found  sucessfully")
        Next
        ' From this point JoinStr holds the stockist code read from ExportDetail_AI again, and the
        ' customer rows and every H line use it.
        JoinStr = StockistCode
        If findok = False Then

        End If
        ToDat = ""
        FrDat = ""

        ' Builds an #MM-dd-yyyy# literal from the Date with a fixed format, so the machine's
        ' regional short date format does not change it.
        FrDat = "#" & Format(cdt1, "MM-dd-yyyy") & "#"
        ToDat = "#" & Format(cdt2, "MM-dd-yyyy") & "#"

        Str2 = ""
        ' Lists every product that has at least one sale line in the period, left-joined to its
        ' stock rows. A product therefore appears once for each stock batch, or once with null
        ' batch columns if it has no stock row. The table serves only as the pno1-plus-batch
        ' lookup for expiry dates in the P and PC loops.
        Str2 = "Select product.*,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from  (product  left join stock As s On product.pno1=s.pno1) where product.pno1 In  (Select saledetail.pno1 from saledetail where invno In  (select sale.invno from sale where (invdate >= " & FrDat & " And  sale.invdate<" & ToDat & ")))"
        dtInvoices = mpReturnDatatable(Str2, G_DtoleCon)

        Str1 = ""
        ' Gives one row per sale line whose invoice date is on or after cdt1 and strictly before
        ' cdt2, so invoices dated on cdt2 itself are left out. This table drives the sale lines of
        ' the P file, the PC file and the T3 block.
        Str1 = "Select saledetail.* from saledetail where invno In (Select sale.invno from sale where invdate >= " & FrDat & " And  sale.invdate<" & ToDat & ")"
        dt = mpReturnDatatable(Str1, G_DtoleCon)

        ' The Wait form's progress bar runs from 0 to the row count of the table being processed,
        ' and each loop sets it to its current index. DoEvents lets the form repaint between
        ' phases.
        Wait.Show()
        Dim i8 As Integer = 0
        Wait.ProgressBar1.Maximum = dt.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Data..."

        pcode = ""
        pno1 = ""
        DocNo = ""
        DocDate = ""
        Qty = ""
        freeAMT = ""
        Rate = ""
        Amount = ""
        Batch = ""
        ExpDat = ""
        GST1 = ""
        TP1 = ""
        Str2 = ""
        Dim dtexpdate As DataRow()
        Dim cdate1 As Date
        Dim cdate2 As Date
        dthead2 = New System.Text.StringBuilder
        ' This header names the twelve pipe-separated columns of each P line; the return lines
        ' written later use the same layout.
        TP1 = "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType"

        Application.DoEvents()

        dthead2.AppendLine(TP1)
        i8 = 0

        Do While i8 < dt.Rows.Count

            Wait.ProgressBar1.Value = i8
            DocNo = dt.Rows(i8)("invno").ToString
            ' ADO Find searches forward from the current row, so MoveFirst is needed for every
            ' lookup. If no invoice matches, the cursor sits at EOF and reading Fields raises an
            ' error that is skipped, so pcode keeps the previous line's value.
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & DocNo & "'")

            pcode = Mytable5_.Fields("pcode").Value.ToString()
            pno1 = dt.Rows(i8)("pno1").ToString

            If IsDBNull(Mytable5_.Fields("invdate").Value) Then

                DocDate = ""
            Else
                ' BillDate is written as ddMMyyyy with no padding, and an invoice with a null date
                ' gets an empty field.
                DocDate = Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy")

            End If
            Qty = dt.Rows(i8)("quantity").ToString
            freeAMT = dt.Rows(i8)("freequantity").ToString
            Rate = dt.Rows(i8)("rate").ToString
            Amount = dt.Rows(i8)("amount").ToString
            Batch = dt.Rows(i8)("batchno").ToString

            ExpDat = ""
            ' pno1 is compared as a number and batchno as quoted text. Only the first matching
            ' product/batch row is used. When there is no match, ExpDat stays empty.
            dtexpdate = dtInvoices.Select("pno1=" & pno1.ToString + " and batchno='" & Batch & "'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("expdate")) Then
                    ExpDat = ""
                Else
                    cdate1 = Nothing
                    cdate2 = Nothing
                    cdate2 = CDate(dtexpdate(0)("expdate"))
                    ' The expiry is moved to the last day of its month before formatting. For
                    ' example, any day in month 02 of a leap year becomes day 29, so the field
                    ' reads 2902 followed by the four-digit year.
                    cdate1 = New Date(cdate2.Year, cdate2.Month, DateTime.DaysInMonth(cdate2.Year, cdate2.Month))
                    ExpDat = Format(cdate1, "ddMMyyyy")

                End If
            End If
            TaxPer = ""
            TaxPer = dt.Rows(i8)("taxper").ToString
            ' GST is the sum of the percent column over every Mytable70_ row whose taxname equals
            ' the line's taxper. Two matching rows of 9 and 9 give 18, and an empty taxper gives
            ' "0". Clearing the Filter afterwards puts all rows back for the next lookup.
            If TaxPer = "" Then
                GST1 = CStr(0)
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & TaxPer & "'"
                TRET = 0
                Do While Mytable70_.EOF = False
                    TRET = TRET + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                GST1 = TRET.ToString()
            End If

            TP1 = "S"

            ' PadRight only adds spaces up to the given width and never cuts a value, so a longer
            ' value makes its column wider. BillDate, ExpiryDate and GST are not padded at all.
            ' Every sale line ends with TranType S.
            Str2 = pcode.PadRight(15) & "|" & pno1.PadRight(50) & "|" & DocNo.PadRight(20) & "|" & DocDate & "|" & Qty.PadRight(100) & "|" & freeAMT.PadRight(100) & "|" & Rate.PadRight(8) & "|" & Amount.PadRight(50) & "|" & Batch.PadRight(50) & "|" & ExpDat & "|" & GST1 & "|" & TP1.PadRight(1)

            dthead2.AppendLine(Str2)
            Str2 = ""
            i8 += 1
        Loop

        ' Write the string to the file.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt2, dthead2.ToString(), False)
        MsgBox("Sale Txt File Completed sucessfully")
        ' The builder is emptied so that the append below writes only the return lines and does
        ' not repeat the sale lines.
        dthead2.Clear()

        Str2 = ""
        dtcredit = New DataTable
        Str1 = ""
        ' Takes return lines from credit notes dated in the same half-open range and leaves out
        ' lines whose status is P. The vbCrLf only splits the SQL text across two lines.
        Str1 = "select creditdetail.* from creditdetail where status not in('P') and creditno in (select credit.creditno from credit" & vbCrLf & "            where creditdate >= " & FrDat & " And  credit.creditdate<" & ToDat & ")"
        dtcredit = mpReturnDatatable(Str1, G_DtoleCon)
        Wait.ProgressBar1.Maximum = dtcredit.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Data(Sales Return)..."

        i8 = 0
        TP1 = ""

        Do While i8 < dtcredit.Rows.Count

            Wait.ProgressBar1.Value = i8
            ' The same MoveFirst and Find pattern as for sales, here over Mytable18_ keyed by
            ' creditno. A missing note again leaves pcode and DocDate holding the previous row's
            ' values.
            DocNo = dtcredit.Rows(i8)("creditno").ToString
            Mytable18_.MoveFirst()
            Mytable18_.Find("creditno='" & DocNo & "'")

            pcode = Mytable18_.Fields("pcode").Value.ToString()
            pno1 = dtcredit.Rows(i8)("pno1").ToString
            If IsDBNull(Mytable18_.Fields("creditdate").Value) Then

                DocDate = ""
            Else
                DocDate = Format(Mytable18_.Fields("creditdate").Value, "ddMMyyyy")

            End If
            Qty = dtcredit.Rows(i8)("quantity").ToString
            freeAMT = dtcredit.Rows(i8)("quantityfree").ToString
            ' Return lines read their free quantity and rate from quantityfree and rate1, not the
            ' freequantity and rate columns used for sale lines.
            Rate = dtcredit.Rows(i8)("rate1").ToString
            Amount = dtcredit.Rows(i8)("amount").ToString
            Batch = dtcredit.Rows(i8)("batchno").ToString
            ExpDat = ""
            dtexpdate = dtInvoices.Select("pno1=" & pno1.ToString + " and batchno='" & Batch & "'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("expdate")) Then
                    ExpDat = ""
                Else
                    cdate1 = Nothing
                    cdate2 = Nothing
                    cdate2 = CDate(dtexpdate(0)("expdate"))
                    cdate1 = New Date(cdate2.Year, cdate2.Month, DateTime.DaysInMonth(cdate2.Year, cdate2.Month))
                    ExpDat = Format(cdate1, "ddMMyyyy")

                End If
            End If

            TaxPer = ""
            TaxPer = dtcredit.Rows(i8)("taxtype").ToString
            If TaxPer = "" Then
                GST1 = CStr(0)
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & TaxPer & "'"
                TRET = 0
                Do While Mytable70_.EOF = False
                    TRET = TRET + Mytable70_.Fields("percent").Value

                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                GST1 = TRET.ToString()
            End If

            ' A return's TranType is its status, except that F is written as N. Any other status,
            ' including an empty one, passes through unchanged.
            TP1 = dtcredit.Rows(i8)("status").ToString
            If TP1.ToUpper = "F" Then
                S_ = "N"

            Else
                S_ = TP1
            End If

            Str2 = pcode.PadRight(15) & "|" & pno1.PadRight(50) & "|" & DocNo.PadRight(20) & "|" & DocDate & "|" & Qty.PadRight(100) & "|" & freeAMT.PadRight(100) & "|" & Rate.PadRight(8) & "|" & Amount.PadRight(50) & "|" & Batch.PadRight(50) & "|" & ExpDat & "|" & GST1 & "|" & S_
            dthead2.AppendLine(Str2)

            Str2 = ""
            i8 += 1
        Loop

        ' Write the string to the file.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt2, dthead2.ToString(), True)

        ' The pin-code pass walks the same sale lines in dt and then the same return lines, but
        ' each line is keyed by the buyer's pin code instead of the buyer code and bill.
        Wait.ProgressBar1.Maximum = dt.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Pin Code Wise Sales Data..."

        Dim vare1 As String = ""
        Dim vare2 As String = ""
        Dim vare3 As String = ""
        Dim vare4 As String = ""
        Dim vare5 As String = ""
        Dim vare6 As String = ""
        Dim vare7 As String = ""
        Dim vare8 As String = ""
        Dim vare9 As String = ""
        Dim vare10 As String = ""
        Dim vare11 As String = ""
        Dim vare12 As String = ""
        Dim vare13 As String = ""
        Dim vare14 As String = ""
        Dim DtheadPC As New System.Text.StringBuilder

        vare13 = "Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType"

        Application.DoEvents()
        DtheadPC.AppendLine(vare13)
        i8 = 0
        Do While i8 < dt.Rows.Count

            Wait.ProgressBar1.Value = i8
            vare4 = dt.Rows(i8)("invno").ToString
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & vare4 & "'")
            ' The party code found through the invoice is used to look up the pin code in
            ' Mytable3_. vare9 is then reused to hold the line amount.
            vare9 = Mytable5_.Fields("pcode").Value.ToString()
            Mytable3_.MoveFirst()
            ' pcode is compared without quotes, as a number. If no party matches, the pincode read
            ' fails and vare1 keeps the previous line's pin code.
            Mytable3_.Find("pcode=" & vare9)
            vare1 = Mytable3_.Fields("pincode").Value.ToString
            vare2 = dt.Rows(i8)("pno1").ToString

            vare6 = dt.Rows(i8)("quantity").ToString
            vare7 = dt.Rows(i8)("freequantity").ToString
            vare8 = dt.Rows(i8)("rate").ToString
            vare9 = dt.Rows(i8)("amount").ToString
            vare10 = dt.Rows(i8)("batchno").ToString

            vare11 = ""
            dtexpdate = dtInvoices.Select("pno1=" & vare2.ToString + " and batchno='" & vare10 & "'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("expdate")) Then
                    vare11 = ""
                Else
                    cdate1 = Nothing
                    cdate2 = Nothing
                    cdate2 = CDate(dtexpdate(0)("expdate"))
                    cdate1 = New Date(cdate2.Year, cdate2.Month, DateTime.DaysInMonth(cdate2.Year, cdate2.Month))
                    vare11 = Format(cdate1, "ddMMyyyy")

                End If
            End If

            TaxPer = ""
            TaxPer = dt.Rows(i8)("taxper").ToString
            If TaxPer = "" Then
                vare12 = CStr(0)
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & TaxPer & "'"
                TRET = 0

                Do While Mytable70_.EOF = False
                    TRET = TRET + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                vare12 = TRET.ToString()

            End If

            vare13 = ""
            vare13 = "S"

            vare14 = ""
            ' A PC line has eight fields: the pin code padded to 6, then product, quantities,
            ' batch, expiry, GST and TranType. Rate and amount are read above but are not part of
            ' the line.
            vare14 = vare1.PadRight(6) & "|" & vare2.PadRight(50) & "|" & vare6.PadRight(100) & "|" & vare7.PadRight(100) & "|" & vare10.PadRight(50) & "|" & vare11 & "|" & vare12 & "|" & vare13.PadRight(1)
            DtheadPC.AppendLine(vare14)
            vare14 = ""
            i8 += 1
        Loop
        ' The PC file is overwritten with the header and sale lines, and the builder is cleared so
        ' that the return block appended next stands alone.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & pcdt1, DtheadPC.ToString, False)
        DtheadPC.Clear()
        'Sale Return 
        vare14 = ""
        i8 = 0

        Wait.ProgressBar1.Maximum = dtcredit.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Pin Code Wise Sales Data(Sales Return)..."
        Dim vare15 As String = ""

        Do While i8 < dtcredit.Rows.Count

            Wait.ProgressBar1.Value = i8
            vare4 = dtcredit.Rows(i8)("creditno").ToString
            Mytable18_.MoveFirst()
            Mytable18_.Find("creditno='" & vare4 & "'")
            vare9 = Mytable18_.Fields("pcode").Value.ToString()
            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & vare9)
            vare1 = Mytable3_.Fields("pincode").Value.ToString
            vare2 = dtcredit.Rows(i8)("pno1").ToString

            vare6 = dtcredit.Rows(i8)("quantity").ToString
            vare7 = dtcredit.Rows(i8)("quantityfree").ToString
            vare8 = dtcredit.Rows(i8)("rate1").ToString
            vare9 = dtcredit.Rows(i8)("amount").ToString
            vare10 = dtcredit.Rows(i8)("batchno").ToString

            vare11 = ""
            dtexpdate = dtInvoices.Select("pno1=" & vare2.ToString + " and batchno='" & vare10 & "'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("expdate")) Then
                    vare11 = ""
                Else
                    cdate1 = Nothing
                    cdate2 = Nothing
                    cdate2 = CDate(dtexpdate(0)("expdate"))
                    cdate1 = New Date(cdate2.Year, cdate2.Month, DateTime.DaysInMonth(cdate2.Year, cdate2.Month))
                    vare11 = Format(cdate1, "ddMMyyyy")

                End If
            End If

            TaxPer = ""
            TaxPer = dtcredit.Rows(i8)("taxtype").ToString
            If TaxPer = "" Then
                vare12 = CStr(0)
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & TaxPer & "'"
                TRET = 0

                Do While Mytable70_.EOF = False
                    TRET = TRET + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                vare12 = TRET.ToString()

            End If
            ' The same status rule as in the P file applies: F becomes N and any other value is
            ' copied as it is.
            vare15 = dtcredit.Rows(i8)("status").ToString
            If vare15.ToUpper = "F" Then
                vare13 = "N"
            Else
                vare13 = vare15
            End If

            vare14 = ""
            vare14 = vare1.PadRight(6) & "|" & vare2.PadRight(50) & "|" & vare6.PadRight(100) & "|" & vare7.PadRight(100) & "|" & vare10.PadRight(50) & "|" & vare11 & "|" & vare12 & "|" & vare13.PadRight(1)
            DtheadPC.AppendLine(vare14)
            vare14 = ""
            i8 += 1
        Loop
        My.Computer.FileSystem.WriteAllText(WArea & "\" & pcdt1, DtheadPC.ToString, True)
        MsgBox("Pin Code Wise Txt sucessfully")
        '---------------------Start Customer Master -------------------

        Str3 = ""
        ' IN on the sale subquery returns each party once, however many invoices it has in the
        ' period. Parties that only have returns in the period are not included.
        Str3 = "select party.* from party where pcode in (select sale.pcode from sale where (invdate >= " & FrDat & " And  sale.invdate<" & ToDat & "))"

        dtcust = mpReturnDatatable(Str3, G_DtoleCon)

        Wait.Show()
        Dim i3 As Integer = 0
        Wait.ProgressBar1.Maximum = dtcust.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Customer Master Data..."
        CPCODE = ""
        CPNAME = ""
        add1 = ""
        add2 = ""
        add3 = ""
        City = ""
        Stn = ""
        Area = ""
        pin = ""
        pnn = ""
        ph1 = ""
        Ph2 = ""
        vat = ""
        dlno = ""
        Dim Dlno2 As String
        Dlno2 = ""

        Dim Str7 As String

        Dim sb As New System.Text.StringBuilder
        Str7 = "UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN"

        Application.DoEvents()
        sb.AppendLine(Str7)

        i3 = 0
        Do While i3 < dtcust.Rows.Count
            Wait.ProgressBar1.Value = i3
            CPCODE = dtcust.Rows(i3)("pcode")
            CPNAME = dtcust.Rows(i3)("pname").ToString()
            add1 = IIf(IsDBNull(dtcust.Rows(i3)("address1")), "", dtcust.Rows(i3)("address1").ToString())
            ' The three address lines are cut to 50 characters and then padded to 100, so each of
            ' these columns is exactly 100 characters wide.
            If add1.Length > 50 Then add1 = add1.Substring(0, 50)
            add2 = IIf(IsDBNull(dtcust.Rows(i3)("address2")), "", dtcust.Rows(i3)("address2").ToString())
            If add2.Length > 50 Then add2 = add2.Substring(0, 50)
            add3 = IIf(IsDBNull(dtcust.Rows(i3)("address3")), "", dtcust.Rows(i3)("address3").ToString())
            If add3.Length > 50 Then add3 = add3.Substring(0, 50)
            City = IIf(IsDBNull(dtcust.Rows(i3)("city")), "", dtcust.Rows(i3)("city").ToString())
            Stn = IIf(IsDBNull(dtcust.Rows(i3)("state")), "", dtcust.Rows(i3)("state").ToString())
            ' The Area column repeats the city value, and the Email column is filled from the
            ' variable vat.
            Area = IIf(IsDBNull(dtcust.Rows(i3)("city")), "", dtcust.Rows(i3)("city").ToString())
            pin = IIf(IsDBNull(dtcust.Rows(i3)("pincode")), "", dtcust.Rows(i3)("pincode").ToString())
            pnn = IIf(IsDBNull(dtcust.Rows(i3)("contactperson")), "", dtcust.Rows(i3)("contactperson").ToString())
            ph1 = IIf(IsDBNull(dtcust.Rows(i3)("phone1")), "", dtcust.Rows(i3)("phone1").ToString())
            Ph2 = IIf(IsDBNull(dtcust.Rows(i3)("phone2")), "", dtcust.Rows(i3)("phone2").ToString())
            vat = IIf(IsDBNull(dtcust.Rows(i3)("email")), "", dtcust.Rows(i3)("email").ToString())
            dlno = dtcust.Rows(i3)("dlno").ToString()
            Dlno2 = dtcust.Rows(i3)("dlno2").ToString()
            Dim DL3 As String = ""
            Dim DL4 As String = ""
            Dim DL5 As String = ""
            Dim DL6 As String = ""
            Dim PAN As String = dtcust.Rows(i3)("pancardno").ToString()
            Dim GSTN As String = dtcust.Rows(i3)("bstno").ToString()

            Str7 = ""
            ' Each row begins with the stockist code as UserId. DrugLic3 to DrugLic6 are always
            ' blank, and PAN and GSTN come from pancardno and bstno.
            Str7 = JoinStr.PadRight(10) & "|" & CPCODE.PadRight(20) & "|" & CPNAME.PadRight(50) & "|" & add1.PadRight(100) & "|" & add2.PadRight(100) & "|" & add3.PadRight(100) & "|" & City.PadRight(50) & "|" & Stn.PadRight(50) & "|" & Area.PadRight(50) & "|" & pin.PadRight(10) & "|" & pnn.PadRight(50) & "|" & ph1.PadRight(100) & "|" & Ph2.PadRight(100) & "|" & vat.PadRight(100) & "|" & dlno.PadRight(20) & "|" & Dlno2.PadRight(20) & "|" & DL3.PadRight(20) & "|" & DL4.PadRight(20) & "|" & DL5.PadRight(20) & "|" & DL6.PadRight(20) & "|" & PAN.PadRight(20) & "|" & GSTN.PadRight(20)
            sb.AppendLine(Str7)

            Str2 = ""
            i3 = i3 + 1
        Loop

        ' Write the string to the file.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & cdt3, sb.ToString(), False)

        '-----------------End Customer-----------------------------

        '----------Start Stock Report

        Dim Str11 As String = ""
        ' This is the same query that filled dtInvoices. Here its rows drive the T2 block, one row
        ' per product and stock batch.
        Str11 = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from  (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in  (select saledetail.pno1 from saledetail where invno in  (select sale.invno from sale where (invdate  >= " & FrDat & " And  sale.invdate<" & ToDat & ")))"

        dtstock = mpReturnDatatable(Str11, G_DtoleCon)
        Dim dtbatch As New DataTable

        ' This query has no date filter, so it spans every sale line on file. It yields one row
        ' per product and stock batch that has been sold, however many invoices carried it.
        Dim SQteSTR As String = "select distinct product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname as CompanyName,product.company,  stock.batchno,stock.salerate as pts, stock.traderate as ptr,stock.mrp as smrp,stock.expdate from ((((sale inner join saledetail on sale.invno=saledetail.invno) " &
                          " inner join stock on saledetail.pno1=stock.pno1 And saledetail.batchno=stock.batchno) " &
                          " inner join product on saledetail.pno1=product.pno1) " &
                          " left join party on product.company=party.pcode)"
        dtbatch = mpReturnDatatable(SQteSTR, G_DtoleCon)
        ' Each batch row is turned into pno1 immediately followed by batchno, and the results are
        ' joined into one quoted list. For example, rows (12, B1) and (15, X9) give '12B1','15X9'.
        Dim sstr_pno1batch As String = String.Join("','", dtbatch.Rows.Cast(Of Object).[Select](Function(row) row("PNO1").ToString & row("batchno")).ToArray())

        sstr_pno1batch = "'" & sstr_pno1batch & "'"

        dssale = New DataSet
        dsstock = New DataSet

        Wait.Show()
        Dim i10 As Integer = 0
        Wait.ProgressBar1.Maximum = dtbatch.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER1..."
        CPNAME = ""
        CPCODE = ""
        FromDate = ""
        ToDate = ""
        CRDT1 = ""
        CRDT2 = ""
        Str1 = ""
        S_ = ""
        pno1 = ""
        PName = ""
        QCODE = ""
        PRDT1 = ""
        PRDT2 = ""
        SNo1 = ""
        CRNO = ""
        PR_ = ""
        CT1 = ""
        PR1 = ""
        BT1 = ""
        Bbl1 = ""
        BT2 = ""
        Dn1 = ""
        GST1 = ""
        BfName = ""
        pur1 = ""
        Dn3 = ""
        Dn4 = ""
        BB = ""
        CQty = ""
        By_ = ""
        Dim sb1 As New System.Text.StringBuilder

        Str11 = "Header1|FormatVersion|StockistCode|FromDate|ToDate"

        FromDate = Format(cdt1, "ddMMyyyy")
        ToDate = Format(cdt2, "ddMMyyyy")
        Str11 = ""
        ' The H1 line reads H1|1|, then the stockist code padded to 10, then both period bounds as
        ' ddMMyyyy.
        Str11 = "H1" & "|" & "1" & "|" & JoinStr.PadRight(10) & "|" & FromDate.PadRight(8) & "|" & ToDate.PadRight(8)
        sb1.AppendLine(Str11)
        PName = "Transactionrow|SrNo|Companycode|Companyname|Itemcode|Itemname|PACK|UPC|PTS|PTR|MRP|Openingstock|SalesQty|Bonusqty|SalesReturn|ExpiryIn|GST|HSNCode|PurchasesorReciepts|Purchasereturn|Expiryout|Adjustments|ClosingStock|InstitutionalSales"
        Application.DoEvents()
        i10 = 0
        PK = 0
        ' One T1 candidate is built for each distinct sold product batch in dtbatch.
        Do While i10 < dtbatch.Rows.Count
            Wait.ProgressBar1.Value = i10
            QCODE = "T1"
            ' SrNo is the row's position in dtbatch, set before the activity test below. Batches
            ' that are skipped therefore leave gaps in the numbering.
            SNo1 = (i10 + 1)

            CPNAME = dtbatch.Rows(i10)("companyname").ToString
            CPCODE = dtbatch.Rows(i10)("company").ToString

            S_ = ""
            S_ = dtbatch.Rows(i10)("batchno").ToString
            CRNO = dtbatch.Rows(i10)("pno1").ToString
            PK = dtbatch.Rows(i10)("PNO1").ToString
            PR_ = dtbatch.Rows(i10)("pname").ToString
            ' Str puts a leading space in front of a non-negative number and LTrim removes it. For
            ' example, pack1 10 and pack2 1 give 10x1.
            PRDT1 = LTrim(Str(dtbatch.Rows(i10)("pack1").ToString)) + "x" + LTrim(Str(dtbatch.Rows(i10)("pack2").ToString))
            PRDT2 = dtbatch.Rows(i10)("pno").ToString
            CRDT1 = LTrim(Str(dtbatch.Rows(i10)("pts").ToString))
            CRDT2 = dtbatch.Rows(i10)("ptr").ToString
            CT1 = LTrim(Str(dtbatch.Rows(i10)("smrp").ToString))
            ' Opening stock is the batch's stock at the start of cdt1.
            PR1 = ReturnOpeningStock_Oledb(Val(dtbatch.Rows(i10)("pNO1").ToString), cdt1, G_con.ConnectionString, "", "'" & S_.Replace("'", "''") & "'")
            Str1 = ""
            ' The eight UNION branches label their totals with tp: sales with separate free
            ' quantity, returns, returns with status E, purchases, debit notes, breakage, shortage
            ' and surplus. Each is over the period for this pno1 only, not for the batch. Each
            ' branch is an aggregate without GROUP BY, so it returns one row even when nothing
            ' matches, with a null sum.
            Str1 = "SELECT 'sale' as tp,sum(saledetail.quantity) as qt1, sum(freequantity) As Fqt1 from sale inner join saledetail on sale.invno=saledetail.invno where (invdate >=" & FrDat & " And  sale.invdate<" & ToDat & ") and saledetail.pno1 = " & LTrim(Str(PK)) & " union  Select 'credit' as tp, sum(quantity+quantityfree) As qt1, 0 As Fqt1 from credit inner join creditdetail on credit.creditno=creditdetail.creditno where (credit.creditdate >=" & FrDat & " And  credit.creditdate<" & ToDat & ") And pno1 = " & LTrim(Str(PK)) & " union  Select 'ExiparyIn' as tp, sum(quantity+quantityfree) As qt1, 0 As Fqt1 from creditdetail where creditno In (Select credit.creditno from credit where (credit.creditdate >=" & FrDat & " And  credit.creditdate<" & ToDat & ")) And pno1 = " & LTrim(Str(PK)) & " And status='E' union  Select 'PurchaseQty' as tp, sum(qtybilled+qtyfree) As qt1, 0 As Fqt1 from purchasedetail where sno In (Select purchase.sno from purchase where (sdate >=" & FrDat & " And  purchase.sdate<" & ToDat & ")) And pno1 = " & LTrim(Str(PK)) & " union  Select 'dbnoteorPurReturn' as tp, sum(quantity+quantityfree) As qt1, 0 As Fqt1 from debitdetail inner join debit On debitdetail.creditno = debit.creditno where debit.creditno In (Select debit.creditno from debit where (creditdate >=" & FrDat & " And  creditdate<" & ToDat & ")) And pno1 = " & LTrim(Str(PK)) & " union  Select 'ExiparyOut' as tp, sum(quantity+freequantity) As qt1, 0 As Fqt1 from breakagedetail inner join breakage On breakagedetail.invno = breakage.invno  where breakage.invno In (Select breakage.invno from breakage  where (invdate >=" & FrDat & " And  invdate<" & ToDat & ")) And pno1 = " & LTrim(Str(PK)) & " union  Select 'ShortageQty' as tp, sum(quantity+freequantity) As qt1, 0 As Fqt1 from shortagedetail inner join shortage On shortagedetail.invno = shortage.invno   where shortage.invno In (Select shortage.invno from shortage    where (invdate >=" & FrDat & " And invdate <" & ToDat & ")) And pno1 = " & LTrim(Str(PK)) & " union  Select 'SurplsQty' as tp, sum(quantity+freequantity) As qt1, 0 As Fqt1 from surplusdetail inner join surplus On surplusdetail.invno = surplus.invno  where surplus.invno In (Select surplus.invno from surplus  where (invdate >=" & FrDat & " And  invdate<" & ToDat & ")) And pno1 = " & LTrim(Str(PK))
            pkdt = mpReturnDatatable(Str1, G_DtoleCon)

            Dim paa As Integer = 0
            dtexpdate = Nothing

            ' A null sum is written as "0". paa becomes 1 as soon as any category's total is above
            ' zero, and only then is the batch written as a T1 line.
            dtexpdate = pkdt.Select("tp='sale'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("qt1")) = False Then
                    BT1 = dtexpdate(0)("qt1").ToString
                Else
                    BT1 = "0"
                End If
                'Bonus calculate with qty
                If IsDBNull(dtexpdate(0)("Fqt1")) = False Then
                    Bbl1 = dtexpdate(0)("Fqt1").ToString

                Else
                    Bbl1 = "0"
                End If
                If paa = 0 Then
                    If BT1 > 0 Then
                        paa = 1
                    End If
                End If
            End If
            dtexpdate = Nothing
            dtexpdate = pkdt.Select("tp='credit'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("qt1")) = False Then
                    BT2 = dtexpdate(0)("qt1").ToString
                Else
                    BT2 = "0"
                End If

                ' Every branch except sale returns Fqt1 as 0, so Bonusqty ends up equal to the
                ' sale free quantity. A null Fqt1 in a later branch would reset it to "0".
                If IsDBNull(dtexpdate(0)("Fqt1")) = False Then
                    Bbl1 = (Val(Bbl1) + Val(dtexpdate(0)("Fqt1").ToString)).ToString

                Else
                    Bbl1 = "0"
                End If
                If paa = 0 Then
                    If BT2 > 0 Then
                        paa = 1
                    End If
                End If

            End If

            dtexpdate = Nothing
            dtexpdate = pkdt.Select("tp='ExiparyIn'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("qt1")) = False Then

                    Dn1 = dtexpdate(0)("qt1").ToString
                Else

                    Dn1 = "0"
                End If
                If IsDBNull(dtexpdate(0)("Fqt1")) = False Then
                    Bbl1 = (Val(Bbl1) + Val(dtexpdate(0)("Fqt1").ToString)).ToString

                Else
                    Bbl1 = "0"
                End If
                If paa = 0 Then
                    If Dn1 > 0 Then
                        paa = 1
                    End If
                End If

            End If
            dtexpdate = Nothing
            dtexpdate = pkdt.Select("tp='PurchaseQty'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("qt1")) = False Then
                    pur1 = dtexpdate(0)("qt1").ToString
                Else
                    pur1 = "0"
                End If
                If IsDBNull(dtexpdate(0)("Fqt1")) = False Then
                    Bbl1 = (Val(Bbl1) + Val(dtexpdate(0)("Fqt1").ToString)).ToString

                Else
                    Bbl1 = "0"
                End If
                If paa = 0 Then
                    If pur1 > 0 Then
                        paa = 1
                    End If
                End If

            End If

            dtexpdate = Nothing
            dtexpdate = pkdt.Select("tp='dbnoteorPurReturn'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("qt1")) = False Then
                    Dn3 = dtexpdate(0)("qt1").ToString
                Else
                    Dn3 = "0"
                End If
                If IsDBNull(dtexpdate(0)("Fqt1")) = False Then
                    Bbl1 = (Val(Bbl1) + Val(dtexpdate(0)("Fqt1").ToString)).ToString
                Else
                    Bbl1 = "0"
                End If

                If paa = 0 Then
                    If Dn3 > 0 Then
                        paa = 1
                    End If
                End If

            End If
            dtexpdate = Nothing
            dtexpdate = pkdt.Select("tp='ExiparyOut'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("qt1")) = False Then
                    Dn4 = dtexpdate(0)("qt1").ToString
                Else
                    Dn4 = "0"
                End If

                If IsDBNull(dtexpdate(0)("Fqt1")) = False Then
                    Bbl1 = (Val(Bbl1) + Val(dtexpdate(0)("Fqt1").ToString)).ToString
                Else
                    Bbl1 = "0"
                End If

                If paa = 0 Then
                    If Dn4 > 0 Then
                        paa = 1
                    End If
                End If

            End If
            'Shortage And surplsQty    and Adjustment ==sh1 plus or minus
            Sh1 = "0"
            dtexpdate = Nothing
            dtexpdate = pkdt.Select("tp='ShortageQty'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("qt1")) = False Then
                    Sh1 = dtexpdate(0)("qt1").ToString
                Else
                    Sh1 = "0"
                End If
                If IsDBNull(dtexpdate(0)("Fqt1")) = False Then
                    Bbl1 = (Val(Bbl1) + Val(dtexpdate(0)("Fqt1").ToString)).ToString
                Else
                    Bbl1 = "0"
                End If

                If paa = 0 Then
                    If Sh1 > 0 Then
                        paa = 1
                    End If
                End If
            End If
            Sh2 = "0"
            dtexpdate = Nothing
            dtexpdate = pkdt.Select("tp='SurplsQty'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("qt1")) = False Then
                    Sh2 = dtexpdate(0)("qt1").ToString
                Else
                    Sh2 = "0"
                End If
                If IsDBNull(dtexpdate(0)("Fqt1")) = False Then
                    Bbl1 = (Val(Bbl1) + Val(dtexpdate(0)("Fqt1").ToString)).ToString
                Else
                    Bbl1 = "0"
                End If

                If paa = 0 Then
                    If Sh2 > 0 Then
                        paa = 1
                    End If
                End If
            End If
            TaxPer = ""
            ' GST comes from the product's saletax, summed over Mytable70_ in the same way as for
            ' the bill lines.
            TaxPer = dtbatch.Rows(i10)("SALETAX").ToString
            If TaxPer = "" Then
                GST1 = CStr(0)
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & TaxPer & "'"
                TRET = 0
                Do While Mytable70_.EOF = False
                    TRET = TRET + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                GST1 = TRET.ToString()
            End If

            BfName = dtbatch.Rows(i10)("ProdPack").ToString
            ' Adjustments is surplus minus shortage, with the strings converted to numbers for the
            ' subtraction. For example, surplus 5 and shortage 2 give 3, and the reverse gives -3.
            BB = ""
            'Adjustment
            BB = Sh2 - Sh1

            ' Closing stock is the batch's stock at the start of cdt2, the day the period excludes.
            CQty = ReturnOpeningStock_Oledb(Val(dtbatch.Rows(i10)("pNO1").ToString), cdt2, G_con.ConnectionString, "", "'" & S_.Replace("'", "''") & "'")
            ' InstitutionalSales is always written as 0.
            By_ = "0"

            ' A T1 line has 24 fields in the order set by the column list above. Batches with no
            ' movement in any category are left out, although their opening and closing stock were
            ' still calculated.
            If paa = 1 Then
                Str11 = QCODE.PadRight(2) & "|" & SNo1.PadRight(5) & "|" & CPCODE.PadRight(10) & "|" & CPNAME.PadRight(30) & "|" & CRNO.PadRight(10) & "|" & PR_.PadRight(40) & "|" & PRDT1.PadRight(10) & "|" & PRDT2.PadRight(16) & "|" & CRDT1.PadRight(9) & "|" & CRDT2.PadRight(9) & "|" & CT1.PadRight(9) & "|" & PR1.PadRight(6) & "|" & BT1.PadRight(6) & "|" & Bbl1.PadRight(6) & "|" & BT2.PadRight(6) & "|" & Dn1.PadRight(6) & "|" & GST1.PadRight(5) & "|" & BfName.PadRight(8) & "|" & pur1.PadRight(6) & "|" & Dn3.PadRight(6) & "|" & Dn4.PadRight(6) & "|" & BB.PadRight(6) & "|" & CQty.PadRight(6) & "|" & By_.PadRight(6)
                sb1.AppendLine(Str11)
            End If
            Str11 = ""
            i10 = i10 + 1
        Loop

        ' The S file is created here by overwriting; every later block, up to the final FF line,
        ' is appended in order.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt1, sb1.ToString(), False)
        MsgBox("Sales And Stock Header1 File Created sucessfully")
        '---------step7-------------
        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER1..."
        SNo1 = ""
        pno1 = ""
        Dim sb2 As New System.Text.StringBuilder
        Str11 = ""
        Str11 = "Footer1|COMPLETED"

        Application.DoEvents()
        i10 = 0

        Wait.ProgressBar1.Value = 10
        PRDT2 = "F1"
        PRDT1 = "COMPLETED"
        Str11 = ""
        ' The F1 line is F1| followed by COMPLETED padded to 9, which leaves it unchanged.
        Str11 = "F1" & "|" & PRDT1.PadRight(9)
        sb2.AppendLine(Str11)
        Str11 = ""
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt1, sb2.ToString(), True)
        '-----For Stock_Header--------------------------------
        Wait.ProgressBar1.Maximum = dtstock.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER2..."
        CPNAME = ""
        CPCODE = ""
        FromDate = ""
        ToDate = ""
        CRDT1 = ""
        CRDT2 = ""
        Str1 = ""
        S_ = ""
        pno1 = ""
        PName = ""
        QCODE = ""
        PRDT1 = ""
        PRDT2 = ""
        SNo2 = ""
        Batch = ""
        ExpDat = ""
        CQty = ""
        Dim sb3 As New System.Text.StringBuilder

        Str11 = "Header2|FormatVersion|StockistCode|FromDate|ToDate"

        FromDate = Format(cdt1, "ddMMyyyy")
        ToDate = Format(cdt2, "ddMMyyyy")
        Str11 = ""
        Str11 = "H2" & "|" & "1" & "|" & JoinStr.PadRight(10) & "|" & FromDate.PadRight(8) & "|" & ToDate.PadRight(8)

        sb3.AppendLine(Str11)
        MsgBox("Sales And Stock Header2 File Created sucessfully")
        PName = "Transactionrow|SrNo|Itemname|PACK|UPC|Batchnumber|Expirydate|Closingqty"
        Application.DoEvents()
        i10 = 0
        ' T2 lists every product/batch row of sold products, including batches that had no T1
        ' line.
        Do While i10 < dtstock.Rows.Count
            Wait.ProgressBar1.Value = i10
            QCODE = "T2"

            SNo2 = CStr(i10 + 1)
            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & Val(dtstock.Rows(i10)("company").ToString))
            PName = dtstock.Rows(i10)("pname").ToString
            PRDT1 = LTrim(Str(dtstock.Rows(i10)("pack1").ToString)) + "x" + LTrim(Str(dtstock.Rows(i10)("pack2").ToString))
            PRDT2 = dtstock.Rows(i10)("pno").ToString
            Batch = dtstock.Rows(i10)("batchno").ToString
            ExpDat = ""
            ' The lookup runs on dtstock itself, and the current row always matches when its
            ' batchno is not null. The expiry is moved to month end as in the other loops.
            dtexpdate = dtstock.Select("pno1=" & dtstock.Rows(i10)("pno1").ToString + " And batchno='" & Batch & "'")
            If dtexpdate.Length > 0 Then
                If IsDBNull(dtexpdate(0)("expdate")) Then
                    ExpDat = ""
                Else
                    cdate1 = Nothing
                    cdate2 = Nothing
                    cdate2 = CDate(dtexpdate(0)("expdate"))
                    cdate1 = New Date(cdate2.Year, cdate2.Month, DateTime.DaysInMonth(cdate2.Year, cdate2.Month))
                    ExpDat = Format(cdate1, "ddMMyyyy")

                End If
            End If
            ' The closing quantity is whatever pmsGetClosingQty returns for this dssale DataSet,
            ' product number and batch, converted to text.
            CQty = pmsGetClosingQty(dssale, CInt(dtstock.Rows(i10)("pNO1")), Batch).ToString

            Str11 = ""

            ' A T2 line is the item name, pack, UPC, batch, expiry padded to 8 and closing
            ' quantity padded to 6.
            Str11 = QCODE.PadRight(2) & "|" & SNo2.PadRight(6) & "|" & PName.PadRight(40) & "|" & PRDT1.PadRight(10) & "|" & PRDT2.PadRight(16) & "|" & Batch.PadRight(10) & "|" & ExpDat.PadRight(8) & "|" & CQty.PadRight(6)
            sb3.AppendLine(Str11)
            Str11 = ""

            i10 = i10 + 1
        Loop
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt1, sb3.ToString(), True)
        '--------------------------------------step3----footer--------------------------------
        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER2..."
        Dim sbf2 As New System.Text.StringBuilder
        Str11 = ""
        Str11 = "Footer2|COMPLETED"

        Application.DoEvents()
        i10 = 0

        Wait.ProgressBar1.Value = 10
        PRDT2 = "F2"
        PRDT1 = "COMPLETED"
        Str11 = ""
        Str11 = "F2" & "|" & PRDT1.PadRight(9)
        sbf2.AppendLine(Str11)
        Str11 = ""
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt1, sbf2.ToString(), True)
        '---------------------------------Start Sales Report----------------------------
        Wait.ProgressBar1.Maximum = dtstock.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER3..."

        S_ = ""
        QCODE = ""
        DocNo = ""
        TRec = ""
        PName = ""
        DlvChr = ""
        DocDate = ""
        Amount = ""
        Dim sb4 As New System.Text.StringBuilder
        Str11 = ""
        Str11 = "Header1|FormatVersion|StockistCode|FromDate|ToDate"

        FromDate = Format(cdt1, "ddMMyyyy")
        ToDate = Format(cdt2, "ddMMyyyy")
        Str11 = ""
        ' H3 has the same layout as H1, with only the block code changed.
        Str11 = "H3" & "|" & "1" & "|" & JoinStr.PadRight(10) & "|" & FromDate.PadRight(8) & "|" & ToDate.PadRight(8)

        sb4.AppendLine(Str11)
        Application.DoEvents()
        PName = "Transactionrow|SrNo|Companycode|Companyname|InvoiceNumber|InvoiceDate|Invoiceamount"
        Application.DoEvents()
        i10 = 0

        ' One T3 line is written per sale line in dt, so an invoice with three lines gives three
        ' T3 rows carrying the same invoice number and amount.
        Do While i10 < dt.Rows.Count
            Wait.ProgressBar1.Value = i10
            QCODE = "T3"
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & dt.Rows(i10)("invno").ToString & "'")
            ' -------------Basic--------------
            DlvChr = dt.Rows(i10)("invno").ToString
            DocNo = CStr(i10 + 1)
            ' The Companycode and Companyname columns hold the buyer's party code and name, looked
            ' up in Mytable3_ with a numeric pcode comparison.
            TRec = Mytable5_.Fields("pcode").Value
            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & Val(TRec))
            PName = Mytable3_.Fields("pname").Value
            DocDate = If(IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy"))
            ' Invoiceamount is the invoice's gross field.
            Amount = Mytable5_.Fields("gross").Value

            Str11 = ""
            Str11 = QCODE.PadRight(2) & "|" & DocNo.PadRight(6) & "|" & TRec.PadRight(10) & "|" & PName.PadRight(30) & "|" & DlvChr.PadRight(15) & "|" & DocDate.PadRight(8) & "|" & Amount.PadRight(9)

            sb4.AppendLine(Str11)
            Str11 = ""
            i10 = i10 + 1
        Loop
        ' Write the string to the file.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt1, sb4.ToString(), True)
        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER3..."
        Dim sb5 As New System.Text.StringBuilder
        Str11 = ""
        Str11 = "Footer3|COMPLETED"

        Application.DoEvents()
        i10 = 0

        Wait.ProgressBar1.Value = 10
        PRDT2 = "F3"
        PRDT1 = "COMPLETED"
        Str11 = ""
        Str11 = "F3" & "|" & PRDT1.PadRight(9)
        sb5.AppendLine(Str11)
        Str11 = ""
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt1, sb5.ToString(), True)
        '-----For Final Footer--------------------------------
        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FINAL FOOTER..."
        Dim sb6 As New System.Text.StringBuilder
        Str11 = ""
        Str11 = "Footer final|Vendor code|UplSchDate"

        Application.DoEvents()
        i10 = 0

        Wait.ProgressBar1.Value = 10

        '---------step8---------
        CPCODE = "FF"
        PRDT2 = "PMS01"
        elssd = Format(Now, "ddMMyyyy")

        CPNAME = "DDP"

        Str11 = ""
        ' Trim takes away the padding PadRight adds, so the closing line is exactly FF|PMS01|
        ' followed by today's date as ddMMyyyy.
        Str11 = CPCODE & "|" & PRDT2.PadRight(5).Trim & "|" & elssd.PadRight(8).Trim
        sb6.AppendLine(Str11)
        Str11 = ""
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sdt1, sb6.ToString(), True)
        MsgBox("Import Completed", MsgBoxStyle.Information)
        Dim BUP As String = ""

        ' The zip gets the S stem with .zip added and is saved in WArea. For example, the stem
        ' 05200721 gives S05200721.zip.
        BUP = "S" & dd1 & dd2 & mm2 & yy2
        ' With the empty directory argument, Ionic.Zip places each of the four files at the root
        ' of the archive.
        Dim zip = New Ionic.Zip.ZipFile()

        zip.AddFile(WArea & "\" & sdt1, "")
        zip.AddFile(WArea & "\" & sdt2, "")
        zip.AddFile(WArea & "\" & cdt3, "")
        zip.AddFile(WArea & "\" & pcdt1, "")
        If BUP.ToUpper.Contains(".ZIP") = False Then
            BUP = BUP & ".zip"
        End If
        BUP = WArea & "\" & BUP
        zip.Save(BUP)
        zip.Dispose()

        Dim uploadst As String = ""
        ' uploadFile is given the zip path and G_DtoleCon. Only the exact string OK counts as
        ' success; any other return value is shown to the user as the reason.
        uploadst = uploadFile(BUP, G_DtoleCon)
        If uploadst = "OK" Then
            MsgBox("AIOCD Conversion And Upload Completed Successfully." & vbCrLf & "File Name: " & BUP)
        Else
            MsgBox("AIOCD Conversion And Upload Failed." & vbCrLf & "File Name: " & BUP & vbCrLf & vbCrLf & "Reason For Fail Upload: " & uploadst)
        End If

        ' b is set to 1 only when the zip exists on disk, and that alone decides which backup
        ' message is shown.
        If System.IO.File.Exists(BUP) Then
            b = 1
        End If
        If b <> 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If
        ' The Wait form is closed only when the run reaches this point; every earlier return
        ' leaves its state as it was.
        Wait.Close()

        Exit Sub
        MsgBox(Err.Description)
        Resume Next
    End Sub
End Module
