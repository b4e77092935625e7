' Exports one accounting period's parties, products, sale lines and sales returns into four dBASE
' files named for a stockist code, then packs them into a zip. The single routine asks for
' confirmation, reads the period from Mytable1000_, records the stockist code and window in
' Mytable307_, and copies empty template tables to per-run file names. The export continues only
' if the company name matches a stockist entry. It then reads the source rows through G_DtoleCon
' and writes them row by row into the copies through dbfcon. A progress form tracks each pass, and
' a text log records each row before it is processed.
Imports ADODB
Imports System.IO
Imports System.Data.OleDb
Partial Module clsConvert
    Public Sub OpenTableIMS_DtOleDbAll_dbf_G05072019()
        ' Any run-time error jumps to ErrFile1, which logs it, shows it and stops the export, so
        ' no completion is reported for rows that were not written.
        On Error GoTo ErrFile1
        Dim mpErrFile As String
        mpErrFile = WArea & "/operation/ImsError.txt"
        ' Mode 0 is used for this first write of a run, and every later step writes with 1. Each
        ' loop logs a row marker before touching the row, so after a failure the last marker in
        ' the log names the row that was being processed.
        mpWriteToTextFile(mpErrFile, "IMS Started", 0)

        Dim tarfolder, zipfilenames, system_name As String
        Dim chkflag As Integer

        Dim tbl_party, tbl_product, tbl_sale, tbl_sr As New DataTable
        Dim sql_party, sql_product, sql_sale, stk_qry As String
        sql_party = String.Empty
        sql_product = String.Empty
        sql_sale = String.Empty
        stk_qry = String.Empty

        ' DefaultButton2 makes No the default answer. Answering No leaves before anything is read
        ' or written.
        Dim res = MsgBox("Insert  Data", MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2)
        If res = MsgBoxResult.No Then
            Exit Sub
        End If
        ' The window is widened by one day on each side of the configured year. cdt1 and cdt2 are
        ' module-level values, and every later filter and file name uses whatever they hold after
        ' the dialog closes.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        Dialog.ShowDialog()

        ' A period ending after the fixed cutoff stops the run silently, with no message and no
        ' files touched.
        If cdt2 > CDate("31/07/2019") Then Exit Sub

        Dim ims_folder, ims_batch As String
        ims_folder = WArea
        ims_batch = ""

        ' The first stored batchno is offered as the default stockist code. When Mytable307_ is
        ' empty the prompt starts blank.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            ims_batch = Mytable307_.Fields("batchno").Value
        End If

        ' InputBox returns an empty string on Cancel, so cancelling or clearing the box ends the
        ' run before anything is written.
        ims_batch = InputBox("Enter Stockist Code", "", ims_batch)
        If ims_batch = "" Then
            Exit Sub
        End If

        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveLast()
        End If
        ' A record of the code and the widened window is saved before any file work. It stays even
        ' if the run later stops on an error or the stockist is not matched.
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = ims_batch
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        Dim str_productname, str_Saleheader, str_SaleDetail, tb_SrHeader As String
        ' Each name is a prefix letter, the stockist code, the two-digit month of cdt1 and the
        ' fourth character of its four-digit year. For code AB12, month 03 and a year ending in 9,
        ' the names are pAB12039, sAB12039, cAB12039 and mAB12039.
        str_productname = "p" & ims_batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        str_SaleDetail = "s" & ims_batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        str_Saleheader = "c" & ims_batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        tb_SrHeader = "m" & ims_batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

        ' Output left from an earlier run with the same code and month is removed, so each run
        ' writes into fresh copies of the templates.
        If System.IO.File.Exists(WArea & "\" & str_productname & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & str_productname & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & str_SaleDetail & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & str_SaleDetail & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & str_Saleheader & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & str_Saleheader & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & tb_SrHeader & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & tb_SrHeader & ".dbf")
        End If
        ' The templates p, s, c and m in WArea supply the table structure. A missing template
        ' raises an error that goes to the handler.
        FileCopy(WArea & "\p.dbf", WArea & "\" & str_productname & ".dbf")
        FileCopy(WArea & "\s.dbf", WArea & "\" & str_SaleDetail & ".dbf")
        FileCopy(WArea & "\c.dbf", WArea & "\" & str_Saleheader & ".dbf")
        FileCopy(WArea & "\m.dbf", WArea & "\" & tb_SrHeader & ".dbf")

        Dim pcmd As New System.Data.OleDb.OleDbCommand
        Dim prcmd As New System.Data.OleDb.OleDbCommand
        Dim scmd As New System.Data.OleDb.OleDbCommand
        Dim mcmd As New System.Data.OleDb.OleDbCommand
        Dim cmdtxt As String = ""
        Dim sHeader As String = ""
        Dim sdetail As String = ""
        Dim mrheader As String = ""
        pcmd = New System.Data.OleDb.OleDbCommand
        prcmd = New System.Data.OleDb.OleDbCommand
        scmd = New System.Data.OleDb.OleDbCommand
        mcmd = New System.Data.OleDb.OleDbCommand
        ' system_name comes from the first Mytable1000_ record. With no records it stays unset,
        ' and the search below runs against that value.
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            system_name = Mytable1000_.Fields("name").Value
        End If
        ' The array has slots 0 to 200. Slot 0 and everything after 91 are left empty.
        Dim ImsHighRateStk() As Object = New Object(200) {}
        ImsHighRateStk(1) = "STOCKIST 01"
        ImsHighRateStk(2) = "STOCKIST 02"
        ImsHighRateStk(3) = "STOCKIST 03"
        ImsHighRateStk(4) = "STOCKIST 04"
        ImsHighRateStk(5) = "STOCKIST 05"
        ImsHighRateStk(6) = "STOCKIST 06"
        ImsHighRateStk(7) = "STOCKIST 07"
        ImsHighRateStk(8) = "STOCKIST 08"
        ImsHighRateStk(9) = "STOCKIST 09"
        ImsHighRateStk(10) = "STOCKIST 10"
        ImsHighRateStk(11) = "STOCKIST 11"
        ImsHighRateStk(12) = "STOCKIST 12"
        ImsHighRateStk(13) = "STOCKIST 13"
        ImsHighRateStk(14) = "STOCKIST 14"
        ImsHighRateStk(15) = "STOCKIST 15"
        ImsHighRateStk(16) = "STOCKIST 16"
        ImsHighRateStk(17) = "STOCKIST 17"
        ImsHighRateStk(18) = "STOCKIST 18"
        ImsHighRateStk(19) = "STOCKIST 19"
        ImsHighRateStk(20) = "STOCKIST 20"
        ImsHighRateStk(21) = "STOCKIST 21"
        ImsHighRateStk(22) = "STOCKIST 22"
        ImsHighRateStk(23) = "STOCKIST 23"
        ImsHighRateStk(24) = "STOCKIST 24"
        ImsHighRateStk(25) = "STOCKIST 25"
        ImsHighRateStk(26) = "STOCKIST 26"
        ImsHighRateStk(27) = "STOCKIST 27"
        ImsHighRateStk(28) = "STOCKIST 28"
        ImsHighRateStk(29) = "STOCKIST 29"
        ImsHighRateStk(30) = "STOCKIST 30"
        ImsHighRateStk(31) = "STOCKIST 31"
        ImsHighRateStk(32) = "STOCKIST 32"
        ImsHighRateStk(33) = "STOCKIST 33"
        ImsHighRateStk(34) = "STOCKIST 34"
        ImsHighRateStk(35) = "STOCKIST 35"
        ImsHighRateStk(36) = "STOCKIST 36"
        ImsHighRateStk(37) = "STOCKIST 37"
        ImsHighRateStk(38) = "STOCKIST 38"
        ImsHighRateStk(39) = "STOCKIST 39"
        ImsHighRateStk(40) = "STOCKIST 40"
        ImsHighRateStk(41) = "STOCKIST 41"
        ImsHighRateStk(42) = "STOCKIST 42"
        ImsHighRateStk(43) = "STOCKIST 43"
        ImsHighRateStk(44) = "STOCKIST 44"
        ImsHighRateStk(45) = "STOCKIST 45"
        ImsHighRateStk(46) = "STOCKIST 46"
        ImsHighRateStk(47) = "STOCKIST 47"
        ImsHighRateStk(48) = "STOCKIST 48"
        ImsHighRateStk(49) = "STOCKIST 49"
        ImsHighRateStk(50) = "STOCKIST 50"
        ImsHighRateStk(51) = "STOCKIST 51"
        ImsHighRateStk(52) = "STOCKIST 52"
        ImsHighRateStk(53) = "STOCKIST 53"
        ImsHighRateStk(54) = "STOCKIST 54"
        ImsHighRateStk(55) = "STOCKIST 55"
        ImsHighRateStk(56) = "STOCKIST 56"
        ImsHighRateStk(57) = "STOCKIST 57"
        ImsHighRateStk(58) = "STOCKIST 58"
        ImsHighRateStk(59) = "STOCKIST 59"
        ImsHighRateStk(60) = "STOCKIST 60"
        ImsHighRateStk(61) = "STOCKIST 61"
        ImsHighRateStk(62) = "STOCKIST 62"
        ImsHighRateStk(63) = "STOCKIST 63"
        ImsHighRateStk(64) = "STOCKIST 64"
        ImsHighRateStk(65) = "STOCKIST 65"
        ImsHighRateStk(66) = "STOCKIST 66"
        ImsHighRateStk(67) = "STOCKIST 67"
        ImsHighRateStk(68) = "STOCKIST 68"
        ImsHighRateStk(69) = "STOCKIST 69"
        ImsHighRateStk(70) = "STOCKIST 70"
        ImsHighRateStk(71) = "STOCKIST 71"
        ImsHighRateStk(72) = "STOCKIST 72"
        ImsHighRateStk(73) = "STOCKIST 73"
        ImsHighRateStk(74) = "STOCKIST 74"
        ImsHighRateStk(75) = "STOCKIST 75"
        ImsHighRateStk(76) = "STOCKIST 76"
        ImsHighRateStk(77) = "STOCKIST 77"
        ImsHighRateStk(78) = "STOCKIST 78"
        ImsHighRateStk(79) = "STOCKIST 79"
        ImsHighRateStk(80) = "STOCKIST 80"
        ImsHighRateStk(81) = "STOCKIST 81"
        ImsHighRateStk(82) = "STOCKIST 82"
        ImsHighRateStk(83) = "STOCKIST 83"
        ImsHighRateStk(84) = "STOCKIST 84"
        ImsHighRateStk(85) = "STOCKIST 85"
        ImsHighRateStk(86) = "STOCKIST 86"
        ImsHighRateStk(87) = "STOCKIST 87"
        ImsHighRateStk(88) = "STOCKIST 88"
        ImsHighRateStk(89) = "STOCKIST 89"
        ImsHighRateStk(90) = "STOCKIST 90"
        ImsHighRateStk(91) = "STOCKIST 91"
        Dim tempx, selectedstockist As String
        Dim findx As Boolean, kx As Integer
        tempx = system_name
        ' The loop stops at the first entry for which SK_FindString returns True. If no entry
        ' matches, findx holds the False of the last check.
        For kx = 1 To 90
            findx = SK_FindString(ImsHighRateStk(kx), tempx)
            If findx = True Then Exit For
        Next kx


        ' Without a match nothing is queried or exported. The Mytable307_ record and the copied
        ' templates from above remain, and no message is shown.
        If findx = True Then

            ' cdt1 and cdt2 are formatted directly as MM-dd-yyyy for the # date literals, so the
            ' machine's short-date format does not affect the filter dates.
            sql_party = "Select party.* from party where pcode In (Select sale.pcode from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# And #" & Format(cdt2, "MM-dd-yyyy") & "#)"
            ' Parties are limited to those with a sale invoice dated inside the window. BETWEEN
            ' includes both ends, so the one-day widening above also pulls in invoices on the day
            ' before and after the year.
            tbl_party = mpReturnDatatable(sql_party, G_DtoleCon)
            ' Products are limited to those appearing on sale detail lines of invoices dated
            ' inside the window, each product at most once.
            sql_product = "Select product.* from product where pno1 In (Select saledetail.pno1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# And #" & Format(cdt2, "MM-dd-yyyy") & "#))"
            tbl_product = mpReturnDatatable(sql_product, G_DtoleCon)
            sql_sale = "Select saledetail.* from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM-dd-yyyy") & "# And #" & Format(cdt2, "MM-dd-yyyy") & "#)"
            tbl_sale = mpReturnDatatable(sql_sale, G_DtoleCon)
            ' Returns are chosen by credit note date rather than by the date of the invoice being
            ' returned.
            stk_qry = "Select creditdetail.* from creditdetail where creditno In (Select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM-dd-yyyy") & "# And #" & Format(cdt2, "MM-dd-yyyy") & "#)"
            tbl_sr = mpReturnDatatable(stk_qry, G_DtoleCon)
            Wait.Show()
            ' Maximum is set one above the row count so every Value assigned in the loop, 0 to
            ' count minus 1, stays in range, even when there are no rows.
            Wait.ProgressBar1.Maximum = tbl_party.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Parties..."
            ' DoEvents lets the Wait form repaint with the new caption before the long loop blocks
            ' the UI thread.
            Application.DoEvents()
            Dim i_ As Integer = 0
            mpWriteToTextFile(mpErrFile, "Party Insert", 1)
            Dim DL_NUMBER, GSTIN As String
            DL_NUMBER = ""
            GSTIN = ""
            Dim pdt As New DataTable
            pdt.Columns.Add("STK_CODE")
            pdt.Columns.Add("CUST_CODE")
            pdt.Columns.Add("CUST_NAME")
            pdt.Columns.Add("CUST_ADD")
            pdt.Columns.Add("cust_add1")
            pdt.Columns.Add("city")
            pdt.Columns.Add("state")
            pdt.Columns.Add("zip")
            pdt.Columns.Add("tel")
            pdt.Columns.Add("DL_Number")
            pdt.Columns.Add("GSTIN")
            Do While i_ < tbl_party.Rows.Count
                mpWriteToTextFile(mpErrFile, "Party Row:" & i_ + 1, 1)
                Wait.ProgressBar1.Value = i_
                ' Table names carry no folder, so each file name is resolved against dbfcon's data
                ' source. OleDb binds the question-mark placeholders by position, so the
                ' parameters below must be added in the column order listed here, whatever their
                ' names.
                cmdtxt = "insert into " & str_Saleheader & ".dbf(STK_CODE,CUST_CODE,CUST_NAME,CUST_ADD,cust_add1,city,state,zip,tel,DL_Number,GSTIN) values(?,?,?,?,?,?,?,?,?,?,?)"
                Using pcmd
                    Dim CUST_ADD As String = ""
                    Dim cust_add1 As String = ""
                    Dim city As String = ""
                    Dim state As String = ""
                    Dim zip As String
                    Dim tel As String = ""
                    ' The address lines are cut to 50 characters and the name to 30. The limits
                    ' are meant to keep values within the template column widths.
                    CUST_ADD = IIf(IsDBNull(tbl_party.Rows(i_).Item("address1")), "", tbl_party.Rows(i_).Item("address1").ToString)
                    If CUST_ADD.Length > 50 Then CUST_ADD = CUST_ADD.Substring(0, 50)
                    cust_add1 = IIf(IsDBNull(tbl_party.Rows(i_).Item("address2")), "", tbl_party.Rows(i_).Item("address2").ToString)
                    If cust_add1.Length > 50 Then cust_add1 = cust_add1.Substring(0, 50)
                    city = IIf(IsDBNull(tbl_party.Rows(i_).Item("city")), "", tbl_party.Rows(i_).Item("city").ToString)
                    state = IIf(IsDBNull(tbl_party.Rows(i_).Item("state")), "", tbl_party.Rows(i_).Item("state").ToString)
                    zip = IIf(IsDBNull(tbl_party.Rows(i_).Item("pincode")), "", tbl_party.Rows(i_).Item("pincode").ToString)
                    tel = IIf(IsDBNull(tbl_party.Rows(i_).Item("phone1")), "", tbl_party.Rows(i_).Item("phone1").ToString)
                    pcmd = New System.Data.OleDb.OleDbCommand(cmdtxt, dbfcon)
                    pcmd.Parameters.AddWithValue("@STK_CODE", ims_batch)
                    ' Str puts a leading space before non-negative numbers and LTrim removes it,
                    ' so a pcode of 125 is sent as "125". A pcode that is not numeric raises an
                    ' error that goes to the handler.
                    pcmd.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(tbl_party.Rows(i_).Item("pcode").ToString)))
                    pcmd.Parameters.AddWithValue("@CUST_NAME", Mid(tbl_party.Rows(i_).Item("pname").ToString, 1, 30))
                    pcmd.Parameters.AddWithValue("@CUST_ADD", CUST_ADD)
                    pcmd.Parameters.AddWithValue("@cust_add1", cust_add1)
                    pcmd.Parameters.AddWithValue("@city", city)
                    pcmd.Parameters.AddWithValue("@state", state)
                    pcmd.Parameters.AddWithValue("@zip", zip)
                    pcmd.Parameters.AddWithValue("@tel", tel)
                    ' DL_NUMBER and GSTIN are never assigned after initialisation, so these two
                    ' columns are written empty for every party.
                    pcmd.Parameters.AddWithValue("@dl_number", DL_NUMBER)
                    pcmd.Parameters.AddWithValue("@gstin", GSTIN)
                    pcmd.ExecuteNonQuery()
                    Dim r As DataRow = pdt.NewRow
                    r("STK_CODE") = ims_batch
                    r("CUST_CODE") = LTrim(Str(tbl_party.Rows(i_).Item("pcode").ToString))
                    r("CUST_NAME") = Mid(tbl_party.Rows(i_).Item("pname").ToString, 1, 30)
                    r("CUST_ADD") = CUST_ADD
                    r("cust_add1") = cust_add1
                    r("city") = city
                    r("state") = state
                    r("zip") = zip
                    r("tel") = tel
                    r("DL_Number") = DL_NUMBER
                    r("GSTIN") = GSTIN
                    pdt.Rows.Add(r)
                End Using
                i_ += 1
            Loop
            Wait.ProgressBar1.Maximum = tbl_product.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Products..."
            Application.DoEvents()
            i_ = 0
            mpWriteToTextFile(mpErrFile, "Product Insert", 1)
            ' Only mrp changes per product. The other five stay empty for every row.
            Dim pts, ptr, mrp, hsncode, gst, ims_iuc As String
            pts = "" : ptr = "" : mrp = "" : hsncode = "" : gst = "" : ims_iuc = ""
            Dim prdt As New DataTable
            prdt.Columns.Add("STK_CODE")
            prdt.Columns.Add("COMP_CODE")
            prdt.Columns.Add("COMP_NAME")
            prdt.Columns.Add("PROD_CODE")
            prdt.Columns.Add("PROD_NAME")
            prdt.Columns.Add("PACK_NAME")
            prdt.Columns.Add("PTS")
            prdt.Columns.Add("PTR")
            prdt.Columns.Add("MRP")
            prdt.Columns.Add("HSNCODE")
            prdt.Columns.Add("GST")
            prdt.Columns.Add("PRODUCT_IUC")
            Do While i_ < tbl_product.Rows.Count
                mpWriteToTextFile(mpErrFile, "Product Row:" & i_ + 1, 1)
                Wait.ProgressBar1.Value = i_
                ' Twelve columns and twelve placeholders. The last parameter is named @IMS_IUC but
                ' fills PRODUCT_IUC because binding is positional.
                sHeader = "insert into " & str_productname & ".dbf(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,PTS,PTR,MRP,HSNCODE,GST,PRODUCT_IUC) values(?,?,?,?,?,?,?,?,?,?,?,?)"
                Using prcmd
                    prcmd = New System.Data.OleDb.OleDbCommand(sHeader, dbfcon)
                    prcmd.Parameters.AddWithValue("@STK_CODE", ims_batch)
                    prcmd.Parameters.AddWithValue("@comp_CODE", LTrim(Str(tbl_product.Rows(i_).Item("company").ToString)))
                    ' Find searches forward from the current record, so the recordset is moved to
                    ' the first record before each lookup. With no match it sits at EOF and
                    ' reading pname raises an error that ends the export at the handler.
                    Mytable3_.MoveFirst()
                    ' Val turns the company code into a number for the unquoted criterion, so a
                    ' code of "007" searches pcode=7.
                    Mytable3_.Find("pcode=" & Val(tbl_product.Rows(i_).Item("company").ToString))
                    prcmd.Parameters.AddWithValue("@comp_NAME", Mytable3_.Fields("pname").Value)
                    prcmd.Parameters.AddWithValue("@prod_code", LTrim(Str(tbl_product.Rows(i_).Item("pno1").ToString)))
                    prcmd.Parameters.AddWithValue("@prod_name", tbl_product.Rows(i_).Item("pname").ToString)
                    ' The pack text joins the two pack numbers with an x, so pack1 10 and pack2 15
                    ' give "10x15".
                    prcmd.Parameters.AddWithValue("@pack_name", LTrim(Str(tbl_product.Rows(i_).Item("pack1").ToString)) & "x" & LTrim(Str(tbl_product.Rows(i_).Item("pack2").ToString)))
                    prcmd.Parameters.AddWithValue("@PTS", pts)
                    prcmd.Parameters.AddWithValue("@PTR", ptr)
                    prcmd.Parameters.AddWithValue("@MRP", mrp)
                    prcmd.Parameters.AddWithValue("@HSNCODE", hsncode)
                    prcmd.Parameters.AddWithValue("@GST", gst)
                    prcmd.Parameters.AddWithValue("@IMS_IUC", ims_iuc)
                    ' Stock rows are ordered by pno2 descending, and the MRP of the first row
                    ' returned is used. A product with no stock rows falls back to the MRP on its
                    ' product record.
                    Dim st As String = "select stock.mrp from  stock where pno1 = " & LTrim(Str(tbl_product.Rows(i_).Item("pno1").ToString)) & " order by pno2 desc"
                    Dim dtst As DataTable = mpReturnDatatable(st, G_DtoleCon)
                    If dtst.Rows.Count > 0 Then
                        mrp = dtst.Rows(0).Item("mrp").ToString
                    Else
                        mrp = tbl_product.Rows(i_).Item("mrp").ToString
                    End If
                    ' The value is replaced by name lookup while the parameter keeps its position,
                    ' so the chosen MRP still lands in the MRP column. Because mrp is carried over
                    ' from the previous product until reassigned here, this overwrite has to run
                    ' before ExecuteNonQuery.
                    prcmd.Parameters("@MRP").Value = mrp
                    prcmd.ExecuteNonQuery()
                    Dim r As DataRow = prdt.NewRow
                    r("STK_CODE") = ims_batch
                    r("COMP_CODE") = LTrim(Str(tbl_product.Rows(i_).Item("company").ToString))
                    r("COMP_NAME") = Mytable3_.Fields("pname").Value
                    r("PROD_CODE") = LTrim(Str(tbl_product.Rows(i_).Item("pno1").ToString))
                    r("PROD_NAME") = tbl_product.Rows(i_).Item("pname").ToString
                    r("PACK_NAME") = LTrim(Str(tbl_product.Rows(i_).Item("pack1").ToString)) & "x" & LTrim(Str(tbl_product.Rows(i_).Item("pack2").ToString))
                    r("PTS") = pts
                    r("PTR") = ptr
                    r("MRP") = mrp
                    r("HSNCODE") = hsncode
                    r("GST") = gst
                    r("PRODUCT_IUC") = ims_iuc
                    prdt.Rows.Add(r)
                End Using
                i_ += 1
            Loop

            Wait.ProgressBar1.Maximum = tbl_sale.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales..."
            Application.DoEvents()
            i_ = 0
            mpWriteToTextFile(mpErrFile, "Sale Insert", 1)
            Dim SALE, Purchase As String
            SALE = "" : Purchase = ""
            Dim sadt As New DataTable
            sadt.Columns.Add("COMP_CODE")
            sadt.Columns.Add("PROD_CODE")
            sadt.Columns.Add("TRAN_DATE")
            sadt.Columns.Add("INV_NUM")
            sadt.Columns.Add("BATCH_NUM")
            sadt.Columns.Add("EXP_DATE")
            sadt.Columns.Add("QTY")
            sadt.Columns.Add("FREE_UNITS")
            sadt.Columns.Add("DISCOUNTS")
            sadt.Columns.Add("SALE_PRICE")
            sadt.Columns.Add("GST")
            sadt.Columns.Add("TRAN_TYPE")
            Do While i_ < tbl_sale.Rows.Count
                mpWriteToTextFile(mpErrFile, "Sale Row:" & i_ + 1, 1)
                Wait.ProgressBar1.Value = i_
                ' Sale lines and the returns written later share this s-file. Tran_type separates
                ' them, with 0 for sales and "SR" for returns.
                sdetail = "insert into " & str_SaleDetail & ".dbf(COMP_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,GST,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Using scmd
                    scmd = New System.Data.OleDb.OleDbCommand(sdetail, dbfcon)
                    ' SALE is never assigned after initialisation, so COMP_CODE is empty on every
                    ' sale line.
                    scmd.Parameters.AddWithValue("@COMP_CODE", SALE)
                    Mytable5_.MoveFirst()
                    ' The invoice number is quoted for a text comparison. The header found
                    ' supplies the customer code and the invoice date. With no match the recordset
                    ' sits at EOF, and reading its fields raises an error that goes to the
                    ' handler.
                    Mytable5_.Find("invno='" & tbl_sale.Rows(i_).Item("invno").ToString & "'")
                    scmd.Parameters.AddWithValue("@cust_CODE", LTrim(Str(Mytable5_.Fields("pcode").Value)))
                    scmd.Parameters.AddWithValue("@prod_CODE", LTrim(Str(tbl_sale.Rows(i_).Item("pNO1").ToString)))
                    Dim sdt As String = ""
                    ' A header without an invoice date gives an empty tran_date instead of an
                    ' error. Other dates are written as two-digit day, month and year separated by
                    ' slashes.
                    sdt = If(IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
                    scmd.Parameters.AddWithValue("@tran_date", sdt)
                    scmd.Parameters.AddWithValue("@Inv_Num", tbl_sale.Rows(i_).Item("invno").ToString)
                    scmd.Parameters.AddWithValue("@Batch_Num", tbl_sale.Rows(i_).Item("batchno").ToString)
                    ' A null or blank expiry is sent as a database null. Any other value is
                    ' written as two-digit month followed by four-digit year with no separator,
                    ' six characters in all.
                    If Not IsDBNull(tbl_sale.Rows(i_).Item("expdate")) Then
                        If tbl_sale.Rows(i_).Item("expdate").ToString <> "" Then
                            scmd.Parameters.AddWithValue("@exp_date", Format(tbl_sale.Rows(i_).Item("expdate"), "MMyyyy"))
                        Else
                            scmd.Parameters.AddWithValue("@exp_date", System.DBNull.Value)
                        End If
                    Else
                        scmd.Parameters.AddWithValue("@exp_date", System.DBNull.Value)
                    End If
                    ' Quantities, discount and rate are sent as text, so the provider converts
                    ' them to the template column types.
                    scmd.Parameters.AddWithValue("@Qty", tbl_sale.Rows(i_).Item("quantity").ToString)
                    scmd.Parameters.AddWithValue("@Free_units", tbl_sale.Rows(i_).Item("freequantity").ToString)
                    scmd.Parameters.AddWithValue("@Discounts", tbl_sale.Rows(i_).Item("discountper").ToString)
                    scmd.Parameters.AddWithValue("@Sale_price", tbl_sale.Rows(i_).Item("rate").ToString)

                    scmd.Parameters.AddWithValue("@GST", tbl_sale.Rows(i_).Item("GST1").ToString)

                    Mytable70_.MoveFirst()
                    Mytable70_.Find("taxname='" & tbl_sale.Rows(i_).Item("taxper").ToString & "'")
                    scmd.Parameters.AddWithValue("@Tran_type", 0)
                    scmd.ExecuteNonQuery()
                    Dim r As DataRow = sadt.NewRow
                    r("COMP_CODE") = SALE
                    r("PROD_CODE") = Mytable3_.Fields("pname").Value
                    r("TRAN_DATE") = LTrim(Str(tbl_product.Rows(i_).Item("pno1").ToString))
                    r("INV_NUM") = tbl_product.Rows(i_).Item("pname").ToString
                    r("BATCH_NUM") = LTrim(Str(tbl_product.Rows(i_).Item("pack1").ToString)) & "x" & LTrim(Str(tbl_product.Rows(i_).Item("pack2").ToString))
                    r("EXP_DATE") = pts
                    r("QTY") = ptr
                    r("FREE_UNITS") = mrp
                    r("DISCOUNTS") = hsncode
                    r("SALE_PRICE") = gst
                    r("GST") = ims_iuc
                    r("TRAN_TYPE") = ims_iuc
                    sadt.Rows.Add(r)
                End Using
                i_ += 1
            Loop

            Wait.ProgressBar1.Maximum = tbl_sr.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Return..."
            Application.DoEvents()
            i_ = 0
            mpWriteToTextFile(mpErrFile, "Sales Return Insert", 1)
            Do While i_ < tbl_sr.Rows.Count
                mpWriteToTextFile(mpErrFile, "Sales Return Row:" & i_ + 1, 1)
                Wait.ProgressBar1.Value = i_
                Using scmd
                    ' Returns fill STK_CODE with the stockist code where sales lines fill
                    ' COMP_CODE, and Sale_Tax where sales lines fill GST. The other columns line
                    ' up with the sale insert.
                    sdetail = "insert into " & str_SaleDetail & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    scmd = New System.Data.OleDb.OleDbCommand(sdetail, dbfcon)
                    scmd.Parameters.AddWithValue("@STK_CODE", ims_batch)
                    ' RetInvno links a return to the original sale invoice. When it is blank, the
                    ' customer code and transaction date are written empty.
                    Dim sr_invno As String = tbl_sr.Rows(i_).Item("RetInvno").ToString
                    Dim sr_date As String = ""
                    If sr_invno <> "" Then
                        ' The text is upper-cased first, so any casing of the SALE- prefix is
                        ' stripped. For example "sale-123" becomes "123". The rest of the invoice
                        ' number is compared in upper case.
                        sr_invno = Replace(sr_invno.ToUpper, "SALE-", "")
                        Mytable5_.MoveFirst()
                        Mytable5_.Find("invno='" & sr_invno & "'")
                        scmd.Parameters.AddWithValue("@cust_CODE", LTrim(Str(Mytable5_.Fields("pcode").Value)))
                        ' The return is dated with the original invoice's date, in the same
                        ' two-digit year format as sale lines.
                        sr_date = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy")
                    Else
                        scmd.Parameters.AddWithValue("@cust_CODE", "")
                    End If

                    scmd.Parameters.AddWithValue("@prod_CODE", LTrim(Str(tbl_sr.Rows(i_).Item("pNO1").ToString)))
                    scmd.Parameters.AddWithValue("@tran_date", sr_date)
                    scmd.Parameters.AddWithValue("@Inv_Num", tbl_sr.Rows(i_).Item("creditno").ToString)
                    scmd.Parameters.AddWithValue("@Batch_Num", tbl_sr.Rows(i_).Item("batchno").ToString)
                    If Not IsDBNull(tbl_sr.Rows(i_).Item("expdate")) Then
                        If tbl_sr.Rows(i_).Item("expdate").ToString <> "" Then
                            scmd.Parameters.AddWithValue("@exp_date", Format(tbl_sr.Rows(i_).Item("expdate"), "MMyyyy"))
                        Else
                            scmd.Parameters.AddWithValue("@exp_date", System.DBNull.Value)
                        End If
                    Else
                        scmd.Parameters.AddWithValue("@exp_date", System.DBNull.Value)
                    End If
                    scmd.Parameters.AddWithValue("@Qty", tbl_sr.Rows(i_).Item("quantity").ToString)
                    scmd.Parameters.AddWithValue("@Free_units", tbl_sr.Rows(i_).Item("quantityfree").ToString)
                    scmd.Parameters.AddWithValue("@Discounts", tbl_sr.Rows(i_).Item("discountper").ToString)
                    scmd.Parameters.AddWithValue("@Sale_price", tbl_sr.Rows(i_).Item("rate1").ToString)
                    Mytable70_.MoveFirst()
                    ' The tax record is found by the return's taxtype, and its percent becomes
                    ' Sale_Tax. A taxtype with no matching record raises an error that goes to the
                    ' handler.
                    Mytable70_.Find("taxname='" & tbl_sr.Rows(i_).Item("taxtype").ToString & "'")
                    scmd.Parameters.AddWithValue("@Sale_Tax", Mytable70_.Fields("percent").Value)
                    scmd.Parameters.AddWithValue("@Tran_type", "SR")
                    scmd.ExecuteNonQuery()
                End Using
                i_ += 1
            Loop
            ' The sale detail rows are read a second time to fill the m-file, which holds product,
            ' company and pricing detail for each sale line.
            Wait.ProgressBar1.Maximum = tbl_sale.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting M Sales..."
            Application.DoEvents()
            i_ = 0
            mpWriteToTextFile(mpErrFile, "M Sales Insert", 1)
            Do While i_ < tbl_sale.Rows.Count
                mpWriteToTextFile(mpErrFile, "M Sales Row:" & i_ + 1, 1)
                Wait.ProgressBar1.Value = i_
                Using mcmd
                    ' Sixteen columns and sixteen placeholders, bound by position like the other
                    ' inserts.
                    mrheader = "insert into " & tb_SrHeader & ".dbf(STK_CODE,Inv_No,inv_date,prod_CODE,prod_name,pack_size,comp_name,comp_code,BatchNum,expdate,pts,ptr,mrp,mrp_incvat,ptr_incvat,vat_value) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    mcmd = New System.Data.OleDb.OleDbCommand(mrheader, dbfcon)
                    mcmd.Parameters.AddWithValue("@STK_CODE", ims_batch)
                    mcmd.Parameters.AddWithValue("@Inv_No", tbl_sale.Rows(i_).Item("invno"))
                    Mytable5_.MoveFirst()
                    Mytable5_.Find("invno='" & tbl_sale.Rows(i_).Item("invno").ToString & "'")
                    ' This file gets a four-digit year, unlike the two-digit year used for the
                    ' same invoice date in the s-file.
                    mcmd.Parameters.AddWithValue("@inv_date", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yyyy"))
                    mcmd.Parameters.AddWithValue("@prod_CODE", LTrim(Str(tbl_sale.Rows(i_).Item("pNO1").ToString)))
                    Mytable8_.MoveFirst()
                    ' Product name and pack come from the product master record, not from the sale
                    ' line. The pack separator here is an upper-case X.
                    Mytable8_.Find("pno1=" & Val(tbl_sale.Rows(i_).Item("pNO1").ToString))
                    mcmd.Parameters.AddWithValue("@prod_name", Mytable8_.Fields("pname").Value)
                    mcmd.Parameters.AddWithValue("@pack_size", LTrim(Str(Mytable8_.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8_.Fields("pack2").Value)))
                    Mytable3_.MoveFirst()
                    ' The company is looked up through the product record's company field, and
                    ' both its name and its pcode are written.
                    Mytable3_.Find("pcode=" & Val(Mytable8_.Fields("company").Value))
                    mcmd.Parameters.AddWithValue("@comp_name", Mytable3_.Fields("pname").Value)
                    mcmd.Parameters.AddWithValue("@comp_code", Mytable3_.Fields("pcode").Value)
                    mcmd.Parameters.AddWithValue("@BatchNum", tbl_sale.Rows(i_).Item("batchno").ToString)
                    If Not IsDBNull(tbl_sale.Rows(i_).Item("expdate")) Then
                        If tbl_sale.Rows(i_).Item("expdate").ToString <> "" Then
                            ' The expiry here keeps a slash between month and year, unlike the
                            ' s-file's six-digit form.
                            mcmd.Parameters.AddWithValue("@expdate", Format(tbl_sale.Rows(i_).Item("expdate"), "MM/yyyy"))
                        Else
                            mcmd.Parameters.AddWithValue("@expdate", System.DBNull.Value)
                        End If
                    Else
                        mcmd.Parameters.AddWithValue("@expdate", System.DBNull.Value)
                    End If
                    Dim dtstock As DataTable
                    ' Single quotes in the batch number are doubled so they fit inside the quoted
                    ' SQL literal. When no stock row matches this product and batch, reading
                    ' Rows(0) raises an error that ends the export at the handler.
                    dtstock = mpReturnDatatable("select stock.purchaserate from stock where pno1=" & LTrim(Str(tbl_sale.Rows(i_).Item("pNO1").ToString)) & " and batchno='" & Replace(tbl_sale.Rows(i_).Item("batchno").ToString, "'", "''") & "'", G_DtoleCon)
                    ' pts is the purchase rate of the first stock row for this product and batch.
                    ' ptr and mrp are taken from the sale line itself.
                    mcmd.Parameters.AddWithValue("@pts", dtstock.Rows(0).Item("purchaserate").ToString)
                    mcmd.Parameters.AddWithValue("@ptr", tbl_sale.Rows(i_).Item("rate").ToString)
                    mcmd.Parameters.AddWithValue("@mrp", tbl_sale.Rows(i_).Item("mrp").ToString)
                    Mytable70_.MoveFirst()
                    Mytable70_.Find("taxname='" & tbl_sale.Rows(i_).Item("taxper").ToString & "'")
                    ' A taxonrate of 3 marks the MRP as tax-inclusive. Every other value gives N
                    ' for both flags, and ptr_incvat is N in either case.
                    If Mytable70_.Fields("taxonrate").Value = 3 Then
                        mcmd.Parameters.AddWithValue("@mrp_incvat", "Y")
                        mcmd.Parameters.AddWithValue("@ptr_incvat", "N")
                    Else
                        mcmd.Parameters.AddWithValue("@mrp_incvat", "N")
                        mcmd.Parameters.AddWithValue("@ptr_incvat", "N")
                    End If

                    ' vat_value is the percent of the tax record found by the sale line's taxper.
                    mcmd.Parameters.AddWithValue("@vat_value", Mytable70_.Fields("percent").Value)
                    mcmd.ExecuteNonQuery()
                End Using
                i_ += 1
            Loop
            ' A blank entry or Cancel saves the zip in WArea. Any other text is used as the folder
            ' unchanged.
            tarfolder = InputBox("Enter Target ", "", "")
            If tarfolder = "" Then
                selectedstockist = WArea
            Else
                selectedstockist = tarfolder
            End If
            ' The zip name is the stockist code, month and year digit without a prefix letter, so
            ' code AB12 gives AB12039 in the chosen folder.
            zipfilenames = selectedstockist & "\" & ims_batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

            ' These are rebuilt from the same code and cdt1, so they equal the names of the files
            ' written above. tb_SrHeader was never changed and is used as is.
            str_productname = "p" & ims_batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
            str_SaleDetail = "s" & ims_batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
            str_Saleheader = "c" & ims_batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

            Dim zp As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile

            ' The four output files of this run go into the zip. Files go in at the archive root.
            Dim fileEntries As String() = {WArea & "\" & str_productname & ".dbf", WArea & "\" & str_SaleDetail & ".dbf", WArea & "\" & str_Saleheader & ".dbf", WArea & "\" & tb_SrHeader & ".dbf"}

            For Each fileName As String In fileEntries
                zp.AddFile(fileName, "")
            Next
            ' .zip is appended unless the path already contains .zip in any letter case anywhere,
            ' including in the folder part.
            If Not zipfilenames.ToUpper.Contains(".ZIP") Then
                zipfilenames = zipfilenames & ".zip"
            End If
            ' Save writes the archive to disk. Dispose then releases the ZipFile before the file
            ' is checked.
            zp.Save(zipfilenames)
            zp.Dispose()

            ' chkflag starts at 0 and becomes 1 only when the zip file is found on disk, so the
            ' message reports whether the save left a file behind.
            If System.IO.File.Exists(zipfilenames) Then chkflag = 1
            If chkflag = 1 Then
                MsgBox("!! Back Up Completed !!")
            Else
                MsgBox("!! Back Up Not Completed !!")
            End If

            ' This message appears after either backup message, whether or not the zip was found.
            MsgBox("Import Completed", MsgBoxStyle.Information)

            Wait.Close()
        End If
        ' Exit Sub keeps the normal path from falling into the error handler below.
        Exit Sub
ErrFile1:

        ' The handler writes with mode 1 when the log already exists and mode 0 otherwise. The
        ' error text and number follow the last row marker.
        If System.IO.File.Exists(mpErrFile) Then
            mpWriteToTextFile(mpErrFile, Err.Description & " " & Err.Number, 1)
        Else
            mpWriteToTextFile(mpErrFile, Err.Description & " " & Err.Number, 0)

        End If
        ' The error is shown and the progress form closed. Nothing written to the dBASE files
        ' before the error is undone, and no zip is made.
        MsgBox(Err.Description)
        Wait.Close()

    End Sub

End Module
