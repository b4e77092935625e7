' Exports one accounting period of party, product, sale and credit-return data from the ADO
' connection G_con into four FoxPro .dbf tables, then zips them. After a Yes/No confirmation and a
' stockist-code prompt, it logs the code and the widened period bounds in Mytable307_. It then
' copies the p, s, c and m template tables to names built from the code and cdt1's month and year,
' and opens them through DAO. The export runs only when SK_FindString returns True for one of the
' built-in firm names checked against the name in Mytable1000_. Sale lines feed two tables: the s
' table, which also takes credit returns, and the m table, which adds product and stock detail.
' Mytable3_, Mytable5_, Mytable8_ and Mytable70_ serve as lookup tables, and at the end the four
' files are zipped into a chosen folder.
Imports System.IO
Imports Ionic.Zip
Imports DAO
Partial Module Module17
    ''' <summary>
    ''' Runs entirely on the UI thread. It sets the module-level dates cdt1 and cdt2, which every
    ''' query and file name below depends on, and keeps the Wait form's label and progress bar
    ''' painted through Application.DoEvents between stages.
    ''' </summary>
    Public Sub OpenTableIMS()
        Dim I As Integer
        Dim LocSource As String, LocFinalName As String
        Dim r As New ADODB.Recordset
        Dim Msg_ As MsgBoxResult
        Dim Batchno As String, W As String
        Dim dbase As Database, PTmain As Recordset
        Dim STmain As Recordset, CTmain As Recordset, MSTmain As Recordset

        Dim k As Integer, st As String, st1 As String
        Dim Rs1 As New ADODB.Recordset
        Dim Rs2 As New ADODB.Recordset
        Dim Rs3 As New ADODB.Recordset
        Dim Cs2 As New ADODB.Recordset
        Dim key As Boolean
        Dim s1, s3, st4 As String
        Dim Rs4 As New ADODB.Recordset
        Dim ans As String
        ' qr1 to qr4 first hold the per-stockist table names. qr4 is later reused for SQL text,
        ' and qr5 holds the credit-return query.
        Dim qr1 As String = String.Empty, qr2 As String = String.Empty, qr3 As String = String.Empty, qr4 As String = String.Empty, qr5 As String = String.Empty


        ' DefaultButton2 makes No the default button, so pressing Enter leaves without changing
        ' anything.
        Msg_ = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If Msg_ = MsgBoxResult.No Then
            Exit Sub
        End If
        ' cdt1 becomes one day before yearfrom and cdt2 one day after yearto, read from the
        ' current row of Mytable1000_ without moving it. BETWEEN is inclusive, so both of those
        ' outer days also match the queries below.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        Dialog.ShowDialog()
        ' This exit comes before the stockist prompt and before any table or file is touched, and
        ' it compares against cdt2 after the extra day has been added.
        If cdt2 > CDate("31/07/2020") Then Exit Sub
        W = WArea
        Batchno = ""
        ' The prompt's default is the batchno of the first Mytable307_ row; with an empty table
        ' the default is blank.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            Batchno = Mytable307_.Fields("batchno").Value
        End If

        Batchno = InputBox("Enter Stockist Code", , Batchno)
        ' Cancel and a blank entry both return an empty string, so either one ends the routine
        ' here.
        If Batchno = "" Then
            Exit Sub
        End If
        ' A new log row is appended on every run, even when the same code and period were exported
        ' before. Its dates are stored as dd/MM/yyyy text.
        If Mytable307_.RecordCount > 0 Then Mytable307_.MoveLast()
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = Batchno
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        ' Names are a prefix letter, the code and cdt1's month and year: code AB with cdt1 in
        ' month 04 gives pAB04 followed by the four-digit year, and likewise for s, c and m.
        qr1 = "p" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")
        qr2 = "s" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")
        qr3 = "c" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")
        qr4 = "m" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")

        ' Overwrite is True, so rerunning for the same code and month starts again from fresh
        ' template copies and discards the earlier export.
        System.IO.File.Copy(WArea & "\p.dbf", WArea & "\" & qr1 & ".dbf", True)
        System.IO.File.Copy(WArea & "\s.dbf", WArea & "\" & qr2 & ".dbf", True)
        System.IO.File.Copy(WArea & "\c.dbf", WArea & "\" & qr3 & ".dbf", True)
        System.IO.File.Copy(WArea & "\m.dbf", WArea & "\" & qr4 & ".dbf", True)

        ' The FoxPro 2.5 connect string makes the folder W the database and each .dbf file in it a
        ' table named by its base name, which is how the copies above are opened by qr name. It is
        ' opened non-exclusive and writable.
        dbase = DAODBEngine_definst.Workspaces(0).OpenDatabase(W, False, False, "foxpro 2.5;")

        ' PTmain takes the c copy (parties), STmain the p copy (products), CTmain the s copy
        ' (sales and returns) and MSTmain the m copy.
        PTmain = dbase.OpenRecordset(qr3, RecordsetTypeEnum.dbOpenDynaset)
        STmain = dbase.OpenRecordset(qr1, RecordsetTypeEnum.dbOpenDynaset)
        CTmain = dbase.OpenRecordset(qr2, RecordsetTypeEnum.dbOpenDynaset)
        MSTmain = dbase.OpenRecordset(qr4, RecordsetTypeEnum.dbOpenDynaset)

        ' s3 stays unset when Mytable1000_ has no rows, and it is the value every firm name is
        ' tested against.
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            s3 = Mytable1000_.Fields("name").Value
        End If

        ' Index 0 and entries above 87 are never filled or searched.
        Dim FirmList(200) As Object
        FirmList(1) = "SAMPLE STOCKIST 01"
        FirmList(2) = "SAMPLE STOCKIST 02"
        FirmList(3) = "SAMPLE STOCKIST 03"
        FirmList(4) = "SAMPLE STOCKIST 04"
        FirmList(5) = "SAMPLE STOCKIST 05"
        FirmList(6) = "SAMPLE STOCKIST 06"
        FirmList(7) = "SAMPLE STOCKIST 07"
        FirmList(8) = "SAMPLE STOCKIST 08"
        FirmList(9) = "SAMPLE STOCKIST 09"
        FirmList(10) = "SAMPLE STOCKIST 10"
        FirmList(11) = "SAMPLE STOCKIST 11"
        FirmList(12) = "SAMPLE STOCKIST 12"
        FirmList(13) = "SAMPLE STOCKIST 13"
        FirmList(14) = "SAMPLE STOCKIST 14"
        FirmList(15) = "SAMPLE STOCKIST 15"
        FirmList(16) = "SAMPLE STOCKIST 16"
        FirmList(17) = "SAMPLE STOCKIST 17"
        FirmList(18) = "SAMPLE STOCKIST 18"
        FirmList(19) = "SAMPLE STOCKIST 19"
        FirmList(20) = "SAMPLE STOCKIST 20"
        FirmList(21) = "SAMPLE STOCKIST 21"
        FirmList(22) = "SAMPLE STOCKIST 22"
        FirmList(23) = "SAMPLE STOCKIST 23"
        FirmList(24) = "SAMPLE STOCKIST 24"
        FirmList(25) = "SAMPLE STOCKIST 25"
        FirmList(26) = "SAMPLE STOCKIST 26"
        FirmList(27) = "SAMPLE STOCKIST 27"
        FirmList(28) = "SAMPLE STOCKIST 28"
        FirmList(29) = "SAMPLE STOCKIST 29"
        FirmList(30) = "SAMPLE STOCKIST 30"
        FirmList(31) = "SAMPLE STOCKIST 31"
        FirmList(32) = "SAMPLE STOCKIST 32"
        FirmList(33) = "SAMPLE STOCKIST 33"
        FirmList(34) = "SAMPLE STOCKIST 34"
        FirmList(35) = "SAMPLE STOCKIST 35"
        FirmList(36) = "SAMPLE STOCKIST 36"
        FirmList(37) = "SAMPLE STOCKIST 37"
        FirmList(38) = "SAMPLE STOCKIST 38"
        FirmList(39) = "SAMPLE STOCKIST 39"
        FirmList(40) = "SAMPLE STOCKIST 40"
        FirmList(41) = "SAMPLE STOCKIST 41"
        FirmList(42) = "SAMPLE STOCKIST 42"
        FirmList(43) = "SAMPLE STOCKIST 43"
        FirmList(44) = "SAMPLE STOCKIST 44"
        FirmList(45) = "SAMPLE STOCKIST 45"
        FirmList(46) = "SAMPLE STOCKIST 46"
        FirmList(47) = "SAMPLE STOCKIST 47"
        FirmList(48) = "SAMPLE STOCKIST 48"
        FirmList(49) = "SAMPLE STOCKIST 49"
        FirmList(50) = "SAMPLE STOCKIST 50"
        FirmList(51) = "SAMPLE STOCKIST 51"
        FirmList(52) = "SAMPLE STOCKIST 52"
        FirmList(53) = "SAMPLE STOCKIST 53"
        FirmList(54) = "SAMPLE STOCKIST 54"
        FirmList(55) = "SAMPLE STOCKIST 55"
        FirmList(56) = "SAMPLE STOCKIST 56"
        FirmList(57) = "SAMPLE STOCKIST 57"
        FirmList(58) = "SAMPLE STOCKIST 58"
        FirmList(59) = "SAMPLE STOCKIST 59"
        FirmList(60) = "SAMPLE STOCKIST 60"
        FirmList(61) = "SAMPLE STOCKIST 61"
        FirmList(62) = "SAMPLE STOCKIST 62"
        FirmList(63) = "SAMPLE STOCKIST 63"
        FirmList(64) = "SAMPLE STOCKIST 64"
        FirmList(65) = "SAMPLE STOCKIST 65"
        FirmList(66) = "SAMPLE STOCKIST 66"
        FirmList(67) = "SAMPLE STOCKIST 67"
        FirmList(68) = "SAMPLE STOCKIST 68"
        FirmList(69) = "SAMPLE STOCKIST 69"
        FirmList(70) = "SAMPLE STOCKIST 70"
        FirmList(71) = "SAMPLE STOCKIST 71"
        FirmList(72) = "SAMPLE STOCKIST 72"
        FirmList(73) = "SAMPLE STOCKIST 73"
        FirmList(74) = "SAMPLE STOCKIST 74"
        FirmList(75) = "SAMPLE STOCKIST 75"
        FirmList(76) = "SAMPLE STOCKIST 76"
        FirmList(77) = "SAMPLE STOCKIST 77"
        FirmList(78) = "SAMPLE STOCKIST 78"
        FirmList(79) = "SAMPLE STOCKIST 79"
        FirmList(80) = "ACME ENTERPRISES"
        FirmList(81) = "SAMPLE STOCKIST 81"
        FirmList(82) = "SAMPLE STOCKIST 82"
        FirmList(83) = "SAMPLE STOCKIST 83"
        FirmList(84) = "SAMPLE STOCKIST 84"
        FirmList(85) = "SAMPLE STOCKIST 85"
        FirmList(86) = "SAMPLE STOCKIST 86"
        FirmList(87) = "SAMPLE STOCKIST 87"
        st4 = s3
        ' The loop stops at the first entry for which SK_FindString returns True. After a full
        ' pass without a match, key holds the False from entry 87.
        For k = 1 To 87
            key = SK_FindString(FirmList(k), st4)
            If key Then Exit For
        Next
        ' Without a match nothing is exported, but the template copies and the Mytable307_ row
        ' made above remain.
        If key Then

            ' cdt1 and cdt2 are written as Jet #MM-dd-yyyy# literals, so day 05, month 03, year
            ' 2019 becomes #03-05-2019#. Only parties with a sale in range are exported.
            s1 = "select party.* from party where pcode in (select sale.pcode from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
            ' Static cursors report a real RecordCount, which the progress maximums and the
            ' MoveFirst guards rely on. Each party appears once because of the IN subquery.
            Rs1.Open(s1, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            ' Selects every product that has at least one sale line in the window, each product
            ' once.
            st = "select product.* from product where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))"
            Rs2.Open(st, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            ' These sale lines are walked twice: once for the s table and, after a rewind, once
            ' for the m table.
            st1 = "select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
            Rs3.Open(st1, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)

            ' Credit-return lines are chosen by creditdate, not by the date of the sale being
            ' returned.
            qr5 = "select creditdetail.* from creditdetail where creditno in (select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
            Cs2.Open(qr5, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)


            If Rs1.RecordCount > 0 Then
                Rs1.MoveFirst()
            End If
            If Rs2.RecordCount > 0 Then
                Rs2.MoveFirst()
            End If
            If Rs3.RecordCount > 0 Then
                Rs3.MoveFirst()
            End If

            Wait.Show()

            With Wait
                ' The maximum is RecordCount + 1 because AbsolutePosition counts from 1, so the
                ' last row never exceeds it and an empty set still gives a valid range.
                .ProgressBar1.Maximum = Rs1.RecordCount + 1
                .ProgressBar1.Minimum = 0

                Wait.Command1.Text = "Inserting Parties..."
                Application.DoEvents()

                While Rs1.EOF = False

                    .ProgressBar1.Value = Rs1.AbsolutePosition
                    PTmain.AddNew()
                    PTmain.Fields("STK_CODE").Value = Batchno
                    ' Str puts a leading space before positive numbers, which LTrim removes: pcode
                    ' 42 gives " 42" and then "42".
                    PTmain.Fields("CUST_CODE").Value = LTrim(Str(Rs1.Fields("pcode").Value))
                    ' Names longer than 30 characters are cut to their first 30.
                    PTmain.Fields("CUST_NAME").Value = Mid(Rs1.Fields("pname").Value, 1, 30)
                    PTmain.Fields("CUST_ADD").Value = Rs1.Fields("address1").Value
                    PTmain.Fields("cust_add1").Value = Rs1.Fields("address2").Value
                    PTmain.Fields("city").Value = Rs1.Fields("city").Value
                    PTmain.Fields("state").Value = Rs1.Fields("state").Value
                    PTmain.Fields("zip").Value = Rs1.Fields("pincode").Value
                    PTmain.Fields("tel").Value = Rs1.Fields("phone1").Value
                    PTmain.Update()
                    Rs1.MoveNext()

                End While

                While Rs1.EOF = False

                    .ProgressBar1.Value = Rs1.AbsolutePosition
                    PTmain.AddNew()
                    PTmain.Fields("STK_CODE").Value = Batchno
                    PTmain.Fields("CUST_CODE").Value = LTrim(Str(Rs1.Fields("pcode").Value))
                    PTmain.Fields("CUST_NAME").Value = Mid(Rs1.Fields("pname").Value, 1, 30)
                    PTmain.Fields("CUST_ADD").Value = Rs1.Fields("address1").Value
                    PTmain.Fields("cust_add1").Value = Rs1.Fields("address2").Value
                    PTmain.Fields("city").Value = Rs1.Fields("city").Value
                    PTmain.Fields("state").Value = Rs1.Fields("state").Value
                    PTmain.Fields("zip").Value = Rs1.Fields("pincode").Value
                    PTmain.Fields("tel").Value = Rs1.Fields("phone1").Value
                    PTmain.Update()
                    Rs1.MoveNext()

                End While


                .ProgressBar1.Maximum = Rs2.RecordCount + 1
                .ProgressBar1.Minimum = 0

                Wait.Command1.Text = "Inserting Products..."
                Application.DoEvents()

                While Rs2.EOF = False


                    .ProgressBar1.Value = Rs2.AbsolutePosition
                    STmain.AddNew()

                    STmain.Fields("STK_CODE").Value = Batchno
                    STmain.Fields("comp_CODE").Value = LTrim(Str(Rs2.Fields("company").Value))
                    ' ADO Find searches forward from the current row, so MoveFirst is needed for
                    ' each lookup. When nothing matches, Find leaves the recordset at EOF and
                    ' reading Fields raises an error.
                    Mytable3_.MoveFirst()
                    Mytable3_.Find("pcode=" & Val(Rs2.Fields("company").Value))
                    STmain.Fields("comp_NAME").Value = Mytable3_.Fields("pname").Value
                    STmain.Fields("prod_code").Value = LTrim(Str(Rs2.Fields("pno1").Value))
                    STmain.Fields("prod_name").Value = Rs2.Fields("pname").Value
                    ' Pack sizes 10 and 1 give "10x1"; the m table below uses a capital X.
                    STmain.Fields("pack_name").Value = LTrim(Str(Rs2.Fields("pack1").Value)) & "x" & LTrim(Str(Rs2.Fields("pack2").Value))
                    ' qr4 is overwritten with SQL here, which is why the table names are rebuilt
                    ' before zipping.
                    qr4 = "select stock.mrp from  stock where pno1 = " & LTrim(Str(Rs2.Fields("pno1").Value)) & " order by pno2 desc"
                    Rs4.Open(qr4, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
                    ' Stock rows are ordered by pno2 descending, and the mrp of the first one is
                    ' used. A product with no stock row falls back to its own mrp.
                    If Rs4.RecordCount > 0 Then
                        Rs4.MoveFirst()
                        STmain.Fields("price").Value = Rs4.Fields("mrp").Value
                    Else
                        STmain.Fields("price").Value = Rs2.Fields("mrp").Value
                    End If
                    ' The same Recordset object is reopened for the next product, and ADO will not
                    ' Open a recordset that is still open.
                    Rs4.Close()
                    STmain.Update()


                    Rs2.MoveNext()

                End While

                .ProgressBar1.Maximum = Rs3.RecordCount + 1
                .ProgressBar1.Minimum = 0

                Wait.Command1.Text = "Inserting Sales..."
                Application.DoEvents()

                While Rs3.EOF = False

                    .ProgressBar1.Value = Rs3.AbsolutePosition
                    CTmain.AddNew()
                    CTmain.Fields("STK_CODE").Value = Batchno

                    ' The sale header in Mytable5_ supplies the customer code and invoice date
                    ' that the detail line lacks.
                    Mytable5_.MoveFirst()
                    Mytable5_.Find("invno='" & Rs3.Fields("invno").Value & "'")
                    CTmain.Fields("cust_CODE").Value = LTrim(Str(Mytable5_.Fields("pcode").Value))
                    CTmain.Fields("prod_CODE").Value = LTrim(Str(Rs3.Fields("pNO1").Value))
                    ' The s table gets a two-digit year, while the m table below gets four digits.
                    CTmain.Fields("tran_date").Value = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy")
                    CTmain.Fields("Inv_Num").Value = Rs3.Fields("invno").Value
                    CTmain.Fields("Batch_Num").Value = Rs3.Fields("batchno").Value
                    CTmain.Fields("exp_date").Value = Format(Rs3.Fields("expdate").Value, "MM/yyyy")
                    CTmain.Fields("Qty").Value = Rs3.Fields("quantity").Value
                    CTmain.Fields("Free_units").Value = Rs3.Fields("freequantity").Value
                    CTmain.Fields("Discounts").Value = Rs3.Fields("discountper").Value
                    CTmain.Fields("Sale_price").Value = Rs3.Fields("rate").Value

                    Mytable70_.MoveFirst()
                    ' The tax row is found by matching taxname against the line's taxper text, and
                    ' its percent is stored as Sale_Tax.
                    Mytable70_.Find("taxname='" & Rs3.Fields("taxper").Value & "'")
                    CTmain.Fields("Sale_Tax").Value = Mytable70_.Fields("percent").Value
                    ' SO marks sale lines so they can be told apart from the SR return lines
                    ' written to the same table.
                    CTmain.Fields("Tran_type").Value = "SO"
                    CTmain.Update()

                    Rs3.MoveNext()

                End While

                Dim ff As String

                .ProgressBar1.Maximum = Cs2.RecordCount + 1
                .ProgressBar1.Minimum = 0

                Wait.Command1.Text = "Inserting Sales Return..."
                Application.DoEvents()

                ' Returns go into the same CTmain table as sales, using the same fields, with
                ' Inv_Num holding the credit number.
                While Cs2.EOF = False

                    .ProgressBar1.Value = Cs2.AbsolutePosition
                    CTmain.AddNew()
                    CTmain.Fields("STK_CODE").Value = Batchno

                    Mytable5_.MoveFirst()
                    ff = Cs2.Fields("RetInvno").Value
                    ' The reference is upper-cased and the SALE- prefix is dropped, so "sale-105"
                    ' becomes "105" before the header lookup.
                    ff = Replace(ff.ToUpper, "SALE-", "")
                    Mytable5_.Find("invno='" & ff & "'")
                    CTmain.Fields("cust_CODE").Value = LTrim(Str(Mytable5_.Fields("pcode").Value))
                    CTmain.Fields("prod_CODE").Value = LTrim(Str(Cs2.Fields("pNO1").Value))
                    CTmain.Fields("tran_date").Value = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy")
                    CTmain.Fields("Inv_Num").Value = Cs2.Fields("creditno").Value
                    CTmain.Fields("Batch_Num").Value = Cs2.Fields("batchno").Value
                    CTmain.Fields("exp_date").Value = Format(Cs2.Fields("expdate").Value, "MM/yyyy")
                    CTmain.Fields("Qty").Value = Cs2.Fields("quantity").Value
                    ' Return lines name their fields quantityfree, rate1 and taxtype, where sale
                    ' lines use freequantity, rate and taxper.
                    CTmain.Fields("Free_units").Value = Cs2.Fields("quantityfree").Value
                    CTmain.Fields("Discounts").Value = Cs2.Fields("discountper").Value
                    CTmain.Fields("Sale_price").Value = Cs2.Fields("rate1").Value

                    Mytable70_.MoveFirst()
                    Mytable70_.Find("taxname='" & Cs2.Fields("taxtype").Value & "'")
                    CTmain.Fields("Sale_Tax").Value = Mytable70_.Fields("percent").Value
                    CTmain.Fields("Tran_type").Value = "SR"

                    CTmain.Update()

                    Cs2.MoveNext()

                End While

                ' The sales loop left Rs3 at EOF, so it is rewound here. An empty set stays at EOF
                ' and the loop below is skipped.
                If Rs3.RecordCount > 0 Then
                    Rs3.MoveFirst()
                End If

                .ProgressBar1.Maximum = Rs3.RecordCount + 1
                .ProgressBar1.Minimum = 0

                Wait.Command1.Text = "Inserting M Sales..."
                Application.DoEvents()

                While Rs3.EOF = False

                    .ProgressBar1.Value = Rs3.AbsolutePosition
                    ' Each sale line also gets one m-table row, with product and company names
                    ' taken from Mytable8_ and Mytable3_ rather than Rs2.
                    MSTmain.AddNew()

                    MSTmain.Fields("STK_CODE").Value = Batchno

                    MSTmain.Fields("Inv_No").Value = Rs3.Fields("invno").Value

                    Mytable5_.MoveFirst()
                    Mytable5_.Find("invno='" & Rs3.Fields("invno").Value & "'")
                    MSTmain.Fields("inv_date").Value = Format(Mytable5_.Fields("invdate").Value, "dd/MM/yyyy")
                    MSTmain.Fields("prod_CODE").Value = LTrim(Str(Rs3.Fields("pNO1").Value))

                    Mytable8_.MoveFirst()
                    Mytable8_.Find("pno1=" & Val(Rs3.Fields("pNO1").Value))
                    MSTmain.Fields("prod_name").Value = Mytable8_.Fields("pname").Value
                    MSTmain.Fields("pack_size").Value = LTrim(Str(Mytable8_.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8_.Fields("pack2").Value))

                    Mytable3_.MoveFirst()
                    ' The company code comes from the product row in Mytable8_, and both comp_name
                    ' and comp_code are read from the matched Mytable3_ row.
                    Mytable3_.Find("pcode=" & Val(Mytable8_.Fields("company").Value))
                    MSTmain.Fields("comp_name").Value = Mytable3_.Fields("pname").Value
                    MSTmain.Fields("comp_code").Value = Mytable3_.Fields("pcode").Value

                    MSTmain.Fields("BatchNum").Value = Rs3.Fields("batchno").Value
                    MSTmain.Fields("expdate").Value = Format(Rs3.Fields("expdate").Value, "MM/yyyy")

                    ' Single quotes in the batch are doubled so the literal stays intact (O'X
                    ' becomes O''X). The first matching stock row's purchaserate is used, and when
                    ' no row matches, reading it at EOF raises an error.
                    r.Open("select stock.purchaserate from stock where pno1=" & LTrim(Str(Rs3.Fields("pNO1").Value)) & " and batchno='" & Replace(Rs3.Fields("batchno").Value & "", "'", "''") & "'", G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
                    MSTmain.Fields("pts").Value = r.Fields("purchaserate").Value
                    r.Close()

                    MSTmain.Fields("ptr").Value = Rs3.Fields("rate").Value
                    MSTmain.Fields("mrp").Value = Rs3.Fields("mrp").Value
                    Mytable70_.MoveFirst()
                    Mytable70_.Find("taxname='" & Rs3.Fields("taxper").Value & "'")
                    ' Only a taxonrate of 3 marks the MRP as tax-inclusive. Every other value
                    ' gives N for both flags, and ptr_incvat is always N.
                    If Mytable70_.Fields("taxonrate").Value = 3 Then
                        MSTmain.Fields("mrp_incvat").Value = "Y"
                        MSTmain.Fields("ptr_incvat").Value = "N"
                    Else
                        MSTmain.Fields("mrp_incvat").Value = "N"
                        MSTmain.Fields("ptr_incvat").Value = "N"
                    End If
                    MSTmain.Fields("vat_value").Value = Mytable70_.Fields("percent").Value
                    MSTmain.Update()

                    Rs3.MoveNext()

                End While

                ' Closing the database releases DAO's hold on the .dbf files before they are read
                ' into the archive.
                dbase.Close()

                ' A blank target, including Cancel, makes the archive go to WArea.
                ans = InputBox("Enter Target ",, "")
                If ans = "" Then
                    LocSource = WArea
                Else
                    LocSource = ans
                End If
                ' For code AB and cdt1 in month 04 the archive becomes target\AB04 followed by the
                ' year, with .zip appended below.
                LocFinalName = LocSource & "\" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")
                ' The names are rebuilt because qr4 was overwritten with SQL in the product loop;
                ' the values match those used for the copies.
                qr1 = "p" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")
                qr2 = "s" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")
                qr3 = "c" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")
                qr4 = "m" & Batchno & Format(cdt1, "MM") & Format(cdt1, "yyyy")

                Dim strflname As New ZipFile
                ' The four exports written above are taken. An empty directory path in AddFile
                ' puts each file at the archive root.
                Dim varmyfile() = {WArea & "\" & qr1 & ".dbf", WArea & "\" & qr2 & ".dbf", WArea & "\" & qr3 & ".dbf", WArea & "\" & qr4 & ".dbf"}

                For Each strmyfl As String In varmyfile
                    strflname.AddFile(strmyfl, "")
                Next

                ' The name built above has no .zip unless the target or code contains it, so the
                ' extension is normally appended here.
                If Not LocFinalName.ToUpper.Contains(".ZIP") Then LocFinalName = LocFinalName & ".zip"
                strflname.Save(LocFinalName)
                strflname.Dispose()

                If System.IO.File.Exists(LocFinalName) Then I = 1

                If I Then
                    MsgBox("!! Back Up Completed !!")
                Else
                    MsgBox("!! Back Up Not Completed !!")
                End If

                ' This message appears whether or not the archive was found.
                MsgBox("Import Completed", MsgBoxStyle.Information)

                Wait.Close()
                Exit Sub
            End With
            MsgBox(Err.Description)
            Resume Next
        End If

    End Sub
End Module
