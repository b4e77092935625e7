' Exports the sales, sales-return, customer and stock-movement records of one date range as four
' pipe-delimited text files in the WArea folder, zips them and passes the archive to uploadFile. A
' stockist code read from ExportDetail_AI gates the run, and the range comes either from the year
' bounds in Mytable1000_ plus a dialog or from the caller. The P file gets sale lines then return
' lines, the PC file repeats both keyed by buyer pin code, the C file lists buyers, and the S file
' chains H1/T1/F1, H2/T2/F2 and H3/T3/F3 blocks and one FF line. Each loop repositions the shared
' recordsets Mytable5_, Mytable18_, Mytable3_ and Mytable70_ with MoveFirst before its Find or
' Filter, and it clears the Mytable70_ filter after summing tax rates. File names and all SQL date
' limits derive from the module-level dates cdt1 and cdt2, so these must be set before anything is
' queried.
Imports ADODB
Imports Ionic.Zip
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Partial Module clsConvert
    ''' <summary>
    ''' wM selects the mode: 0 asks the user to confirm and derives the range from the open
    ''' financial year, and any other value takes aFromDate and aToDate as given with no prompt.
    ''' Both date arguments default to #12:00:00 AM#, the default Date value, so callers that pass a
    ''' non-zero wM must also pass real dates.
    ''' </summary>
    Public Sub OpenTableAIOCD_DtOleDbAll_OLD18092019(Optional ByVal aFromDate As Date = #12:00:00 AM#, Optional ByVal aToDate As Date = #12:00:00 AM#, Optional ByVal wM As Integer = 0)
        ' With Resume Next in force, any statement that raises an error is skipped and the next
        ' one runs, so a failed Find, field read or file write leaves its target variable or file
        ' as it was and the export carries on to the following steps.
        On Error Resume Next
        Dim ff As Integer
        Dim found As Boolean
        Dim cnt As Integer
        Dim rssPharmacy0 As New ADODB.Recordset
        Dim rssPharmacy00 As New ADODB.Recordset
        Dim fn As String
        Dim Wpcode As String
        Dim SrNo As Integer
        Dim action As MsgBoxResult
        Dim dtparty As New DataTable
        Dim dtsale As New DataTable
        Dim dtAI As New DataTable
        Dim dtcreditAI As New DataTable
        Dim dtstock As New DataTable
        Dim dtcredit As New DataTable
        Dim dtproduct As New DataTable
        Dim dtstock1 As New DataTable
        Dim dtcustomer As New DataTable
        Dim kq As New ADODB.Recordset
        Dim kr As New ADODB.Recordset
        Dim ks As Integer = 0

        Dim mFN1 As String = String.Empty
        Dim sqlstr As String = String.Empty
        Dim mFN2 As String = String.Empty
        Dim mFN3 As String = String.Empty
        Dim mFN4 As String = String.Empty
        Dim mFN5 As String = String.Empty
        Dim mFN6 As String = String.Empty
        Dim mFN7 As String = String.Empty
        Dim mFN8 As String = String.Empty
        Dim mFN9 As String = String.Empty
        Dim mFN10 As String = String.Empty
        Dim mFN11 As String = String.Empty
        Dim mFN12 As String = String.Empty
        Dim mFN13 As String = String.Empty
        Dim mFN14 As String = String.Empty
        Dim mFN15 As String = String.Empty
        Dim mFN16 As String = String.Empty
        Dim mFN17 As String = String.Empty
        Dim mFN18 As String = String.Empty
        Dim mFN19 As String = String.Empty
        Dim mFN20 As String = String.Empty

        Dim stockistcode As String = ""
        Dim DtStockist As New DataTable
        Dim oledbDAadpStock As New OleDbDataAdapter
        ' The adapter fills DtStockist from the local Jet connection G_DtoleCon; only the
        ' stockistscode column of the first row is read from it.
        oledbDAadpStock = New OleDbDataAdapter("select * from ExportDetail_AI", G_DtoleCon)
        oledbDAadpStock.Fill(DtStockist)
        oledbDAadpStock.Dispose()

        ' Only the first row counts; an empty table and an empty value both leave stockistcode as
        ' "", which ends the run at the check below before any file is deleted or written.
        If DtStockist.Rows.Count > 0 Then
            stockistcode = DtStockist.Rows(0).Item("stockistscode").ToString
        End If
        DtStockist.Dispose()
        oledbDAadpStock.Dispose()

        ' With no code, nothing is written; only when wM is 1 are both shared connections closed
        ' here, and in every other mode they stay open for the caller.
        If stockistcode = "" Then
            MsgBox("Stockist Code Not Found. Please Fill The Stockist Code Then Try To Run.")
            If wM = 1 Then
                G_con.Close()
                G_DtoleCon.Close()
            End If
        Else
            If wM = 0 Then
                ' DefaultButton2 makes No the default answer, so pressing Enter cancels the run
                ' before any old file is removed or any query is run.
                action = MsgBox("Insert  Data", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Information + MsgBoxStyle.YesNo)
                If action = MsgBoxResult.No Then Exit Sub
                ' The interactive range as set here starts one day before yearfrom and ends one
                ' day after yearto. With yearfrom 1 April 2019 and yearto 31 March 2020, cdt1 is
                ' 31 March 2019 and cdt2 is 1 April 2020, and the half-open queries below then
                ' cover 31 March 2019 through 31 March 2020.
                cdt1 = Mytable1000_.Fields("yearfrom").Value
                cdt1 = cdt1.AddDays(-1)
                cdt2 = Mytable1000_.Fields("yearto").Value
                cdt2 = cdt2.AddDays(1)
                Dialog.ShowDialog()

            Else

                ' Caller dates are used unchanged, so cdt2 is the exclusive end in the sale,
                ' credit and party queries but an included end in the BETWEEN queries that feed
                ' the T1 rows.
                cdt1 = aFromDate
                cdt2 = aToDate
            End If
            ' StockistCodeA keeps the code read from ExportDetail_AI so that it can be put back
            ' into stockistcode after the company-name search below.
            Dim StockistCodeA As String = stockistcode
            If Mytable307_.RecordCount > 0 Then
                Mytable307_.MoveFirst()
                stockistcode = IIf(IsDBNull(Mytable307_.Fields("batchno").Value), "", Mytable307_.Fields("batchno").Value)
            End If

            ' From here until it is restored after the name search, stockistcode holds "", so the
            ' message inside that search loop does not appear.
            stockistcode = ""

            ' The string is converted to a Date under the current culture before the comparison;
            ' an end date after that day stops the run without a message and before any file is
            ' deleted or written.
            If cdt2 > "16/06/2020" Then Exit Sub

            Wpcode = WArea

            ' Every row of Mytable307_ is deleted before the export starts; MoveNext after each
            ' Delete steps on to the next remaining row until EOF is reached.
            If Mytable307_.RecordCount > 0 Then
                Mytable307_.MoveFirst()
                Do While Mytable307_.EOF <> True
                    Mytable307_.Delete()
                    Mytable307_.MoveNext()
                Loop
            End If

            Dim TxtHeader1File As String = ""
            Dim TxtHeader2File As String = ""
            Dim TxtExtraHeaderFile As String = ""
            Dim TxtPinCode As String = ""
            Dim oldStkDt1 As String = ""
            Dim oldStkDt2 As String = ""
            Dim oldStkDt3 As String = ""
            Dim oldStkDt4 As String = ""

            ' The name stamp is built from the start day, the end day, the end month and the
            ' two-digit end year, taken from cdt1 and cdt2. The dd, MM and yy formats already
            ' return two digits, and the length checks keep that two-character width.
            oldStkDt1 = Format(cdt1, "dd")
            If oldStkDt1.Trim.Length < 2 Then oldStkDt1 = "0" & oldStkDt1
            oldStkDt2 = Format(cdt2, "dd")
            If oldStkDt2.Trim.Length < 2 Then oldStkDt2 = "0" & oldStkDt2
            oldStkDt3 = Format(cdt2, "MM")
            If oldStkDt3.Trim.Length < 2 Then oldStkDt3 = "0" & oldStkDt3
            oldStkDt4 = Format(cdt2, "yy")
            If oldStkDt4.Trim.Length < 2 Then oldStkDt4 = "0" & oldStkDt4

            ' With cdt1 on 1 April 2019 and cdt2 on 30 April 2019 the stamp is 01300419, giving
            ' S01300419.txt, P01300419.txt, C01300419.txt and PC01300419.txt; the zip built at the
            ' end reuses the S name.
            TxtHeader1File = "S" & oldStkDt1 & oldStkDt2 & oldStkDt3 & oldStkDt4 & ".txt"
            TxtHeader2File = "P" & oldStkDt1 & oldStkDt2 & oldStkDt3 & oldStkDt4 & ".txt"
            TxtExtraHeaderFile = "C" & oldStkDt1 & oldStkDt2 & oldStkDt3 & oldStkDt4 & ".txt"
            TxtPinCode = "PC" & oldStkDt1 & oldStkDt2 & oldStkDt3 & oldStkDt4 & ".txt"

            ' Files with the same stamp are removed first; each file is then created by its first
            ' WriteAllText with append False and extended by the later appends of its sections.
            If System.IO.File.Exists(WArea & "\" & TxtHeader1File) Then System.IO.File.Delete(WArea & "\" & TxtHeader1File)
            If System.IO.File.Exists(WArea & "\" & TxtHeader2File) Then System.IO.File.Delete(WArea & "\" & TxtHeader2File)
            If System.IO.File.Exists(WArea & "\" & TxtExtraHeaderFile) Then System.IO.File.Delete(WArea & "\" & TxtExtraHeaderFile)
            If System.IO.File.Exists(WArea & "\" & TxtPinCode) Then System.IO.File.Delete(WArea & "\" & TxtPinCode)

            ' fn takes the name column of the first company row, and that name is the text
            ' searched for the STOCKIST labels below.
            sqlstr = "select company.* from company"
            rssPharmacy0.Open(sqlstr, G_con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
            fn = rssPharmacy0.Fields("name").Value
            rssPharmacy0.Close()
            ' Labels 1 to 85 fill the array; index 0 and indexes 86 to 200 stay Nothing, and the
            ' search loop never reaches them.
            Dim stName1(200) As Object
            stName1(1) = "STOCKIST 01"
            stName1(2) = "STOCKIST 02"
            stName1(3) = "STOCKIST 03"
            stName1(4) = "STOCKIST 04"
            stName1(5) = "STOCKIST 05"
            stName1(6) = "STOCKIST 06"
            stName1(7) = "STOCKIST 07"
            stName1(8) = "STOCKIST 08"
            stName1(9) = "STOCKIST 09"
            stName1(10) = "STOCKIST 10"
            stName1(11) = "STOCKIST 11"
            stName1(12) = "STOCKIST 12"
            stName1(13) = "STOCKIST 13"
            stName1(14) = "STOCKIST 14"
            stName1(15) = "STOCKIST 15"
            stName1(16) = "STOCKIST 16"
            stName1(17) = "STOCKIST 17"
            stName1(18) = "STOCKIST 18"
            stName1(19) = "STOCKIST 19"
            stName1(20) = "STOCKIST 20"
            stName1(21) = "STOCKIST 21"
            stName1(22) = "STOCKIST 22"
            stName1(23) = "STOCKIST 23"
            stName1(24) = "STOCKIST 24"
            stName1(25) = "STOCKIST 25"
            stName1(26) = "STOCKIST 26"
            stName1(27) = "STOCKIST 27"
            stName1(28) = "STOCKIST 28"
            stName1(29) = "STOCKIST 29"
            stName1(30) = "STOCKIST 30"
            stName1(31) = "STOCKIST 31"
            stName1(32) = "STOCKIST 32"
            stName1(33) = "STOCKIST 33"
            stName1(34) = "STOCKIST 34"
            stName1(35) = "STOCKIST 35"
            stName1(36) = "STOCKIST 36"
            stName1(37) = "STOCKIST 37"
            stName1(38) = "STOCKIST 38"
            stName1(39) = "STOCKIST 39"
            stName1(40) = "STOCKIST 40"
            stName1(41) = "STOCKIST 41"
            stName1(42) = "STOCKIST 42"
            stName1(43) = "STOCKIST 43"
            stName1(44) = "STOCKIST 44"
            stName1(45) = "STOCKIST 45"
            stName1(46) = "STOCKIST 46"
            stName1(47) = "STOCKIST 47"
            stName1(48) = "STOCKIST 48"
            stName1(49) = "STOCKIST 49"
            stName1(50) = "STOCKIST 50"
            stName1(51) = "STOCKIST 51"
            stName1(52) = "STOCKIST 52"
            stName1(53) = "STOCKIST 53"
            stName1(54) = "STOCKIST 54"
            stName1(55) = "STOCKIST 55"
            stName1(56) = "STOCKIST 56"
            stName1(57) = "STOCKIST 57"
            stName1(58) = "STOCKIST 58"
            stName1(59) = "STOCKIST 59"
            stName1(60) = "STOCKIST 60"
            stName1(61) = "STOCKIST 61"
            stName1(62) = "STOCKIST 62"
            stName1(63) = "STOCKIST 63"
            stName1(64) = "STOCKIST 64"
            stName1(65) = "STOCKIST 65"
            stName1(66) = "STOCKIST 66"
            stName1(67) = "STOCKIST 67"
            stName1(68) = "STOCKIST 68"
            stName1(69) = "STOCKIST 69"
            stName1(70) = "STOCKIST 70"
            stName1(71) = "STOCKIST 71"
            stName1(72) = "STOCKIST 72"
            stName1(73) = "STOCKIST 73"
            stName1(74) = "STOCKIST 74"
            stName1(75) = "STOCKIST 75"
            stName1(76) = "STOCKIST 76"
            stName1(77) = "STOCKIST 77"
            stName1(78) = "STOCKIST 78"
            stName1(79) = "STOCKIST 79"
            stName1(80) = "STOCKIST 80"
            stName1(81) = "STOCKIST 81"
            stName1(82) = "STOCKIST 82"
            stName1(83) = "STOCKIST 83"
            stName1(84) = "STOCKIST 84"
            ' Index 84 is assigned twice, so the label compared at index 84 is "STOCKIST 84B".
            stName1(84) = "STOCKIST 84B"
            stName1(85) = "STOCKIST 85"
            Dim fname As String = fn
            cnt = 1

            ' SK_FindString is called with each label from index 1, and the loop stops at the
            ' first label for which it returns True; otherwise it ends after index 85 with found
            ' False and cnt at 86.
            Do
                found = SK_FindString(stName1(cnt), fname)
                If found Then Exit Do
                If stockistcode <> "" Then
                    MsgBox("Database found  sucessfully")
                End If
                cnt = cnt + 1
            Loop While cnt <= 85
            ' From here on stockistcode is the ExportDetail_AI code again, and it is the value
            ' written into column one of the customer rows and into the H1, H2 and H3 rows.
            stockistcode = StockistCodeA
            If found = False Then
            End If

            Dim StrDate1 As String = ""
            Dim StrDate2 As String = ""
            ' cdt1 and cdt2 are written as the Jet literal #MM-dd-yyyy#, which Jet reads month
            ' first, whatever the system date format.
            StrDate1 = "#" & Format(cdt1, "MM-dd-yyyy") & "#"
            StrDate2 = "#" & Format(cdt2, "MM-dd-yyyy") & "#"
            Dim strSQL = ""
            ' dtproduct pairs every product sold in the range with each of its stock batches; the
            ' left join keeps a product with no stock row, with null batch fields. The sale and
            ' return loops look up expiry dates here by pno1 and batchno, so a returned product
            ' not sold in the range finds no row and gets an empty expiry.
            strSQL = "Select product.*,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate from  (product  left join stock As s On product.pno1=s.pno1) where product.pno1 In  (Select saledetail.pno1 from saledetail where invno In  (select sale.invno from sale where (invdate >= " & StrDate1 & " And  sale.invdate<" & StrDate2 & ")))"
            dtproduct = mpReturnDatatable(strSQL, G_DtoleCon)

            Dim strSQL1 = ""
            ' dtsale holds every sale line of the invoices dated from cdt1 up to but excluding
            ' cdt2; it drives the P sale rows, the PC sale rows and the T3 rows.
            strSQL1 = "Select saledetail.* from saledetail where invno In (Select sale.invno from sale where invdate >= " & StrDate1 & " And  sale.invdate<" & StrDate2 & ") "
            dtsale = mpReturnDatatable(strSQL1, G_DtoleCon)
            '****************For Sales Data*************Start******************************

            Wait.Show()
            SrNo = 0
            ' The bar runs from 0 to the line count, and each loop sets Value to the current index
            ' before handling that line.
            Wait.ProgressBar1.Maximum = dtsale.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Data..."
            '  *************** For Product Details *********************

            Dim BuyerCode As String = ""
            Dim ProductCode As String = ""
            Dim BillNumber As String = ""
            Dim BillDate As String = ""
            Dim Quantity As String = ""
            Dim FreeQuantity As String = ""
            Dim RATE As String = ""
            Dim amount As String = ""
            Dim Batch As String = ""
            Dim ExpiryDate As String = ""
            Dim GST As String = ""
            Dim TranType As String = ""
            Dim SaleHeader As String = ""
            Dim row As String = ""

            Dim SaleTextData As New StringBuilder

            ' The header line names the twelve pipe-separated columns, and each data row built
            ' below keeps that order.
            SaleHeader = "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType"
            Application.DoEvents()
            SaleTextData.AppendLine(SaleHeader)

            SrNo = 0

            ' One P row is written per sale line, in the order the query returned the lines.
            While SrNo < dtsale.Rows.Count

                Wait.ProgressBar1.Value = SrNo
                BillNumber = dtsale.Rows(SrNo).Item("invno").ToString
                ' Find searches forward from the current row, so MoveFirst must come first; if the
                ' invoice is not found the cursor sits at EOF, the field read fails, and BuyerCode
                ' keeps the previous line's value.
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & BillNumber & "'")
                BuyerCode = Mytable5_.Fields("pcode").Value.ToString()
                ProductCode = dtsale.Rows(SrNo).Item("pno1").ToString
                If IsDBNull(Mytable5_.Fields("invdate").Value) Then
                    BillDate = ""
                Else
                    ' The bill date comes from the sale header as ddMMyyyy, so 5 April 2019 is
                    ' written as 05042019; a null header date gives an empty field.
                    BillDate = Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy")
                End If
                Quantity = dtsale.Rows(SrNo).Item("quantity").ToString
                FreeQuantity = dtsale.Rows(SrNo).Item("freequantity").ToString
                RATE = dtsale.Rows(SrNo).Item("rate").ToString
                amount = dtsale.Rows(SrNo).Item("amount").ToString

                Batch = dtsale.Rows(SrNo).Item("batchno").ToString
                ExpiryDate = ""
                Dim foundrows() As System.Data.DataRow = Nothing
                ' pno1 is matched as a number and batchno as quoted text; when several rows share
                ' the pair, only the first row's expiry is used.
                foundrows = dtproduct.Select("pno1=" & ProductCode.ToString + " and batchno='" & Batch & "'")
                If foundrows.Length > 0 Then
                    If IsDBNull(foundrows(0).Item("expdate")) Then
                        ExpiryDate = ""
                    Else
                        Dim tExpDate As New Date
                        Dim tdate As New Date
                        tdate = foundrows(0).Item("expdate")
                        ' The expiry is moved to the last day of its month, so an expdate of 10
                        ' February 2021 becomes 28 February 2021 and is written as 28022021.
                        tExpDate = New Date(tdate.Year, tdate.Month, Date.DaysInMonth(tdate.Year, tdate.Month))
                        ExpiryDate = Format(tExpDate, "ddMMyyyy")

                    End If
                End If
                ' The taxper value is matched against the taxname column of Mytable70_; an empty
                ' value writes GST as 0 without touching the recordset.
                Dim taxtype As String = ""
                taxtype = dtsale.Rows(SrNo).Item("taxper").ToString
                If taxtype = "" Then
                    GST = 0
                Else
                    Mytable70_.MoveFirst()
                    ' All Mytable70_ rows with that tax name are summed, so two rows of 9 and 9
                    ' give 18 and a name with no rows gives 0. The filter is cleared afterwards
                    ' because the same recordset is filtered again for the next line and in the
                    ' later sections.
                    Mytable70_.Filter = "taxname='" & taxtype & "'"
                    Dim gstrate As Double = 0
                    Do While Mytable70_.EOF <> True
                        gstrate = gstrate + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    GST = gstrate.ToString
                End If

                TranType = "S"
                ' Fields are padded with spaces to fixed widths: buyer 15, product 50, bill 20,
                ' quantities 100, rate 8, amount 50 and batch 50. PadRight never shortens, so a
                ' longer value widens its column. Date, expiry and GST are written unpadded, and
                ' the pipes keep the fields apart either way.
                row = BuyerCode.PadRight(15) & "|" & _
                        ProductCode.PadRight(50) & "|" & _
                        BillNumber.PadRight(20) & "|" & _
                        BillDate & "|" & _
                        Quantity.PadRight(100) & "|" & _
                        FreeQuantity.PadRight(100) & "|" & _
                        RATE.PadRight(8) & "|" & _
                        amount.PadRight(50) & "|" & _
                        Batch.PadRight(50) & "|" & _
                        ExpiryDate & "|" & _
                        GST & "|" & TranType.PadRight(1)

                SaleTextData.AppendLine(row)
                row = ""
                SrNo = SrNo + 1
            End While
            ' Append False replaces any P file, which then holds the header line and all sale
            ' rows.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader2File, SaleTextData.ToString, False)
            MsgBox("Sale Txt File Completed sucessfully")
            ' The builder is emptied so that the return rows below can be appended to the same
            ' file without writing the sale rows a second time.
            SaleTextData.Clear()
            row = ""

            ' *******************************Sale Return Code Start***********************************

            Dim dtsalereturn As New DataTable
            Dim sreturnsql As String = ""
            ' Return lines come from credit notes in the same half-open date range; lines with
            ' status P are left out.
            sreturnsql = "select creditdetail.* from creditdetail" & _
                " where status not in('P') and creditno in (select credit.creditno from credit" & vbCrLf & _
                "            where creditdate >= " & StrDate1 & " And  creditdate<" & StrDate2 & ")"
            dtsalereturn = mpReturnDatatable(sreturnsql, G_DtoleCon)


            Wait.ProgressBar1.Maximum = dtsalereturn.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Data(Sales Return)..."
            SrNo = 0
            Dim Status As String = ""
            While SrNo < dtsalereturn.Rows.Count

                Wait.ProgressBar1.Value = SrNo
                ' The credit header is found in Mytable18_ the same way as sale headers, and it
                ' gives the buyer and the credit date; a credit number that is not found leaves
                ' BuyerCode from the previous line.
                BillNumber = dtsalereturn.Rows(SrNo).Item("creditno").ToString
                Mytable18_.MoveFirst()
                Mytable18_.Find("creditno='" & BillNumber & "'")
                BuyerCode = Mytable18_.Fields("pcode").Value.ToString()
                ProductCode = dtsalereturn.Rows(SrNo).Item("pno1").ToString
                If IsDBNull(Mytable18_.Fields("creditdate").Value) Then
                    BillDate = ""
                Else
                    BillDate = Format(Mytable18_.Fields("creditdate").Value, "ddMMyyyy")
                End If
                Quantity = dtsalereturn.Rows(SrNo).Item("quantity").ToString
                ' Return lines use other column names than sale lines: quantityfree for free
                ' quantity, rate1 for rate and taxtype for the tax name.
                FreeQuantity = dtsalereturn.Rows(SrNo).Item("quantityfree").ToString
                RATE = dtsalereturn.Rows(SrNo).Item("rate1").ToString
                amount = dtsalereturn.Rows(SrNo).Item("amount").ToString

                Batch = dtsalereturn.Rows(SrNo).Item("batchno").ToString
                ExpiryDate = ""
                Dim foundrows() As System.Data.DataRow = Nothing
                foundrows = dtproduct.Select("pno1=" & ProductCode.ToString + " and batchno='" & Batch & "'")
                If foundrows.Length > 0 Then
                    If IsDBNull(foundrows(0).Item("expdate")) Then
                        ExpiryDate = ""
                    Else
                        Dim tExpDate As New Date
                        Dim tdate As New Date
                        tdate = foundrows(0).Item("expdate")
                        tExpDate = New Date(tdate.Year, tdate.Month, Date.DaysInMonth(tdate.Year, tdate.Month))
                        ExpiryDate = Format(tExpDate, "ddMMyyyy")

                    End If
                End If
                Dim taxtype As String = ""
                taxtype = dtsalereturn.Rows(SrNo).Item("taxtype").ToString
                If taxtype = "" Then
                    GST = 0
                Else
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & taxtype & "'"
                    Dim gstrate As Double = 0
                    Do While Mytable70_.EOF <> True
                        gstrate = gstrate + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    GST = gstrate.ToString
                End If
                ' Status F is written as N, and every other status, such as E, is written as it
                ' stands. Unlike in the sale rows, TranType is not padded here, so a longer status
                ' widens the last field.
                Status = dtsalereturn.Rows(SrNo).Item("status").ToString
                If Status.ToUpper = "F" Then
                    TranType = "N"
                Else
                    TranType = Status
                End If

                row = BuyerCode.PadRight(15) & "|" & _
                        ProductCode.PadRight(50) & "|" & _
                        BillNumber.PadRight(20) & "|" & _
                        BillDate & "|" & _
                        Quantity.PadRight(100) & "|" & _
                        FreeQuantity.PadRight(100) & "|" & _
                        RATE.PadRight(8) & "|" & _
                        amount.PadRight(50) & "|" & _
                        Batch.PadRight(50) & "|" & _
                        ExpiryDate & "|" & _
                        GST & "|" & TranType

                SaleTextData.AppendLine(row)
                row = ""
                SrNo = SrNo + 1
            End While

            ' Append True adds the return rows after the sale rows already in the P file.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader2File, SaleTextData.ToString, True)

            '*****************************Sale Return Code End**********************************

            '********************************For Pin Code Wise************************************
            Wait.ProgressBar1.Maximum = dtsale.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Pin Code Wise Sales Data..."

            Dim Pincode As String = ""
            Dim pno1 As String = ""
            Dim PinBillNumber As String = ""
            Dim Qty As String = ""
            Dim Freeqty As String = ""
            Dim PinRate As String = ""
            Dim PinAmount As String = ""
            Dim PinBatch As String = ""
            Dim expdate1 As String = ""
            Dim GST1 As String = ""
            Dim Tran1 As String = ""
            Dim PinBuyerCode As String = ""
            Dim PinHeader As String = ""
            Dim PinRow As String = ""

            Dim SaleTextPinData As New StringBuilder
            ' The pin-code file has eight columns and carries no buyer, bill number, date, rate or
            ' amount.
            PinHeader = "Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType"
            Application.DoEvents()
            SaleTextPinData.AppendLine(PinHeader)

            SrNo = 0
            While SrNo < dtsale.Rows.Count
                Wait.ProgressBar1.Value = SrNo
                PinBillNumber = dtsale.Rows(SrNo).Item("invno").ToString
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & PinBillNumber & "'")
                PinBuyerCode = Mytable5_.Fields("pcode").Value.ToString()
                ' The buyer's party row is found with an unquoted pcode, so the comparison is
                ' numeric; the pin code comes from that party row, and a buyer that is not found
                ' leaves the previous Pincode.
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & PinBuyerCode)
                Pincode = Mytable3_.Fields("pincode").Value.ToString
                pno1 = dtsale.Rows(SrNo).Item("pno1").ToString
                Qty = dtsale.Rows(SrNo).Item("quantity").ToString
                Freeqty = dtsale.Rows(SrNo).Item("freequantity").ToString
                PinRate = dtsale.Rows(SrNo).Item("rate").ToString
                PinAmount = dtsale.Rows(SrNo).Item("amount").ToString
                PinBatch = dtsale.Rows(SrNo).Item("batchno").ToString
                ' expdate1 is cleared for every line, so a missing or null expiry leaves the
                ' expiry field of this row empty.
                expdate1 = ""
                Dim foundrows() As System.Data.DataRow = dtproduct.Select("pno1=" & pno1.ToString & " and batchno='" & PinBatch & "'")
                If foundrows.Length > 0 Then
                    If IsDBNull(foundrows(0).Item("expdate")) Then
                        ExpiryDate = ""
                    Else
                        Dim tExpDate As New Date
                        Dim tdate As New Date
                        tdate = foundrows(0).Item("expdate")
                        tExpDate = New Date(tdate.Year, tdate.Month, Date.DaysInMonth(tdate.Year, tdate.Month))
                        expdate1 = Format(tExpDate, "ddMMyyyy")
                    End If
                End If
                Dim taxtype As String = ""
                taxtype = dtsale.Rows(SrNo).Item("taxper").ToString
                If taxtype = "" Then
                    GST1 = 0
                Else
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & taxtype & "'"
                    Dim gstrate As Double = 0
                    Do While Mytable70_.EOF <> True
                        gstrate = gstrate + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    GST1 = gstrate.ToString
                End If
                Tran1 = "S"
                ' Pin code is padded to 6, product to 50, quantities to 100 and batch to 50, and
                ' the TranType of a sale row is fixed at S.
                PinRow = Pincode.PadRight(6) & "|" & _
                        pno1.PadRight(50) & "|" & _
                        Qty.PadRight(100) & "|" & _
                        Freeqty.PadRight(100) & "|" & _
                        PinBatch.PadRight(50) & "|" & _
                        expdate1 & "|" & _
                        GST1 & "|" & Tran1.PadRight(1)
                SaleTextPinData.AppendLine(PinRow)
                PinRow = ""
                SrNo = SrNo + 1
            End While
            ' Append False starts the PC file with its header and the sale rows, and the builder
            ' is cleared before the return rows are collected.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtPinCode, SaleTextPinData.ToString, False)
            SaleTextPinData.Clear()
            PinRow = ""
            SrNo = 0
            Wait.ProgressBar1.Maximum = dtsalereturn.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Pin Code Wise Sales Data(Sales Return)..."
            Dim PinStatus As String = ""
            While SrNo < dtsalereturn.Rows.Count
                Wait.ProgressBar1.Value = SrNo
                PinBillNumber = dtsalereturn.Rows(SrNo).Item("creditno").ToString
                Mytable18_.MoveFirst()
                Mytable18_.Find("creditno='" & PinBillNumber & "'")
                PinBuyerCode = Mytable18_.Fields("pcode").Value.ToString()
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & PinBuyerCode)
                Pincode = Mytable3_.Fields("pincode").Value.ToString
                pno1 = dtsalereturn.Rows(SrNo).Item("pno1").ToString
                Qty = dtsalereturn.Rows(SrNo).Item("quantity").ToString
                Freeqty = dtsalereturn.Rows(SrNo).Item("quantityfree").ToString
                PinRate = dtsalereturn.Rows(SrNo).Item("rate1").ToString
                PinAmount = dtsalereturn.Rows(SrNo).Item("amount").ToString
                PinBatch = dtsalereturn.Rows(SrNo).Item("batchno").ToString
                expdate1 = ""
                Dim foundrows() As System.Data.DataRow = dtproduct.Select("pno1=" & pno1.ToString & " and batchno='" & PinBatch & "'")
                If foundrows.Length > 0 Then
                    If IsDBNull(foundrows(0).Item("expdate")) Then
                        ExpiryDate = ""
                    Else
                        Dim tExpDate As New Date
                        Dim tdate As New Date
                        tdate = foundrows(0).Item("expdate")
                        tExpDate = New Date(tdate.Year, tdate.Month, Date.DaysInMonth(tdate.Year, tdate.Month))
                        expdate1 = Format(tExpDate, "ddMMyyyy")
                    End If
                End If
                Dim taxtype As String = ""
                taxtype = dtsalereturn.Rows(SrNo).Item("taxtype").ToString
                If taxtype = "" Then
                    GST1 = 0
                Else
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & taxtype & "'"
                    Dim gstrate As Double = 0
                    Do While Mytable70_.EOF <> True
                        gstrate = gstrate + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    GST1 = gstrate.ToString
                End If
                ' The status mapping matches the P file: F becomes N and other values pass
                ' through; here TranType is padded to one character, which does not shorten a
                ' longer status.
                PinStatus = dtsalereturn.Rows(SrNo).Item("status").ToString
                If PinStatus.ToUpper = "F" Then
                    Tran1 = "N"
                Else
                    Tran1 = PinStatus
                End If
                PinRow = Pincode.PadRight(6) & "|" & _
                        pno1.PadRight(50) & "|" & _
                        Qty.PadRight(100) & "|" & _
                        Freeqty.PadRight(100) & "|" & _
                        PinBatch.PadRight(50) & "|" & _
                        expdate1 & "|" & _
                        GST1 & "|" & Tran1.PadRight(1)
                SaleTextPinData.AppendLine(PinRow)
                PinRow = ""
                SrNo = SrNo + 1
            End While
            ' The return rows are appended after the sale rows of the PC file.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtPinCode, SaleTextPinData.ToString, True)
            MsgBox("Pin Code Wise Txt sucessfully")

            '********************************Customer Master************************************
            Dim strPartySql As String = ""
            ' Only parties that are the buyer on at least one invoice in the range are listed,
            ' each once, because the subquery only limits which party rows qualify.
            strPartySql = "select party.* from party where pcode in (select sale.pcode from sale where (invdate >= " & StrDate1 & " And  sale.invdate<" & StrDate2 & "))"
            dtparty = mpReturnDatatable(strPartySql, G_DtoleCon)
            Wait.Show()
            ' The same Wait form is reused for each section; its bar limits and caption are reset
            ' before each loop.
            Dim CustSrNo As Integer = 0
            Wait.ProgressBar1.Maximum = dtparty.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Customer Master Data..."

            Dim cust As String = ""
            Dim custcode As String = ""
            Dim custname As String = ""
            Dim ADD1 As String = ""
            Dim ADD2 As String = ""
            Dim ADD3 As String = ""
            Dim city As String = ""
            Dim state As String = ""
            Dim area1 As String = ""
            Dim pincode1 As String = ""
            Dim keyper As String = ""
            Dim cell1 As String = ""
            Dim Tel As String = ""
            Dim email As String = ""
            Dim dlno1 As String = ""
            Dim dlno2 As String = ""
            Dim dlno3 As String = ""
            Dim dlno4 As String = ""
            Dim dlno5 As String = ""
            Dim dlno6 As String = ""
            Dim panno As String = ""
            Dim Gstno As String = ""
            Dim CustHeader As String = ""
            Dim row1 As String = ""
            Dim custdata As New StringBuilder
            CustHeader = "UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|" & _
                            "DrugLic4|DrugLic5|DrugLic6|PAN|GSTN"
            Application.DoEvents()
            custdata.AppendLine(CustHeader)

            Dim dtAIDirect As New DataTable
            Dim AISql As String = ""
            ' Each branch gives one movement type per product: sale quantity and free quantity,
            ' credit totals, credits with status E as ExiparyIn, and purchase, debit, breakage,
            ' shortage and surplus totals. These use BETWEEN, which includes both StrDate1 and
            ' StrDate2, while the file queries above exclude StrDate2.
            AISql = "SELECT 'sale' as tp,saledetail.pno1,sum(saledetail.quantity) as qt2, sum(freequantity) As Fqt2 from sale inner join saledetail on sale.invno=saledetail.invno where  sale.invdate" & _
                    " between " & StrDate1 & " And " & StrDate2 & " group by saledetail.pno1 " & _
                    " union  Select 'credit' as tp,creditdetail.pno1, sum(quantity+quantityfree) As qt2, 0 As Fqt2 from credit inner join creditdetail on credit.creditno=creditdetail.creditno" & _
                    " where credit.creditdate between " & StrDate1 & " And " & StrDate2 & " group by creditdetail.pno1 " & _
                    " union  Select 'ExiparyIn' as tp,creditdetail.pno1, sum(quantity+quantityfree) As qt2, 0 As Fqt2 from credit inner join creditdetail on credit.creditno=creditdetail.creditno" & _
                    " where credit.creditdate between " & StrDate1 & " And " & StrDate2 & " And status='E' group by creditdetail.pno1 " & _
                    " union  Select 'PurchaseQty' as tp,purchasedetail.pno1, sum(qtybilled+qtyfree) As qt2, 0 As Fqt2 from purchase left join purchasedetail on purchase.sno=purchasedetail.sno " & _
                    " where purchase.sdate between " & StrDate1 & " And " & StrDate2 & " group by purchasedetail.pno1 " & _
                    " union  Select 'dbnoteorPurReturn' as tp,debitdetail.pno1, sum(quantity+quantityfree) As qt2, 0 As Fqt2 from debitdetail inner join debit On debitdetail.creditno = debit.creditno " & _
                    " where debit.creditdate between " & StrDate1 & " And " & StrDate2 & " group by debitdetail.pno1 " & _
                    " union  Select 'ExiparyOut' as tp,breakagedetail.pno1, sum(quantity+freequantity) As qt2, 0 As Fqt2 from breakagedetail inner join breakage On breakagedetail.invno = breakage.invno" & _
                    " where breakage.invdate between " & StrDate1 & " And " & StrDate2 & " group by breakagedetail.pno1 " & _
                    " union  Select 'ShortageQty' as tp,shortagedetail.pno1, sum(quantity+freequantity) As qt2, 0 As Fqt2 from shortagedetail inner join shortage On shortagedetail.invno = shortage.invno" & _
                    " where shortage.invdate between " & StrDate1 & " And " & StrDate2 & " group by shortagedetail.pno1 " & _
                    " union  Select 'SurplsQty' as tp,surplusdetail.pno1, sum(quantity+freequantity) As qt2, 0 As Fqt2 from surplusdetail inner join surplus On surplusdetail.invno = surplus.invno" & _
                    " where surplus.invdate between " & StrDate1 & " And " & StrDate2 & " group by surplusdetail.pno1 "
            ' The outer query sums again per tp and pno1, so dtAIDirect holds one row per movement
            ' type and product; Fqt1 can be non-zero only for the sale type, since every other
            ' branch supplies 0.
            AISql = "Select tp,pno1,sum(qt2) as qt1,sum(Fqt2) as Fqt1 from (" & AISql & ") group by tp,pno1"
            dtAIDirect = mpReturnDatatable(AISql, G_DtoleCon)

            CustSrNo = 0
            While CustSrNo < dtparty.Rows.Count
                Wait.ProgressBar1.Value = CustSrNo
                ' cust fills the first column of each customer row with the stockist code, not
                ' with a party field.
                cust = stockistcode
                ' pcode is assigned without ToString, so a null pcode fails the conversion and the
                ' row keeps the previous party's code.
                custcode = dtparty.Rows(CustSrNo).Item("pcode")
                custname = dtparty.Rows(CustSrNo).Item("pname").ToString
                ' Null address lines become "", and each line is cut to its first 50 characters
                ' before it is padded to 100 in the row.
                ADD1 = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("address1")), "", dtparty.Rows(CustSrNo).Item("address1").ToString)

                If ADD1.Length > 50 Then
                    ADD1 = ADD1.Substring(0, 50)
                End If
                ADD2 = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("address2")), "", dtparty.Rows(CustSrNo).Item("address2").ToString)
                If ADD2.Length > 50 Then
                    ADD2 = ADD2.Substring(0, 50)
                End If
                ADD3 = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("address3")), "", dtparty.Rows(CustSrNo).Item("address3").ToString)
                If ADD3.Length > 50 Then
                    ADD3 = ADD3.Substring(0, 50)
                End If
                city = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("city")), "", dtparty.Rows(CustSrNo).Item("city").ToString)
                state = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("state")), "", dtparty.Rows(CustSrNo).Item("state").ToString)
                ' The Area column repeats the city value.
                area1 = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("city")), "", dtparty.Rows(CustSrNo).Item("city").ToString)
                pincode1 = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("pincode")), "", dtparty.Rows(CustSrNo).Item("pincode").ToString)
                keyper = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("contactperson")), "", dtparty.Rows(CustSrNo).Item("contactperson").ToString)
                cell1 = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("phone1")), "", dtparty.Rows(CustSrNo).Item("phone1").ToString)
                Tel = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("phone2")), "", dtparty.Rows(CustSrNo).Item("phone2").ToString)
                email = IIf(IsDBNull(dtparty.Rows(CustSrNo).Item("email")), "", dtparty.Rows(CustSrNo).Item("email").ToString)
                ' Only two licence numbers are read; the DrugLic3 to DrugLic6 columns are written
                ' as blanks padded to 20, and the bstno column is written under the GSTN heading.
                dlno1 = dtparty.Rows(CustSrNo).Item("dlno").ToString
                dlno2 = dtparty.Rows(CustSrNo).Item("dlno2").ToString
                dlno3 = ""
                dlno4 = ""
                dlno5 = ""
                dlno6 = ""
                panno = dtparty.Rows(CustSrNo).Item("pancardno").ToString
                Gstno = dtparty.Rows(CustSrNo).Item("bstno").ToString

                ' Column widths follow the header order: user id 10, code 20, name 50, addresses
                ' 100, city, state and area 50, pin 10, contact 50, phones and email 100, and
                ' licences, PAN and GSTN 20.
                row1 = cust.PadRight(10) & "|" & _
                    custcode.PadRight(20) & "|" & _
                    custname.PadRight(50) & "|" & _
                    ADD1.PadRight(100) & "|" & _
                    ADD2.PadRight(100) & "|" & _
                    ADD3.PadRight(100) & "|" & _
                    city.PadRight(50) & "|" & _
                    state.PadRight(50) & "|" & _
                    area1.PadRight(50) & "|" & _
                    pincode1.PadRight(10) & "|" & _
                    keyper.PadRight(50) & "|" & _
                    cell1.PadRight(100) & "|" & _
                    Tel.PadRight(100) & "|" & _
                    email.PadRight(100) & "|" & _
                    dlno1.PadRight(20) & "|" & _
                     dlno2.PadRight(20) & "|" & _
                     dlno3.PadRight(20) & "|" & _
                     dlno4.PadRight(20) & "|" & _
                     dlno5.PadRight(20) & "|" & _
                     dlno6.PadRight(20) & "|" & _
                    panno.PadRight(20) & "|" & _
                        Gstno.PadRight(20)

                custdata.AppendLine(row1)

                row = ""


                CustSrNo = CustSrNo + 1
            End While
            ' Append False writes the whole C file in one call, the header and every customer row.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtExtraHeaderFile, custdata.ToString, False)

            '***Header1 File Start******************************************************************************

            strSQL = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from  (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in  (select saledetail.pno1 from saledetail where invno in  (select sale.invno from sale where (invdate  >= " & StrDate1 & " And  sale.invdate<" & StrDate2 & "))) "
            ' dtproduct is loaded again with the same product, batch and range filter as at the
            ' start, and it drives the T2 rows.
            dtproduct = mpReturnDatatable(strSQL, G_DtoleCon)

            Dim dtStockMain As New DataTable
            ' One row per product and stock batch sold, however many sale lines carried it. Lines
            ' with no matching stock batch drop out. A product whose company code has no party row
            ' gets a null company name.
            Dim strSqlStockMain As String = "select distinct product.pno1, product.pname, product.pack1, product.pack2, product.pno," & _
                                  " product.prodpack,product.saletax,party.pname as CompanyName,product.company, " & _
                                  " stock.batchno,stock.salerate as pts, stock.traderate as ptr,stock.mrp as smrp,stock.expdate" & _
                                  " from ((((sale inner join saledetail on sale.invno=saledetail.invno) " & _
                                  " inner join stock on saledetail.pno1=stock.pno1 And saledetail.batchno=stock.batchno) " & _
                                  " inner join product on saledetail.pno1=product.pno1) " & _
                                  " left join party on product.company=party.pcode) "
            ' The query has no date condition, so its rows span every sale in the tables rather
            ' than only the chosen range.
            dtStockMain = mpReturnDatatable(strSqlStockMain, G_DtoleCon)

            ' invlst joins pno1 and batchno of each row into a quoted list, so rows 120 with batch
            ' B7 and 121 with batch C1 give '120B7','121C1' once the outer quotes are added.
            Dim invlst As String = String.Join("','", dtStockMain.Rows.Cast(Of Object)().Select(Function(prow) prow.Item("PNO1").ToString & prow.Item("batchno")).ToArray())
            invlst = "'" & invlst & "'"
            Dim dsClosingStock As New DataSet
            Dim Stock As New DataSet

            Wait.Show()
            Dim RowCount1 As Integer = 0
            Wait.ProgressBar1.Maximum = dtStockMain.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data HEADER1..."
            Dim FileTT As String = ""
            Dim DBCode As String = ""
            Dim Expirydate1 As String = ""
            Dim Fromdate As String = ""
            Dim Todate As String = ""

            '   ********* For Header1 File Start*************  *********
            Dim TTb1 As String = ""
            Dim Srno1 As String = ""
            Dim CompanyCode As String = ""
            Dim CompanyName As String = ""
            Dim ProductCodeb1 As String = ""
            Dim Prodname As String = ""
            Dim PACK As String = ""
            Dim UPC As String = ""
            Dim PTSb1 As String = ""
            Dim PTRb1 As String = ""
            Dim MRPb1 As String = ""
            Dim Openingstock As String = ""
            Dim SalesQty As String = ""
            Dim Bonusqty As String = ""
            Dim SalesReturn As String = ""
            Dim ExpiryIn As String = ""
            Dim GSTb1 As String = ""
            Dim HSNCode As String = ""
            Dim Purchasesorreceipts As String = ""
            Dim Purchasereturn As String = ""
            Dim Expiryout As String = ""
            Dim Adjustments As String = ""
            Dim ClosingStock As String = ""
            Dim InstitutionalSales As String = ""
            Dim BatchNumber As String = ""
            Dim formatversion As String = ""
            Dim header1 As String = ""
            Dim row4 As String = ""
            Dim rowb1 As String = ""

            Dim Header1Data As New StringBuilder

            formatversion = "Header1|FormatVersion|StockistCode|FromDate|ToDate"
            Fromdate = Format(cdt1, "ddMMyyyy")
            Todate = Format(cdt2, "ddMMyyyy")
            ' The H1 row holds the type, format version 1, the stockist code padded to 10 and the
            ' range as ddMMyyyy; Todate is cdt2 itself, so an end date of 30 April 2019 shows as
            ' 30042019.
            row4 = "H1|" & "1" & "|" & stockistcode.PadRight(10) & "|" & Fromdate.PadRight(8) & "|" & Todate.PadRight(8)
            Header1Data.AppendLine(row4)
            header1 = "Transactionrow|SrNo|Companycode|Companyname|Itemcode|Itemname|PACK|UPC|PTS|PTR|MRP|Openingstock|SalesQty|Bonusqty|SalesReturn|ExpiryIn|GST|HSNCode|PurchasesorReciepts|Purchasereturn|Expiryout|Adjustments|ClosingStock|InstitutionalSales"
            Application.DoEvents()

            RowCount1 = 0
            ks = 0
            ' One candidate T1 row is built per row of dtStockMain; Srno1 numbers the candidates
            ' from 1, so rows skipped by the Tchk test leave gaps in the serial numbers.
            While RowCount1 < dtStockMain.Rows.Count
                Dim tx2 As String = "1: " & Format(Now.ToString, "")
                Wait.ProgressBar1.Value = RowCount1

                TTb1 = "T1"
                Srno1 = CStr(RowCount1 + 1)
                CompanyName = dtStockMain.Rows(RowCount1).Item("companyname").ToString
                CompanyCode = dtStockMain.Rows(RowCount1).Item("company").ToString
                BatchNumber = ""
                BatchNumber = dtStockMain.Rows(RowCount1).Item("batchno").ToString
                ProductCodeb1 = dtStockMain.Rows(RowCount1).Item("pno1").ToString
                ks = CInt(dtStockMain.Rows(RowCount1).Item("PNO1").ToString)
                Prodname = dtStockMain.Rows(RowCount1).Item("pname").ToString
                ' PACK joins pack1 and pack2 with an x, so 10 and 15 give 10x15; Str adds a
                ' leading space to a non-negative number, and LTrim removes it.
                PACK = LTrim(Str(dtStockMain.Rows(RowCount1).Item("pack1").ToString)) + "x" + LTrim(Str(dtStockMain.Rows(RowCount1).Item("pack2").ToString))
                UPC = dtStockMain.Rows(RowCount1).Item("pno").ToString
                PTSb1 = LTrim(Str(dtStockMain.Rows(RowCount1).Item("pts").ToString))
                PTRb1 = dtStockMain.Rows(RowCount1).Item("ptr").ToString
                MRPb1 = LTrim(Str(dtStockMain.Rows(RowCount1).Item("smrp").ToString))

                ' The filter matches pno1 as a number and batchno as text; Openingstock is the QTY
                ' of the first visible row, or 0 when that is null, and the filter is removed
                ' afterwards so the next row filters the full set.
                kq.Filter = "pno1=" & Val(dtStockMain.Rows(RowCount1).Item("pNO1").ToString) & " And batchno='" & BatchNumber & "'"

                tx2 = tx2 & vbCrLf & "2 Filter-1: " & Format(Now.ToString, "")
                Openingstock = CStr(0)
                If IsDBNull(kq.Fields("QTY").Value) = False Then
                    Openingstock = CStr(kq.Fields("QTY").Value)
                Else
                    Openingstock = CStr(0)
                End If

                kq.Filter = FilterGroupEnum.adFilterNone

                dtAIDirect.Select("pno1=" & LTrim(Str(ks)))
                tx2 = tx2 & vbCrLf & "3 Select-1: " & Format(Now.ToString, "")
                ' Tchk becomes 1 as soon as any movement quantity read below is above 0, and only
                ' then is the T1 row written; a product-batch with no movement above 0 is left
                ' out.
                Dim Tchk As Integer = 0
                Dim foundAIDR() As DataRow
                ' These selects filter on tp alone, so each returns the rows of that movement type
                ' across all products, and the values are taken from the first of them. SalesQty
                ' and the other totals change only when a row of their type exists, otherwise they
                ' keep the previous pass's value.
                foundAIDR = dtAIDirect.Select("tp='sale'")
                If foundAIDR.Length > 0 Then
                    If Not IsDBNull(foundAIDR(0).Item("qt1")) Then
                        SalesQty = foundAIDR(0).Item("qt1").ToString
                    Else
                        SalesQty = "0"
                    End If

                    If Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                        Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                    Else
                        Bonusqty = "0"
                    End If
                    If Tchk = 0 Then
                        If CDbl(SalesQty) > 0 Then
                            Tchk = 1
                        End If
                    End If

                End If
                foundAIDR = dtAIDirect.Select("tp='credit'")
                If foundAIDR.Length > 0 Then
                    If Not IsDBNull(foundAIDR(0).Item("qt1")) Then
                        SalesReturn = foundAIDR(0).Item("qt1").ToString
                    Else
                        SalesReturn = "0"
                    End If

                    ' Each type block also overwrites Bonusqty, so the value it sets is replaced
                    ' by the final assignment after the blocks.
                    If Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                        Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                    Else
                        Bonusqty = "0"
                    End If
                    If Tchk = 0 Then
                        If CDbl(SalesReturn) > 0 Then
                            Tchk = 1
                        End If
                    End If

                End If
                foundAIDR = dtAIDirect.Select("tp='ExiparyIn'")
                If foundAIDR.Length > 0 Then
                    If Not IsDBNull(foundAIDR(0).Item("qt1")) Then
                        ExpiryIn = foundAIDR(0).Item("qt1").ToString
                    Else
                        ExpiryIn = "0"
                    End If

                    If Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                        Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                    Else
                        Bonusqty = "0"
                    End If
                    If Tchk = 0 Then
                        If CDbl(ExpiryIn) > 0 Then
                            Tchk = 1
                        End If
                    End If

                End If
                foundAIDR = dtAIDirect.Select("tp='PurchaseQty'")
                If foundAIDR.Length > 0 Then
                    If Not IsDBNull(foundAIDR(0).Item("qt1")) Then
                        Purchasesorreceipts = foundAIDR(0).Item("qt1").ToString
                    Else
                        Purchasesorreceipts = "0"
                    End If

                    If Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                        Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                    Else
                        Bonusqty = "0"
                    End If
                    If Tchk = 0 Then
                        If CDbl(Purchasesorreceipts) > 0 Then
                            Tchk = 1
                        End If
                    End If
                End If
                foundAIDR = dtAIDirect.Select("tp='dbnoteorPurReturn'")
                If foundAIDR.Length > 0 Then
                    If Not IsDBNull(foundAIDR(0).Item("qt1")) Then
                        Purchasereturn = foundAIDR(0).Item("qt1").ToString
                    Else
                        Purchasereturn = "0"
                    End If

                    If Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                        Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                    Else
                        Bonusqty = "0"
                    End If
                    If Tchk = 0 Then
                        If CDbl(Purchasereturn) > 0 Then Tchk = 1

                    End If
                End If
                foundAIDR = dtAIDirect.Select("tp='ExiparyOut'")
                If foundAIDR.Length > 0 Then
                    If Not IsDBNull(foundAIDR(0).Item("qt1")) Then
                        Expiryout = foundAIDR(0).Item("qt1").ToString
                    Else
                        Expiryout = "0"
                    End If

                    If Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                        Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                    Else
                        Bonusqty = "0"
                    End If
                    If Tchk = 0 Then
                        If CDbl(Expiryout) > 0 Then
                            Tchk = 1
                        End If
                    End If

                End If

                Dim ShortageQty As String = "0"
                foundAIDR = dtAIDirect.Select("tp='ShortageQty'")
                If foundAIDR.Length > 0 Then
                    If Not IsDBNull(foundAIDR(0).Item("qt1")) Then
                        ShortageQty = foundAIDR(0).Item("qt1").ToString
                    Else
                        ShortageQty = "0"
                    End If

                    If Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                        Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                    Else
                        Bonusqty = "0"
                    End If
                    If Tchk = 0 Then
                        If CDbl(ShortageQty) > 0 Then Tchk = 1
                    End If
                End If
                Dim SurplsQty As String = "0"
                foundAIDR = dtAIDirect.Select("tp='SurplsQty'")
                If foundAIDR.Length > 0 Then
                    If Not IsDBNull(foundAIDR(0).Item("qt1")) Then
                        SurplsQty = foundAIDR(0).Item("qt1").ToString
                    Else
                        SurplsQty = "0"
                    End If

                    If Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                        Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                    Else
                        Bonusqty = "0"
                    End If
                    If Tchk = 0 Then
                        If CDbl(SurplsQty) > 0 Then Tchk = 1
                    End If

                End If
                ' Bonusqty is finally taken from the sale row's Fqt1, or 0 when there is no sale
                ' row or it is null, whatever the blocks above set.
                foundAIDR = dtAIDirect.Select("tp='sale'")
                If foundAIDR.Length > 0 AndAlso Not IsDBNull(foundAIDR(0).Item("Fqt1")) Then
                    Bonusqty = foundAIDR(0).Item("Fqt1").ToString
                Else
                    Bonusqty = "0"
                End If


                ' The product's saletax value names the tax, and its rates are summed over
                ' Mytable70_ as for the sale lines; DataRow column names are case-insensitive, so
                ' SALETAX finds the saletax column.
                Dim GSTRate As String = ""
                GSTRate = dtStockMain.Rows(RowCount1).Item("SALETAX").ToString
                If GSTRate = "" Then
                    GSTb1 = 0
                Else
                    Mytable70_.MoveFirst()
                    Mytable70_.Filter = "taxname='" & GSTRate & "'"
                    Dim GSTb1date As Double = 0
                    Do While Mytable70_.EOF <> True
                        GSTb1date = GSTb1date + Mytable70_.Fields("percent").Value
                        Mytable70_.MoveNext()
                    Loop
                    Mytable70_.Filter = ""
                    GSTb1 = GSTb1date.ToString
                End If
                ' The HSN column is filled from the product's ProdPack field.
                HSNCode = dtStockMain.Rows(RowCount1).Item("ProdPack").ToString
                Adjustments = ""
                ' Adjustments is surplus minus shortage, so 5 surplus and 2 shortage give 3; the
                ' Double result is turned into text on assignment.
                Adjustments = CDbl(SurplsQty) - CDbl(ShortageQty)
                ' The closing quantity is read the same way as the opening one, with the same
                ' filter on the other recordset, and it stays 0 when QTY is null.
                kr.Filter = "pno1=" & Val(dtStockMain.Rows(RowCount1).Item("pNO1").ToString) & " And batchno='" & BatchNumber & "'"

                ClosingStock = CStr(0)
                If IsDBNull(kr.Fields("QTY").Value) = False Then
                    ClosingStock = CStr(kr.Fields("QTY").Value)
                Else
                    ClosingStock = CStr(0)
                End If

                kr.Filter = FilterGroupEnum.adFilterNone

                InstitutionalSales = "0"
                ' Prices are padded to 9 and quantities to 6; as elsewhere, padding never
                ' truncates, so a longer value widens its column.
                If Tchk = 1 Then
                    rowb1 = TTb1.PadRight(2) & "|" & Srno1.PadRight(5) & "|" & _
                    CompanyCode.PadRight(10) & "|" & CompanyName.PadRight(30) & "|" & _
                    ProductCodeb1.PadRight(10) & "|" & Prodname.PadRight(40) & "|" & _
                    PACK.PadRight(10) & "|" & UPC.PadRight(16) & "|" & _
                    PTSb1.PadRight(9) & "|" & PTRb1.PadRight(9) & "|" & _
                    MRPb1.PadRight(9) & "|" & Openingstock.PadRight(6) & "|" & _
                    SalesQty.PadRight(6) & "|" & Bonusqty.PadRight(6) & "|" & _
                    SalesReturn.PadRight(6) & "|" & ExpiryIn.PadRight(6) & "|" & _
                    GSTb1.PadRight(5) & "|" & HSNCode.PadRight(8) & "|" & _
                    Purchasesorreceipts.PadRight(6) & "|" & Purchasereturn.PadRight(6) & "|" & _
                    Expiryout.PadRight(6) & "|" & Adjustments.PadRight(6) & "|" & _
                    ClosingStock.PadRight(6) & "|" & InstitutionalSales.PadRight(6)

                    Header1Data.AppendLine(rowb1)
                    tx2 = tx2 & vbCrLf & "Append: " & Format(Now.ToString, "")
                End If

                row4 = ""

                RowCount1 = RowCount1 + 1
            End While

            ' Append False starts the S file with the H1 row and the T1 rows, and every later
            ' block of the S file is appended.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader1File, Header1Data.ToString, False)
            MsgBox("Sales And Stock Header1 File Created sucessfully")

            '***************************FOOTER1 File Start************************************************************************
            Wait.ProgressBar1.Maximum = 10
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data FOOTER1..."
            Dim footer1Caption As String = ""
            Dim rowf1 As String = ""
            Dim fooTTb1 As String
            Dim fooStatus As String


            Dim FooterData As New StringBuilder
            footer1Caption = "Footer1|COMPLETED"

            Application.DoEvents()
            RowCount1 = 0
            Wait.ProgressBar1.Value = 10

            fooTTb1 = "F1"
            fooStatus = "COMPLETED"

            ' Each section ends with a COMPLETED footer; COMPLETED is nine characters long, so the
            ' padding to 9 adds nothing.
            rowf1 = "F1|" & fooStatus.PadRight(9)

            FooterData.AppendLine(rowf1)
            rowf1 = ""
            ' F1 follows the T1 rows directly, before the H2 row.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader1File, FooterData.ToString, True)

            '*********Header2 file Start******************************************************************************************

            Wait.ProgressBar1.Maximum = dtproduct.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data HEADER2..."
            Dim rowb11 As String = ""
            Dim Tob11 As String = ""
            Dim ProductCode11 As String = ""
            Dim FileTT2 As String = ""
            Dim DBCode2 As String = ""
            Dim TTb11 As String = ""
            Dim srnob11 As String = ""
            Dim Name11 As String = ""
            Dim PAKING1 As String = ""
            Dim EANCode11 As String = ""
            Dim BatchCode11 As String = ""
            Dim Expirydate11 As String = ""
            Dim CLOSINGQTY11 As String = ""
            Dim formatversion2 As String = ""
            Dim header2 As String = ""
            Dim rowH2 As String = ""
            Dim rowT2 As String = ""
            Dim header2Data As New StringBuilder
            formatversion2 = "Header2|FormatVersion|StockistCode|FromDate|ToDate"
            Fromdate = Format(cdt1, "ddMMyyyy")
            Todate = Format(cdt2, "ddMMyyyy")
            ' H2 repeats the H1 layout with its own type code and goes into the same S file, not
            ' into a separate file.
            rowH2 = "H2|" & "1" & "|" & stockistcode.PadRight(10) & "|" & Fromdate.PadRight(8) & "|" & Todate.PadRight(8)
            header2Data.AppendLine(rowH2)

            ' This message appears before the T2 rows are built or written.
            MsgBox("Sales And Stock Header2 File Created sucessfully")

            header2 = "Transactionrow|SrNo|Itemname|PACK|UPC|Batchnumber|Expirydate|Closingqty"
            Application.DoEvents()

            RowCount1 = 0
            ' One T2 row is written per row of dtproduct, which includes unsold batches of
            ' products sold in the range and products with no stock row, whose batch is empty.
            While RowCount1 < dtproduct.Rows.Count

                Wait.ProgressBar1.Value = RowCount1
                TTb11 = "T2"
                srnob11 = CStr(RowCount1 + 1)
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(dtproduct.Rows(RowCount1).Item("company").ToString))
                Name11 = dtproduct.Rows(RowCount1).Item("pname").ToString
                PAKING1 = LTrim(Str(dtproduct.Rows(RowCount1).Item("pack1").ToString)) + "x" + LTrim(Str(dtproduct.Rows(RowCount1).Item("pack2").ToString))
                EANCode11 = dtproduct.Rows(RowCount1).Item("pno").ToString
                BatchCode11 = dtproduct.Rows(RowCount1).Item("batchno").ToString
                Expirydate11 = ""

                Dim foundExpiry() As System.Data.DataRow = Nothing
                ' The row searches dtproduct for its own pno1 and batchno, so with duplicate pairs
                ' the first row's expiry is used; the month-end rule is the same as in the P file.
                foundExpiry = dtproduct.Select("pno1=" & dtproduct.Rows(RowCount1).Item("pno1").ToString + " And batchno='" & BatchCode11 & "'")
                If foundExpiry.Length > 0 Then
                    If IsDBNull(foundExpiry(0).Item("expdate")) Then
                        ExpiryDate = ""
                    Else
                        Dim tExpDate As New Date
                        Dim tdate As New Date
                        tdate = foundExpiry(0).Item("expdate")
                        tExpDate = New Date(tdate.Year, tdate.Month, Date.DaysInMonth(tdate.Year, tdate.Month))
                        Expirydate11 = Format(tExpDate, "ddMMyyyy")
                    End If
                End If
                ' pmsGetClosingQty receives dsClosingStock, the product code and the batch, and
                ' its result is written padded to 6.
                CLOSINGQTY11 = pmsGetClosingQty(dsClosingStock, dtproduct.Rows(RowCount1).Item("pNO1"), BatchCode11).ToString
                ' Widths are type 2, serial 6, name 40, pack 10, EAN 16, batch 10, expiry 8 and
                ' closing quantity 6.
                rowT2 = TTb11.PadRight(2) & "|" & srnob11.PadRight(6) & "|" & Name11.PadRight(40) & "|" & _
                              PAKING1.PadRight(10) & "|" & EANCode11.PadRight(16) & "|" & BatchCode11.PadRight(10) & "|" & Expirydate11.PadRight(8) & "|" & _
                              CLOSINGQTY11.PadRight(6)


                header2Data.AppendLine(rowT2)

                rowT2 = ""

                RowCount1 = RowCount1 + 1
            End While
            ' The H2 and T2 rows are appended to the S file, and F2 follows them.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader1File, header2Data.ToString, True)

            '****************************FOOTER2 File Start************************************************************************
            Wait.ProgressBar1.Maximum = 10
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data FOOTER2..."
            Dim footer2Caption As String = ""
            Dim rowf11 As String = ""
            Dim footerTTb11 As String
            Dim Status11 As String
            Dim footer2Data As New StringBuilder
            footer2Caption = "Footer2|COMPLETED"

            Application.DoEvents()
            RowCount1 = 0
            Wait.ProgressBar1.Value = 10

            footerTTb11 = "F2"
            Status11 = "COMPLETED"

            rowf11 = "F2|" & Status11.PadRight(9)


            footer2Data.AppendLine(rowf11)
            rowf11 = ""
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader1File, footer2Data.ToString, True)

            '***************************Header3 File Start****************************************************************************
            Wait.ProgressBar1.Maximum = dtproduct.Rows.Count
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data HEADER3..."
            Dim rowb33 As String = ""
            Dim Tob33 As String = ""
            Dim Cndate As String = ""
            Dim FileTT3 As String = ""
            Dim DBCode3 As String = ""
            Dim TT33 As String = ""
            Dim SRNO33 As String = ""
            Dim Retcomcode As String = ""
            Dim RetcompName As String = ""
            Dim ReturnNote As String = ""
            Dim ReturnDate As String = ""
            Dim Invoiceamount As String = ""
            Dim formatversion3 As String = ""
            Dim header3 As String = ""
            Dim rowH3 As String = ""
            Dim row33 As String = ""
            Dim header3Data As New StringBuilder
            formatversion3 = "Header1|FormatVersion|StockistCode|FromDate|ToDate"
            Fromdate = Format(cdt1, "ddMMyyyy")
            Todate = Format(cdt2, "ddMMyyyy")
            ' H3 uses the same layout as H1 and H2 with type H3.
            rowH3 = "H3|" & "1" & "|" & stockistcode.PadRight(10) & "|" & Fromdate.PadRight(8) & "|" & Todate.PadRight(8)
            header3Data.AppendLine(rowH3)
            Application.DoEvents()
            header3 = "Transactionrow|SrNo|Companycode|Companyname|InvoiceNumber|InvoiceDate|Invoiceamount"
            Application.DoEvents()
            RowCount1 = 0
            ' One T3 row is written per sale line, so an invoice with three lines gives three T3
            ' rows with the same invoice number, date and gross amount.
            While RowCount1 < dtsale.Rows.Count

                Wait.ProgressBar1.Value = RowCount1
                TT33 = "T3"
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & dtsale.Rows(RowCount1).Item("invno").ToString & "'")
                ReturnNote = dtsale.Rows(RowCount1).Item("invno").ToString
                SRNO33 = CStr(RowCount1 + 1)
                ' Retcomcode is the buyer's pcode from the sale header; a null pcode fails the
                ' assignment and the previous value stays.
                Retcomcode = Mytable5_.Fields("pcode").Value
                Mytable3_.MoveFirst()
                ' The buyer's party name is found through Val, so a code such as 12A is searched
                ' as 12.
                Mytable3_.Find("pcode=" & Val(Retcomcode))
                RetcompName = Mytable3_.Fields("pname").Value
                ReturnDate = If(IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "ddMMyyyy"))
                ' gross is the invoice total from the sale header, and it is written padded to 9.
                Invoiceamount = Mytable5_.Fields("gross").Value
                row33 = TT33.PadRight(2) & "|" & SRNO33.PadRight(6) & "|" & Retcomcode.PadRight(10) & "|" & RetcompName.PadRight(30) & "|" & ReturnNote.PadRight(15) & "|" & ReturnDate.PadRight(8) & "|" & Invoiceamount.PadRight(9)

                header3Data.AppendLine(row33)
                row33 = ""

                RowCount1 = RowCount1 + 1


            End While
            ' The H3 and T3 rows are appended to the S file, and F3 follows them.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader1File, header3Data.ToString, True)

            Wait.ProgressBar1.Maximum = 10
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data FOOTER3..."
            Dim footer3Caption As String = ""
            Dim row13 As String = ""
            Dim TT13 As String
            Dim Status13 As String
            Dim footer3Data As New StringBuilder
            footer3Caption = "Footer3|COMPLETED"

            Application.DoEvents()
            RowCount1 = 0
            Wait.ProgressBar1.Value = 10

            TT13 = "F3"
            Status13 = "COMPLETED"

            row13 = "F3|" & Status13.PadRight(9)

            footer3Data.AppendLine(row13)
            row13 = ""
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader1File, footer3Data.ToString, True)

            Wait.ProgressBar1.Maximum = 10
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Stock And Sales Data FINAL FOOTER..."
            Dim finrecord As String = ""
            Dim finfooter As String = ""
            Dim finfooter1 As New StringBuilder
            finrecord = "Footer final|Vendor code|UplSchDate"
            Application.DoEvents()
            RowCount1 = 0
            Wait.ProgressBar1.Value = 10
            Dim FFTt As String
            Dim VendorCode As String
            Dim UplSchDate As String
            Dim DDP As String
            FFTt = "FF"
            VendorCode = "PMS01"
            UplSchDate = Format(Now, "ddMMyyyy")
            DDP = "DDP"
            ' The FF row carries the fixed vendor code PMS01 and today's date as ddMMyyyy;
            ' PadRight followed by Trim leaves both values unchanged.
            finfooter = "FF" & "|" & VendorCode.PadRight(5).Trim & "|" & UplSchDate.PadRight(8).Trim
            finfooter1.AppendLine(finfooter)
            finfooter = ""
            ' After this line the S file holds, in order, H1, the T1 rows, F1, H2, the T2 rows,
            ' F2, H3, the T3 rows, F3 and FF.
            My.Computer.FileSystem.WriteAllText(WArea & "\" & TxtHeader1File, finfooter1.ToString, True)

            MsgBox("Import Completed", MsgBoxStyle.Information)
            'make zip file

            Dim compressedFileName As String = "S" & oldStkDt1 & oldStkDt2 & oldStkDt3 & oldStkDt4
            ' The archive takes the S, P, C and PC text files as they stand after all the appends
            ' above.
            Dim zip As ZipFile = New ZipFile()


            zip.AddFile(WArea & "\" & TxtHeader1File, "")
            zip.AddFile(WArea & "\" & TxtHeader2File, "")
            zip.AddFile(WArea & "\" & TxtExtraHeaderFile, "")
            zip.AddFile(WArea & "\" & TxtPinCode, "")

            ' The base name has no extension, so .zip is always added here, which gives
            ' S01300419.zip for the earlier example.
            If compressedFileName.ToUpper.Contains(".ZIP") = False Then
                compressedFileName = compressedFileName & ".zip"
            End If
            compressedFileName = WArea & "\" & compressedFileName
            ' Save writes the archive into WArea, and Dispose releases it before the upload reads
            ' the file.
            zip.Save(compressedFileName)
            zip.Dispose()

            Dim Uploadstatus As String = ""
            ' uploadFile receives the archive path and the Jet connection; only a return of
            ' exactly "OK" counts as success, and any other text is shown as the reason.
            Uploadstatus = uploadFile(compressedFileName, G_DtoleCon)
            If Uploadstatus = "OK" Then
                MsgBox("AIOCD Conversion And Upload Completed Successfully." & vbCrLf & "File Name: " & compressedFileName)
            Else
                MsgBox("AIOCD Conversion And Upload Failed." & vbCrLf & "File Name: " & compressedFileName & vbCrLf & vbCrLf & "Reason For Fail Upload: " & Uploadstatus)
            End If

            ' The archive counts as saved when the file exists in WArea, whatever the upload
            ' returned.
            If (System.IO.File.Exists(compressedFileName)) Then ff = 1
            If ff <> 0 Then
                MsgBox("!! Back Up Completed !!")
            Else
                MsgBox("!! Back Up Not Completed !!")
            End If
            ' The Wait form, shown before the first loop, is closed only on this path through the
            ' method.
            Wait.Close()
            Exit Sub
er:
            MsgBox(Err.Description)
            Resume Next
        End If


    End Sub
End Module
