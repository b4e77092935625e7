' Builds a dBase export of one year's sales for a chosen stockist and zips it. The user confirms,
' the year window is read from Mytable1000_, a stockist code is entered and logged to Mytable307_,
' and four template DBF files are copied to names built from that code and the window's start
' month. Parties, products, sale lines, credit lines and a second pass over the sale lines are
' each queried through G_DtoleCon and inserted row by row through dbfcon, with progress shown on
' the Wait form and each step logged. The four files are then zipped into a folder the user picks.
Imports System.Data.OleDb
Imports PmsPatch.ModuleGlobalMain
Partial Module clsConvert

    Sub OpenTableIMS_DtOleDbAll_G13072019()
        ' Any runtime error jumps to AfterLoad, which logs it and resumes at the statement after
        ' the one that failed, so the routine carries on through later rows and steps instead of
        ' stopping.
        On Error GoTo AfterLoad


        ' The log path is WArea with this relative path appended; every step and row number below
        ' is written here, so the last line logged before an error shows where it happened.
        Const Errfile As String = "/operation/ImsError.txt"
        ' The opening entry uses mode 0 while every later entry uses mode 1; the error handler
        ' picks 0 only when the log file does not exist yet.
        mpWriteToTextFile(WArea & Errfile, "IMS Started", 0)
        Dim DtPurchaseRate As DataTable = New DataTable
        Dim asaleprice2 As DataTable = New DataTable
        Dim TargetBackUpZip As String
        Dim TargetPath As String
        Dim ZipOpFlag As Integer
        Dim mInputTarget As String

        Dim i As Integer
        Dim asaledr_ As String
        Dim asaledrFind As String
        Dim pstk_code As String
        Dim sstk_code As String
        Dim cstk_code As String
        Dim dpjhj As String

        Dim asaleprice As DataTable = New DataTable
        Dim DtTargetBack As DataTable = New DataTable
        Dim asaleprice1 As DataTable = New DataTable
        Dim asaleprice_1 As DataTable = New DataTable
        Dim sqlselect3 As String = String.Empty
        Dim sqltext1 As String = String.Empty
        Dim sqlselect31 As String = String.Empty
        Dim sqlselect32 As String = String.Empty
        Dim sqltext31 As String = String.Empty

        Dim DeclresultAll As MsgBoxResult
        ' DefaultButton2 makes No the default button, and No leaves before any record or file is
        ' touched.
        DeclresultAll = MsgBox("Insert  Data", MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2)

        If DeclresultAll = MsgBoxResult.No Then
            Exit Sub
        End If

        cdt1 = CDate(Mytable1000_.Fields("yearfrom").Value)

        ' The BETWEEN filters below include both ends, so moving the start back one day and the
        ' end forward one day widens the window by a day on each side.
        cdt1 = cdt1.AddDays(-1)

        cdt2 = CDate(Mytable1000_.Fields("yearto").Value)
        cdt2 = cdt2.AddDays(1)

        ' The dialog is shown modally and its result is not read here; the routine continues once
        ' it closes.
        Dialog.ShowDialog()

        ' cdt2 holds the day after the year end, so any year ending on or after the cutoff in this
        ' literal stops the routine before anything is written.
        If cdt2 > "31/07/2019" Then
            Exit Sub
        End If


        Dim ts1 As String = WArea
        Dim Batch As String = ""

        ' The first record's batchno pre-fills the input box below, so the user normally only
        ' confirms it.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            Batch = Mytable307_.Fields("batchno").Value
        End If


        ' An empty answer, which is also what Cancel returns, ends the routine before the record
        ' below is added.
        Batch = InputBox("Enter Stockist Code", , Batch)
        If Batch = "" Then
            Exit Sub
        End If

        ' The cursor is moved to the last record before AddNew when the recordset has rows.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveLast()
        End If

        ' Each run appends a record with the entered code and the widened window's start and end
        ' dates as dd/MM/yyyy text.
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = Batch
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        ' Each code is a one-letter prefix, the stockist code, the two-digit start month and the
        ' fourth digit of the start year; for code AB12, month 03 and a year ending in 8,
        ' pstk_code is pAB12038.
        pstk_code = "p" & Batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        sstk_code = "s" & Batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        cstk_code = "c" & Batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        dpjhj = "m" & Batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

        ' Output files left by an earlier run with the same code are deleted, so the copies below
        ' always start from the template files.
        If System.IO.File.Exists(WArea & "\" & pstk_code & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & pstk_code & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & sstk_code & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & sstk_code & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & cstk_code & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & cstk_code & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & dpjhj & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & dpjhj & ".dbf")
        End If

        ' Each template file in WArea is copied under its new name; the insert statements below
        ' name these copies as their tables.
        FileCopy(WArea & "\p.dbf", WArea & "\" & pstk_code & ".dbf")
        FileCopy(WArea & "\s.dbf", WArea & "\" & sstk_code & ".dbf")
        FileCopy(WArea & "\c.dbf", WArea & "\" & cstk_code & ".dbf")
        FileCopy(WArea & "\m.dbf", WArea & "\" & dpjhj & ".dbf")

        Dim excommand1 As OleDbCommand = New OleDbCommand
        Dim excommand2 As OleDbCommand = New OleDbCommand
        Dim excommand3 As OleDbCommand = New OleDbCommand
        Dim excommand4 As OleDbCommand = New OleDbCommand
        Dim s1 As String = ""
        Dim s2 As String = ""
        Dim s3 As String = ""
        Dim s4 As String = ""

        excommand1 = New OleDbCommand
        excommand2 = New OleDbCommand
        excommand3 = New OleDbCommand
        excommand4 = New OleDbCommand

        ' The first Mytable1000_ record's name field is the text matched against the list below.
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            asaledr_ = Mytable1000_.Fields("name").Value
        End If

        Dim ik As Integer
        Dim ak As Boolean

        ' ReDim gives indexes 0 to 200; entries fill index 1 upward and index 0 stays empty.
        Dim seval() As Object
        ReDim seval(200)
        seval(1) = "AGARWAL MEDICAL HALL"
        seval(2) = "AGRAWAL MEDICAL HALL"
        seval(3) = "AKASH MEDICO"
        seval(4) = "AMBIKA DRUG AGENCY"
        seval(5) = "ANAND MEDICAL AGENCY"
        seval(6) = "ARYA DRUG DISTRIBUTOR"
        seval(7) = "ARYA MEDICAL AGENCY"
        seval(8) = "ARYA PHARMACEUTICALS"
        seval(9) = "ASIAN DRUGS & DRUGS"
        seval(10) = "AUSHDHI DRUG AGENCY"
        seval(11) = "B N ENTERPRISES"
        seval(12) = "BHAWANI MEDICAL AGENCY"
        seval(13) = "DRUGCO"
        seval(14) = "DURGA DRUG AGENCY"
        seval(15) = "DURGA MEDICAL HALL"
        seval(16) = "G. S. MEDICO"
        seval(17) = "HARI MEDICAL & SURGICAL AGENCY"
        seval(18) = "HINDUSTAN PHARMA"
        seval(19) = "INTERNATIONAL SURGICAL&MEDICAL AGENCY"
        seval(20) = "JAI BHAWANI DRUG AGENCY"
        seval(21) = "MAA DEVI MEDICAL AGENCY"
        seval(22) = "JANKI DRUG AGENCY"
        seval(23) = "JAY PHARMACEUTICALS"
        seval(24) = "JAYA PHARMA"
        seval(25) = "KAMAL MEDICAL HALL"
        seval(26) = "KAVITA MEDICINE"
        seval(27) = "MEDICINE HOUSE"
        seval(28) = "MEDICINE TRADERS"
        seval(29) = "MEDICO"
        seval(30) = "NATIONAL MEDICAL AGENCY"
        seval(31) = "OM MEDICO"
        seval(32) = "P.K.PHARMA"
        seval(33) = "POPULAR AGENCIES"
        seval(34) = "PRIYA AGENCIES"
        seval(35) = "PRIYA MEDICO"
        seval(36) = "POOJA PHARMA"
        seval(37) = "R.P.ENTERPRISES"
        seval(38) = "RAMA MEDICARE"
        seval(39) = "S.S.MEDICAL AGENCY"
        seval(40) = "SAGAR REMEDIES (P) Ltd."
        seval(41) = "SAGAR REMEDIES"
        seval(42) = "SANJAY MEDICAL AGENCY"
        seval(43) = "SANJAY MEDICO"
        seval(44) = "SATI PHARMA"
        seval(45) = "SHANTI DRUG AGENCY"
        seval(46) = "SHRI MAA DRUG AGENCY"
        seval(47) = "SNEHI MEDICAL HALL"
        seval(48) = "TIWARY BROTHERS"
        seval(49) = "VEENA PHARMA"
        seval(50) = "VERMA MEDICAL AGENCIES"
        seval(51) = "DWIVEDI DRUG AGENCY"
        seval(52) = "D.P.PHARMA"
        seval(53) = "GOPAL ENTERPRISES"
        seval(54) = "MEDICINE DISTRIBUTOR"
        seval(55) = "MULTINATIONAL DRUG HOUSE"
        seval(56) = "SWAMI ENTERPRISES"
        seval(57) = "PUJA PHARMA"
        seval(58) = "PRARTHANA AGENCY"
        seval(59) = "PRARTHANA AGENCIES"
        seval(60) = "NEW AGENCY"
        seval(61) = "SHIVA MEDICINE HOUSE"
        seval(62) = "DAWA KENDRA"
        seval(63) = "AMIT GENERIC"
        seval(64) = "BALAJEE DRUG AGENCY"
        seval(65) = "D. K. PHARMACEUTICALS"
        seval(66) = "D.K. PHARMACEUTICALS"
        seval(67) = "POPULAR PHARMACEUTICAL"
        seval(68) = "SHEELA MEDICAL AGENCY"
        seval(69) = "SWARAJ PHARMACEUTICAL ENTERPRISES"
        seval(70) = "GALAXY AGENCY"
        seval(71) = "JAI MATA DI ENTERPRISES"
        seval(72) = "RAJESH MARKETING"
        seval(73) = "NEW DRUG HOME"
        seval(74) = "KUSHWAHA DRUG AGENCY"
        seval(75) = "M/S DEO MEDICINES AGENCY"
        seval(76) = "ARCHIT PHARMA"
        seval(77) = "PRAHLAD ENTERPRISES"
        seval(78) = "RAICO SURGICAL & MEDICAL AGENCY"
        seval(79) = "JAY AGENCY"
        seval(80) = "ACME ENTERPRISES"
        seval(81) = "RAJ MEDICAL AGENCY"
        seval(82) = "KUMAR DRUG AGENCY"
        seval(83) = "GAURI INTERNATIONAL"
        seval(84) = "SHAMBHAVI AGENCY"
        seval(85) = "JAIN MEDICAL"
        seval(86) = "JAIN MEDICALS"
        seval(87) = "SIDHHART PHARMA"
        seval(88) = "KHANNA PHARMA"
        seval(89) = "MEGHNA TRADING"
        seval(90) = "KALI DRUG"
        seval(91) = "RAVI ENTERPRISES"

        asaledrFind = asaledr_

        ' The search stops at the first entry for which SK_FindString returns True; ak starts as
        ' False, so it stays False when nothing matches.
        For ik = 1 To 90
            ak = SK_FindString(seval(ik), asaledrFind)
            If ak = True Then
                Exit For
            End If
        Next

        ' When no entry matched, the routine ends after the record and file copies above but
        ' before any query or insert.
        If ak = False Then
            Exit Sub
        End If

        ' The month, day and year of each date are joined month-day-year for the # literal.
        sqlselect3 = "select party.* from party where pcode in (select sale.pcode from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
        ' Returns the party rows of every customer with at least one sale dated inside the widened
        ' window.
        asaleprice = mpReturnDatatable(sqlselect3, G_DtoleCon)

        ' Returns each product that appears on a sale detail line of an invoice dated inside the
        ' window.
        sqltext1 = "select product.* from product where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))"
        DtTargetBack = mpReturnDatatable(sqltext1, G_DtoleCon)

        ' These sale detail rows drive both the sale insert loop and the later M Sales loop.
        sqlselect31 = "select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
        asaleprice1 = mpReturnDatatable(sqlselect31, G_DtoleCon)

        ' Credit detail lines are chosen by the credit note's own date, not by the date of the
        ' sale being returned.
        sqlselect32 = "select creditdetail.* from creditdetail where creditno in (select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
        asaleprice2 = mpReturnDatatable(sqlselect32, G_DtoleCon)


        ' Wait is shown without blocking, so the loops below keep running while its progress bar
        ' and label are updated.
        Wait.Show()

        ' Maximum is set to the row count plus one, so the last Value assigned, count minus one,
        ' stays inside the range and an empty table still gives a range of 0 to 1.
        Wait.ProgressBar1.Maximum = asaleprice.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Parties..."

        ' DoEvents lets the Wait form repaint its new label before the long loop starts.
        Application.DoEvents()

        i = 0

        mpWriteToTextFile(WArea & Errfile, "Party Insert", 1)

        Dim custadd3 As String
        Dim custadd4 As String
        Dim CITY As String
        Dim STATE As String
        Dim PIN As String
        Dim PHONENO As String

        ' Writes one customer row into the c file for each party row.
        Do Until i >= asaleprice.Rows.Count

            mpWriteToTextFile(WArea & Errfile, "Party Row:" & i + 1, 1)
            Wait.ProgressBar1.Value = i

            ' OleDb binds ? placeholders by position, not by name, so the AddWithValue calls must
            ' stay in the same order as this column list.
            s1 = "insert into " & cstk_code & ".dbf(STK_CODE,CUST_CODE,CUST_NAME,CUST_ADD,cust_add1,city,state,zip,tel) values(?,?,?,?,?,?,?,?,?)"
            Using excommand1
                custadd3 = ""
                custadd4 = ""
                CITY = ""
                STATE = ""
                PHONENO = ""

                ' A null address becomes an empty string, and any address longer than 50
                ' characters keeps only its first 50.
                custadd3 = IIf(IsDBNull(asaleprice.Rows(i).Item("address1")) = True, "", asaleprice.Rows(i).Item("address1").ToString)
                If custadd3.Length > 50 Then
                    custadd3 = custadd3.Substring(0, 50)
                End If

                custadd4 = IIf(IsDBNull(asaleprice.Rows(i).Item("address2")) = True, "", asaleprice.Rows(i).Item("address2").ToString)
                If custadd4.Length > 50 Then
                    custadd4 = custadd4.Substring(0, 50)
                End If

                CITY = IIf(IsDBNull(asaleprice.Rows(i).Item("city")) = True, "", asaleprice.Rows(i).Item("city").ToString)
                STATE = IIf(IsDBNull(asaleprice.Rows(i).Item("state")) = True, "", asaleprice.Rows(i).Item("state").ToString)
                PIN = IIf(IsDBNull(asaleprice.Rows(i).Item("pincode")) = True, "", asaleprice.Rows(i).Item("pincode").ToString)
                PHONENO = IIf(IsDBNull(asaleprice.Rows(i).Item("phone1")) = True, "", asaleprice.Rows(i).Item("phone1").ToString)

                excommand1 = New OleDbCommand(s1, dbfcon)
                excommand1.Parameters.AddWithValue("@STK_CODE", Batch)

                ' Str puts a leading space before a non-negative number, which LTrim strips, so a
                ' code of 42 is stored as 42.
                excommand1.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(asaleprice.Rows(i).Item("pcode").ToString)))
                ' Mid keeps at most the first 30 characters of the party name.
                excommand1.Parameters.AddWithValue("@CUST_NAME", Mid(asaleprice.Rows(i).Item("pname").ToString, 1, 30))

                excommand1.Parameters.AddWithValue("@CUST_ADD", custadd3)
                excommand1.Parameters.AddWithValue("@cust_add1", custadd4)
                excommand1.Parameters.AddWithValue("@city", CITY)
                excommand1.Parameters.AddWithValue("@state", STATE)
                excommand1.Parameters.AddWithValue("@zip", PIN)

                excommand1.Parameters.AddWithValue("@tel", PHONENO)

                excommand1.ExecuteNonQuery()
            End Using
            i = i + 1

        Loop

        Wait.ProgressBar1.Maximum = DtTargetBack.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."

        Application.DoEvents()

        i = 0

        mpWriteToTextFile(WArea & Errfile, "Product Insert", 1)

        Do Until i >= DtTargetBack.Rows.Count

            mpWriteToTextFile(WArea & Errfile, "Product Row:" & i + 1, 1)
            Wait.ProgressBar1.Value = i

            ' Writes one row per product into the p file, with its company name and a price.
            s2 = "insert into " & pstk_code & ".dbf(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,price) values(?,?,?,?,?,?,?)"
            Using excommand2
                excommand2 = New OleDbCommand(s2, dbfcon)
                excommand2.Parameters.AddWithValue("@STK_CODE", Batch)
                excommand2.Parameters.AddWithValue("@comp_CODE", LTrim(Str(DtTargetBack.Rows(i).Item("company").ToString)))
                ' ADO Find searches forward from the current record, so MoveFirst is called before
                ' each Find to search the whole company table.
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(DtTargetBack.Rows(i).Item("company").ToString))
                excommand2.Parameters.AddWithValue("@comp_NAME", Mytable3_.Fields("pname").Value)
                excommand2.Parameters.AddWithValue("@prod_code", LTrim(Str(DtTargetBack.Rows(i).Item("pno1").ToString)))

                excommand2.Parameters.AddWithValue("@prod_name", DtTargetBack.Rows(i).Item("pname").ToString)
                ' Pack sizes are joined with a lowercase x, so pack1 10 and pack2 15 give 10x15.
                excommand2.Parameters.AddWithValue("@pack_name", LTrim(Str(DtTargetBack.Rows(i).Item("pack1").ToString)) & "x" & LTrim(Str(DtTargetBack.Rows(i).Item("pack2").ToString)))

                ' Ordering by pno2 descending puts the product's stock row with the highest pno2
                ' first.
                sqltext31 = "select stock.mrp from  stock where pno1 = " & LTrim(Str(DtTargetBack.Rows(i).Item("pno1").ToString)) & " order by pno2 desc"

                asaleprice_1 = mpReturnDatatable(sqltext31, G_DtoleCon)

                ' The price is that first stock row's mrp; only a product with no stock rows falls
                ' back to the mrp stored on the product itself.
                If asaleprice_1.Rows.Count > 0 Then
                    excommand2.Parameters.AddWithValue("@price", asaleprice_1.Rows(0).Item("mrp").ToString)
                Else
                    excommand2.Parameters.AddWithValue("@price", DtTargetBack.Rows(i).Item("mrp").ToString)
                End If
                excommand2.ExecuteNonQuery()
            End Using
            i = i + 1

        Loop
        Wait.ProgressBar1.Maximum = asaleprice1.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales..."

        Application.DoEvents()

        i = 0

        mpWriteToTextFile(WArea & Errfile, "Sale Insert", 1)

        Dim trandate As String

        Do Until i >= asaleprice1.Rows.Count

            mpWriteToTextFile(WArea & Errfile, "Sale Row:" & i + 1, 1)

            Wait.ProgressBar1.Value = i
            Using excommand3
                ' Sale lines and the sales returns below both go into the same s file through this
                ' same column list.
                s3 = "insert into " & sstk_code & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                excommand3 = New OleDbCommand(s3, dbfcon)
                excommand3.Parameters.AddWithValue("@STK_CODE", Batch)

                ' The customer code and date come from the invoice header in Mytable5_, found by
                ' the detail line's invno.
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & asaleprice1.Rows(i).Item("invno").ToString & "'")
                excommand3.Parameters.AddWithValue("@cust_CODE", LTrim(Str(Mytable5_.Fields("pcode").Value)))
                excommand3.Parameters.AddWithValue("@prod_CODE", LTrim(Str(asaleprice1.Rows(i).Item("pNO1").ToString)))

                trandate = ""

                ' A null invoice date is stored as an empty string; otherwise it is written as
                ' dd/MM/yy text.
                trandate = If(IsDBNull(Mytable5_.Fields("invdate").Value), "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
                excommand3.Parameters.AddWithValue("@tran_date", trandate)
                excommand3.Parameters.AddWithValue("@Inv_Num", asaleprice1.Rows(i).Item("invno").ToString)
                excommand3.Parameters.AddWithValue("@Batch_Num", asaleprice1.Rows(i).Item("batchno").ToString)

                ' An expiry date is written as MMyyyy text, so month 06 becomes 06 followed by the
                ' four-digit year; a null or empty value is stored as a database null.
                If IsDBNull(asaleprice1.Rows(i).Item("expdate")) = False Then
                    If asaleprice1.Rows(i).Item("expdate").ToString <> "" Then
                        excommand3.Parameters.AddWithValue("@exp_date", Format(asaleprice1.Rows(i).Item("expdate"), "MMyyyy"))
                    Else
                        excommand3.Parameters.AddWithValue("@exp_date", DBNull.Value)
                    End If
                Else
                    excommand3.Parameters.AddWithValue("@exp_date", DBNull.Value)
                End If

                excommand3.Parameters.AddWithValue("@Qty", asaleprice1.Rows(i).Item("quantity").ToString)
                excommand3.Parameters.AddWithValue("@Free_units", asaleprice1.Rows(i).Item("freequantity").ToString)
                excommand3.Parameters.AddWithValue("@Discounts", asaleprice1.Rows(i).Item("discountper").ToString)

                excommand3.Parameters.AddWithValue("@Sale_price", asaleprice1.Rows(i).Item("rate").ToString)

                ' The tax percent is found in Mytable70_ by matching the line's taxper text
                ' against taxname.
                Mytable70_.MoveFirst()
                Mytable70_.Find("taxname='" & asaleprice1.Rows(i).Item("taxper").ToString & "'")

                excommand3.Parameters.AddWithValue("@Sale_Tax", Mytable70_.Fields("percent").Value)
                ' Sale lines are marked with type 0; returns below use SR in the same column.
                excommand3.Parameters.AddWithValue("@Tran_type", 0)


                excommand3.ExecuteNonQuery()
            End Using
            i = i + 1

        Loop
        Wait.ProgressBar1.Maximum = asaleprice2.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Return..."

        Application.DoEvents()

        i = 0

        mpWriteToTextFile(WArea & Errfile, "Sales Return Insert", 1)

        Do Until i >= asaleprice2.Rows.Count

            mpWriteToTextFile(WArea & Errfile, "Sales Return Row:" & i + 1, 1)
            Wait.ProgressBar1.Value = i
            ' Each credit detail line becomes a sales return row in the s file.
            Using excommand3
                s3 = "insert into " & sstk_code & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                excommand3 = New OleDbCommand(s3, dbfcon)
                excommand3.Parameters.AddWithValue("@STK_CODE", Batch)
                ' RetInvno holds the sale invoice being returned, used to find that invoice's
                ' customer and date.
                asaledr_ = asaleprice2.Rows(i).Item("RetInvno").ToString

                If asaledr_ <> "" Then
                    ' Every occurrence of SALE- is removed from the upper-cased number, so
                    ' sale-125 becomes 125 before it is matched against invno.
                    asaledr_ = Replace(asaledr_.ToUpper, "SALE-", "", 1)
                    Mytable5_.MoveFirst()
                    Mytable5_.Find("invno='" & asaledr_ & "'")
                    excommand3.Parameters.AddWithValue("@cust_CODE", LTrim(Str(Mytable5_.Fields("pcode").Value)))
                Else
                    ' Without a returned invoice number the customer code is left empty, and the
                    ' date below is empty too, because both test the same variable.
                    excommand3.Parameters.AddWithValue("@cust_CODE", "")
                End If

                excommand3.Parameters.AddWithValue("@prod_CODE", LTrim(Str(asaleprice2.Rows(i).Item("pNO1").ToString)))
                excommand3.Parameters.AddWithValue("@tran_date", If(asaledr_ = "", "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy")))
                ' The invoice number written for a return is the credit note number, not the
                ' returned sale's number.
                excommand3.Parameters.AddWithValue("@Inv_Num", asaleprice2.Rows(i).Item("creditno").ToString)
                excommand3.Parameters.AddWithValue("@Batch_Num", asaleprice2.Rows(i).Item("batchno").ToString)

                If IsDBNull(asaleprice2.Rows(i).Item("expdate")) = False Then
                    If asaleprice2.Rows(i).Item("expdate").ToString <> "" Then
                        excommand3.Parameters.AddWithValue("@exp_date", Format(asaleprice2.Rows(i).Item("expdate"), "MMyyyy"))
                    Else
                        excommand3.Parameters.AddWithValue("@exp_date", DBNull.Value)
                    End If
                Else
                    excommand3.Parameters.AddWithValue("@exp_date", DBNull.Value)
                End If

                excommand3.Parameters.AddWithValue("@Qty", asaleprice2.Rows(i).Item("quantity").ToString)
                ' Return lines read their free quantity from quantityfree and their price from
                ' rate1, unlike the sale loop's column names.
                excommand3.Parameters.AddWithValue("@Free_units", asaleprice2.Rows(i).Item("quantityfree").ToString)
                excommand3.Parameters.AddWithValue("@Discounts", asaleprice2.Rows(i).Item("discountper").ToString)
                excommand3.Parameters.AddWithValue("@Sale_price", asaleprice2.Rows(i).Item("rate1").ToString)

                Mytable70_.MoveFirst()
                Mytable70_.Find("taxname='" & asaleprice2.Rows(i).Item("taxtype").ToString & "'")
                excommand3.Parameters.AddWithValue("@Sale_Tax", Mytable70_.Fields("percent").Value)
                excommand3.Parameters.AddWithValue("@Tran_type", "SR")


                excommand3.ExecuteNonQuery()
            End Using
            i = i + 1

        Loop

        ' This pass walks the same sale detail rows a second time, writing fuller product, company
        ' and price details into the m file.
        Wait.ProgressBar1.Maximum = asaleprice1.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting M Sales..."

        Application.DoEvents()

        i = 0

        mpWriteToTextFile(WArea & Errfile, "M Sales Insert", 1)

        Do Until i >= asaleprice1.Rows.Count

            mpWriteToTextFile(WArea & Errfile, "M Sales Row:" & i + 1, 1)
            Wait.ProgressBar1.Value = i

            Using excommand4
                ' The m file's column list has 16 columns, so exactly 16 parameters follow in this
                ' order.
                s4 = "insert into " & dpjhj & ".dbf(STK_CODE,Inv_No,inv_date,prod_CODE,prod_name,pack_size,comp_name,comp_code,BatchNum,expdate,pts,ptr,mrp,mrp_incvat,ptr_incvat,vat_value) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                excommand4 = New OleDbCommand(s4, dbfcon)
                excommand4.Parameters.AddWithValue("@STK_CODE", Batch)
                excommand4.Parameters.AddWithValue("@Inv_No", asaleprice1.Rows(i).Item("invno"))
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & asaleprice1.Rows(i).Item("invno").ToString & "'")
                excommand4.Parameters.AddWithValue("@inv_date", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yyyy"))
                excommand4.Parameters.AddWithValue("@prod_CODE", LTrim(Str(asaleprice1.Rows(i).Item("pNO1").ToString)))

                ' Product name and pack size come from Mytable8_, found by the line's pno1, and
                ' the company is then found through that product's company field.
                Mytable8_.MoveFirst()
                Mytable8_.Find("pno1=" & Val(asaleprice1.Rows(i).Item("pNO1").ToString))
                excommand4.Parameters.AddWithValue("@prod_name", Mytable8_.Fields("pname").Value)
                ' This pack size uses an uppercase X, unlike the lowercase x written to the p
                ' file.
                excommand4.Parameters.AddWithValue("@pack_size", LTrim(Str(Mytable8_.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8_.Fields("pack2").Value)))

                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(Mytable8_.Fields("company").Value))

                excommand4.Parameters.AddWithValue("@comp_name", Mytable3_.Fields("pname").Value)
                excommand4.Parameters.AddWithValue("@comp_code", Mytable3_.Fields("pcode").Value)
                excommand4.Parameters.AddWithValue("@BatchNum", asaleprice1.Rows(i).Item("batchno").ToString)

                If IsDBNull(asaleprice1.Rows(i).Item("expdate")) = False Then
                    If asaleprice1.Rows(i).Item("expdate").ToString <> "" Then
                        ' The m file takes expiry as MM/yyyy, with a slash, while the s file uses
                        ' MMyyyy.
                        excommand4.Parameters.AddWithValue("@expdate", Format(asaleprice1.Rows(i).Item("expdate"), "MM/yyyy"))
                    Else
                        excommand4.Parameters.AddWithValue("@expdate", DBNull.Value)
                    End If
                Else
                    excommand4.Parameters.AddWithValue("@expdate", DBNull.Value)
                End If

                ' The purchase rate is looked up by product and batch together; single quotes in
                ' the batch number are doubled so they stay inside the SQL string literal.
                DtPurchaseRate = mpReturnDatatable("select stock.purchaserate from stock where pno1=" & LTrim(Str(asaleprice1.Rows(i).Item("pNO1").ToString)) & " and batchno='" & Replace(asaleprice1.Rows(i).Item("batchno").ToString, "'", "''") & "'", G_DtoleCon)

                ' The first matching stock row's purchase rate is written as pts.
                excommand4.Parameters.AddWithValue("@pts", DtPurchaseRate.Rows(0).Item("purchaserate").ToString)


                excommand4.Parameters.AddWithValue("@ptr", asaleprice1.Rows(i).Item("rate").ToString)
                excommand4.Parameters.AddWithValue("@mrp", asaleprice1.Rows(i).Item("mrp").ToString)

                Mytable70_.MoveFirst()
                Mytable70_.Find("taxname='" & asaleprice1.Rows(i).Item("taxper").ToString & "'")
                ' A tax whose taxonrate is 3 marks mrp as tax-inclusive; ptr_incvat is N in both
                ' branches.
                If Mytable70_.Fields("taxonrate").Value = 3 Then
                    excommand4.Parameters.AddWithValue("@mrp_incvat", "Y")
                    excommand4.Parameters.AddWithValue("@ptr_incvat", "N")
                Else
                    excommand4.Parameters.AddWithValue("@mrp_incvat", "N")
                    excommand4.Parameters.AddWithValue("@ptr_incvat", "N")
                End If
                excommand4.Parameters.AddWithValue("@vat_value", Mytable70_.Fields("percent").Value)

                excommand4.ExecuteNonQuery()
            End Using
            i = i + 1

        Loop

        ' An empty answer keeps the zip in WArea; any other text is used as the target folder.
        mInputTarget = InputBox("Enter Target ")
        If mInputTarget = "" Then
            TargetPath = WArea
        Else
            TargetPath = mInputTarget
        End If

        ' The zip name is the stock code without its letter prefix, so the earlier example gives
        ' AB12038 in the target folder.
        TargetBackUpZip = TargetPath & "\" & Batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        ' These names are rebuilt from the same Batch and cdt1, so they match the files written
        ' above.
        pstk_code = "p" & Batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        sstk_code = "s" & Batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        cstk_code = "c" & Batch & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        Dim x As New Ionic.Zip.ZipFile()
        ' The four files written above are taken.
        Dim files = {WArea & "\" & pstk_code & ".dbf", WArea & "\" & sstk_code & ".dbf", WArea & "\" & cstk_code & ".dbf", WArea & "\" & dpjhj & ".dbf"}
        For Each file In files
            ' An empty directory argument stores each file at the root of the archive.
            x.AddFile(file, "")
        Next

        ' The test is case-insensitive and looks anywhere in the path, so .zip is added only when
        ' no such text appears.
        If TargetBackUpZip.ToUpper.Contains(".ZIP") = False Then
            TargetBackUpZip = TargetBackUpZip & ".zip"
        End If

        x.Save(TargetBackUpZip)
        x.Dispose()

        ' Success is judged only by whether the zip file exists after saving; a nonzero ZipOpFlag
        ' counts as True in the If below.
        If System.IO.File.Exists(TargetBackUpZip) Then
            ZipOpFlag = 1
        End If

        If ZipOpFlag Then
            MsgBox("!! Back Up Completed !!", MsgBoxStyle.OkOnly)
        Else
            MsgBox("!! Back Up Not Completed !!", MsgBoxStyle.OkOnly)
        End If

        MsgBox("Import Completed", MsgBoxStyle.Information)

        ' The Wait form is closed on this path, after both messages are acknowledged.
        Wait.Close()
        Return

' Logs the error text and number; mode 0 is used only when the log file does not exist yet.
AfterLoad:
        If System.IO.File.Exists(WArea & Errfile) = True Then
            mpWriteToTextFile(WArea & Errfile, Err.Description & " " & Err.Number, 1)
        Else
            mpWriteToTextFile(WArea & Errfile, Err.Description & " " & Err.Number, 0)
        End If

        ' Execution resumes after the statement that failed, so a failed lookup or insert skips
        ' just that statement and the loops carry on.
        Resume Next

    End Sub

End Module
