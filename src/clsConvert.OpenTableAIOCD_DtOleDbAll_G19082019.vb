' Exports one period's sales, returns, customers and stock movement as fixed-width, pipe-separated
' text files, then packs them into one zip. The routine depends on shared module state: the period
' comes from Mytable1000_, and files go to the folder WArea. Queries run on G_DtoleCon and G_con,
' and the open recordsets Mytable5_ (looked up by invno), Mytable18_ (by creditno), Mytable3_ (by
' pcode) and Mytable70_ (filtered by taxname) are repositioned for every line. Each output section
' is built in its own StringBuilder and written with WriteAllText; the first section of a file
' overwrites it and later sections append, so the order of the sections fixes each file's layout.
' The Wait form shows progress, and any runtime error jumps to Err1 and leaves the files already
' written in place.
Imports System.IO
Imports System.Text
Imports ADODB
Imports Ionic.Zip

Partial Module clsConvert
    ''' <summary>
    ''' Builds four pipe-separated files in WArea for the period from cdt1 to cdt2, then zips them:
    ''' the S file holds stock and sales, the P file sales lines, the C file customers, and the PC
    ''' file pin-code sales. A statement that throws goes to Err1, which shows the error and stops
    ''' the run.
    ''' </summary>
    Public Sub OpenTableAIOCD_DtOleDbAll_G19082019()
        ' From here on, every failing statement lands at Err1, including a Find that matches
        ' nothing and leaves a recordset at EOF before a field is read; nothing written before the
        ' failure is removed.
        On Error GoTo Err1
        Dim zipFName As String
        Dim S As String = String.Empty
        Dim CmpnName As String
        Dim Res As Integer
        Dim Ans As MsgBoxResult
        Dim dt, UserCode As String

        Dim Mytable1_, Mytable1_A As New ADODB.Recordset
        Dim dts As New DataTable
        Dim dtsd As New DataTable
        Dim dtproduct As New DataTable
        Dim dtsaledetail As New DataTable
        Dim dtstock As New DataTable
        Dim dtcompany As New DataTable
        Dim dtcustomer As New DataTable
        Dim dtsaledetail_npex As New DataTable

        ' dtsales is refilled for each T1 row with that product's sales quantity.
        Dim dtsales As New DataTable
        ' stck holds the current T1 product number as an Integer, used to build each per-product
        ' total query.
        Dim stck As Integer = 0

        ' No is the default button, so pressing Enter cancels before any data is touched.
        Ans = MsgBox("Insert  Data", MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2)
        If Ans = MsgBoxResult.No Then
            Exit Sub
        End If
        ' The period runs from the day before yearfrom to the day after yearto; with the >= cdt1
        ' and < cdt2 tests in every query, rows from the day before yearfrom through the whole of
        ' yearto are included.
        cdt1 = CDate(Mytable1000_.Fields("yearfrom").Value)
        cdt1 = cdt1.AddDays(-1)
        cdt2 = CDate(Mytable1000_.Fields("yearto").Value)
        cdt2 = cdt2.AddDays(1)
        Dialog.ShowDialog()
        ' Mytable307_ is read for a batchno value before its rows are deleted further down; a null
        ' batchno gives an empty string.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            UserCode = IIf(IsDBNull(Mytable307_.Fields("batchno").Value), "", Mytable307_.Fields("batchno").Value)
        End If
        UserCode = ""
        ' The entered text becomes UserCode in the H1, H2 and H3 headers and in the UserId column
        ' of the customer file, and its last four characters start the zip name.
        dt = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", "", UserCode)
        ' Input that is empty or only spaces ends the run here, before any row is deleted or file
        ' written.
        If Len(LTrim(RTrim(dt))) > 0 Then
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If

        '********* EXP PATCH ***********
        If cdt2 > CDate("16/06/2020") Then ' After This Date
            ' A period end past the fixed cutoff ends the run without a message, again before any
            ' change.
            Exit Sub
        End If
        '*******************************

        UserCode = dt

        Dim NPCODE As String = WArea

        ' Every record of Mytable307_ is deleted, one at a time from the first, before the export
        ' begins.
        If Mytable307_.RecordCount > 0 Then
            '***************************
            Mytable307_.MoveFirst()
            Do While Not Mytable307_.EOF
                Mytable307_.Delete(AffectEnum.adAffectCurrent)
                Mytable307_.MoveNext()
            Loop
            '***************************
        End If

        Dim STKFILE_Top As String = ""
        Dim SALEFILE_Top As String = ""
        Dim NPSALE_Top As String = ""
        Dim PinCode As String = ""
        Dim FD1 As String = ""
        Dim FD12 As String = ""
        Dim FD22 As String = ""
        Dim FD2 As String = ""
        '*********************************************
        FD1 = Format(cdt1, "dd")
        ' Format with "dd", "MM" or "yy" already returns two digits, so these padding branches
        ' leave valid dates unchanged.
        If FD1.Trim.Length < 2 Then
            FD1 = "0" & FD1
        End If
        FD12 = Format(cdt2, "dd")
        If FD12.Trim.Length < 2 Then
            FD12 = "0" & FD12
        End If
        FD22 = Format(cdt2, "MM")
        If FD22.Trim.Length < 2 Then
            FD22 = "0" & FD22
        End If
        FD2 = Format(cdt2, "yy")
        If FD2.Trim.Length < 2 Then
            FD2 = "0" & FD2
        End If

        '******************************************
        STKFILE_Top = "S" & FD1 & FD12 & FD22 & FD2 & ".txt"
        ' All four names share one suffix: the day of cdt1, then the day, month and two-digit year
        ' of cdt2. With cdt1 on the 31st and cdt2 on day 01 of month 04 in a year ending 25, the
        ' stock file is S31010425.txt and the sales file P31010425.txt.
        SALEFILE_Top = "P" & FD1 & FD12 & FD22 & FD2 & ".txt"
        NPSALE_Top = "C" & FD1 & FD12 & FD22 & FD2 & ".txt"
        PinCode = "PC" & FD1 & FD12 & FD22 & FD2 & ".txt"
        ' Files left by an earlier run under the same names are removed, so later appends never
        ' add to old output.
        If System.IO.File.Exists(WArea & "\" & STKFILE_Top) Then
            System.IO.File.Delete(WArea & "\" & STKFILE_Top)
        End If
        If System.IO.File.Exists(WArea & "\" & SALEFILE_Top) Then
            System.IO.File.Delete(WArea & "\" & SALEFILE_Top)
        End If
        If System.IO.File.Exists(WArea & "\" & NPSALE_Top) Then
            System.IO.File.Delete(WArea & "\" & NPSALE_Top)
        End If
        If System.IO.File.Exists(WArea & "\" & PinCode) Then
            System.IO.File.Delete(WArea & "\" & PinCode)
        End If

        '***************CHECK DRUG ENABLED
        S = "select company.* from company"
        ' Only the first company record is read; zipFName is replaced later by the real zip name,
        ' so here it only feeds CmpnName.
        Mytable1_.Open(S, G_con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
        zipFName = Mytable1_.Fields("name").Value
        Mytable1_.Close()

        ' Slots 1 to 85 of CompList are filled; slot 0 and slots above 85 stay Nothing, and the
        ' search below visits only 1 to 85.
        Dim CompList(200) As Object
        CompList(1) = "STOCKIST 01"
        CompList(2) = "STOCKIST 02"
        CompList(3) = "STOCKIST 03"
        CompList(4) = "STOCKIST 04"
        CompList(5) = "STOCKIST 05"
        CompList(6) = "STOCKIST 06"
        CompList(7) = "STOCKIST 07"
        CompList(8) = "STOCKIST 08"
        CompList(9) = "STOCKIST 09"
        CompList(10) = "STOCKIST 10"
        CompList(11) = "STOCKIST 11"
        CompList(12) = "STOCKIST 12"
        CompList(13) = "STOCKIST 13"
        CompList(14) = "STOCKIST 14"
        CompList(15) = "STOCKIST 15"
        CompList(16) = "STOCKIST 16"
        CompList(17) = "STOCKIST 17"
        CompList(18) = "STOCKIST 18"
        CompList(19) = "STOCKIST 19"
        CompList(20) = "STOCKIST 20"
        CompList(21) = "STOCKIST 21"
        CompList(22) = "STOCKIST 22"
        CompList(23) = "STOCKIST 23"
        CompList(24) = "STOCKIST 24"
        CompList(25) = "STOCKIST 25"
        CompList(26) = "STOCKIST 26"
        CompList(27) = "STOCKIST 27"
        CompList(28) = "STOCKIST 28"
        CompList(29) = "STOCKIST 29"
        CompList(30) = "STOCKIST 30"
        CompList(31) = "STOCKIST 31"
        CompList(32) = "STOCKIST 32"
        CompList(33) = "STOCKIST 33"
        CompList(34) = "STOCKIST 34"
        CompList(35) = "STOCKIST 35"
        CompList(36) = "STOCKIST 36"
        CompList(37) = "STOCKIST 37"
        CompList(38) = "STOCKIST 38"
        CompList(39) = "STOCKIST 39"
        CompList(40) = "STOCKIST 40"
        CompList(41) = "STOCKIST 41"
        CompList(42) = "STOCKIST 42"
        CompList(43) = "STOCKIST 43"
        CompList(44) = "STOCKIST 44"
        CompList(45) = "STOCKIST 45"
        CompList(46) = "STOCKIST 46"
        CompList(47) = "STOCKIST 47"
        CompList(48) = "STOCKIST 48"
        CompList(49) = "STOCKIST 49"
        CompList(50) = "STOCKIST 50"
        CompList(51) = "STOCKIST 51"
        CompList(52) = "STOCKIST 52"
        CompList(53) = "STOCKIST 53"
        CompList(54) = "STOCKIST 54"
        CompList(55) = "STOCKIST 55"
        CompList(56) = "STOCKIST 56"
        CompList(57) = "STOCKIST 57"
        CompList(58) = "STOCKIST 58"
        CompList(59) = "STOCKIST 59"
        CompList(60) = "STOCKIST 60"
        CompList(61) = "STOCKIST 61"
        CompList(62) = "STOCKIST 62"
        CompList(63) = "STOCKIST 63"
        CompList(64) = "STOCKIST 64"
        CompList(65) = "STOCKIST 65"
        CompList(66) = "STOCKIST 66"
        CompList(67) = "STOCKIST 67"
        CompList(68) = "STOCKIST 68"
        CompList(69) = "STOCKIST 69"
        CompList(70) = "STOCKIST 70"
        CompList(71) = "STOCKIST 71"
        CompList(72) = "STOCKIST 72"
        CompList(73) = "STOCKIST 73"
        CompList(74) = "STOCKIST 74"
        CompList(75) = "STOCKIST 75"
        CompList(76) = "STOCKIST 76"
        CompList(77) = "STOCKIST 77"
        CompList(78) = "STOCKIST 78"
        CompList(79) = "STOCKIST 79"
        CompList(80) = "STOCKIST 80"
        CompList(81) = "STOCKIST 81"
        CompList(82) = "STOCKIST 82"
        CompList(83) = "STOCKIST 83"
        CompList(84) = "STOCKIST 84"
        CompList(84) = "STOCKIST 86"
        CompList(85) = "STOCKIST 85"
        CmpnName = zipFName

        Dim Tyr As Integer = 1
        Dim Flag As Boolean
        ' Tyr stops at the first index whose entry SK_FindString matches against CmpnName, or
        ' reaches 86 when none matches; Flag keeps the last result.
        Do
            Dim AA As Boolean = SK_FindString(CompList(Tyr), CmpnName)
            Flag = AA
            If Flag = True Then
                Exit Do
            End If
            Tyr = Tyr + 1
        Loop Until Tyr = 86

        Dim strfrom, strto As String
        strfrom = ""
        strto = ""

        ' cdt1 and cdt2 are formatted as a month-first #MM-dd-yyyy# SQL date literal, whatever
        ' the short-date format. For example, 5 November becomes #11-05-yyyy#.
        strfrom = "#" & Format(cdt1, "MM-dd-yyyy") & "#"
        strto = "#" & Format(cdt2, "MM-dd-yyyy") & "#"
        Dim strprod1_p As String
        strprod1_p = ""
        ' dtproduct holds one row per product and stock batch for every product sold in the
        ' period. The left join keeps a sold product that has no stock row, with a null batch. The
        ' sale and return loops look up expiry dates here by pno1 and batchno.
        strprod1_p = "Select product.*,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from " & _
                " (product  left join stock As s On product.pno1=s.pno1) where product.pno1 In " & _
                " (Select saledetail.pno1 from saledetail where invno In " & _
                " (select sale.invno from sale where (invdate >= " & strfrom & " And  sale.invdate<" & strto & ")))"

        dtproduct = mpReturnDatatable(strprod1_p, G_DtoleCon)

        Dim strdetail_p As String
        strdetail_p = ""
        ' dtsaledetail holds every sale line of the period and drives the P-file sales rows, the
        ' PC-file sales rows and the T3 rows, so all three have the same row count.
        strdetail_p = "Select saledetail.* from saledetail where invno In (Select sale.invno from sale where invdate >= " & strfrom & " And  sale.invdate<" & strto & ")"
        dtsaledetail = mpReturnDatatable(strdetail_p, G_DtoleCon)

        ' Wait is shown here, and each section then resets the bar's maximum to the number of rows
        ' it walks.
        Wait.Show()
        Dim invid_p As Integer = 0
        Wait.ProgressBar1.Maximum = dtsaledetail.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Data..."

        Dim taxper, saidd, billno_p, sdate, qty_p, freeqty_p, pts_p, amount_p, batch_p, exp_p, gst_p, tr_type, tmp_p, line_p, tax_p As String
        taxper = ""
        saidd = ""
        billno_p = ""
        sdate = ""
        qty_p = ""
        freeqty_p = ""
        pts_p = ""
        amount_p = ""
        batch_p = ""
        exp_p = ""
        gst_p = ""
        tr_type = ""
        tmp_p = ""
        line_p = ""
        Dim stritem_p As New StringBuilder
        ' The column header is written once at the top of the P file; return rows appended later
        ' get no header of their own.
        tmp_p = "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType"
        ' DoEvents lets the Wait form repaint its new caption before the long loop starts.
        Application.DoEvents()
        stritem_p.AppendLine(tmp_p)
        invid_p = 0
        ' Each pass turns one sale line into one P-file row, taking buyer code and bill date from
        ' the matching invoice record in Mytable5_.
        Do While invid_p < dtsaledetail.Rows.Count
            Wait.ProgressBar1.Value = invid_p
            billno_p = dtsaledetail.Rows(invid_p)("invno").ToString
            Mytable5_.MoveFirst()
            ' Find searches forward from the current record, so MoveFirst comes before every
            ' lookup; invno is compared as quoted text.
            Mytable5_.Find("invno='" & billno_p & "'")

            ' Despite its name, taxper holds the invoice's pcode here, which fills the BuyerCode
            ' column.
            taxper = Mytable5_.Fields("pcode").Value.ToString
            saidd = dtsaledetail.Rows(invid_p)("pno1").ToString
            If IsDBNull(Mytable5_.Fields("invdate").Value) Then
                sdate = ""
            Else
                ' Dates are written as ddMMyyyy with no separators: the 5th of November becomes
                ' 0511 followed by the four-digit year.
                sdate = Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy")
            End If

            qty_p = dtsaledetail.Rows(invid_p)("quantity").ToString
            freeqty_p = dtsaledetail.Rows(invid_p)("freequantity").ToString
            pts_p = dtsaledetail.Rows(invid_p)("rate").ToString
            amount_p = dtsaledetail.Rows(invid_p)("amount").ToString
            batch_p = dtsaledetail.Rows(invid_p)("batchno").ToString
            exp_p = ""

            Dim dRow() As DataRow
            ' When no product-batch row matches, exp_p stays empty; when several match, only the
            ' first is used.
            dRow = dtproduct.Select("pno1=" & saidd.ToString & " and batchno='" & batch_p & "'")
            If dRow.Length > 0 Then
                If IsDBNull(dRow(0)("expdate")) Then
                    exp_p = ""
                Else
                    Dim tdt As DateTime = New DateTime()
                    Dim dt1 As DateTime = New DateTime()
                    dt1 = CDate(dRow(0)("expdate"))
                    ' Expiry is reported as the last day of its month. A batch stored as the 12th
                    ' of a 30-day month gives the 30th, and in February DaysInMonth gives 28 or 29
                    ' by the year.
                    tdt = New DateTime(dt1.Year, dt1.Month, DateTime.DaysInMonth(dt1.Year, dt1.Month))
                    exp_p = Format(tdt, "ddMMyyyy")
                End If
            End If

            tax_p = ""
            ' The sale line's taxper column holds a tax name, not a percentage; an empty name
            ' writes GST as 0.
            tax_p = dtsaledetail.Rows(invid_p)("taxper").ToString
            If tax_p = "" Then
                gst_p = 0
            Else
                Mytable70_.MoveFirst()
                ' GST is the sum of percent over every Mytable70_ row with that tax name, so two
                ' rows of 6 give 12; a name with no rows gives 0.
                Mytable70_.Filter = "taxname='" & tax_p & "'"
                Dim bal As Double = 0
                Do While Not Mytable70_.EOF
                    bal = bal + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                ' Clearing the filter restores the full recordset, so the next MoveFirst and
                ' filter work on every tax row.
                Mytable70_.Filter = ""
                gst_p = bal.ToString
            End If
            tr_type = "S"

            ' PadRight sets only a minimum width, and a longer value is written in full. The
            ' padded widths here are 15, 50, 20, 100, 100, 8, 50 and 50. Date, expiry and GST are
            ' unpadded, so only the pipes reliably separate fields.
            line_p = taxper.PadRight(15) & "|" & saidd.PadRight(50) & "|" & billno_p.PadRight(20) & "|" & sdate & "|" & _
                qty_p.PadRight(100) & "|" & freeqty_p.PadRight(100) & "|" & pts_p.PadRight(8) & "|" _
                & amount_p.PadRight(50) & "|" & batch_p.PadRight(50) & "|" & exp_p & "|" & gst_p & "|" & tr_type.PadRight(1)
            stritem_p.AppendLine(line_p)
            line_p = ""
            invid_p = invid_p + 1
        Loop
        ' Append False replaces the whole P file; the return rows below are appended after the
        ' sales rows.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & SALEFILE_Top, stritem_p.ToString, False)
        stritem_p.Clear()
        line_p = ""

        Dim dts1 As New DataTable
        Dim strprod22 As String
        strprod22 = ""
        ' Credit lines with status P are left out, and only credit notes dated in the period are
        ' taken; dts1 also feeds the PC-file return rows.
        strprod22 = "select creditdetail.* from creditdetail where status not in('P') and creditno in (select credit.creditno from credit" & vbCrLf & _
                "            where creditdate >= " & strfrom & " And  creditdate<" & strto & ")"
        dts1 = mpReturnDatatable(strprod22, G_DtoleCon)
        Wait.ProgressBar1.Maximum = dts1.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Data(Sales Return)..."
        invid_p = 0
        Dim Rstatus1 As String = ""
        Do While invid_p < dts1.Rows.Count
            Wait.ProgressBar1.Value = invid_p
            billno_p = dts1.Rows(invid_p)("creditno").ToString
            Mytable18_.MoveFirst()
            Mytable18_.Find("creditno='" & billno_p & "'")

            ' As for sales, the credit note's pcode from Mytable18_ fills BuyerCode, and its
            ' creditno takes the BillNumber column.
            taxper = Mytable18_.Fields("pcode").Value.ToString
            saidd = dts1.Rows(invid_p)("pno1").ToString
            If IsDBNull(Mytable18_.Fields("creditdate").Value) Then
                sdate = ""
            Else
                sdate = Format(Mytable18_.Fields("creditdate").Value, "ddMMyyyy")
            End If
            qty_p = dts1.Rows(invid_p)("quantity").ToString
            freeqty_p = dts1.Rows(invid_p)("quantityfree").ToString
            ' Return lines read rate1 and quantityfree, where sale lines read rate and
            ' freequantity.
            pts_p = dts1.Rows(invid_p)("rate1").ToString
            amount_p = dts1.Rows(invid_p)("amount").ToString
            batch_p = dts1.Rows(invid_p)("batchno").ToString
            exp_p = ""
            Dim dRow() As DataRow
            dRow = dtproduct.Select("pno1=" & saidd.ToString & " and batchno='" & batch_p & "'")
            If dRow.Length > 0 Then
                If IsDBNull(dRow(0)("expdate")) Then
                    exp_p = ""
                Else
                    Dim tdt As DateTime = New DateTime()
                    Dim dt1 As DateTime = New DateTime()
                    dt1 = CDate(dRow(0)("expdate"))
                    tdt = New DateTime(dt1.Year, dt1.Month, DateTime.DaysInMonth(dt1.Year, dt1.Month))
                    exp_p = Format(tdt, "ddMMyyyy")
                End If
            End If
            tax_p = ""
            ' A return line's tax name comes from taxtype, not taxper.
            tax_p = dts1.Rows(invid_p)("taxtype").ToString
            If tax_p = "" Then
                gst_p = 0
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & tax_p & "'"
                Dim bal As Double = 0
                Do While Not Mytable70_.EOF
                    bal = bal + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                gst_p = bal.ToString
            End If
            Rstatus1 = dts1.Rows(invid_p)("status").ToString
            ' Status F is written as type N, and any other status, such as E, goes out unchanged.
            ' The field is not padded here, so an empty status leaves the last field empty.
            If Rstatus1.ToUpper = "F" Then
                tr_type = "N"
            Else
                tr_type = Rstatus1
            End If
            line_p = taxper.PadRight(15) & "|" & saidd.PadRight(50) & "|" & billno_p.PadRight(20) & "|" & sdate & "|" & _
                qty_p.PadRight(100) & "|" & freeqty_p.PadRight(100) & "|" & pts_p.PadRight(8) & "|" _
                & amount_p.PadRight(50) & "|" & batch_p.PadRight(50) & "|" & exp_p & "|" & gst_p & "|" & tr_type
            stritem_p.AppendLine(line_p)
            line_p = ""
            invid_p = invid_p + 1
        Loop

        ' Appending gives the P file one header, then all sales rows, then all return rows.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & SALEFILE_Top, stritem_p.ToString, True)
        '10 PIN CODE
        Wait.ProgressBar1.Maximum = dtsaledetail.Rows.Count
        ' The PC file repeats the same sale lines keyed by the buyer's pin code instead of buyer,
        ' bill number, rate and amount.
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Pin Code Wise Sales Data..."

        Dim pincode_p_q, SAIDD_q, billno_p_q, qty_p_q, FREEqty_p_q, PTS_p_q, AMOUNT_p_Q, batch_p_q, exp_p_q, gst_p_q, tr_type_q, pcode_p_q, tmp_p_q, line_p_q, tax_p_q As String

        pincode_p_q = ""
        SAIDD_q = ""
        billno_p_q = ""
        qty_p_q = ""
        FREEqty_p_q = ""
        PTS_p_q = ""
        AMOUNT_p_Q = ""
        batch_p_q = ""
        exp_p_q = ""
        gst_p_q = ""
        tr_type_q = ""
        pcode_p_q = ""
        tmp_p_q = ""
        line_p_q = ""

        Dim stritem_p_q As New StringBuilder
        tmp_p_q = "Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType"
        Application.DoEvents()
        stritem_p_q.AppendLine(tmp_p_q)
        invid_p = 0
        Do While invid_p < dtsaledetail.Rows.Count
            Wait.ProgressBar1.Value = invid_p
            billno_p_q = dtsaledetail.Rows(invid_p)("invno").ToString
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & billno_p_q & "'")
            pcode_p_q = Mytable5_.Fields("pcode").Value.ToString

            Mytable3_.MoveFirst()
            ' The invoice's pcode is used unquoted in the Find criterion and matched against
            ' Mytable3_, and the party's pincode fills the first column.
            Mytable3_.Find("pcode=" & pcode_p_q)
            pincode_p_q = Mytable3_.Fields("pincode").Value.ToString

            SAIDD_q = dtsaledetail.Rows(invid_p)("pno1").ToString
            qty_p_q = dtsaledetail.Rows(invid_p)("quantity").ToString
            FREEqty_p_q = dtsaledetail.Rows(invid_p)("freequantity").ToString
            PTS_p_q = dtsaledetail.Rows(invid_p)("rate").ToString
            AMOUNT_p_Q = dtsaledetail.Rows(invid_p)("amount").ToString
            batch_p_q = dtsaledetail.Rows(invid_p)("batchno").ToString
            exp_p_q = ""
            Dim dRow() As DataRow
            dRow = dtproduct.Select("pno1=" & SAIDD_q.ToString & " and batchno='" & batch_p_q & "'")
            If dRow.Length > 0 Then
                If IsDBNull(dRow(0)("expdate")) Then
                    exp_p_q = ""
                Else
                    Dim tdt As DateTime = New DateTime()
                    Dim dt1 As DateTime = New DateTime()
                    dt1 = CDate(dRow(0)("expdate"))
                    tdt = New DateTime(dt1.Year, dt1.Month, DateTime.DaysInMonth(dt1.Year, dt1.Month))
                    exp_p_q = Format(tdt, "ddMMyyyy")
                End If
            End If
            tax_p_q = ""
            tax_p_q = dtsaledetail.Rows(invid_p)("taxper").ToString
            If tax_p_q = "" Then
                gst_p_q = 0
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & tax_p_q & "'"
                Dim bal_p1 As Double = 0
                Do While Not Mytable70_.EOF
                    bal_p1 = bal_p1 + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                gst_p_q = bal_p1.ToString
            End If
            tr_type_q = "S"
            ' The padded widths are 6, 50, 100, 100 and 50; expiry and GST are unpadded, and the
            ' type is padded to one character.
            line_p_q = pincode_p_q.PadRight(6) & "|" & SAIDD_q.PadRight(50) & "|" & qty_p_q.PadRight(100) & "|" & FREEqty_p_q.PadRight(100) & "|" & batch_p_q.PadRight(50) _
            & "|" & exp_p_q & "|" & gst_p_q & "|" & tr_type_q.PadRight(1)
            stritem_p_q.AppendLine(line_p_q)
            line_p_q = ""

            invid_p = invid_p + 1
        Loop
        ' This write replaces the whole PC file; the return rows are appended next.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & PinCode, stritem_p_q.ToString, False)
        stritem_p_q.Clear()
        line_p_q = ""
        '10 PIN CODE

        'Credit Note (Sales Return)20180109
        invid_p = 0
        Wait.ProgressBar1.Maximum = dts1.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Pin Code Wise Sales Data(Sales Return)..."

        Dim Rstatus2 As String = ""
        ' Return lines reuse dts1 from the P-file section, so the PC file gets the same returns,
        ' located by pin code and with the same F to N status mapping.
        Do While invid_p < dts1.Rows.Count
            Wait.ProgressBar1.Value = invid_p
            billno_p_q = dts1.Rows(invid_p)("creditno").ToString
            Mytable18_.MoveFirst()
            Mytable18_.Find("creditno='" & billno_p_q & "'")
            pcode_p_q = Mytable18_.Fields("pcode").Value.ToString

            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & pcode_p_q)
            pincode_p_q = Mytable3_.Fields("pincode").Value.ToString
            SAIDD_q = dts1.Rows(invid_p)("pno1").ToString
            qty_p_q = dts1.Rows(invid_p)("quantity").ToString
            FREEqty_p_q = dts1.Rows(invid_p)("quantityfree").ToString
            PTS_p_q = dts1.Rows(invid_p)("rate1").ToString
            AMOUNT_p_Q = dts1.Rows(invid_p)("amount").ToString
            batch_p_q = dts1.Rows(invid_p)("batchno").ToString
            exp_p_q = ""
            Dim dRow() As DataRow
            dRow = dtproduct.Select("pno1=" & SAIDD_q.ToString & " and batchno='" & batch_p_q & "'")
            If dRow.Length > 0 Then
                If IsDBNull(dRow(0)("expdate")) Then
                    exp_p_q = ""
                Else
                    Dim tdt As DateTime = New DateTime()
                    Dim dt1 As DateTime = New DateTime()
                    dt1 = CDate(dRow(0)("expdate"))
                    tdt = New DateTime(dt1.Year, dt1.Month, DateTime.DaysInMonth(dt1.Year, dt1.Month))
                    exp_p_q = Format(tdt, "ddMMyyyy")
                End If
            End If
            tax_p_q = ""
            tax_p_q = dts1.Rows(invid_p)("taxtype").ToString
            If tax_p_q = "" Then
                gst_p_q = 0
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & tax_p_q & "'"
                Dim bal_q2 As Double = 0
                Do While Not Mytable70_.EOF
                    bal_q2 = bal_q2 + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                gst_p_q = bal_q2.ToString
            End If
            Rstatus2 = dts1.Rows(invid_p)("status").ToString
            If Rstatus2.ToUpper = "F" Then
                tr_type_q = "N"
            Else
                tr_type_q = Rstatus2
            End If

            line_p_q = pincode_p_q.PadRight(6) & "|" & SAIDD_q.PadRight(50) & "|" & qty_p_q.PadRight(100) & "|" & FREEqty_p_q.PadRight(100) & "|" & batch_p_q.PadRight(50) _
            & "|" & exp_p_q & "|" & gst_p_q & "|" & tr_type_q.PadRight(1)
            stritem_p_q.AppendLine(line_p_q)
            line_p_q = ""

            invid_p = invid_p + 1
        Loop
        'Credit Note 20180109
        My.Computer.FileSystem.WriteAllText(WArea & "\" & PinCode, stritem_p_q.ToString, True)
        '11 CUSTOMER
        Dim strcust As String
        strcust = ""
        ' Customers are the parties that appear as buyer on any sale in the period, one row per
        ' party however many invoices it has.
        strcust = "select party.* from party where pcode in (select sale.pcode from sale where (invdate >= " & strfrom & " And  sale.invdate<" & strto & "))"
        dtcustomer = mpReturnDatatable(strcust, G_DtoleCon)

        Wait.Show()
        Dim invid_c As Integer = 0
        Wait.ProgressBar1.Maximum = dtcustomer.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Customer Master Data..."

        Dim sc1, sc2, scode, sadd1, sadd2, sadd3, sscity, ssstate, ssarea, spincode As String
        Dim sckeyperson, scell, sphone, semail, sdl1, sdl2, sdle3, sdl4, sdl5, sdl6, span, sexmp, shead_c, tmp_c As String
        sc1 = ""
        sc2 = ""
        scode = ""
        sadd1 = ""
        sadd2 = ""
        sadd3 = ""
        sscity = ""
        ssstate = ""
        ssarea = ""
        spincode = ""
        sckeyperson = ""
        scell = ""
        sphone = ""
        semail = ""
        sdl1 = ""
        sdl2 = ""
        sdle3 = ""
        sdl4 = ""
        sdl5 = ""
        sdl6 = ""
        span = ""
        sexmp = ""
        shead_c = ""
        tmp_c = ""
        Dim stritem_c As New StringBuilder
        shead_c = "UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN"
        Application.DoEvents()
        stritem_c.AppendLine(shead_c) '1
        invid_c = 0
        Do While invid_c < dtcustomer.Rows.Count
            Wait.ProgressBar1.Value = invid_c
            '*************************
            sc1 = UserCode
            ' pcode is assigned with no DBNull check, so a null value raises an error and ends the
            ' run through Err1.
            sc2 = dtcustomer.Rows(invid_c)("pcode")
            scode = dtcustomer.Rows(invid_c)("pname").ToString
            ' Each address line is cut to 50 characters and then padded to 100 in the row.
            sadd1 = IIf(IsDBNull(dtcustomer.Rows(invid_c)("address1")), "", dtcustomer.Rows(invid_c)("address1").ToString)
            If sadd1.Length > 50 Then
                sadd1 = sadd1.Substring(0, 50)
            End If
            sadd2 = IIf(IsDBNull(dtcustomer.Rows(invid_c)("address2")), "", dtcustomer.Rows(invid_c)("address2").ToString)
            If sadd2.Length > 50 Then
                sadd2 = sadd2.Substring(0, 50)
            End If
            sadd3 = IIf(IsDBNull(dtcustomer.Rows(invid_c)("address3")), "", dtcustomer.Rows(invid_c)("address3").ToString)
            If sadd3.Length > 50 Then
                sadd3 = sadd3.Substring(0, 50)
            End If
            sscity = IIf(IsDBNull(dtcustomer.Rows(invid_c)("city")), "", dtcustomer.Rows(invid_c)("city").ToString)
            ssstate = IIf(IsDBNull(dtcustomer.Rows(invid_c)("state")), "", dtcustomer.Rows(invid_c)("state").ToString)
            ' Area is read from the city column, the same source as City.
            ssarea = IIf(IsDBNull(dtcustomer.Rows(invid_c)("city")), "", dtcustomer.Rows(invid_c)("city").ToString)
            spincode = IIf(IsDBNull(dtcustomer.Rows(invid_c)("pincode")), "", dtcustomer.Rows(invid_c)("pincode").ToString)
            sckeyperson = IIf(IsDBNull(dtcustomer.Rows(invid_c)("contactperson")), "", dtcustomer.Rows(invid_c)("contactperson").ToString)
            scell = IIf(IsDBNull(dtcustomer.Rows(invid_c)("phone1")), "", dtcustomer.Rows(invid_c)("phone1").ToString)
            sphone = IIf(IsDBNull(dtcustomer.Rows(invid_c)("phone2")), "", dtcustomer.Rows(invid_c)("phone2").ToString)
            semail = IIf(IsDBNull(dtcustomer.Rows(invid_c)("email")), "", dtcustomer.Rows(invid_c)("email").ToString)

            ' Drug licence slots 3 to 6 are always blank; PAN comes from pancardno and the GSTN
            ' column from bstno.
            sdl1 = dtcustomer.Rows(invid_c)("dlno").ToString
            sdl2 = dtcustomer.Rows(invid_c)("dlno2").ToString
            sdle3 = ""
            sdl4 = ""
            sdl5 = ""
            sdl6 = ""
            span = dtcustomer.Rows(invid_c)("pancardno").ToString
            sexmp = dtcustomer.Rows(invid_c)("bstno").ToString

            ' Each customer row starts with the user's own code in the UserId column, then the
            ' party code and name.
            tmp_c = sc1.PadRight(10) & "|" & sc2.PadRight(20) & "|" & scode.PadRight(50) & "|" & sadd1.PadRight(100) _
                & "|" & sadd2.PadRight(100) & "|" & sadd3.PadRight(100) & "|" & sscity.PadRight(50) & "|" & ssstate.PadRight(50) _
                 & "|" & ssarea.PadRight(50) & "|" & spincode.PadRight(10) & "|" & sckeyperson.PadRight(50) & "|" _
                  & scell.PadRight(100) & "|" & sphone.PadRight(100) & "|" & semail.PadRight(100) & "|" & sdl1.PadRight(20) & "|" _
                  & sdl2.PadRight(20) & "|" & sdle3.PadRight(20) & "|" & sdl4.PadRight(20) & "|" & sdl5.PadRight(20) & "|" & sdl6.PadRight(20) & "|" _
                  & span.PadRight(20) & "|" & sexmp.PadRight(20)
            stritem_c.AppendLine(tmp_c)
            line_p = ""
            invid_c = invid_c + 1
        Loop
        ' The C file is written once, with its header and every customer row.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & NPSALE_Top, stritem_c.ToString, False)

        '1 Stock and Sales
        '1) Header
        Dim strprod1 As String
        strprod1 = ""
        strprod1 = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from " & _
                " (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in " & _
                " (select saledetail.pno1 from saledetail where invno in " & _
                " (select sale.invno from sale where (invdate  >= " & strfrom & " And  sale.invdate<" & strto & ")))"
        ' The same product-batch query is run again to refill dtproduct, which the T2 section
        ' walks.
        dtproduct = mpReturnDatatable(strprod1, G_DtoleCon)
        Dim dtstocksale As New DataTable
        Dim strdetail As String
        ' Produces one row per product and stock batch sold in the period, however many sale
        ' lines carried it. A product sold from several batches gets one T1 row per batch, each
        ' with the same product-level totals computed below.
        strdetail = "select distinct product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname as CompanyName,product.company," & _
"  stock.batchno,stock.salerate as pts, stock.traderate as ptr,stock.mrp as smrp,stock.expdate from ((((sale inner join saledetail on sale.invno=saledetail.invno)  inner join stock on saledetail.pno1=stock.pno1 And saledetail.batchno=stock.batchno)  inner join product on saledetail.pno1=product.pno1)  left join party on product.company=party.pcode) where (sale.invdate >= " & strfrom & " And  sale.invdate<" & strto & ")"

        dtstocksale = mpReturnDatatable(strdetail, G_DtoleCon)
        Wait.Show()
        Dim invid As Integer = 0
        Wait.ProgressBar1.Maximum = dtstocksale.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER1..."
        Dim HEAD, CFN, CDT, ctrlrun, tmp, SDT2, SCD1, SCD2, SCD3, SCD4, SCD5, SCD6, SCD7, SCD8, SCD9, SCD10, SCD11, SCD12, SCD13, SCD14, SCD15, SCD16, SCD17, SCD18, SCD20, SCD21, SCD22, SCD23 As String
        HEAD = ""
        CFN = ""
        CDT = ""
        ctrlrun = ""
        tmp = ""
        SDT2 = ""
        SCD1 = ""
        SCD2 = ""
        SCD3 = ""
        SCD4 = ""
        SCD5 = ""
        SCD6 = ""
        SCD7 = ""
        SCD8 = ""
        SCD9 = ""
        SCD10 = ""
        SCD11 = ""
        SCD12 = ""
        SCD13 = ""
        SCD14 = ""
        SCD15 = ""
        SCD16 = ""
        SCD17 = ""
        SCD18 = ""
        SCD20 = ""
        SCD21 = ""
        SCD22 = ""
        SCD23 = ""
        Dim stritem As New StringBuilder
        tmp = "Header1|FormatVersion|StockistCode|FromDate|ToDate"
        CDT = Format(cdt1, "ddMMyyyy") ' ''********************************FromDate: 
        SCD1 = Format(cdt2, "ddMMyyyy")
        ' The H1 line carries format version 1, the user code padded to 10 characters and the from
        ' and to dates; a code of ABC is followed by seven spaces.
        SDT2 = "H1|1|" & UserCode.PadRight(10) & "|" & CDT.PadRight(8) & "|" & SCD1.PadRight(8)
        stritem.AppendLine(SDT2)
        '*****************
        SDT2 = "Transactionrow|SrNo|Companycode|Companyname|Itemcode|Itemname|PACK|UPC|PTS|PTR|MRP|Openingstock|SalesQty|Bonusqty|SalesReturn|ExpiryIn|GST|HSNCode|PurchasesorReciepts|Purchasereturn|Expiryout|Adjustments|ClosingStock|InstitutionalSales"
        Application.DoEvents()
        invid = 0
        stck = 0
        ' Each movement total below is a separate query by product, so a product sold from several
        ' batches has its totals queried again for every batch row.
        Do While invid < dtstocksale.Rows.Count
            Wait.ProgressBar1.Value = invid
            ctrlrun = "T1"
            ' CFN counts every dtstocksale row, including rows skipped for having no movement, so
            ' serial numbers in the S file can have gaps.
            CFN = invid + 1
            SCD1 = dtstocksale.Rows(invid)("companyname").ToString

            SCD2 = dtstocksale.Rows(invid)("company").ToString
            SCD3 = dtstocksale.Rows(invid)("PNO1").ToString
            ' CInt fails on a non-numeric product number, which ends the run through Err1.
            stck = CInt(dtstocksale.Rows(invid)("PNO1").ToString)
            SCD4 = dtstocksale.Rows(invid)("pname").ToString
            ' Str adds a leading space to positive numbers and LTrim removes it, so pack1 10 and
            ' pack2 1 give 10x1.
            SCD5 = LTrim(Str(dtstocksale.Rows(invid)("pack1").ToString)) & "x" & LTrim(Str(dtstocksale.Rows(invid)("pack2").ToString))
            SCD6 = dtstocksale.Rows(invid)("pno").ToString
            SCD7 = LTrim(Str(dtstocksale.Rows(invid)("pts").ToString))        '********************************PTS:
            SCD8 = dtstocksale.Rows(invid)("ptr").ToString
            SCD9 = LTrim(Str(dtstocksale.Rows(invid)("smrp").ToString))
            ' Opening stock is taken at cdt1; the last argument is empty here, where the T2 call
            ' passes a quoted batch number.
            SCD10 = (ReturnOpeningStock_Oledb(Val(dtstocksale.Rows(invid)("pNO1").ToString), cdt1, G_con.ConnectionString, "", ""))

            Dim dtsaleqty As New DataTable
            Dim exsql_saleqty As String = String.Empty
            ' The sales quantity sums quantity over every sale line of this product in the period;
            ' a product with no lines gives a null sum, written as 0.
            exsql_saleqty = "SELECT sum(saledetail.quantity) as qt1 from sale inner join saledetail on sale.invno=saledetail.invno where (invdate >= " & strfrom & " And  sale.invdate<" & strto & ") and saledetail.pno1 = " & LTrim(Str(stck))
            dtsales = mpReturnDatatable(exsql_saleqty, G_DtoleCon)

            SCD11 = "0"
            ' ctrl becomes 1 once any movement total (sales, free, returns, expiry, purchases,
            ' debits, breakage, shortage or surplus) exceeds zero. Opening and closing stock do
            ' not count. The text totals are compared with 0 by VB's numeric conversion.
            Dim ctrl As Integer = 0
            If dtsales.Rows.Count > 0 Then
                If IsDBNull(dtsales.Rows(0)("qt1")) = False Then
                    SCD11 = dtsales.Rows(0)("qt1").ToString
                Else
                    SCD11 = "0"
                End If
            Else
                SCD11 = "0"
            End If
            If ctrl = 0 Then
                If SCD11 > 0 Then
                    ctrl = 1
                End If
            End If
            Dim dtsaleqty_free As New DataTable
            Dim exsql_saleqty_free As String = String.Empty
            ' The free quantity is summed over the same sale lines.
            exsql_saleqty_free = "SELECT sum(freequantity) as qt1 from sale inner join saledetail on sale.invno=saledetail.invno where (invdate >= " & strfrom & " And  sale.invdate<" & strto & ") and saledetail.pno1 = " & LTrim(Str(stck))
            dtsaleqty_free = mpReturnDatatable(exsql_saleqty_free, G_DtoleCon)
            If dtsaleqty_free.Rows.Count > 0 Then
                If IsDBNull(dtsaleqty_free.Rows(0)("qt1")) = False Then
                    SCD12 = dtsaleqty_free.Rows(0)("qt1").ToString
                Else
                    SCD12 = "0"
                End If
            Else
                SCD12 = "0"
            End If
            If ctrl = 0 Then
                If SCD12 > 0 Then
                    ctrl = 1
                End If
            End If
            '=============
            SCD13 = ""
            Dim dtpurd As DataTable
            ' SalesReturn is quantity plus free quantity over all credit lines of the product in
            ' the period, whatever their status, so it also counts status P lines that the P file
            ' leaves out.
            Dim exsql As String = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In " & _
            " (Select credit.creditno from credit where  (credit.creditdate >= " & strfrom & " And  credit.creditdate<" & strto & ")) And pno1 = " & LTrim(Str(stck))
            dtpurd = mpReturnDatatable(exsql, G_DtoleCon)
            If dtpurd.Rows.Count > 0 Then
                If IsDBNull(dtpurd.Rows(0)("qt1")) = False Then
                    ' Val of the empty SCD13 is 0, so the result is just the sum written as text.
                    SCD13 = (Val(SCD13) + dtpurd.Rows(0)("qt1")).ToString
                Else
                    SCD13 = "0"
                End If
            Else
                SCD13 = "0"
            End If
            If ctrl = 0 Then
                If SCD13 > 0 Then
                    ctrl = 1
                End If
            End If
            SCD14 = ""
            Dim dtpurd22 As DataTable
            Dim exsql_dis As String = ""
            ' ExpiryIn counts only status E credit lines, so these quantities are also part of the
            ' SalesReturn total.
            exsql_dis = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where (credit.creditdate >= " & strfrom & " And  credit.creditdate<" & strto & ")) And pno1 = " & LTrim(Str(stck)) & " And status='E'"
            dtpurd22 = mpReturnDatatable(exsql_dis, G_DtoleCon)
            If dtpurd22.Rows.Count > 0 Then
                If IsDBNull(dtpurd22.Rows(0)("qt1")) = False Then
                    SCD14 = SCD14 & dtpurd22.Rows(0)("qt1").ToString
                Else
                    SCD14 = "0"
                End If
            Else
                SCD14 = "0"
            End If
            If ctrl = 0 Then
                If SCD14 > 0 Then
                    ctrl = 1
                End If
            End If

            Dim SaleTaxName As String = ""
            ' The product's saletax name gives the GST percent through Mytable70_, summed the same
            ' way as for sale lines.
            SaleTaxName = dtstocksale.Rows(invid)("SALETAX").ToString '*******************************GST:

            If SaleTaxName = "" Then
                SCD15 = 0
            Else
                Mytable70_.MoveFirst()
                Mytable70_.Filter = "taxname='" & SaleTaxName & "'"
                Dim TaxPerc12 As Double = 0
                Do While Not Mytable70_.EOF
                    TaxPerc12 = TaxPerc12 + Mytable70_.Fields("percent").Value
                    Mytable70_.MoveNext()
                Loop
                Mytable70_.Filter = ""
                SCD15 = TaxPerc12.ToString
            End If

            ' The HSNCode column is filled from the product's prodpack column.
            SCD16 = dtstocksale.Rows(invid)("ProdPack").ToString              '******************HSN CODE:
            Dim dtpurd3 As New DataTable
            Dim exsql_pur As String = String.Empty
            ' Purchases are billed plus free quantity on purchase lines of purchases dated in the
            ' period.
            exsql_pur = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from purchase where (sdate >= " & strfrom & " And  purchase.sdate<" & strto & ")) And pno1 = " & LTrim(Str(stck))
            dtpurd3 = mpReturnDatatable(exsql_pur, G_DtoleCon)
            If dtpurd3.Rows.Count > 0 Then
                If IsDBNull(dtpurd3.Rows(0)("qt1")) = False Then
                    SCD17 = dtpurd3.Rows(0)("qt1").ToString
                Else
                    SCD17 = "0"
                End If
            Else
                SCD17 = "0"
            End If
            If ctrl = 0 Then
                If SCD17 > 0 Then
                    ctrl = 1
                End If
            End If

            Dim dtpurd4 As New DataTable
            Dim exsql_deb As String = String.Empty
            ' Purchase returns total debit-note quantity and free quantity for this product in the
            ' period.
            exsql_deb = "Select sum(quantity+quantityfree) As qt1 from debitdetail inner join debit On debitdetail.creditno = debit.creditno where debit.creditno In (Select debit.creditno from debit where (creditdate >= " & strfrom & " And  creditdate<" & strto & ")) And pno1 = " & LTrim(Str(stck))
            dtpurd4 = mpReturnDatatable(exsql_deb, G_DtoleCon)
            If dtpurd3.Rows.Count > 0 Then
                If IsDBNull(dtpurd4.Rows(0)("qt1")) = False Then
                    SCD18 = dtpurd4.Rows(0)("qt1").ToString
                Else
                    SCD18 = "0"
                End If
            Else
                SCD18 = "0"
            End If
            If ctrl = 0 Then
                If SCD18 > 0 Then
                    ctrl = 1
                End If
            End If
            Dim dtpurd5 As New DataTable
            Dim exsql_brk As String = String.Empty
            ' Breakage quantities fill the Expiryout column.
            exsql_brk = "Select sum(quantity+freequantity) As qt1 from breakagedetail inner join breakage On breakagedetail.invno = breakage.invno  where breakage.invno In (Select breakage.invno from breakage  where (invdate >=" & strfrom & " And  invdate<" & strto & ")) And pno1 = " & LTrim(Str(stck))
            dtpurd5 = mpReturnDatatable(exsql_brk, G_DtoleCon)
            If dtpurd5.Rows.Count > 0 Then
                If IsDBNull(dtpurd5.Rows(0)("qt1")) = False Then
                    SCD20 = dtpurd5.Rows(0)("qt1").ToString
                Else
                    SCD20 = "0"
                End If
            Else
                SCD20 = "0"
            End If
            If ctrl = 0 Then
                If SCD20 > 0 Then
                    ctrl = 1
                End If
            End If
            SCD21 = ""
            Dim SCD3_out As String = "0"
            Dim dtpurd22_qty As New DataTable
            Dim exsql_sh As String = String.Empty
            ' Shortage is subtracted and surplus added further down to form Adjustments.
            exsql_sh = "Select sum(quantity+freequantity) As qt1 from shortagedetail inner join shortage On shortagedetail.invno = shortage.invno   where shortage.invno In (Select shortage.invno from shortage    where (invdate >= " & strfrom & " And  invdate<" & strto & ")) And pno1 = " & LTrim(Str(stck))
            dtpurd22_qty = mpReturnDatatable(exsql_sh, G_DtoleCon)
            If dtpurd22_qty.Rows.Count > 0 Then
                If IsDBNull(dtpurd22_qty.Rows(0)("qt1")) = False Then
                    SCD3_out = dtpurd22_qty.Rows(0)("qt1").ToString
                Else
                    SCD3_out = "0"
                End If
            Else
                SCD3_out = "0"
            End If
            If ctrl = 0 Then
                If SCD3_out > 0 Then
                    ctrl = 1
                End If
            End If

            Dim SCD3_in As String = "0"
            Dim dtpurd33_qty As New DataTable
            Dim exsql_sp As String = String.Empty
            exsql_sp = "Select sum(quantity+freequantity) As qt1 from surplusdetail inner join surplus On surplusdetail.invno = surplus.invno  where surplus.invno In (Select surplus.invno from surplus  where (invdate >= " & strfrom & " And  invdate<" & strto & ")) And pno1 = " & LTrim(Str(stck))
            dtpurd33_qty = mpReturnDatatable(exsql_sp, G_DtoleCon)
            If dtpurd33_qty.Rows.Count > 0 Then
                If IsDBNull(dtpurd33_qty.Rows(0)("qt1")) = False Then
                    SCD3_in = dtpurd33_qty.Rows(0)("qt1").ToString
                Else
                    SCD3_in = "0"
                End If
            Else
                SCD3_in = "0"
            End If
            If ctrl = 0 Then
                If SCD3_in > 0 Then
                    ctrl = 1
                End If
            End If

            ' Subtracting two numeric strings converts both to numbers: surplus 5 and shortage 2
            ' give Adjustments 3, and shortage alone gives a negative value.
            SCD21 = SCD3_in - SCD3_out
            ' Closing stock is asked for at cdt2 plus one day, while opening stock above uses
            ' cdt1. Both are the product's stock over all its batches, as the row's other totals.
            SCD22 = (ReturnOpeningStock_Oledb(Val(dtstocksale.Rows(invid)("pNO1").ToString), cdt2.AddDays(1), G_con.ConnectionString, "", ""))
            ' InstitutionalSales is always written as 0.
            SCD23 = "0"
            '*******************************
            If ctrl = 1 Then
                ' The widths are 2, 5, 10, 30, 10, 40, 10, 16 and then 9 for the three prices.
                ' Quantities take 6, GST 5 and HSN 8, and no SCD19 exists, so purchase return is
                ' followed directly by breakage.
                HEAD = ctrlrun.PadRight(2) & "|" & CFN.PadRight(5) & "|" & SCD2.PadRight(10) & "|" & SCD1.PadRight(30) & "|" & SCD3.PadRight(10) & "|" & SCD4.PadRight(40) & "|" & SCD5.PadRight(10) & "|" & SCD6.PadRight(16) & "|" & SCD7.PadRight(9) & "|" & SCD8.PadRight(9) & "|" & SCD9.PadRight(9) & "|" & SCD10.PadRight(6) & "|" & SCD11.PadRight(6) & "|" & SCD12.PadRight(6) & "|" & SCD13.PadRight(6) & "|" & SCD14.PadRight(6) & "|" & SCD15.PadRight(5) & "|" & SCD16.PadRight(8) & "|" & SCD17.PadRight(6) & "|" & SCD18.PadRight(6) & "|" & SCD20.PadRight(6) & "|" & SCD21.PadRight(6) & "|" & SCD22.PadRight(6) & "|" & SCD23.PadRight(6)
                stritem.AppendLine(HEAD)
            End If
            HEAD = ""
            invid = invid + 1
        Loop
        ' This write replaces the S file. F1, H2, T2, F2, H3, T3, F3 and FF are then appended in
        ' that order.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & STKFILE_Top, stritem.ToString, False)
        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER1..."
        Dim CTRL1, CFOOTER As String
        Dim F11 As String = ""
        Dim F22 As String = ""
        Dim stritem1 As New StringBuilder
        F11 = "Footer1|COMPLETED"
        Application.DoEvents()
        invid = 0
        '*******************************
        Wait.ProgressBar1.Value = 10
        CTRL1 = "F1"
        CFOOTER = "COMPLETED"
        ' COMPLETED is already nine characters, so the pad adds nothing and the line reads
        ' F1|COMPLETED.
        F22 = "F1|" & CFOOTER.PadRight(9)
        stritem1.AppendLine(F22)
        F22 = ""
        '***********************************
        My.Computer.FileSystem.WriteAllText(WArea & "\" & STKFILE_Top, stritem1.ToString, True)
        '2 Stock and Sales
        '1) Header
        Wait.ProgressBar1.Maximum = dtproduct.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER2..."
        Dim CFN2, SDT10 As String
        CFN2 = ""
        CDT = ""
        ctrlrun = ""
        SCD1 = ""
        SCD4 = ""
        SDT2 = ""
        SCD6 = ""
        SCD7 = ""
        SCD8 = ""
        SCD9 = ""
        SCD10 = ""
        SDT10 = ""
        tmp = ""
        Dim stritem2 As New StringBuilder
        tmp = "Header2|FormatVersion|StockistCode|FromDate|ToDate"
        '*************************
        CDT = Format(cdt1, "ddMMyyyy")
        SCD1 = Format(cdt2, "ddMMyyyy")
        ' H2 repeats the H1 layout under its own tag.
        SDT2 = "H2|1|" & UserCode.PadRight(10) & "|" & CDT.PadRight(8) & "|" & SCD1.PadRight(8)
        stritem2.AppendLine(SDT2)

        SDT2 = "Transactionrow|SrNo|Itemname|PACK|UPC|Batchnumber|Expirydate|Closingqty"
        Application.DoEvents()
        invid = 0
        ' T2 writes one line per dtproduct row, that is per product and stock batch, with no
        ' movement filter, so every batch of a product sold in the period appears.
        Do While invid < dtproduct.Rows.Count
            Wait.ProgressBar1.Value = invid
            '*************************
            ctrlrun = "T2"
            '*************************
            CFN2 = invid + 1
            '*************************
            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & CStr(Val(dtproduct.Rows(invid)("company").ToString)))

            SCD4 = dtproduct.Rows(invid)("pname").ToString

            SCD6 = LTrim(Str(dtproduct.Rows(invid)("pack1").ToString)) & "x" & LTrim(Str(dtproduct.Rows(invid)("pack2").ToString))
            SCD7 = dtproduct.Rows(invid)("pno").ToString
            SCD8 = dtproduct.Rows(invid)("batchno").ToString
            SCD9 = ""
            Dim dRow() As DataRow
            ' The lookup returns the first row with this product and batch, normally the current
            ' row; a null batch becomes '' in the filter, matches nothing and leaves the expiry
            ' empty.
            dRow = dtproduct.Select("pno1=" & dtproduct.Rows(invid)("pno1").ToString & " And batchno='" & SCD8 & "'")
            If dRow.Length > 0 Then
                If IsDBNull(dRow(0)("expdate")) Then
                    SCD9 = ""
                Else
                    Dim tdt As DateTime = New DateTime()
                    Dim dt1 As DateTime = New DateTime()
                    dt1 = CDate(dRow(0)("expdate"))
                    tdt = New DateTime(dt1.Year, dt1.Month, DateTime.DaysInMonth(dt1.Year, dt1.Month))
                    SCD9 = Format(tdt, "ddMMyyyy")
                End If
            End If
            ' Per-batch closing stock passes the batch number in quotes, where T1 passes none. The
            ' same helper therefore gives batch-level figures here.
            SCD10 = (ReturnOpeningStock_Oledb(Val(dtproduct.Rows(invid)("pNO1").ToString), cdt2.AddDays(1), G_con.ConnectionString, "", "'" & SCD8 & "'"))

            ' The widths are 2, 6, 40, 10, 16, 10, 8 and 6; as elsewhere, longer values are not
            ' cut.
            SDT10 = ctrlrun.PadRight(2) & "|" & CFN2.PadRight(6) & "|" & SCD4.PadRight(40) & "|" & SCD6.PadRight(10) & "|" & SCD7.PadRight(16) & "|" & SCD8.PadRight(10) & "|" & SCD9.PadRight(8) & "|" & SCD10.PadRight(6)
            stritem2.AppendLine(SDT10)
            SDT10 = ""
            invid = invid + 1
        Loop

        ' T2 lines follow F1 in the same file.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & STKFILE_Top, stritem2.ToString, True)
        '2 Stock and Sales 
        '2) Footer
        '***************************
        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER2..."
        Dim F21 As String = ""
        Dim F23 As String = ""
        Dim stritem3 As New StringBuilder

        F21 = "Footer2|COMPLETED"
        Application.DoEvents()
        invid = 0
        Wait.ProgressBar1.Value = 10
        CTRL1 = "F2"
        CFOOTER = "COMPLETED"
        ' The F2 line reads F2|COMPLETED.
        F23 = "F2|" & CFOOTER.PadRight(9)
        stritem3.AppendLine(F23)
        F23 = ""
        '*************************************************
        My.Computer.FileSystem.WriteAllText(WArea & "\" & STKFILE_Top, stritem3.ToString, True)
        '3 Stock and Sales
        '1) Header
        Wait.ProgressBar1.Maximum = dtproduct.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data HEADER3..."
        ctrlrun = ""
        CFN = ""
        CDT = ""
        SCD1 = ""
        SCD2 = ""
        SDT2 = ""
        SCD11 = ""
        SCD12 = ""
        SCD13 = ""
        SDT10 = ""
        tmp = ""
        Dim stritem5 As New StringBuilder

        tmp = "Header1|FormatVersion|StockistCode|FromDate|ToDate"
        CDT = Format(cdt1, "ddMMyyyy") '********************************FromDate: 
        SCD1 = Format(cdt2, "ddMMyyyy") '********************************ToDate: 
        ' H3 is the same header again under its own tag.
        SDT2 = "H3|1|" & UserCode.PadRight(10) & "|" & CDT.PadRight(8) & "|" & SCD1.PadRight(8)
        stritem5.AppendLine(SDT2)
        Application.DoEvents()
        SDT2 = "Transactionrow|SrNo|Companycode|Companyname|InvoiceNumber|InvoiceDate|Invoiceamount"
        Application.DoEvents()
        invid = 0
        ' T3 walks sale lines, not invoices, so an invoice with three lines gives three T3 rows
        ' with the same number, date and amount.
        Do While invid < dtsaledetail.Rows.Count
            Wait.ProgressBar1.Value = invid
            ctrlrun = "T3"
            '********************************************************	
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & dtsaledetail.Rows(invid)("invno").ToString & "'")
            '_________________________________________________________

            SCD11 = dtsaledetail.Rows(invid)("invno").ToString ' ''***********SCD11 BILL NO	

            CFN = invid + 1
            ' Companycode and Companyname here describe the invoice's buyer: pcode from the sale
            ' record and that party's pname from Mytable3_.
            SCD2 = Mytable5_.Fields("pcode").Value

            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & CStr(Val(SCD2)))
            SCD1 = Mytable3_.Fields("pname").Value

            If IsDBNull(Mytable5_.Fields("invdate").Value) = True Then
                SCD12 = ""
            Else
                SCD12 = Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy")
            End If  ' ''***********SCD12 Date

            ' The invoice amount is the sale record's gross.
            SCD13 = Mytable5_.Fields("gross").Value

            SDT10 = ctrlrun.PadRight(2) & "|" & CFN.PadRight(6) & "|" & SCD2.PadRight(10) & "|" & SCD1.PadRight(30) & "|" & SCD11.PadRight(15) & "|" & SCD12.PadRight(8) & "|" & SCD13.PadRight(9)
            stritem5.AppendLine(SDT10)
            SDT10 = ""
            invid = invid + 1
        Loop
        ' T3 lines follow F2.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & STKFILE_Top, stritem5.ToString, True)
        '3 Stock and Sales
        '2) Footer
        '***************************
        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FOOTER3..."
        Dim F31 As String = ""
        Dim F32 As String = ""
        Dim stritem4 As New StringBuilder

        F31 = "Footer3|COMPLETED"
        Application.DoEvents()
        invid = 0
        Wait.ProgressBar1.Value = 10
        CTRL1 = "F3"
        CFOOTER = "COMPLETED"
        ' The F3 line reads F3|COMPLETED.
        F32 = "F3|" & CFOOTER.PadRight(9)

        stritem4.AppendLine(F32)
        F32 = ""
        '*******************************************
        My.Computer.FileSystem.WriteAllText(WArea & "\" & STKFILE_Top, stritem4.ToString, True)
        '**********************
        '3 Stock and Sales
        '3) Final Footer

        Wait.ProgressBar1.Maximum = 10
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Stock And Sales Data FINAL FOOTER..."
        Dim F311 As String = ""
        Dim F322 As String = ""
        Dim DT12 As String
        Dim CDT22 As String
        Dim chlnno_p As String
        Dim stritem7 As New StringBuilder
        F311 = "Footer final|Vendor code|UplSchDate"
        Application.DoEvents()

        invid = 0
        '*******************************
        Wait.ProgressBar1.Value = 10
        CTRL1 = "FF"
        chlnno_p = "PMS01"
        ' The final footer date is the run date from Now, not a period date.
        CDT22 = Format(Now, "ddMMyyyy")
        DT12 = "DDP"
        ' The FF line has a space after its first pipe: FF, then a space and PMS01, then the run
        ' date.
        F322 = "FF| " & chlnno_p.PadRight(5) & "|" & CDT22.PadRight(8)

        stritem7.AppendLine(F322)
        F322 = ""
        '******************************************************************
        My.Computer.FileSystem.WriteAllText(WArea & "\" & STKFILE_Top, stritem7.ToString, True)

        ' This message appears before the zip is made, so it does not mean the zip succeeded.
        MsgBox("Import Completed", MsgBoxStyle.Information)

        Dim BRC As String
        ' BRC is the stock file name without its extension.
        BRC = "S" & FD1 & FD12 & FD22 & FD2

        ' The zip name is the last four characters of the entered code followed by BRC: a code of
        ' XY12345 with the earlier example gives 2345S31010425. A code shorter than four
        ' characters makes Substring fail and jumps to Err1.
        zipFName = dt.Substring(dt.Length - 4, 4) & BRC

        Dim zip As New Ionic.Zip.ZipFile
        zip.AddFile(WArea & "\" & STKFILE_Top)
        zip.AddFile(WArea & "\" & SALEFILE_Top)
        zip.AddFile(WArea & "\" & NPSALE_Top)
        zip.AddFile(WArea & "\" & PinCode)
        If zipFName.ToUpper.Contains(".ZIP") = False Then
            zipFName = zipFName & ".zip"
        End If
        ' zipFName has no folder, so Save writes it relative to the current directory of the
        ' process, not into WArea.
        zip.Save(zipFName)
        zip.Dispose()
        If System.IO.File.Exists(zipFName) Then
            Res = 1
        End If
        ' Res stays 0 unless the zip file exists, and 0 equals Nothing for an Integer, so only
        ' that existence check picks the message.
        If Not Res = Nothing Then
            MsgBox("!! Back Up Completed !!", MsgBoxStyle.OkOnly)
        Else
            MsgBox("!! Back Up Not Completed !!", MsgBoxStyle.OkOnly)
        End If

        Wait.Close()
        ' Exit Sub keeps the normal path from running into the error handler.
        Exit Sub
Err1:
        ' The error's description is shown and the Wait form closed; nothing is undone, so files
        ' written before the error stay in WArea.
        MsgBox(Err.Description)
        Wait.Close()
    End Sub

End Module
