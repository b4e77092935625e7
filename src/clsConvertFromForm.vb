' Exports one accounting period of party, product, sale, return and opening-stock data from the
' main database into five pipe-delimited text files, then packs them into a zip archive. A single
' routine runs in fixed stages. It asks for confirmation, widens the period dates, records a
' stockist code and checks the firm name against a fixed list. It then loads five DataTables with
' date-bounded Jet queries and builds each file in turn while a progress form advances. Every
' stage reads shared module recordsets and connections, and all file names carry the same
' stockist-and-period suffix. Errors are logged to a text file and execution carries on.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports ADODB
Partial Module clsConvert
    ''' <summary>
    ''' Needs module state set up before the call: WArea as the working folder; the open recordsets
    ''' Mytable1000_ (year bounds and firm name), Mytable307_, Mytable70_ (tax rows), Mytable3_
    ''' (looked up by pcode for company names), Mytable5_ (sale headers by invno) and Mytable8_
    ''' (products by pno1); the G_DtoleCon connection passed to mpReturnDatatable; and the Dialog
    ''' and Wait forms. cdt1 and cdt2 are not local, so the widened values remain after the call.
    ''' </summary>
    Public Sub OpenTableIMS_G29072019DtOleDbAll()

        ' f stays 0 unless the zip is found at the end. ds holds the firm name that is checked
        ' against the list.
        Dim f As Integer, ds As String
        ' Any run-time error jumps to err_, which logs it and resumes at the statement after the
        ' failing one. A failed lookup therefore never stops the export: the variable it would
        ' have set keeps its previous value, and that value is written out.
        On Error GoTo err_
        Dim strLogFileIms11 As String
        ' Windows accepts the forward slash here, so the log sits in the operation subfolder of
        ' WArea.
        strLogFileIms11 = WArea & "/operation/ImsError.txt"
        ' The last argument is 0 here and 1 for every later entry. The error handler chooses 0
        ' only when the log file does not yet exist.
        mpWriteToTextFile(strLogFileIms11, "IMS Started", 0)

        Dim targetPath As String, targetZipFile As String, strDefaultTarget As String
        Dim dtMstock As DataTable = New DataTable
        Dim dtSaleRet As DataTable = New DataTable
        Dim cp As Boolean
        Dim ii As Integer
        Dim decStr As String, mstockcode As String, custcode As String, scodetd As String, acctd As String, stkcode As String, strTarget As String
        Dim res As MsgBoxResult
        Dim dtCust As DataTable = New DataTable
        Dim dtProduct As DataTable = New DataTable
        Dim dtSaleDetail As DataTable = New DataTable
        Dim dtStock As DataTable = New DataTable
        Dim dtstock10 As DataTable = New DataTable
        Dim strPartyQry As String = String.Empty
        Dim strProdQry As String = String.Empty
        Dim strSaleQry As String = String.Empty
        Dim strSaleRetQry As String = String.Empty
        Dim strExpdt10 As String = String.Empty
        Dim strStockQry As String = String.Empty

        ' DefaultButton2 makes No the default, so pressing Enter exits before anything is changed.
        res = MsgBox("Insert  Data", MsgBoxStyle.Information Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2)
        If res = MsgBoxResult.No Then
            Exit Sub
        End If
        ' Jet's Between includes both ends. Moving the start back one day and the end forward one
        ' day makes every query below also take documents dated the day before the year starts and
        ' the day after it ends.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)

        ' The dialog's result is not read, so the export goes on however the dialog is closed.
        Dialog.ShowDialog()
        strTarget = WArea
        stkcode = ""

        ' The input box is prefilled with batchno from the first Mytable307_ row. Because each run
        ' adds a row, this is the earliest stored code, not the latest.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            stkcode = Mytable307_.Fields("batchno").Value
        End If
        stkcode = InputBox("Enter Stockist Code", "", stkcode)
        ' Cancelling the input box also returns an empty string, so Cancel ends the routine here
        ' before any record or file is touched.
        If stkcode = "" Then
            MessageBox.Show("stockist code can't be blank")
            Exit Sub
        End If

        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveLast()
        End If
        ' A new record is appended on every run that gets this far, so repeated exports leave one
        ' Mytable307_ row each. Each row holds the code and the widened bounds as dd/MM/yyyy text.
        Mytable307_.AddNew()

        Mytable307_.Fields("batchno").Value = stkcode
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")

        Mytable307_.Update()
        ' Every generated name shares one suffix: the stockist code, the two-digit month of cdt1,
        ' and the last digit of its four-digit year. For code X7 with cdt1 in March of a year
        ' ending in 4, the suffix is X7034, so acctd is pX7034. cdt1 is the day before the period
        ' start, so a period that begins on the first of a month carries the previous month. A
        ' period that begins on the first day of a year also carries the previous year's digit.
        acctd = "p" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        scodetd = "s" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        custcode = "c" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        mstockcode = "m" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

        ' Tables from an earlier run with the same code and period are removed from WArea.
        If System.IO.File.Exists(WArea & "\" & acctd & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & acctd & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & scodetd & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & scodetd & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & custcode & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & custcode & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & mstockcode & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & mstockcode & ".dbf")
        End If

        ' The uppercase prefixes name the customer (C), product (P), sales and returns (S),
        ' sale-line (M) and header plus stock (Sas) files, all ending in the shared suffix.
        Dim textPMaster As String = "P" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"
        Dim textTStock As String = "S" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"
        Dim textTCustomer As String = "C" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"
        Dim textTStockist As String = "M" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"
        Dim textPSaleMent As String = "Sas" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1) & ".txt"

        ' The previous run's text outputs with this suffix are removed before any stage writes its
        ' own.
        If System.IO.File.Exists(WArea & "\" & textPMaster) = True Then
            System.IO.File.Delete(WArea & "\" & textPMaster)
        End If
        If System.IO.File.Exists(WArea & "\" & textTStock) = True Then
            System.IO.File.Delete(WArea & "\" & textTStock)
        End If
        If System.IO.File.Exists(WArea & "\" & textTCustomer) = True Then
            System.IO.File.Delete(WArea & "\" & textTCustomer)
        End If
        If System.IO.File.Exists(WArea & "\" & textTStockist) = True Then
            System.IO.File.Delete(WArea & "\" & textTStockist)
        End If
        If System.IO.File.Exists(WArea & "\" & textPSaleMent) = True Then
            System.IO.File.Delete(WArea & "\" & textPSaleMent)
        End If

        Dim cmm1 As OleDbCommand, cmm2 As OleDbCommand, cmm3 As OleDbCommand, cmm4 As OleDbCommand
        Dim cmmtext1 As String, cmmtext2 As String, cmmtext3 As String, cmmtext4 As String

        cmm1 = New OleDbCommand
        cmm2 = New OleDbCommand
        cmm3 = New OleDbCommand
        cmm4 = New OleDbCommand
        cmmtext1 = ""
        cmmtext2 = ""
        cmmtext3 = ""
        cmmtext4 = ""
        cmm1 = New OleDbCommand
        cmm2 = New OleDbCommand
        cmm3 = New OleDbCommand
        cmm4 = New OleDbCommand

        ' ds takes the firm name from the first Mytable1000_ row. If the table has no rows, ds
        ' stays Nothing.
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()

            ds = Mytable1000_.Fields("name").Value
        End If

        ' Dim company(200) gives indexes 0 to 200, but only entries 1 to 91 are filled and
        ' searched.
        Dim company(200) As Object

        company(1) = "SAMPLE CLIENT 01"
        company(2) = "SAMPLE CLIENT 02"
        company(3) = "SAMPLE CLIENT 03"
        company(4) = "SAMPLE CLIENT 04"
        company(5) = "SAMPLE CLIENT 05"
        company(6) = "SAMPLE CLIENT 06"
        company(7) = "SAMPLE CLIENT 07"
        company(8) = "SAMPLE CLIENT 08"
        company(9) = "SAMPLE CLIENT 09"
        company(10) = "SAMPLE CLIENT 10"
        company(11) = "SAMPLE CLIENT 11"
        company(12) = "SAMPLE CLIENT 12"
        company(13) = "SAMPLE CLIENT 13"
        company(14) = "SAMPLE CLIENT 14"
        company(15) = "SAMPLE CLIENT 15"
        company(16) = "SAMPLE CLIENT 16"
        company(17) = "SAMPLE CLIENT 17"
        company(18) = "SAMPLE CLIENT 18"
        company(19) = "SAMPLE CLIENT 19"
        company(20) = "SAMPLE CLIENT 20"
        company(21) = "SAMPLE CLIENT 21"
        company(22) = "SAMPLE CLIENT 22"
        company(23) = "SAMPLE CLIENT 23"
        company(24) = "SAMPLE CLIENT 24"
        company(25) = "SAMPLE CLIENT 25"
        company(26) = "SAMPLE CLIENT 26"
        company(27) = "SAMPLE CLIENT 27"
        company(28) = "SAMPLE CLIENT 28"
        company(29) = "SAMPLE CLIENT 29"
        company(30) = "SAMPLE CLIENT 30"
        company(31) = "SAMPLE CLIENT 31"
        company(32) = "SAMPLE CLIENT 32"
        company(33) = "SAMPLE CLIENT 33"
        company(34) = "SAMPLE CLIENT 34"
        company(35) = "SAMPLE CLIENT 35"
        company(36) = "SAMPLE CLIENT 36"
        company(37) = "SAMPLE CLIENT 37"
        company(38) = "SAMPLE CLIENT 38"
        company(39) = "SAMPLE CLIENT 39"
        company(40) = "SAMPLE CLIENT 40"
        company(41) = "SAMPLE CLIENT 41"
        company(42) = "SAMPLE CLIENT 42"
        company(43) = "SAMPLE CLIENT 43"
        company(44) = "SAMPLE CLIENT 44"
        company(45) = "SAMPLE CLIENT 45"
        company(46) = "SAMPLE CLIENT 46"
        company(47) = "SAMPLE CLIENT 47"
        company(48) = "SAMPLE CLIENT 48"
        company(49) = "SAMPLE CLIENT 49"
        company(50) = "SAMPLE CLIENT 50"
        company(51) = "SAMPLE CLIENT 51"
        company(52) = "SAMPLE CLIENT 52"
        company(53) = "SAMPLE CLIENT 53"
        company(54) = "SAMPLE CLIENT 54"
        company(55) = "SAMPLE CLIENT 55"
        company(56) = "SAMPLE CLIENT 56"
        company(57) = "SAMPLE CLIENT 57"
        company(58) = "SAMPLE CLIENT 58"
        company(59) = "SAMPLE CLIENT 59"
        company(60) = "SAMPLE CLIENT 60"
        company(61) = "SAMPLE CLIENT 61"
        company(62) = "SAMPLE CLIENT 62"
        company(63) = "SAMPLE CLIENT 63"
        company(64) = "SAMPLE CLIENT 64"
        company(65) = "SAMPLE CLIENT 65"
        company(66) = "SAMPLE CLIENT 66"
        company(67) = "SAMPLE CLIENT 67"
        company(68) = "SAMPLE CLIENT 68"
        company(69) = "SAMPLE CLIENT 69"
        company(70) = "SAMPLE CLIENT 70"
        company(71) = "SAMPLE CLIENT 71"
        company(72) = "SAMPLE CLIENT 72"
        company(73) = "SAMPLE CLIENT 73"
        company(74) = "SAMPLE CLIENT 74"
        company(75) = "SAMPLE CLIENT 75"
        company(76) = "SAMPLE CLIENT 76"
        company(77) = "SAMPLE CLIENT 77"
        company(78) = "SAMPLE CLIENT 78"
        company(79) = "SAMPLE CLIENT 79"
        company(80) = "SAMPLE CLIENT 80"
        company(81) = "SAMPLE CLIENT 81"
        company(82) = "SAMPLE CLIENT 82"
        company(83) = "SAMPLE CLIENT 83"
        company(84) = "SAMPLE CLIENT 84"
        company(85) = "SAMPLE CLIENT 85"
        company(86) = "SAMPLE CLIENT 86"
        company(87) = "SAMPLE CLIENT 87"
        company(88) = "SAMPLE CLIENT 88"
        company(89) = "SAMPLE CLIENT 89"
        company(90) = "SAMPLE CLIENT 90"
        company(91) = "SAMPLE CLIENT 91"

        ' Walks entries 1 to 91 in order and stops at the first one for which SK_FindString
        ' returns True against the firm name. cp starts False, so when nothing matches the routine
        ' ends before any data is read. By then the stockist record has already been added and the
        ' old files deleted.
        decStr = ds
        ii = 1
        Do
            If SK_FindString(company(ii), decStr) Then
                cp = True
                Exit Do
            End If
            ii = ii + 1
        Loop While ii <= 91
        If cp = False Then
            MessageBox.Show("company not found")
            Exit Sub
        End If

        ' Jet date literals are read month first, so each bound is written as #MM-dd-yyyy#,
        ' whatever the machine's short date format.
        strPartyQry = "select party.* from party where pcode in (select sale.pcode from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# and #" & Format(cdt2, "MM-dd-yyyy") & "#)"
        ' Selects parties with at least one sale dated in the widened period. Because IN filters
        ' rather than joins, each party appears once however many invoices it has.
        dtCust = mpReturnDatatable(strPartyQry, G_DtoleCon)
        ' Selects products sold on any invoice in the period, reached through saledetail by pno1.
        ' As with parties, a product sold many times is returned once.
        strProdQry = "select product.* from product where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# and #" & Format(cdt2, "MM-dd-yyyy") & "#))"
        dtProduct = mpReturnDatatable(strProdQry, G_DtoleCon)
        ' Selects every sale line of those invoices. This table drives both the S and the M
        ' stages, one output line per row.
        strSaleQry = "select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# and #" & Format(cdt2, "MM-dd-yyyy") & "#)"
        dtSaleDetail = mpReturnDatatable(strSaleQry, G_DtoleCon)
        ' Credit lines are selected by the credit document's own date, not by the date of the sale
        ' they return.
        strSaleRetQry = "select creditdetail.* from creditdetail where creditno in (select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM-dd-yyyy") & "# and #" & Format(cdt2, "MM-dd-yyyy") & "#)"
        dtSaleRet = mpReturnDatatable(strSaleRetQry, G_DtoleCon)
        ' Selects opening-stock rows only for products sold in the period. A product with several
        ' rows yields one T line per row.
        strStockQry = "select prodstockopening.* from prodstockopening where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# and #" & Format(cdt2, "MM-dd-yyyy") & "#))"
        dtStock = mpReturnDatatable(strStockQry, G_DtoleCon)

        ' The Wait form shows each stage's caption and row progress.
        Wait.Show()
        ' Maximum is count+1 so it stays above Minimum even with no rows. The largest Value set,
        ' count-1, is always in range.
        Wait.ProgressBar1.Maximum = dtCust.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Parties..."
        ' DoEvents lets the Wait form repaint the new caption before the loop holds the UI thread.
        System.Windows.Forms.Application.DoEvents()

        Dim varSaleRow As Integer
        varSaleRow = 0

        ' Each stage logs its start, and each row is logged with a 1-based number. The last entry
        ' before an error therefore shows which row was being handled.
        mpWriteToTextFile(strLogFileIms11, "Party Insert", 1)

        Dim dtParty As DataTable = New DataTable : dtParty.Columns.Add("STK_CODE") : dtParty.Columns.Add("CUST_CODE") : dtParty.Columns.Add("CUST_NAME") : dtParty.Columns.Add("CUST_ADD") : dtParty.Columns.Add("cust_add1") : dtParty.Columns.Add("cust_add2") : dtParty.Columns.Add("city") : dtParty.Columns.Add("state") : dtParty.Columns.Add("zip") : dtParty.Columns.Add("tel") : dtParty.Columns.Add("DL_Number") : dtParty.Columns.Add("GSTIN")

        Dim strItemsPty As String = ""
        Dim PtyDataContent As String = ""
        Dim PtySaleData As StringBuilder = New StringBuilder
        PtySaleData.Clear()
        ' The header names twelve fields, and each data line below joins the same twelve values in
        ' that order.
        strItemsPty = "STK_CODE|CUST_CODE|CUST_NAME|CUST_ADD|CUST_ADD1|CUST_ADD2|CITY|STATE|ZIP|TEL|DL_Number|GSTIN"
        PtySaleData.AppendLine(strItemsPty)

        Dim ptycstck As String = ""
        Dim ptyChainCode As String = ""
        Dim ptyFrmName As String = ""
        Dim ptyFrmAddr1 As String = ""
        Dim ptyFrmAddr2 As String = ""
        Dim ptyFrmAddr3 As String = ""
        Dim ptyFrmCity As String = ""
        Dim ptyState As String = ""
        Dim ptyPin As String = ""
        Dim ptyFrmTel1 As String = ""
        Dim ptyDL As String = ""
        Dim ptyGst As String = ""

        Do While varSaleRow < dtCust.Rows.Count

            mpWriteToTextFile(strLogFileIms11, "Party Row:" & varSaleRow + 1, 1)

            Wait.ProgressBar1.Value = varSaleRow

            Using cmm1

                ptycstck = stkcode

                ' Str formats the code as a number with a leading space for non-negative values,
                ' which LTrim removes; for example, 45 becomes 45 with no space.
                ptyChainCode = LTrim(Str(dtCust.Rows(varSaleRow)("pcode").ToString))
                ' The name is cut to its first 30 characters and the three address lines below to
                ' 50. City, state, pincode and phone keep their full length.
                ptyFrmName = Mid(dtCust.Rows(varSaleRow)("pname").ToString, 1, 30)
                ' IIf evaluates both branches, so ToString runs even on DBNull, where it also
                ' gives an empty string. Either way a null address becomes an empty field.
                ptyFrmAddr1 = IIf(IsDBNull(dtCust.Rows(varSaleRow)("address1")), "", dtCust.Rows(varSaleRow)("address1").ToString)

                If ptyFrmAddr1.Length > 50 Then ptyFrmAddr1 = ptyFrmAddr1.Substring(0, 50)

                ptyFrmAddr2 = IIf(IsDBNull(dtCust.Rows(varSaleRow)("address2")), "", dtCust.Rows(varSaleRow)("address2").ToString)
                If ptyFrmAddr2.Length > 50 Then ptyFrmAddr2 = ptyFrmAddr2.Substring(0, 50)

                ptyFrmAddr3 = IIf(IsDBNull(dtCust.Rows(varSaleRow)("address3")), "", dtCust.Rows(varSaleRow)("address3").ToString)

                If ptyFrmAddr3.Length > 50 Then ptyFrmAddr3 = ptyFrmAddr3.Substring(0, 50)

                ptyFrmCity = IIf(IsDBNull(dtCust.Rows(varSaleRow)("city")), "", dtCust.Rows(varSaleRow)("city").ToString)
                ptyState = IIf(IsDBNull(dtCust.Rows(varSaleRow)("state")), "", dtCust.Rows(varSaleRow)("state").ToString)
                ptyPin = IIf(IsDBNull(dtCust.Rows(varSaleRow)("pincode")), "", dtCust.Rows(varSaleRow)("pincode").ToString)

                ptyFrmTel1 = IIf(IsDBNull(dtCust.Rows(varSaleRow)("phone1")), "", dtCust.Rows(varSaleRow)("phone1").ToString)

                ' dlno and bstno have no null test. ToString on DBNull gives an empty string, so
                ' nulls still become empty fields.
                ptyDL = dtCust.Rows(varSaleRow)("dlno").ToString
                ptyGst = dtCust.Rows(varSaleRow)("bstno").ToString

                ' Values are joined as they are, so a pipe or line break inside a name or address
                ' would add fields or lines to that record.
                PtyDataContent = ptycstck & "|" & ptyChainCode & "|" & ptyFrmName & "|" & ptyFrmAddr1 & "|" & ptyFrmAddr2 & "|" & ptyFrmAddr3 & "|" & ptyFrmCity & "|" & ptyState & "|" & ptyPin & "|" & ptyFrmTel1 & "|" & ptyDL & "|" & ptyGst
                PtySaleData.AppendLine(PtyDataContent)

            End Using
            varSaleRow = varSaleRow + 1

        Loop
        ' False replaces any file of this name, so the customer file is complete after this single
        ' write.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & textTCustomer, PtySaleData.ToString, False)

        Wait.ProgressBar1.Maximum = dtProduct.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        System.Windows.Forms.Application.DoEvents()

        varSaleRow = 0

        mpWriteToTextFile(strLogFileIms11, "Product Insert", 1)

        Dim dtProd As DataTable = New DataTable
        dtProd.Columns.Add("STK_CODE")
        dtProd.Columns.Add("COMP_CODE")
        dtProd.Columns.Add("COMP_NAME")
        dtProd.Columns.Add("PROD_CODE")
        dtProd.Columns.Add("PROD_NAME")
        dtProd.Columns.Add("PACK_NAME")
        dtProd.Columns.Add("PTS")
        dtProd.Columns.Add("PTR")
        dtProd.Columns.Add("MRP")
        dtProd.Columns.Add("HSNCODE")
        dtProd.Columns.Add("GST")
        dtProd.Columns.Add("PRODUCT_IUC")

        Dim strItems As String = ""
        Dim dataContent As String = ""
        Dim misSaleData As StringBuilder = New StringBuilder
        misSaleData.Clear()
        strItems = "STK_CODE|COMP_CODE|COMP_NAME|PROD_CODE|PACK_NAME|PTS|PTR|MRP|HSNCODE|GST|PRODUCT_IUC"
        misSaleData.AppendLine(strItems)

        Dim prodstk As String = "", prodcomp As String = "", prodcompName As String = ""
        Dim produc_code As String = "", packSize1 As String = "", pts As String = "", ptr As String = ""
        Dim mrp As String = "", prodpack As String = "", mTaxper As String = "", prodiuc As String = ""
        Dim dr7 As DataRow

        Do While varSaleRow < dtProduct.Rows.Count

            Mytable70_.MoveFirst()

            Dim rs1 As ADODB.Recordset
            rs1 = New ADODB.Recordset

            ' mTaxper is a String. With a numeric percent, the + below adds numerically and stores
            ' the sum back as text.
            mTaxper = 0
            ' GST is the sum of percent over every tax row whose taxname equals the product's
            ' saletax; for example, rows of 9 and 9 give 18. With no matching row it stays 0.
            Mytable70_.Filter = "taxname='" & dtProduct.Rows(varSaleRow)("saletax").ToString & "'"
            Do Until Mytable70_.EOF
                mTaxper = mTaxper + Mytable70_.Fields("percent").Value
                Mytable70_.MoveNext()
            Loop
            ' The filter is cleared so that the Find lookups in later stages search the whole tax
            ' table.
            Mytable70_.Filter = ""

            mpWriteToTextFile(strLogFileIms11, "Product Row:" & varSaleRow + 1, 1)

            prodstk = stkcode
            prodcomp = LTrim(Str(dtProduct.Rows(varSaleRow)("company").ToString))

            ' Find searches forward from the current record, so MoveFirst is needed each time, or
            ' a company earlier in the recordset than the last match would not be found. An
            ' unknown code leaves the recordset at EOF, the pname read raises, and the previous
            ' product's company name is kept.
            Mytable3_.MoveFirst()
            Mytable3_.Find("pcode=" & Val(dtProduct.Rows(varSaleRow)("company").ToString))
            prodcompName = Mytable3_.Fields("pname").Value
            produc_code = dtProduct.Rows(varSaleRow)("pno1").ToString

            ' The pack is pack1, a lowercase x, then pack2; for example, 10 and 15 give 10x15. The
            ' M file uses an uppercase X instead.
            packSize1 = LTrim(Str(dtProduct.Rows(varSaleRow)("pack1").ToString)) & "x" & LTrim(Str(dtProduct.Rows(varSaleRow)("pack2").ToString))

            ' PTS is the product's salerate and PTR its traderate. MRP below is the product's own
            ' mrp field.
            pts = dtProduct.Rows(varSaleRow)("salerate").ToString
            ptr = dtProduct.Rows(varSaleRow)("traderate").ToString

            strExpdt10 = "select stock.mrp from  stock where pno1 = " & LTrim(Str(dtProduct.Rows(varSaleRow)("pno1").ToString)) & " order by pno2 desc"

            dtstock10 = mpReturnDatatable(strExpdt10, G_DtoleCon)

            mrp = dtProduct.Rows(varSaleRow)("mrp").ToString

            ' ProdPack is written out under the HSNCODE column.
            prodpack = dtProduct.Rows(varSaleRow)("ProdPack").ToString

            prodiuc = dtProduct.Rows(varSaleRow)("iuc").ToString

            Wait.ProgressBar1.Value = varSaleRow

            Using cmm2

                cmm2 = New OleDbCommand(cmmtext2, dbfcon)

                cmm2.Parameters.AddWithValue("@STK_CODE", stkcode)

                cmm2.Parameters.AddWithValue("@comp_CODE", LTrim(Str(dtProduct.Rows(varSaleRow)("company").ToString)))
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(dtProduct.Rows(varSaleRow)("company").ToString))

                cmm2.Parameters.AddWithValue("@comp_NAME", Mytable3_.Fields("pname").Value)
                cmm2.Parameters.AddWithValue("@prod_code", LTrim(Str(dtProduct.Rows(varSaleRow)("pno1").ToString)))
                cmm2.Parameters.AddWithValue("@prod_name", dtProduct.Rows(varSaleRow)("pname").ToString)

                cmm2.Parameters.AddWithValue("@pack_name", LTrim(Str(dtProduct.Rows(varSaleRow)("pack1").ToString)) & "x" & LTrim(Str(dtProduct.Rows(varSaleRow)("pack2").ToString)))
                cmm2.Parameters.AddWithValue("@PTS", pts)
                cmm2.Parameters.AddWithValue("@PTR", ptr)
                cmm2.Parameters.AddWithValue("@MRP", mrp)
                cmm2.Parameters.AddWithValue("@HSNCODE", prodpack)

                cmm2.Parameters.AddWithValue("@GST", mTaxper.ToString)
                cmm2.Parameters.AddWithValue("@PRODUCT_IUC", prodiuc)

                ' The line holds eleven values in header order. The product name is not among
                ' them, so the P file identifies products only by code.
                dataContent = prodstk & "|" & prodcomp & "|" & prodcompName & "|" & produc_code & "|" & packSize1 & "|" & pts & "|" & ptr & "|" & mrp & "|" & prodpack & "|" & mTaxper.ToString & "|" & prodiuc

                misSaleData.AppendLine(dataContent)

                dr7 = dtProd.NewRow

                dr7("STK_CODE") = stkcode
                dr7("COMP_CODE") = LTrim(Str(dtProduct.Rows(varSaleRow)("company").ToString))
                dr7("COMP_NAME") = Mytable3_.Fields("pname").Value
                dr7("PROD_CODE") = LTrim(Str(dtProduct.Rows(varSaleRow)("pno1").ToString))
                dr7("PROD_NAME") = dtProduct.Rows(varSaleRow)("pname").ToString
                dr7("PACK_NAME") = LTrim(Str(dtProduct.Rows(varSaleRow)("pack1").ToString)) & "x" & LTrim(Str(dtProduct.Rows(varSaleRow)("pack2").ToString))
                dr7("PTS") = pts
                dr7("PTR") = ptr
                dr7("MRP") = mrp

                dr7("HSNCODE") = prodpack
                dr7("GST") = mTaxper

                dr7("PRODUCT_IUC") = prodiuc

                dtProd.Rows.Add(dr7)

            End Using

            varSaleRow = varSaleRow + 1

        Loop
        ' False replaces any existing P file with the header and one line per product.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & textPMaster, misSaleData.ToString, False)

        Wait.ProgressBar1.Maximum = dtSaleDetail.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales..."
        System.Windows.Forms.Application.DoEvents()

        varSaleRow = 0

        mpWriteToTextFile(strLogFileIms11, "Sale Insert", 1)
        Dim strSaleQuantity As String = "", strFreeQuantity As String = ""

        Dim dt7 As DataTable = New DataTable
        dt7.Columns.Add("COMP_CODE")
        dt7.Columns.Add("PROD_CODE")
        dt7.Columns.Add("TRAN_DATE")
        dt7.Columns.Add("INV_NUM")
        dt7.Columns.Add("BATCH_NUM")
        dt7.Columns.Add("EXP_DATE")
        dt7.Columns.Add("QTY")
        dt7.Columns.Add("FREE_UNITS")
        dt7.Columns.Add("DISCOUNTS")
        dt7.Columns.Add("SALE_PRICE")
        dt7.Columns.Add("GST")
        dt7.Columns.Add("TRAN_TYPE")

        Dim SalesItem As String = ""
        Dim SaleLine As String = ""
        Dim SaleData As StringBuilder = New StringBuilder
        SaleData.Clear()
        ' The header names thirteen fields, and each sale and return line joins thirteen values in
        ' this order.
        SalesItem = "COMP_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"
        SaleData.Append(SalesItem)
        SaleData.Append(vbNewLine)

        Dim scomp_Code As String = ""
        Dim mcust_Code As String = ""
        Dim mprod_Code As String = ""
        Dim mtran_Date As String = ""
        Dim sInv_Num As String = ""
        Dim msBatch_No As String = ""
        Dim texp_date As String = ""
        Dim mqty As String = ""
        Dim mftqty As String = ""
        Dim dis As String = ""
        Dim srate As String = ""
        Dim mtax As String = ""
        Dim Srec_type As String = ""
        Dim dr As DataRow

        ' Writes one S line per sale-detail row, so an invoice with several lines gives several
        ' rows sharing its INV_NUM.
        Do While varSaleRow < dtSaleDetail.Rows.Count
            mpWriteToTextFile(strLogFileIms11, "Sale Row:" & varSaleRow + 1, 1)

            Wait.ProgressBar1.Value = varSaleRow

            cmmtext3 = "insert into " & scodetd & ".dbf" & "(COMP_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,GST,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            ' The sale header is found by invno to take the customer and invoice date. invno is
            ' quoted, so it is matched as text.
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & dtSaleDetail.Rows(varSaleRow)("invno").ToString & "'")

            mcust_Code = LTrim(Str(Mytable5_.Fields("pcode").Value))

            mprod_Code = LTrim(Str(dtSaleDetail.Rows(varSaleRow)("pNO1").ToString))

            ' The date uses a two-digit year, dd/MM/yy, while the M file writes dd/MM/yyyy. A null
            ' invdate gives an empty field.
            mtran_Date = If(IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))

            sInv_Num = dtSaleDetail.Rows(varSaleRow)("invno").ToString
            msBatch_No = dtSaleDetail.Rows(varSaleRow)("batchno").ToString

            ' Expiry is written as MMyyyy with no separator; for example, a July expiry gives 07
            ' followed by the four-digit year. A null or empty expiry gives an empty field.
            If Not IsDBNull(dtSaleDetail.Rows(varSaleRow)("expdate")) Then
                If dtSaleDetail.Rows(varSaleRow)("expdate").ToString <> "" Then
                    texp_date = Format(dtSaleDetail.Rows(varSaleRow)("expdate"), "MMyyyy")
                Else
                    texp_date = ""
                End If
            Else
                texp_date = ""
            End If

            Mytable70_.MoveFirst()
            ' Only the first tax row whose taxname equals taxper is used here. A rate split across
            ' several rows therefore gives only that row's percent, whereas the product stage sums
            ' all matches.
            Mytable70_.Find("taxname='" & dtSaleDetail.Rows(varSaleRow)("taxper").ToString & "'")
            mtax = Mytable70_.Fields("percent").Value.ToString

            mqty = dtSaleDetail.Rows(varSaleRow)("quantity").ToString

            mftqty = dtSaleDetail.Rows(varSaleRow)("freequantity").ToString

            dis = dtSaleDetail.Rows(varSaleRow)("discountper").ToString

            srate = dtSaleDetail.Rows(varSaleRow)("rate").ToString

            ' SO marks sale lines. Returns appended to the same file use SR.
            Srec_type = "SO"

            If Not IsDBNull(dtSaleDetail.Rows(varSaleRow)("expdate")) Then
                texp_date = Format(dtSaleDetail.Rows(varSaleRow)("expdate"), "MMyyyy")
            End If

            ' The company code comes from the product master, looked up by the line's pno1.
            Mytable8_.MoveFirst()
            Mytable8_.Find("pno1=" & Val(dtSaleDetail.Rows(varSaleRow)("pNO1").ToString))
            scomp_Code = Mytable8_.Fields("company").Value.ToString

            Using cmm3

                cmm3 = New OleDbCommand(cmmtext3, dbfcon)

                cmm3.Parameters.AddWithValue("@cust_CODE", mcust_Code)
                cmm3.Parameters.AddWithValue("@prod_CODE", mprod_Code) 'pno1
                cmm3.Parameters.AddWithValue("@tran_date", mtran_Date)

                cmm3.Parameters.AddWithValue("@Inv_Num", sInv_Num)
                cmm3.Parameters.AddWithValue("@Batch_Num", msBatch_No)
                cmm3.Parameters.AddWithValue("@exp_date", texp_date)

                cmm3.Parameters.AddWithValue("@Qty", mqty)
                cmm3.Parameters.AddWithValue("@Free_units", mftqty)
                cmm3.Parameters.AddWithValue("@Discounts", dis)
                cmm3.Parameters.AddWithValue("@Sale_price", srate)
                cmm3.Parameters.AddWithValue("@GST", mtax)
                cmm3.Parameters.AddWithValue("@Tran_type", "SO")
                cmm3.Parameters.AddWithValue("@COMP_CODE", scomp_Code)

                SaleLine = scomp_Code & "|" & mcust_Code & "|" & mprod_Code & "|" & mtran_Date & "|" & sInv_Num & "|" & msBatch_No & "|" & texp_date & "|" & mqty & "|" & mftqty & "|" & dis & "|" & srate & "|" & mtax & "|" & Srec_type
                SaleData.Append(SaleLine)
                SaleData.Append(vbNewLine)

                dr = dt7.NewRow

                dr("COMP_CODE") = scomp_Code
                dr("PROD_CODE") = mprod_Code  'pno1
                dr("TRAN_DATE") = mtran_Date
                dr("INV_NUM") = sInv_Num
                dr("BATCH_NUM") = msBatch_No
                dr("EXP_DATE") = texp_date

                dr("QTY") = mqty
                dr("FREE_UNITS") = mftqty
                dr("DISCOUNTS") = dis
                dr("SALE_PRICE") = dis
                dr("GST") = mtax
                dr("TRAN_TYPE") = Srec_type
                dt7.Rows.Add(dr)

            End Using

            varSaleRow = varSaleRow + 1

        Loop
        ' The file is removed again right before the sales write. The write uses False, so it
        ' replaces any content either way, and the return stage then appends to it.
        If System.IO.File.Exists(WArea & "\" & textTStock) = True Then
            System.IO.File.Delete(WArea & "\" & textTStock)
        End If
        My.Computer.FileSystem.WriteAllText(WArea & "\" & textTStock, SaleData.ToString, False)

        System.Windows.Forms.Application.DoEvents()

        Wait.ProgressBar1.Maximum = dtSaleRet.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Return..."
        System.Windows.Forms.Application.DoEvents()

        varSaleRow = 0

        mpWriteToTextFile(strLogFileIms11, "Sales Return Insert", 1)

        Dim SalesItemR As String = ""
        Dim SaleQuant As String = ""

        Dim SaleDataR As StringBuilder = New StringBuilder
        SaleDataR.Clear()
        SalesItemR = "COMP_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"

        ' This header line is appended too, so the S file holds the header once above the sale
        ' lines and again above the return lines.
        SaleDataR.AppendLine(SalesItemR)
        Dim scomp_Coder As String = ""
        Dim mcust_Coder As String = ""
        Dim mprod_Coder As String = ""
        Dim mtran_Dater As String = ""
        Dim sInv_Numr As String = ""
        Dim msBatch_Nor As String = ""
        Dim texp_dater As String = ""
        Dim mqtyr As String = ""
        Dim mftqtyr As String = ""
        Dim disr As String = ""
        Dim srater As String = ""
        Dim mtaxr As String = ""
        Dim Srec_typer As String = ""

        ' Writes one SR line per credit-detail row.
        Do While varSaleRow < dtSaleRet.Rows.Count

            mpWriteToTextFile(strLogFileIms11, "Sales Return Row: " & varSaleRow + 1, 1)

            Wait.ProgressBar1.Value = varSaleRow

            ' As for sales, the company code comes from the product master by pno1.
            Mytable8_.MoveFirst()
            Mytable8_.Find("pno1=" & Val(dtSaleRet.Rows(varSaleRow)("pNO1").ToString))
            scomp_Coder = Mytable8_.Fields("company").Value.ToString

            ' The customer and date are those of the sale the return reverses. RetInvno may
            ' carry the invoice as "SALE-" plus the number, so the prefix is removed first.
            Dim sRetInvr As String = Replace(dtSaleRet.Rows(varSaleRow)("RetInvno").ToString.ToUpper, "SALE-", "")
            mcust_Coder = ""
            mtran_Dater = ""
            ' With no original invoice, the customer and date stay empty. Both were cleared just
            ' above, so an invoice number matching no header also leaves them empty when the reads
            ' raise at EOF.
            If sRetInvr <> "" Then
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & sRetInvr & "'")
                mcust_Coder = LTrim(Str(Mytable5_.Fields("pcode").Value))
                mtran_Dater = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy")
            End If

            mprod_Coder = LTrim(Str(dtSaleRet.Rows(varSaleRow)("pNO1").ToString))

            ' The credit number, not the sale invoice number, goes in INV_NUM.
            sInv_Numr = dtSaleRet.Rows(varSaleRow)("creditno").ToString

            msBatch_Nor = dtSaleRet.Rows(varSaleRow)("batchno").ToString

            If Not IsDBNull(dtSaleRet.Rows(varSaleRow)("expdate")) Then
                If dtSaleRet.Rows(varSaleRow)("expdate").ToString <> "" Then
                    texp_dater = Format(dtSaleRet.Rows(varSaleRow)("expdate"), "MMyyyy")
                Else
                    texp_dater = ""
                End If
            Else
                texp_dater = ""
            End If
            ' A return takes its free quantity from quantityfree and its price from rate1, which
            ' are different fields from the ones a sale line uses.
            mqtyr = dtSaleRet.Rows(varSaleRow)("quantity").ToString
            mftqtyr = dtSaleRet.Rows(varSaleRow)("quantityfree").ToString
            disr = dtSaleRet.Rows(varSaleRow)("discountper").ToString
            srater = dtSaleRet.Rows(varSaleRow)("rate1").ToString
            Mytable70_.MoveFirst()
            ' The tax is matched on the credit line's taxtype, and only the first matching row
            ' counts.
            Mytable70_.Find("taxname='" & dtSaleRet.Rows(varSaleRow)("taxtype").ToString & "'")
            mtaxr = Mytable70_.Fields("percent").Value.ToString
            Srec_typer = "SR"

            Using cmm3
                Dim strProductPackr As String = ""

                cmmtext3 = "insert into " & scodetd & ".dbf" & "(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmm3 = New OleDbCommand(cmmtext3, dbfcon)

                cmm3.Parameters.AddWithValue("@COMP_CODE", scomp_Coder)
                cmm3.Parameters.AddWithValue("@cust_CODE", mcust_Coder)
                cmm3.Parameters.AddWithValue("@prod_CODE", mprod_Coder) 'pno1
                cmm3.Parameters.AddWithValue("@tran_date", mtran_Dater)

                cmm3.Parameters.AddWithValue("@Inv_Num", sInv_Numr)
                cmm3.Parameters.AddWithValue("@Batch_Num", msBatch_Nor)
                cmm3.Parameters.AddWithValue("@exp_date", texp_dater)

                cmm3.Parameters.AddWithValue("@Qty", mqtyr)
                cmm3.Parameters.AddWithValue("@Free_units", mftqtyr)
                cmm3.Parameters.AddWithValue("@Discounts", disr)
                cmm3.Parameters.AddWithValue("@Sale_price", srater)
                cmm3.Parameters.AddWithValue("@GST", mtaxr)
                cmm3.Parameters.AddWithValue("@Tran_type", Srec_typer)

                SaleQuant = scomp_Coder & "|" & mcust_Coder & "|" & mprod_Coder & "|" & mtran_Dater & "|" & sInv_Numr & "|" & msBatch_Nor & "|" & texp_dater & "|" & mqtyr & "|" & mftqtyr & "|" & disr & "|" & srater & "|" & mtaxr & "|" & Srec_typer

                SaleDataR.AppendLine(SaleQuant)

            End Using

            varSaleRow = varSaleRow + 1
        Loop

        ' True appends, so the returns follow the sale lines already written in the same S file.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & textTStock, SaleDataR.ToString, True)

        Wait.ProgressBar1.Maximum = dtSaleDetail.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting M Sales..."
        System.Windows.Forms.Application.DoEvents()

        varSaleRow = 0

        mpWriteToTextFile(strLogFileIms11, "M Sales Insert", 1)

        Dim mstk_code As String = "", mINV_DATE As String = "", mprodcode As String = ""
        Dim mPROD_name As String = "", mPack_size As String = "", mcomp_name As String = ""
        Dim mcomp_code As String = "", mBatch_Num As String = "", mexp_date As String = ""
        Dim mpts As String = "", mPTR As String = "", mmrp As String = ""
        Dim mhsn As String = "", mgst As String = ""
        Dim dtdis As DataTable = New DataTable
        dtdis.Columns.Add("STK_CODE")
        dtdis.Columns.Add("inv_date")
        dtdis.Columns.Add("prod_CODE")
        dtdis.Columns.Add("prod_name")
        dtdis.Columns.Add("pack_size")
        dtdis.Columns.Add("comp_name")
        dtdis.Columns.Add("comp_code")
        dtdis.Columns.Add("BatchNum")
        dtdis.Columns.Add("exp_date")
        dtdis.Columns.Add("pts")
        dtdis.Columns.Add("ptr")
        dtdis.Columns.Add("mrp")
        dtdis.Columns.Add("HSNCODE")
        dtdis.Columns.Add("GST")

        Dim strMItem As String = "", strMData As String = ""
        Dim StockData As StringBuilder = New StringBuilder
        StockData.Clear()
        strMItem = "STK_CODE|inv_date|prod_CODE|prod_name|pack_size|comp_name|comp_code|BatchNum|EXP_DATE|pts|PTR|MRP|HSNCODE|GST"
        StockData.AppendLine(strMItem)
        Dim varrDataRow1 As DataRow
        ' Writes one M line per sale-detail row, enriching each with product and company details
        ' from the masters.
        Do While varSaleRow < dtSaleDetail.Rows.Count
            mpWriteToTextFile(strLogFileIms11, "M Sales Row:" & varSaleRow + 1, 1)

            Wait.ProgressBar1.Value = varSaleRow

            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & dtSaleDetail.Rows(varSaleRow)("invno").ToString & "'")

            mstk_code = stkcode
            ' The invoice date here keeps a four-digit year.
            mINV_DATE = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yyyy")

            mprodcode = LTrim(Str(dtSaleDetail.Rows(varSaleRow)("pNO1").ToString))
            Mytable8_.MoveFirst()
            Mytable8_.Find("pno1=" & Val(dtSaleDetail.Rows(varSaleRow)("pNO1").ToString))
            mPROD_name = Mytable8_.Fields("pname").Value
            ' pack1 and pack2 come from the product master joined by an uppercase X; for example,
            ' 10 and 15 give 10X15.
            mPack_size = LTrim(Str(Mytable8_.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8_.Fields("pack2").Value))
            Mytable3_.MoveFirst()
            ' The company is found through the product's company field, so mcomp_code is the pcode
            ' read back from Mytable3_.
            Mytable3_.Find("pcode=" & Val(Mytable8_.Fields("company").Value))
            mcomp_name = Mytable3_.Fields("pname").Value

            mcomp_code = Mytable3_.Fields("pcode").Value
            mBatch_Num = dtSaleDetail.Rows(varSaleRow)("batchno").ToString

            If IsDBNull(dtSaleDetail.Rows(varSaleRow)("expdate")) Then
                mexp_date = ""
            Else
                mexp_date = Format(dtSaleDetail.Rows(varSaleRow)("expdate"), "MM/yyyy")
            End If

            ' PTS is the purchaserate of the stock row with the same product and batch. Single
            ' quotes in the batch are doubled to stay inside the SQL literal. If several rows
            ' match only the first counts, and if none match the field is empty.
            dtMstock = mpReturnDatatable("select stock.purchaserate from stock where pno1=" & LTrim(Str(dtSaleDetail.Rows(varSaleRow)("pNO1").ToString)) & " and batchno='" & Replace(dtSaleDetail.Rows(varSaleRow)("batchno").ToString, "'", "''") & "'", G_DtoleCon)

            If dtMstock.Rows.Count > 0 Then
                mpts = dtMstock.Rows(0)("purchaserate").ToString
            Else
                mpts = ""
            End If

            mPTR = dtSaleDetail.Rows(varSaleRow)("rate").ToString
            mmrp = dtSaleDetail.Rows(varSaleRow)("mrp").ToString
            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & dtSaleDetail.Rows(varSaleRow)("taxper").ToString & "'")
            mgst = Mytable70_.Fields("percent").Value.ToString

            ' HSNCODE is again the product's prodpack value, this time read from the master
            ' recordset.
            mhsn = Mytable8_.Fields("prodpack").Value.ToString

            Using cmm4
                cmmtext4 = "insert into " & mstockcode & ".dbf" & "(STK_CODE,INV_DATE,prod_CODE,PROD_NAME,PACK_SIZE,PACK_SIZE,COMP_NAME,COMP_CODE,BATCHNUM,EXP_DATE,PTS,PTR,MRP,HSNCODE,GST) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                cmm4 = New OleDbCommand(cmmtext4, dbfcon)

                cmm4.Parameters.AddWithValue("@STK_CODE", mstk_code)

                cmm4.Parameters.AddWithValue("@INV_DATE", mINV_DATE)

                cmm4.Parameters.AddWithValue("@prod_CODE", mprodcode)
                cmm4.Parameters.AddWithValue("@prod_name", mPROD_name)
                cmm4.Parameters.AddWithValue("@pack_size", mPack_size)
                cmm4.Parameters.AddWithValue("@comp_name", mcomp_name)
                cmm4.Parameters.AddWithValue("@comp_code", mcomp_code)
                cmm4.Parameters.AddWithValue("@BatchNum", mBatch_Num)
                cmm4.Parameters.AddWithValue("@EXP_DATE", mexp_date)
                cmm4.Parameters.AddWithValue("@pts", mpts)
                cmm4.Parameters.AddWithValue("@ptr", mPTR)
                cmm4.Parameters.AddWithValue("@mrp", mmrp)
                cmm4.Parameters.AddWithValue("@HSNCODE", mhsn)
                cmm4.Parameters.AddWithValue("@GST", mgst)

                ' Fourteen values in header order.
                strMData = mstk_code & "|" & mINV_DATE & "|" & mprodcode & "|" & mPROD_name & "|" & mPack_size & "|" & mcomp_name & "|" & mcomp_code & "|" & mBatch_Num & "|" & mexp_date & "|" & mpts & "|" & mPTR & "|" & mmrp & "|" & mhsn & "|" & mgst
                StockData.AppendLine(strMData)

                varrDataRow1 = dtdis.NewRow

                varrDataRow1("STK_CODE") = mstk_code

                varrDataRow1("inv_date") = mINV_DATE

                varrDataRow1("prod_CODE") = mprodcode 'pno1

                varrDataRow1("prod_name") = mPROD_name

                varrDataRow1("pack_size") = mPack_size

                varrDataRow1("comp_name") = mcomp_name
                varrDataRow1("comp_code") = mcomp_code

                varrDataRow1("BatchNum") = mBatch_Num

                varrDataRow1("exp_date") = mexp_date

                varrDataRow1("pts") = mpts

                varrDataRow1("PTR") = mPTR 'rate

                varrDataRow1("MRP") = mmrp

                varrDataRow1("HSNCODE") = mhsn

                varrDataRow1("GST") = mgst

                dtdis.Rows.Add(varrDataRow1)

            End Using

            varSaleRow = varSaleRow + 1

        Loop
        ' False replaces any existing M file.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & textTStockist, StockData.ToString, False)

        Wait.ProgressBar1.Maximum = dtSaleDetail.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales And Stock..."
        System.Windows.Forms.Application.DoEvents()

        varSaleRow = 0

        mpWriteToTextFile(strLogFileIms11, "Sales And Stock Insert", 1)

        Dim vstockHd As String = "", sstktrans As String = "", strproddata As String = ""
        Dim STRKVST As String = "", StkSaleStr As String = ""

        Dim VatSaleData As StringBuilder = New StringBuilder
        VatSaleData.Clear()

        vstockHd = "RECORD_TYPE|DOCUMENT_VERSION|SUPPLIEER_CODE|SS_GEN_DATE|PERIOD_START_DATE|PERIOD_END_DATE|SOURCE_ID|CREATED_DATE|CREATED_TIME"

        Dim srecordtype As String = "", sDocumentversion As String = "", screateddate As String = ""
        Dim decCreatedDate As String = "", decSsGenDates As String = "", speriostdate As String = ""
        Dim decSsgendate As String = "", decPeriodStartDate As String = "", decCreatedTime As String = ""

        srecordtype = "H"
        sDocumentversion = "1.1"
        screateddate = stkcode
        decCreatedDate = Format(Now(), "ddMMyyyy")
        decSsGenDates = Format(cdt1, "ddMMyyyy")

        speriostdate = Format(cdt2, "ddMMyyyy")

        decSsgendate = ""

        decPeriodStartDate = Format(Now(), "ddMMyyyy")
        decCreatedTime = Format(Now(), "HHmmss")

        VatSaleData.AppendLine(vstockHd)
        ' By position under the header: SUPPLIEER_CODE gets the stockist code and SS_GEN_DATE gets
        ' today. PERIOD_START_DATE and PERIOD_END_DATE get the widened cdt1 and cdt2. SOURCE_ID is
        ' empty, CREATED_DATE is today and CREATED_TIME is the current HHmmss. All dates are
        ' ddMMyyyy.
        sstktrans = "H" & "|" & "1.1" & "|" & screateddate & "|" & decCreatedDate & "|" & decSsGenDates & "|" & speriostdate & "|" & decSsgendate & "|" & decPeriodStartDate & "|" & decCreatedTime
        VatSaleData.AppendLine(sstktrans)

        ' Written with False, so the Sas file starts with the header and the H record, and the
        ' stock stage appends after them.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & textPSaleMent, VatSaleData.ToString, False)

        Wait.ProgressBar1.Maximum = dtStock.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Stock & sales Transaction..."
        System.Windows.Forms.Application.DoEvents()
        Dim StkSaleData As StringBuilder = New StringBuilder
        StkSaleData.Clear()

        ' The header names eighteen columns, and each T line below has eighteen fields.
        strproddata = "RECORD_TYPE|Prod_Code|PRODUCT_IUC|IMS_COMPANY_CODE|PRODUCT_NAME|BATCH_NUMBER|EXPIRY_DATE|OPENING_STOCK|GOODS_RECEIVED|GOODS_RECEIVED_FREE|PURCHASE_RETURN|PURCHASE_RETURN_FREE|SECONDARY_SALES|SECONDARY_SALES_FREE|SALES_RETURN|SALES_RETURN_FREE |ADJUSTMENTS|CLOSING_STOCK"
        StkSaleData.AppendLine(strproddata)

        Dim RECORDTYPES As String = "", sPROD_CODE As String = "", sPRODUCT_IUC As String = "", sCOMPANY_CODE As String = ""
        Dim sPRODUCT_NAME As String = "", sBATCH_NUMBER As String = "", sEXPIRY_DATE As String = "", sOPENING_STOCK As String = ""
        Dim sGOODS_RECEIVED As String = "", sGOODS_RECEIVED_FREE As String = "", sPURCHASE_RETURN As String = ""
        Dim sPURCHASE_RETURN_FREE As String = "", sSECONDARY_SALES As String = "", sSECONDARY_SALES_FREE As String = ""
        Dim sSALES_RETURN As String = "", sSALES_RETURN_FREE As String = "", sADJUSTMENTS As String = "", sCLOSING_STOCK As String = ""

        varSaleRow = 0

        mpWriteToTextFile(strLogFileIms11, "Stock & sales Transaction", 1)

        ' Writes one T line per opening-stock row selected earlier.
        Do While varSaleRow < dtStock.Rows.Count
            mpWriteToTextFile(strLogFileIms11, "Stock & sales Transaction Row:" & varSaleRow + 1, 1)

            Wait.ProgressBar1.Value = varSaleRow

            RECORDTYPES = "T"

            sPROD_CODE = LTrim(Str(dtStock.Rows(varSaleRow)("pno1").ToString))

            Mytable8_.MoveFirst()
            ' The pno1 text goes into the criteria directly, without Val.
            Mytable8_.Find("pno1=" & sPROD_CODE)

            sCOMPANY_CODE = LTrim(Str(Mytable8_.Fields("company").Value))

            sPRODUCT_NAME = Mytable8_.Fields("pname").Value
            sBATCH_NUMBER = dtStock.Rows(varSaleRow)("batchno").ToString

            ' Expiry here is MM/yyyy, like the M file, unlike the separator-free MMyyyy of the S
            ' file.
            If IsDBNull(dtStock.Rows(varSaleRow)("expdate")) Then
                sEXPIRY_DATE = ""
            Else
                sEXPIRY_DATE = Format(dtStock.Rows(varSaleRow)("expdate"), "MM/yyyy")
            End If

            ' A null quantity gives an empty field.
            sOPENING_STOCK = dtStock.Rows(varSaleRow)("quantity").ToString

            ' Only product, company, name, batch, expiry and opening stock are filled. PRODUCT_IUC
            ' and every movement and closing column stay empty in each T line.
            sGOODS_RECEIVED = ""

            sGOODS_RECEIVED_FREE = ""

            sPURCHASE_RETURN = ""

            sPURCHASE_RETURN_FREE = ""

            STRKVST = "T" & "|" & sPROD_CODE & "|" & sPRODUCT_IUC & "|" & sCOMPANY_CODE & "|" & sPRODUCT_NAME & "|" & sBATCH_NUMBER & "|" & sEXPIRY_DATE & "|" & sOPENING_STOCK & "|" & sGOODS_RECEIVED & "|" & sGOODS_RECEIVED_FREE & "|" & sPURCHASE_RETURN & "|" & sPURCHASE_RETURN_FREE & "|" & sSECONDARY_SALES & "|" & sSECONDARY_SALES_FREE & "|" & sSALES_RETURN & "|" & sSALES_RETURN_FREE & "|" & sADJUSTMENTS & "|" & sCLOSING_STOCK

            StkSaleData.AppendLine(STRKVST)

            varSaleRow = varSaleRow + 1

        Loop

        ' True appends the T lines after the H record written above.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & textPSaleMent, StkSaleData.ToString, True)

        ' An empty answer, including Cancel, puts the zip in WArea.
        strDefaultTarget = InputBox("Enter Target ", "", "")
        If strDefaultTarget = "" Then
            targetPath = WArea
        Else
            targetPath = strDefaultTarget
        End If

        ' The zip name is the stockist code plus the shared suffix with no letter prefix; for
        ' example, X7034 becomes X7034.zip in the target folder.
        targetZipFile = targetPath & "\" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        acctd = "p" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        scodetd = "s" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        custcode = "c" & stkcode & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

        Dim zip1 As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile
        ' The five .txt files this run wrote are taken. Entries are stored at the archive root
        ' with no folder path.
        Dim strFileList() As String = {WArea & "\" & textTCustomer, WArea & "\" & textPMaster, WArea & "\" & textTStock, WArea & "\" & textTStockist, WArea & "\" & textPSaleMent}

        ' Each of the five paths is added in this order: customer, product, sales and returns,
        ' sale lines, header plus stock.
        For Each File1 As String In strFileList
            zip1.AddFile(File1, "")

        Next
        ' The extension is added unless .ZIP appears anywhere in the path, compared upper-cased. A
        ' folder name containing .zip therefore also suppresses it.
        If targetZipFile.ToUpper.Contains(".ZIP") = False Then
            targetZipFile = targetZipFile & ".zip"
        End If
        zip1.Save(targetZipFile)
        zip1.Dispose()

        ' f stays 0 unless the saved file exists, and that choice picks the message below.
        If System.IO.File.Exists(targetZipFile) = True Then
            f = 1
        End If

        If f <> 0 Then
            MsgBox("!! Back Up Completed !!", MsgBoxStyle.OkOnly)
        Else
            MsgBox("!! Back Up Not Completed !!", MsgBoxStyle.OkOnly)
        End If

        ' This message appears after either outcome.
        MsgBox("Import Completed", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)

        Wait.Close()

        Exit Sub
err_:
        ' A missing log file is written with 0, as on the first write; otherwise the entry is
        ' added with 1.
        If System.IO.File.Exists(strLogFileIms11) = True Then
            mpWriteToTextFile(strLogFileIms11, Err.Description & " " & Err.Number, 1)
        Else
            mpWriteToTextFile(strLogFileIms11, Err.Description & " " & Err.Number, 0)
        End If
        ' Resume Next returns to the statement after the one that failed, so the routine runs
        ' through every remaining stage to its end.
        Resume Next

    End Sub
End Module
