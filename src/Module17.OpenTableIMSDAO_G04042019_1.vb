Imports DAO

Partial Module Module17

    ''' <summary>
    ''' Copies four template .dbf files (p, s, c, m) to names built from the stockist code and start
    ''' month, and records that code in Mytable307. Only when the firm name matches a listed client
    ''' does it fill those files from the sales, product, party and credit tables, and then zip
    ''' them.
    ''' </summary>
    Public Sub OpenTableIMSDAO_G04042019_1()
        ' Any statement that fails is skipped and the next one runs, so the method never stops on
        ' an error.
        On Error Resume Next
        Dim PostSynch As Boolean
        Dim mytable301, mytable3011, Mytable3012 As Object
        Dim mytable3013 As Recordset
        Dim Ans As New MsgBoxResult
        Dim FileName, FileName1, FileName2, FileName3 As String
        Dim fileNo, vWArea As String
        Dim ListAdd As String
        ' The default button is No, so pressing Enter leaves before anything is read or written.
        Ans = MsgBox("Insert  Data", vbYesNo + vbInformation + vbDefaultButton2)
        If Ans = vbNo Then Exit Sub
        ' cdt1 and cdt2 are module-level values. The day subtracted here and the day added below
        ' widen the window that feeds the queries, the Mytable307 row and the file names.
        cdt1 = Mytable1000.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        ' Dialog is shown modally. The cutoff check after it uses the widened end date and returns
        ' before any table or file is changed.
        Dialog.ShowDialog()
        If cdt2 > CDate("31/07/2019") Then Exit Sub
        vWArea = WArea
        ' The batchno of the first Mytable307 row is offered as the default stockist code.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            fileNo = Mytable307.Fields("batchno").Value
        End If
        fileNo = InputBox("Enter Stockist Code", "", fileNo)
        ' An empty reply or Cancel exits before any file is copied.
        If fileNo = "" Then Exit Sub
        ' A new row holding the code and the day-month-year window is appended. Earlier rows stay
        ' in the table, so the first row, not this one, is the next default.
        If Mytable307.RecordCount > 0 Then Mytable307.MoveLast()
        Mytable307.AddNew()
        Mytable307.Fields("batchno").Value = fileNo
        Mytable307.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307.Update()

        ' Each name is a one-letter prefix, the code, the two-digit start month and the fourth
        ' character of the year. For example, code 12, month 4 and year 2019 give p12049. Str puts
        ' a leading space before a positive year and LTrim removes it, so Mid(…, 4, 1) is the last
        ' digit of a four-digit year.
        FileName1 = "p" & fileNo & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        FileName2 = "s" & fileNo & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        FileName = "c" & fileNo & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        FileName3 = "m" & fileNo & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)

        ' Each template is copied to this run's name. FileCopy replaces an existing target, so a
        ' repeated run with the same code and month starts again from the template.
        FileCopy(WArea & "\p.dbf", WArea & "\" & FileName1 & ".dbf")
        FileCopy(WArea & "\s.dbf", WArea & "\" & FileName2 & ".dbf")
        FileCopy(WArea & "\c.dbf", WArea & "\" & FileName & ".dbf")
        FileCopy(WArea & "\m.dbf", WArea & "\" & FileName3 & ".dbf")
        Dim dbv As Object
        ' The folder is opened as a FoxPro 2.5 database, where each .dbf file is a table named
        ' after its file without the extension.
        dbv = DAODBEngine_definst.Workspaces(0).OpenDatabase(vWArea, False, False, "foxpro 2.5;")
        ' Parties go to the c table, products to p, sales and returns to s, and detailed sale
        ' lines to m.
        mytable3011 = dbv.OpenRecordset(FileName, RecordsetTypeEnum.dbOpenDynaset)
        Mytable3012 = dbv.OpenRecordset(FileName1, RecordsetTypeEnum.dbOpenDynaset)
        mytable301 = dbv.OpenRecordset(FileName2, RecordsetTypeEnum.dbOpenDynaset)
        mytable3013 = dbv.OpenRecordset(FileName3, RecordsetTypeEnum.dbOpenDynaset)
        ListAdd = Mytable1000.Fields("name").Value
        ' Only indexes 1 to 87 are filled, and the matching loop reads no other slot.
        Dim MyArr(200) As Object
        MyArr(1) = "CLIENT FIRM 01"
        MyArr(2) = "CLIENT FIRM 02"
        MyArr(3) = "CLIENT FIRM 03"
        MyArr(4) = "CLIENT FIRM 04"
        MyArr(5) = "CLIENT FIRM 05"
        MyArr(6) = "CLIENT FIRM 06"
        MyArr(7) = "CLIENT FIRM 07"
        MyArr(8) = "CLIENT FIRM 08"
        MyArr(9) = "CLIENT FIRM 09"
        MyArr(10) = "CLIENT FIRM 10"
        MyArr(11) = "CLIENT FIRM 11"
        MyArr(12) = "CLIENT FIRM 12"
        MyArr(13) = "CLIENT FIRM 13"
        MyArr(14) = "CLIENT FIRM 14"
        MyArr(15) = "CLIENT FIRM 15"
        MyArr(16) = "CLIENT FIRM 16"
        MyArr(17) = "CLIENT FIRM 17"
        MyArr(18) = "CLIENT FIRM 18"
        MyArr(19) = "CLIENT FIRM 19"
        MyArr(20) = "CLIENT FIRM 20"
        MyArr(21) = "CLIENT FIRM 21"
        MyArr(22) = "CLIENT FIRM 22"
        MyArr(23) = "CLIENT FIRM 23"
        MyArr(24) = "CLIENT FIRM 24"
        MyArr(25) = "CLIENT FIRM 25"
        MyArr(26) = "CLIENT FIRM 26"
        MyArr(27) = "CLIENT FIRM 27"
        MyArr(28) = "CLIENT FIRM 28"
        MyArr(29) = "CLIENT FIRM 29"
        MyArr(30) = "CLIENT FIRM 30"
        MyArr(31) = "CLIENT FIRM 31"
        MyArr(32) = "CLIENT FIRM 32"
        MyArr(33) = "CLIENT FIRM 33"
        MyArr(34) = "CLIENT FIRM 34"
        MyArr(35) = "CLIENT FIRM 35"
        MyArr(36) = "CLIENT FIRM 36"
        MyArr(37) = "CLIENT FIRM 37"
        MyArr(38) = "CLIENT FIRM 38"
        MyArr(39) = "CLIENT FIRM 39"
        MyArr(40) = "CLIENT FIRM 40"
        MyArr(41) = "CLIENT FIRM 41"
        MyArr(42) = "CLIENT FIRM 42"
        MyArr(43) = "CLIENT FIRM 43"
        MyArr(44) = "CLIENT FIRM 44"
        MyArr(45) = "CLIENT FIRM 45"
        MyArr(46) = "CLIENT FIRM 46"
        MyArr(47) = "CLIENT FIRM 47"
        MyArr(48) = "CLIENT FIRM 48"
        MyArr(49) = "CLIENT FIRM 49"
        MyArr(50) = "CLIENT FIRM 50"
        MyArr(51) = "CLIENT FIRM 51"
        MyArr(52) = "CLIENT FIRM 52"
        MyArr(53) = "CLIENT FIRM 53"
        MyArr(54) = "CLIENT FIRM 54"
        MyArr(55) = "CLIENT FIRM 55"
        MyArr(56) = "CLIENT FIRM 56"
        MyArr(57) = "CLIENT FIRM 57"
        MyArr(58) = "CLIENT FIRM 58"
        MyArr(59) = "CLIENT FIRM 59"
        MyArr(60) = "CLIENT FIRM 60"
        MyArr(61) = "CLIENT FIRM 61"
        MyArr(62) = "CLIENT FIRM 62"
        MyArr(63) = "CLIENT FIRM 63"
        MyArr(64) = "CLIENT FIRM 64"
        MyArr(65) = "CLIENT FIRM 65"
        MyArr(66) = "CLIENT FIRM 66"
        MyArr(67) = "CLIENT FIRM 67"
        MyArr(68) = "CLIENT FIRM 68"
        MyArr(69) = "CLIENT FIRM 69"
        MyArr(70) = "CLIENT FIRM 70"
        MyArr(71) = "CLIENT FIRM 71"
        MyArr(72) = "CLIENT FIRM 72"
        MyArr(73) = "CLIENT FIRM 73"
        MyArr(74) = "CLIENT FIRM 74"
        MyArr(75) = "CLIENT FIRM 75"
        MyArr(76) = "CLIENT FIRM 76"
        MyArr(77) = "CLIENT FIRM 77"
        MyArr(78) = "CLIENT FIRM 78"
        MyArr(79) = "CLIENT FIRM 79"
        MyArr(80) = "CLIENT FIRM 80"
        MyArr(81) = "CLIENT FIRM 81"
        MyArr(82) = "CLIENT FIRM 82"
        MyArr(83) = "CLIENT FIRM 83"
        MyArr(84) = "CLIENT FIRM 84"
        MyArr(85) = "CLIENT FIRM 85"
        MyArr(86) = "CLIENT FIRM 86"
        MyArr(87) = "CLIENT FIRM 87"

        Dim S As String = ListAdd
        Dim J As Integer
        ' The loop stops at the first name SK_FindString reports for S. If none matches, PostSynch
        ' stays False and the method ends with the copied tables unfilled and no archive made.
        For J = 1 To 87
            PostSynch = SK_FindString(MyArr(J), S)
            If PostSynch Then Exit For
        Next
        If PostSynch Then
            Dim mytable3000, mytable3001, mytable3003 As Recordset
            Dim mytable50 As Recordset
            ' This selects parties with at least one sale in the window. Dates are assembled as
            ' MM-dd-yyyy inside # literals, the order Jet reads, so the local date format does not
            ' change the range.
            mytable3000 = db.OpenRecordset("select party.* from party where pcode in (select sale.pcode from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)

            ' Because IN filters rather than joins, each product on any sale line in the window
            ' appears once.
            mytable3001 = db.OpenRecordset("select product.* from product where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))", RecordsetTypeEnum.dbOpenDynaset)
            ' These are the sale lines in the window. They are read twice, once for the s table
            ' and once for the m table.
            mytable3003 = db.OpenRecordset("select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)
            ' These are the credit-note lines whose credit date falls in the window. They become
            ' the return rows.
            mytable50 = db.OpenRecordset("select creditdetail.* from creditdetail where creditno in (select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)

            If mytable3000.RecordCount > 0 Then mytable3000.MoveFirst()
            If mytable3001.RecordCount > 0 Then mytable3001.MoveFirst()
            If mytable3003.RecordCount > 0 Then mytable3003.MoveFirst()
            Wait.Show()
            ' AbsolutePosition starts at zero, and count plus one keeps the maximum above zero
            ' even when there are no rows.
            Wait.ProgressBar1.Maximum = mytable3000.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Parties..."
            ' One c row is written per party. The name is cut to 30 characters, and the address,
            ' city, state, pincode and first phone are copied as they are.
            Do While mytable3000.EOF = False
                Wait.ProgressBar1.Value = mytable3000.AbsolutePosition
                mytable3011.AddNew()
                mytable3011.Fields("STK_CODE").Value = fileNo
                ' Str puts a space before a non-negative number and LTrim strips it, so 57 becomes
                ' "57".
                mytable3011.Fields("CUST_CODE").Value = LTrim(Str((mytable3000.Fields("pcode").Value)))
                mytable3011.Fields("CUST_NAME").Value = Mid(mytable3000.Fields("pname").Value, 1, 30)
                mytable3011.Fields("CUST_ADD").Value = mytable3000.Fields("address1").Value
                mytable3011.Fields("cust_add1").Value = mytable3000.Fields("address2").Value
                mytable3011.Fields("city").Value = mytable3000.Fields("city").Value
                mytable3011.Fields("state").Value = mytable3000.Fields("state").Value
                mytable3011.Fields("zip").Value = mytable3000.Fields("pincode").Value
                mytable3011.Fields("tel").Value = mytable3000.Fields("phone1").Value

                mytable3011.Update()
                mytable3000.MoveNext()

            Loop

            Wait.ProgressBar1.Maximum = mytable3001.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Products..."
            ' Seek uses the recordset's current index, so Party1 must be set before the company
            ' lookup in this loop.
            Mytable3.Index = "Party1"
            Do While mytable3001.EOF = False
                Wait.ProgressBar1.Value = mytable3001.AbsolutePosition
                Mytable3012.AddNew()
                Mytable3012.Fields("STK_CODE").Value = fileNo
                Mytable3012.Fields("comp_CODE").Value = LTrim(Str((mytable3001.Fields("company").Value)))
                ' The product's company code is looked up in Mytable3 to get the company name
                ' written to comp_NAME.
                Mytable3.Seek("=", mytable3001.Fields("company").Value)
                Mytable3012.Fields("comp_NAME").Value = Mytable3.Fields("pname").Value
                Mytable3012.Fields("prod_code").Value = LTrim(Str((mytable3001.Fields("pno1").Value)))
                Mytable3012.Fields("prod_name").Value = mytable3001.Fields("pname").Value
                ' Pack sizes 10 and 15 are written as "10x15".
                Mytable3012.Fields("pack_name").Value = LTrim(Str((mytable3001.Fields("pack1").Value))) & "x" & LTrim(Str((mytable3001.Fields("pack2").Value)))
                ' The price is the MRP of the stock row with the highest pno2. A product with no
                ' stock rows falls back to its own mrp field.
                Dim mytable30011 As Recordset = db.OpenRecordset("select stock.mrp from  stock where pno1 = " & LTrim(Str((mytable3001.Fields("pno1").Value))) & " order by pno2 desc", RecordsetTypeEnum.dbOpenDynaset)

                If mytable30011.RecordCount > 0 Then
                    mytable30011.MoveFirst()
                    Mytable3012.Fields("price").Value = mytable30011.Fields("mrp").Value
                Else
                    Mytable3012.Fields("price").Value = mytable3001.Fields("mrp").Value
                End If

                Mytable3012.Update()
                mytable3001.MoveNext()

            Loop
            Wait.ProgressBar1.Maximum = mytable3003.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales..."
            ' sale1 lets Seek find an invoice header by invno, and taxplan1 turns a line's tax
            ' code into a percent.
            Mytable5.Index = "sale1"
            Mytable70.Index = "taxplan1"
            Do While mytable3003.EOF = False
                Wait.ProgressBar1.Value = mytable3003.AbsolutePosition
                ' Each sale line becomes an SO row. The customer and date come from the invoice
                ' header, the date is written with a two-digit year, and the expiry keeps only
                ' month and year.
                mytable301.AddNew()
                mytable301.Fields("STK_CODE").Value = fileNo
                Mytable5.Seek("=", mytable3003.Fields("invno").Value)
                mytable301.Fields("cust_CODE").Value = LTrim(Str((Mytable5.Fields("pcode").Value)))
                mytable301.Fields("prod_CODE").Value = LTrim(Str((mytable3003.Fields("pNO1").Value)))
                mytable301.Fields("tran_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yy")
                mytable301.Fields("Inv_Num").Value = mytable3003.Fields("invno").Value
                mytable301.Fields("Batch_Num").Value = mytable3003.Fields("batchno").Value
                mytable301.Fields("exp_date").Value = Format(mytable3003.Fields("expdate").Value, "MM/yyyy")
                mytable301.Fields("Qty").Value = mytable3003.Fields("quantity").Value
                mytable301.Fields("Free_units").Value = mytable3003.Fields("freequantity").Value
                mytable301.Fields("Discounts").Value = mytable3003.Fields("discountper").Value
                mytable301.Fields("Sale_price").Value = mytable3003.Fields("rate").Value
                Mytable70.Seek("=", mytable3003.Fields("taxper").Value)
                mytable301.Fields("Sale_Tax").Value = Mytable70.Fields("percent").Value
                mytable301.Fields("Tran_type").Value = "SO"

                mytable301.Update()
                mytable3003.MoveNext()

            Loop


            Wait.ProgressBar1.Maximum = mytable50.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Return..."
            Do While mytable50.EOF = False
                Wait.ProgressBar1.Value = mytable50.AbsolutePosition
                ' Returns are written to the same s table as sales, but tagged SR.
                mytable301.AddNew()
                mytable301.Fields("STK_CODE").Value = fileNo
                ' RetInvno is upper-cased and "SALE-" is removed so it matches the invoice key;
                ' for example, "sale-1234" becomes "1234". An empty value is turned into "" by the
                ' & "".
                Mytable5.Seek("=", Replace(UCase(mytable50.Fields("RetInvno").Value & ""), "SALE-", ""))
                ' The customer and date come from the original invoice, while Inv_Num holds the
                ' credit number.
                mytable301.Fields("cust_CODE").Value = LTrim(Str((Mytable5.Fields("pcode").Value)))
                mytable301.Fields("prod_CODE").Value = LTrim(Str((mytable50.Fields("pNO1").Value)))
                mytable301.Fields("tran_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yy")
                mytable301.Fields("Inv_Num").Value = mytable50.Fields("creditno").Value
                mytable301.Fields("Batch_Num").Value = mytable50.Fields("batchno").Value
                mytable301.Fields("exp_date").Value = Format(mytable50.Fields("expdate").Value, "MM/yyyy")
                mytable301.Fields("Qty").Value = mytable50.Fields("quantity").Value
                mytable301.Fields("Free_units").Value = mytable50.Fields("quantityfree").Value
                mytable301.Fields("Discounts").Value = mytable50.Fields("discountper").Value
                mytable301.Fields("Sale_price").Value = mytable50.Fields("rate1").Value
                Mytable70.Seek("=", mytable50.Fields("taxtype").Value)
                mytable301.Fields("Sale_Tax").Value = Mytable70.Fields("percent").Value
                mytable301.Fields("Tran_type").Value = "SR"
                mytable301.Update()
                mytable50.MoveNext()
            Loop
            ' The sale lines were left at EOF by the s loop. Without rewinding, the m loop would
            ' add nothing.
            If mytable3003.RecordCount > 0 Then mytable3003.MoveFirst()
            Wait.ProgressBar1.Maximum = mytable3003.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting M Sales..."
            ' product1 lets Mytable8 find a product by pno1. Mytable3 still uses Party1 from the
            ' product loop for the company lookup.
            Mytable5.Index = "sale1"
            Mytable70.Index = "taxplan1"
            Mytable8.Index = "product1"
            ' Each sale line becomes an m row with invoice, product, pack, company, batch, expiry,
            ' prices and tax percent.
            Do While mytable3003.EOF = False

                Wait.ProgressBar1.Value = mytable3003.AbsolutePosition
                mytable3013.AddNew()
                mytable3013.Fields("STK_CODE").Value = fileNo
                mytable3013.Fields("Inv_No").Value = mytable3003.Fields("invno").Value
                Mytable5.Seek("=", mytable3003.Fields("invno").Value)
                mytable3013.Fields("inv_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yyyy")
                mytable3013.Fields("prod_CODE").Value = LTrim(Str((mytable3003.Fields("pNO1").Value)))
                Mytable8.Seek("=", mytable3003.Fields("pNO1").Value)
                mytable3013.Fields("prod_name").Value = Mytable8.Fields("pname").Value
                mytable3013.Fields("pack_size").Value = LTrim(Str((Mytable8.Fields("pack1").Value))) & "X" & LTrim(Str((Mytable8.Fields("pack2").Value)))
                Mytable3.Seek("=", Mytable8.Fields("company").Value)
                mytable3013.Fields("comp_name").Value = Mytable3.Fields("pname").Value
                mytable3013.Fields("comp_code").Value = Mytable3.Fields("pcode").Value
                mytable3013.Fields("BatchNum").Value = mytable3003.Fields("batchno").Value
                mytable3013.Fields("expdate").Value = Format(mytable3003.Fields("expdate").Value, "MM/yyyy")

                Dim mytable1 As Recordset
                ' The purchase rate is read from the stock row with the same product and batch.
                ' Single quotes in the batch are doubled so they stay part of the literal, e.g.
                ' O'1 becomes O''1.
                mytable1 = db.OpenRecordset("select stock.purchaserate from stock where pno1=" & LTrim(Str((mytable3003.Fields("pNO1").Value))) & " and batchno='" & Replace(mytable3003.Fields("batchno").Value & "", "'", "''") & "'", RecordsetTypeEnum.dbOpenDynaset)

                ' pts takes the first matching stock row, ptr the sale rate and mrp the sale
                ' line's MRP.
                mytable3013.Fields("pts").Value = mytable1.Fields("purchaserate").Value
                mytable3013.Fields("ptr").Value = mytable3003.Fields("rate").Value
                mytable3013.Fields("mrp").Value = mytable3003.Fields("mrp").Value
                Mytable70.Seek("=", mytable3003.Fields("taxper").Value)

                ' Only a taxonrate of 3 sets mrp_incvat to Y. ptr_incvat is N in both branches.
                If Mytable70.Fields("taxonrate").Value = 3 Then
                    mytable3013.Fields("mrp_incvat").Value = "Y"
                    mytable3013.Fields("ptr_incvat").Value = "N"
                Else
                    mytable3013.Fields("mrp_incvat").Value = "N"
                    mytable3013.Fields("ptr_incvat").Value = "N"
                End If

                mytable3013.Fields("vat_value").Value = Mytable70.Fields("percent").Value

                mytable3013.Update()
                mytable3003.MoveNext()
            Loop
            ' The FoxPro database is closed before zipping, so the archive is built from closed
            ' files.
            dbv.Close()
            Dim vTarget As String
            Dim vPath As String

            ' A blank reply puts the archive in WArea. Otherwise the text is used as the folder.
            vTarget = InputBox("Enter Target ")
            If vTarget = "" Then
                vPath = WArea
            Else
                vPath = vTarget
            End If
            ' The archive is named with the code, month and year digit but no letter prefix; for
            ' example, code 12 in month 4 of 2019 gives 12049.
            Dim targetFile1 As String = vPath & "\" & fileNo & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
            FileName1 = "p" & fileNo & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
            FileName2 = "s" & fileNo & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)

            FileName = "c" & fileNo & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
            ' Both paths are quoted. The ? matches any one leading character, so the p, s, c and m
            ' tables for this code and month all go into one archive.
            Dim cmdString As String = Chr(34) & targetFile1 & Chr(34) & "  " & Chr(34) & WArea & "\" & "?" & LTrim(fileNo) & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1) & ".dbf" & Chr(34)
            ' pkzip is waited for, and only an exit code of zero counts as a written archive.
            Dim ret As Integer = -1
            ret = RunWAreaProgram("pkzip", cmdString)
            If ret = 0 Then
                MsgBox("!! Back Up Completed !!")
            Else
                MsgBox("!! Back Up Not Completed !!")
            End If
            ' This message appears whether or not the backup succeeded, and Wait is closed
            ' afterwards.
            MsgBox("Import Completed", vbInformation)
            Wait.Close()
            Exit Sub
            MsgBox(Err.Description)
            Resume Next
        End If
    End Sub
End Module
