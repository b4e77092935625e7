' Exports one accounting year's parties, products, sale lines and sale returns from the main
' database into four dBase files named after a stockist code, then zips them. The routine asks for
' confirmation, widens the year range taken from Mytable1000_, records the code and range as a new
' Mytable307_ row, and copies four template .dbf files to fresh names. Source rows come as
' DataTables from mpReturnDatatable over G_DtoleCon; names, dates and tax rates are filled in by
' Find lookups on other Mytable recordsets. Each row is then written through a parameterized
' insert on dbfcon. The export runs only when the company name matches one of a fixed list, and
' dbfcon is closed before the files are zipped.
Imports System.Data.OleDb
Imports System.IO

Partial Module clsConvert
    Public Sub OpenTableIMS_DtOleDbAll_04072019()
        ' With this in force, a statement that raises an error is skipped and the next one runs,
        ' so no step below stops the routine on failure.
        On Error Resume Next

        Dim mprodfile, fpath As String
        Dim mbackup As Integer
        Dim dtProduct, dtPurchase As New DataTable()
        Dim dtCompany3, dtParty, dtSaleG, dtSaleReturnG As New DataTable()
        Dim dtCommand As String = String.Empty
        Dim mretinv As String
        Dim mbest As MsgBoxResult
        Dim mpath, mpath1 As String
        Dim mname As String = Nothing
        Dim pstr1 As String
        Dim mindex As Integer
        Dim mfound As Boolean
        ' The default button is No, so pressing Enter cancels before any row or file is touched.
        mbest = MsgBox("Insert  Data", vbInformation + vbYesNo + vbDefaultButton2)
        If mbest = vbNo Then
            Exit Sub
        End If
        ' The range is widened by one day on each side, so it runs from the day before yearfrom to
        ' the day after yearto; cdt1 and cdt2 feed every query and file name below.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        Dialog.ShowDialog()
        ' The run stops when the widened end date falls after a fixed cutoff; the string is
        ' converted to a date for the comparison.
        If cdt2 > "31/07/2019" Then
            Exit Sub
        End If
        mpath1 = WArea
        mpath = ""
        ' The prompt is pre-filled with batchno from the first Mytable307_ row; a blank answer
        ' ends the routine before anything is written.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            mpath = Mytable307_.Fields("batchno").Value
        End If
        mpath = InputBox("Enter Stockist Code", "", mpath)
        If mpath = "" Then Exit Sub
        ' A new row is appended holding the entered code and the widened range as dd/MM/yyyy text;
        ' it is kept even if the export later ends without writing.
        If Mytable307_.RecordCount > 0 Then Mytable307_.MoveLast()
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = mpath
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()
        ' Each name is a prefix letter, the code, the two-digit month of cdt1 and the fourth
        ' character of its four-digit year. For example, code K12 with cdt1 in month 03 of a year
        ' ending in 8 gives pK12038. The month is that of cdt1, which is one day before yearfrom.
        mprodfile = "p" & mpath & Format(CDate(cdt1), "MM") & Mid(LTrim(Format(CDate(cdt1), "yyyy")), 4, 1)
        Dim msalefile As String = "s" & mpath & Format(CDate(cdt1), "MM") & Mid(LTrim(Format(CDate(cdt1), "yyyy")), 4, 1)
        Dim mcustfile As String = "c" & mpath & Format(CDate(cdt1), "MM") & Mid(LTrim(Format(CDate(cdt1), "yyyy")), 4, 1)
        Dim mmsalefile As String = "m" & mpath & Format(CDate(cdt1), "MM") & Mid(LTrim(Format(CDate(cdt1), "yyyy")), 4, 1)
        ' Files left from an earlier run with the same code and month are removed first, so each
        ' export starts from the empty templates.
        If System.IO.File.Exists(WArea & "\" & mprodfile & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & mprodfile & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & msalefile & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & msalefile & ".dbf")
        End If


        If System.IO.File.Exists(WArea & "\" & mcustfile & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & mcustfile & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & mmsalefile & ".dbf") = True Then
            System.IO.File.Delete(WArea & "\" & mmsalefile & ".dbf")
        End If
        ' The templates p, s, c and m in WArea supply the columns that the inserts below name; the
        ' copies are the only files written to.
        FileCopy(WArea & "\p.dbf", WArea & "\" & mprodfile & ".dbf")
        FileCopy(WArea & "\s.dbf", WArea & "\" & msalefile & ".dbf")
        FileCopy(WArea & "\c.dbf", WArea & "\" & mcustfile & ".dbf")
        FileCopy(WArea & "\m.dbf", WArea & "\" & mmsalefile & ".dbf")
        Dim oledbCommand = New OleDbCommand()
        Dim oledbCommand1 = New OleDbCommand()
        Dim oledbCommand2 = New OleDbCommand()
        Dim oledbCommand5 = New OleDbCommand()
        Dim sqlQuery As String = ""
        Dim sqlQuery1 As String = ""
        Dim sqlQuery2 As String = ""
        Dim sqlQuery5 As String = ""
        oledbCommand = New OleDbCommand()
        oledbCommand1 = New OleDbCommand()
        oledbCommand2 = New OleDbCommand()
        oledbCommand5 = New OleDbCommand()
        ' mname, the name on the first Mytable1000_ row, is the value matched against the list
        ' below.
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            mname = Mytable1000_.Fields("name").Value
        End If


        ' The array has slots 0 to 200, but only 1 to 90 are filled and searched.
        Dim pstring(200)
        pstring(1) = "DEMO CLIENT 01"
        pstring(2) = "DEMO CLIENT 02"
        pstring(3) = "DEMO CLIENT 03"
        pstring(4) = "DEMO CLIENT 04"
        pstring(5) = "DEMO CLIENT 05"
        pstring(6) = "DEMO CLIENT 06"
        pstring(7) = "DEMO CLIENT 07"
        pstring(8) = "DEMO CLIENT 08"
        pstring(9) = "DEMO CLIENT 09"
        pstring(10) = "DEMO CLIENT 10"
        pstring(11) = "DEMO CLIENT 11"
        pstring(12) = "DEMO CLIENT 12"
        pstring(13) = "DEMO CLIENT 13"
        pstring(14) = "DEMO CLIENT 14"
        pstring(15) = "DEMO CLIENT 15"
        pstring(16) = "DEMO CLIENT 16"
        pstring(17) = "DEMO CLIENT 17"
        pstring(18) = "DEMO CLIENT 18"
        pstring(19) = "DEMO CLIENT 19"
        pstring(20) = "DEMO CLIENT 20"
        pstring(21) = "DEMO CLIENT 21"
        pstring(22) = "DEMO CLIENT 22"
        pstring(23) = "DEMO CLIENT 23"
        pstring(24) = "DEMO CLIENT 24"
        pstring(25) = "DEMO CLIENT 25"
        pstring(26) = "DEMO CLIENT 26"
        pstring(27) = "DEMO CLIENT 27"
        pstring(28) = "DEMO CLIENT 28"
        pstring(29) = "DEMO CLIENT 29"
        pstring(30) = "DEMO CLIENT 30"
        pstring(31) = "DEMO CLIENT 31"
        pstring(32) = "DEMO CLIENT 32"
        pstring(33) = "DEMO CLIENT 33"
        pstring(34) = "DEMO CLIENT 34"
        pstring(35) = "DEMO CLIENT 35"
        pstring(36) = "DEMO CLIENT 36"
        pstring(37) = "DEMO CLIENT 37"
        pstring(38) = "DEMO CLIENT 38"
        pstring(39) = "DEMO CLIENT 39"
        pstring(40) = "DEMO CLIENT 40"
        pstring(41) = "DEMO CLIENT 41"
        pstring(42) = "DEMO CLIENT 42"
        pstring(43) = "DEMO CLIENT 43"
        pstring(44) = "DEMO CLIENT 44"
        pstring(45) = "DEMO CLIENT 45"
        pstring(46) = "DEMO CLIENT 46"
        pstring(47) = "DEMO CLIENT 47"


        pstring(48) = "DEMO CLIENT 48"
        pstring(49) = "DEMO CLIENT 49"
        pstring(50) = "DEMO CLIENT 50"
        pstring(51) = "DEMO CLIENT 51"
        pstring(52) = "DEMO CLIENT 52"
        pstring(53) = "DEMO CLIENT 53"
        pstring(54) = "DEMO CLIENT 54"
        pstring(55) = "DEMO CLIENT 55"
        pstring(56) = "DEMO CLIENT 56"
        pstring(57) = "DEMO CLIENT 57"
        pstring(58) = "DEMO CLIENT 58"
        pstring(59) = "DEMO CLIENT 59"
        pstring(60) = "DEMO CLIENT 60"
        pstring(61) = "DEMO CLIENT 61"
        pstring(62) = "DEMO CLIENT 62"
        pstring(63) = "DEMO CLIENT 63"
        pstring(64) = "DEMO CLIENT 64"
        pstring(65) = "DEMO CLIENT 65"
        pstring(66) = "DEMO CLIENT 66"
        pstring(67) = "DEMO CLIENT 67"
        pstring(68) = "DEMO CLIENT 68"
        pstring(69) = "DEMO CLIENT 69"
        pstring(70) = "DEMO CLIENT 70"
        pstring(71) = "DEMO CLIENT 71"
        pstring(72) = "DEMO CLIENT 72"
        pstring(73) = "DEMO CLIENT 73"
        pstring(74) = "DEMO CLIENT 74"
        pstring(75) = "DEMO CLIENT 75"
        pstring(76) = "DEMO CLIENT 76"
        pstring(77) = "DEMO CLIENT 77"
        pstring(78) = "DEMO CLIENT 78"
        pstring(79) = "DEMO CLIENT 79"
        pstring(80) = "DEMO CLIENT 80"
        pstring(81) = "DEMO CLIENT 81"
        pstring(82) = "DEMO CLIENT 82"
        pstring(83) = "DEMO CLIENT 83"
        pstring(84) = "DEMO CLIENT 84"
        pstring(85) = "DEMO CLIENT 85"
        pstring(86) = "DEMO CLIENT 86"
        pstring(87) = "DEMO CLIENT 87"
        pstring(88) = "DEMO CLIENT 88"
        pstring(89) = "DEMO CLIENT 89"
        pstring(90) = "DEMO CLIENT 90"
        ' Entries 1 to 90 are passed to SK_FindString in turn with the company name, and the loop
        ' stops at the first True. If none gives True, mfound stays False and the routine ends at
        ' the final Else.
        pstr1 = mname
        mindex = 1
        Do
            mfound = SK_FindString(pstring(mindex), pstr1)
            If mfound Then
                Exit Do
            End If
            mindex = mindex + 1
        Loop While mindex <= 90
        If mfound Then

            ' cdt1 and cdt2 are written as #MM-dd-yyyy# literals. For example, 31/03/2018
            ' becomes #03-31-2018#. Parties and products are limited to those on sales in the
            ' range, not on returns.
            dtCommand = "select party.* from party where pcode in (select sale.pcode from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
            dtParty = mpReturnDatatable(dtCommand, G_DtoleCon)
            ' Products are limited to those on sale lines in the range, found through saledetail
            ' and then sale invoice numbers.
            dtCommand = "select product.* from product where pno1 in (select saledetail.pno1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))"
            dtProduct = mpReturnDatatable(dtCommand, G_DtoleCon)

            ' These sale lines drive both the s file and the m file below.
            dtCommand = "select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
            dtSaleG = mpReturnDatatable(dtCommand, G_DtoleCon)
            ' Returns are selected by creditdate, the date on the credit note, not by the date of
            ' the sale they refer to.
            dtCommand = "select creditdetail.* from creditdetail where creditno in (select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
            dtSaleReturnG = mpReturnDatatable(dtCommand, G_DtoleCon)


            ' The Wait form shows progress; DoEvents lets it repaint its label before the loop
            ' takes over the thread.
            Wait.Show()
            Wait.ProgressBar1.Maximum = dtParty.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Parties..."
            Application.DoEvents()

            For i As Integer = 0 To dtParty.Rows.Count - 1
                Wait.ProgressBar1.Value = CInt(((i + 1) * 100) / dtParty.Rows.Count)
                ' The table name in the insert is the copied file name with .dbf, so each export
                ' writes to its own file.
                sqlQuery = "insert into " & mcustfile & ".dbf(STK_CODE,CUST_CODE,CUST_NAME,CUST_ADD,cust_add1,city,state,zip,tel) values(?,?,?,?,?,?,?,?,?)"
                Using oledbCommand
                    ' OleDb parameters are positional for the ? markers, so the order of the
                    ' AddWithValue calls must match the column list; the names given are not used
                    ' for matching.
                    oledbCommand = New OleDbCommand(sqlQuery, dbfcon)
                    oledbCommand.Parameters.AddWithValue("@STK_CODE", mpath)
                    ' Str renders the code with a leading space for non-negative numbers, which
                    ' LTrim removes; for example 105 becomes "105".
                    oledbCommand.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(dtParty.Rows(i)("pcode").ToString)))
                    ' Names are cut to their first 30 characters.
                    oledbCommand.Parameters.AddWithValue("@CUST_NAME", Mid(dtParty.Rows(i)("pname").ToString, 1, 30))
                    oledbCommand.Parameters.AddWithValue("@CUST_ADD", dtParty.Rows(i)("address1").ToString)
                    oledbCommand.Parameters.AddWithValue("@cust_add1", dtParty.Rows(i)("address2").ToString)
                    oledbCommand.Parameters.AddWithValue("@city", dtParty.Rows(i)("city").ToString)
                    oledbCommand.Parameters.AddWithValue("@state", dtParty.Rows(i)("state").ToString)
                    oledbCommand.Parameters.AddWithValue("@zip", dtParty.Rows(i)("pincode").ToString)
                    oledbCommand.Parameters.AddWithValue("@tel", dtParty.Rows(i)("phone1").ToString)


                    oledbCommand.ExecuteNonQuery()
                End Using

            Next


            Wait.ProgressBar1.Maximum = dtProduct.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Products..."
            Application.DoEvents()

            For i As Integer = 0 To dtProduct.Rows.Count - 1
                Wait.ProgressBar1.Value = CInt(((i + 1) * 100) / dtProduct.Rows.Count)
                sqlQuery1 = "insert into " & mprodfile & ".dbf(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,price) values(?,?,?,?,?,?,?)"
                Using oledbCommand1
                    oledbCommand1 = New OleDbCommand(sqlQuery1, dbfcon)

                    oledbCommand1.Parameters.AddWithValue("@STK_CODE", mpath)

                    oledbCommand1.Parameters.AddWithValue("@comp_CODE", LTrim(Str(dtProduct.Rows(i)("company").ToString)))
                    ' MoveFirst comes before each Find because an ADO Find searches forward from
                    ' the current record; without it a lookup could miss a row above the cursor.
                    Mytable3_.MoveFirst()
                    Mytable3_.Find("pcode=" & Val(dtProduct.Rows(i)("company").ToString))
                    oledbCommand1.Parameters.AddWithValue("@comp_NAME", Mytable3_.Fields("pname").Value)
                    oledbCommand1.Parameters.AddWithValue("@prod_code", LTrim(Str(dtProduct.Rows(i)("pno1").ToString)))
                    oledbCommand1.Parameters.AddWithValue("@prod_name", dtProduct.Rows(i)("pname").ToString)
                    ' The pack text is pack1, a lowercase x, then pack2; for example 10 and 1 give
                    ' 10x1.
                    oledbCommand1.Parameters.AddWithValue("@pack_name", LTrim(Str(dtProduct.Rows(i)("pack1").ToString)) & "x" & LTrim(Str(dtProduct.Rows(i)("pack2").ToString)))
                    ' The price is the mrp on the stock row with the highest pno2 for the product;
                    ' when the product has no stock rows, the product's own mrp is used.
                    dtCompany3 = mpReturnDatatable("select stock.mrp from  stock where pno1 = " & LTrim(Str(dtProduct.Rows(i)("pno1").ToString)) & " order by pno2 desc", G_DtoleCon)
                    If dtCompany3.Rows.Count > 0 Then
                        oledbCommand1.Parameters.AddWithValue("@price", dtCompany3.Rows(0)("mrp").ToString)
                    Else
                        oledbCommand1.Parameters.AddWithValue("@price", dtProduct.Rows(i)("mrp").ToString)
                    End If
                    oledbCommand1.ExecuteNonQuery()
                End Using


            Next


            Wait.ProgressBar1.Maximum = dtSaleG.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales..."
            Application.DoEvents()

            For i As Integer = 0 To dtSaleG.Rows.Count - 1
                Wait.ProgressBar1.Value = CInt(((i + 1) * 100) / dtSaleG.Rows.Count)
                Using oledbCommand2
                    sqlQuery2 = "insert into " & msalefile & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    oledbCommand2 = New OleDbCommand(sqlQuery2, dbfcon)
                    oledbCommand2.Parameters.AddWithValue("@STK_CODE", mpath)

                    ' The customer code and date come from the sale header row in Mytable5_ whose
                    ' invno matches the line.
                    Mytable5_.MoveFirst()
                    Mytable5_.Find("invno='" & dtSaleG.Rows(i)("invno").ToString & "'")
                    oledbCommand2.Parameters.AddWithValue("@cust_CODE", LTrim(Str(Mytable5_.Fields("pcode").Value)))
                    oledbCommand2.Parameters.AddWithValue("@prod_CODE", LTrim(Str(dtSaleG.Rows(i)("pNO1").ToString)))
                    ' The date is written as dd/MM/yy with a two-digit year.
                    oledbCommand2.Parameters.AddWithValue("@tran_date", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
                    oledbCommand2.Parameters.AddWithValue("@Inv_Num", dtSaleG.Rows(i)("invno").ToString)
                    oledbCommand2.Parameters.AddWithValue("@Batch_Num", dtSaleG.Rows(i)("batchno").ToString)
                    ' A null or empty expiry date is written as DBNull; any other value is written
                    ' as the month and four-digit year with no separator, such as 06 followed by
                    ' the year.
                    If IsDBNull(dtSaleG.Rows(i)("expdate")) = False Then
                        If dtSaleG.Rows(i)("expdate").ToString <> "" Then
                            oledbCommand2.Parameters.AddWithValue("@exp_date", Format(dtSaleG.Rows(i)("expdate"), "MMyyyy"))
                        Else
                            oledbCommand2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                        End If
                    Else
                        oledbCommand2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                    End If
                    oledbCommand2.Parameters.AddWithValue("@Qty", dtSaleG.Rows(i)("quantity").ToString)
                    oledbCommand2.Parameters.AddWithValue("@Free_units", dtSaleG.Rows(i)("freequantity").ToString)
                    oledbCommand2.Parameters.AddWithValue("@Discounts", dtSaleG.Rows(i)("discountper").ToString)
                    oledbCommand2.Parameters.AddWithValue("@Sale_price", dtSaleG.Rows(i)("rate").ToString)
                    Mytable70_.MoveFirst()
                    ' The tax percent comes from the Mytable70_ row whose taxname equals the
                    ' line's taxper text.
                    Mytable70_.Find("taxname='" & dtSaleG.Rows(i)("taxper").ToString & "'")
                    oledbCommand2.Parameters.AddWithValue("@Sale_Tax", Mytable70_.Fields("percent").Value)
                    ' Tran_type 0 marks sale lines; returns below use SR in the same file.
                    oledbCommand2.Parameters.AddWithValue("@Tran_type", 0)
                    oledbCommand2.ExecuteNonQuery()
                End Using
            Next
            Wait.ProgressBar1.Maximum = dtSaleReturnG.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Return..."
            Application.DoEvents()
            For i As Integer = 0 To dtSaleReturnG.Rows.Count - 1
                Using oledbCommand2
                    sqlQuery2 = "insert into " & msalefile & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    oledbCommand2 = New OleDbCommand(sqlQuery2, dbfcon)
                    oledbCommand2.Parameters.AddWithValue("@STK_CODE", mpath)
                    ' A return linked to a sale has SALE- stripped after upper-casing, so
                    ' "Sale-45" becomes "45", which is then looked up as a sale invoice number.
                    mretinv = dtSaleReturnG.Rows(i)("RetInvno").ToString
                    If mretinv <> "" Then
                        mretinv = Replace(mretinv.ToUpper, "SALE-", "")
                        Mytable5_.MoveFirst()


                        Mytable5_.Find("invno='" & mretinv & "'")
                        oledbCommand2.Parameters.AddWithValue("@cust_CODE", LTrim(Str(Mytable5_.Fields("pcode").Value)))

                    Else
                        ' A return with no original invoice gets a blank customer code, and no
                        ' Mytable5_ lookup is made.
                        oledbCommand2.Parameters.AddWithValue("@cust_CODE", "")
                    End If

                    oledbCommand2.Parameters.AddWithValue("@prod_CODE", LTrim(Str(dtSaleReturnG.Rows(i)("pNO1").ToString)))
                    ' The transaction date is that of the sale matched above, not the credit note
                    ' date. A return with no original invoice gets a blank date.
                    oledbCommand2.Parameters.AddWithValue("@tran_date", If(mretinv = "", "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy")))
                    ' Returns use the credit note number as Inv_Num, so return rows and sale rows
                    ' in the s file carry different number series.
                    oledbCommand2.Parameters.AddWithValue("@Inv_Num", dtSaleReturnG.Rows(i)("creditno").ToString)
                    oledbCommand2.Parameters.AddWithValue("@Batch_Num", dtSaleReturnG.Rows(i)("batchno").ToString)
                    If IsDBNull(dtSaleReturnG.Rows(i)("expdate")) = False Then
                        If dtSaleReturnG.Rows(i)("expdate").ToString <> "" Then
                            oledbCommand2.Parameters.AddWithValue("@exp_date", Format(dtSaleReturnG.Rows(i)("expdate"), "MMyyyy"))
                        Else
                            oledbCommand2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                        End If
                    Else
                        oledbCommand2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                    End If
                    oledbCommand2.Parameters.AddWithValue("@Qty", dtSaleReturnG.Rows(i)("quantity").ToString)
                    ' Return lines take free units from quantityfree, price from rate1 and tax
                    ' from taxtype, where sale lines use freequantity, rate and taxper.
                    oledbCommand2.Parameters.AddWithValue("@Free_units", dtSaleReturnG.Rows(i)("quantityfree").ToString)
                    oledbCommand2.Parameters.AddWithValue("@Discounts", dtSaleReturnG.Rows(i)("discountper").ToString)
                    oledbCommand2.Parameters.AddWithValue("@Sale_price", dtSaleReturnG.Rows(i)("rate1").ToString)
                    Mytable70_.MoveFirst()
                    Mytable70_.Find("taxname='" & dtSaleReturnG.Rows(i)("taxtype").ToString & "'")
                    oledbCommand2.Parameters.AddWithValue("@Sale_Tax", Mytable70_.Fields("percent").Value)
                    oledbCommand2.Parameters.AddWithValue("@Tran_type", "SR")
                    oledbCommand2.ExecuteNonQuery()
                End Using
            Next
            Wait.ProgressBar1.Maximum = dtSaleG.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting M Sales..."
            Application.DoEvents()
            ' The same sale lines are written a second time, now to the m file, with product,
            ' company and purchase details added.
            For i As Integer = 0 To dtSaleG.Rows.Count - 1

                Using oledbCommand5
                    sqlQuery5 = "insert into " & mmsalefile & ".dbf(STK_CODE,Inv_No,inv_date,prod_CODE,prod_name,pack_size,comp_name,comp_code,BatchNum,expdate,pts,ptr,mrp,mrp_incvat,ptr_incvat,vat_value) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    oledbCommand5 = New OleDbCommand(sqlQuery5, dbfcon)
                    oledbCommand5.Parameters.AddWithValue("@STK_CODE", mpath)
                    ' The invoice number is passed as the raw field value, while the s file gets
                    ' it as text.
                    oledbCommand5.Parameters.AddWithValue("@Inv_No", dtSaleG.Rows(i)("invno"))
                    Mytable5_.MoveFirst()

                    Mytable5_.Find("invno='" & dtSaleG.Rows(i)("invno").ToString & "'")
                    ' This file's date uses a four-digit year, unlike the dd/MM/yy date in the s
                    ' file.
                    oledbCommand5.Parameters.AddWithValue("@inv_date", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yyyy"))
                    oledbCommand5.Parameters.AddWithValue("@prod_CODE", LTrim(Str(dtSaleG.Rows(i)("pNO1").ToString)))
                    Mytable8_.MoveFirst()
                    ' Product details come from the Mytable8_ row for the line's pno1, and the
                    ' company is then found from that row's company field.
                    Mytable8_.Find("pno1=" & Val(dtSaleG.Rows(i)("pNO1").ToString))
                    oledbCommand5.Parameters.AddWithValue("@prod_name", Mytable8_.Fields("pname").Value)
                    ' Here the separator is an uppercase X, so pack 10 and 1 give 10X1, while the
                    ' p file has 10x1.
                    oledbCommand5.Parameters.AddWithValue("@pack_size", LTrim(Str(Mytable8_.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8_.Fields("pack2").Value)))
                    Mytable3_.MoveFirst()
                    Mytable3_.Find("pcode=" & Val(Mytable8_.Fields("company").Value))
                    oledbCommand5.Parameters.AddWithValue("@comp_name", Mytable3_.Fields("pname").Value)
                    oledbCommand5.Parameters.AddWithValue("@comp_code", Mytable3_.Fields("pcode").Value)
                    oledbCommand5.Parameters.AddWithValue("@BatchNum", dtSaleG.Rows(i)("batchno").ToString)
                    If IsDBNull(dtSaleG.Rows(i)("expdate")) = False Then
                        If dtSaleG.Rows(i)("expdate").ToString <> "" Then
                            ' Expiry here keeps a slash, MM/yyyy, where the s file has no
                            ' separator.
                            oledbCommand5.Parameters.AddWithValue("@expdate", Format(dtSaleG.Rows(i)("expdate"), "MM/yyyy"))
                        Else
                            oledbCommand5.Parameters.AddWithValue("@expdate", DBNull.Value)
                        End If
                    Else
                        oledbCommand5.Parameters.AddWithValue("@expdate", DBNull.Value)
                    End If
                    ' The batch number has each single quote doubled so it stays one SQL string,
                    ' so O'K becomes O''K. The purchase rate is read from the first stock row for
                    ' that product and batch.
                    dtPurchase = mpReturnDatatable("select stock.purchaserate from stock where pno1=" & LTrim(Str(dtSaleG.Rows(i)("pNO1").ToString)) & " and batchno='" & Replace(dtSaleG.Rows(i)("batchno").ToString, "'", "''") & "'", G_DtoleCon)
                    oledbCommand5.Parameters.AddWithValue("@pts", dtPurchase.Rows(0)("purchaserate").ToString)
                    oledbCommand5.Parameters.AddWithValue("@ptr", dtSaleG.Rows(i)("rate").ToString)
                    oledbCommand5.Parameters.AddWithValue("@mrp", dtSaleG.Rows(i)("mrp").ToString)
                    Mytable70_.MoveFirst()
                    Mytable70_.Find("taxname='" & dtSaleG.Rows(i)("taxper").ToString & "'")
                    ' When the tax row's taxonrate is 3, mrp_incvat is Y; otherwise it is N.
                    ' ptr_incvat is N in both branches.
                    If Mytable70_.Fields("taxonrate").Value = 3 Then
                        oledbCommand5.Parameters.AddWithValue("@mrp_incvat", "Y")
                        oledbCommand5.Parameters.AddWithValue("@ptr_incvat", "N")
                    Else
                        oledbCommand5.Parameters.AddWithValue("@mrp_incvat", "N")
                        oledbCommand5.Parameters.AddWithValue("@ptr_incvat", "N")
                    End If
                    oledbCommand5.Parameters.AddWithValue("@vat_value", Mytable70_.Fields("percent").Value)

                    oledbCommand5.ExecuteNonQuery()
                End Using
            Next
            ' The connection is closed once every insert has run, before the files are zipped;
            ' dbfcon is Nothing after this point.
            dbfcon.Close()
            dbfcon = Nothing
            Dim mSaveFile As String
            Dim bpath As String

            ' A blank answer puts the zip in WArea; any other text is used as the folder.
            mSaveFile = InputBox("Enter Target ", "", "")
            If mSaveFile = "" Then
                bpath = WArea
            Else
                bpath = mSaveFile
            End If
            ' The zip name drops the prefix letter, so the example code and month give K12038 in
            ' the chosen folder.
            fpath = bpath & "\" & mpath & Format(CDate(cdt1), "MM") & Mid(LTrim(Format(CDate(cdt1), "yyyy")), 4, 1)
            ' These names are rebuilt from the same code and cdt1, so they match the files written
            ' above; mmsalefile keeps its earlier value.
            mprodfile = "p" & mpath & Format(CDate(cdt1), "MM") & Mid(LTrim(Format(CDate(cdt1), "yyyy")), 4, 1)
            msalefile = "s" & mpath & Format(CDate(cdt1), "MM") & Mid(LTrim(Format(CDate(cdt1), "yyyy")), 4, 1)
            mcustfile = "c" & mpath & Format(CDate(cdt1), "MM") & Mid(LTrim(Format(CDate(cdt1), "yyyy")), 4, 1)
            Dim xbest As New Ionic.Zip.ZipFile
            ' The four export files written above are taken. Files are stored at the root of the
            ' zip.
            Dim Files() As String = {WArea & "\" & mprodfile & ".dbf", WArea & "\" & msalefile & ".dbf", WArea & "\" & mcustfile & ".dbf", WArea & "\" & mmsalefile & ".dbf"}
            For Each ITEM As String In Files
                xbest.AddFile(ITEM, "")
            Next
            ' The check is case-insensitive through ToUpper, so a path already holding .zip or
            ' .ZIP is left as typed.
            If fpath.ToUpper.Contains(".ZIP") = False Then
                fpath = fpath & ".zip"
            End If
            xbest.Save(fpath)
            xbest.Dispose()

            ' mbackup starts at 0, so success is reported only when the zip file exists at fpath
            ' after Save.
            If System.IO.File.Exists(fpath) = True Then
                mbackup = 1
            End If


            If mbackup = 0 Then
                MsgBox("!! Back Up Not Completed !!")
            Else
                MsgBox("!! Back Up Completed !!")
            End If
            ' The Wait form stays open through the messages and is closed last.
            MsgBox("Import Completed", MsgBoxStyle.Information)
            Wait.Close()
            Exit Sub
            MsgBox(Err.Description)
            Resume Next
        Else
            ' With no name match the routine ends here without a message; the Mytable307_ row and
            ' the copied template files remain.
            Exit Sub
        End If
    End Sub

    End Module
