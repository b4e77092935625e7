' Exports a sales and stock summary for a chosen date period and set of supplier parties into
' FoxPro DBF tables, then zips them into one archive in the working folder. A single routine first
' asks for a code, which it keeps as the one row of Mytable307, and then lets the user pick
' parties in the CustomParty list. The picks are written to the acompsel table in the FoxPro
' folder, which pre-selects them on the next run, and to the main database, where the product
' queries read them. If the company name matches the built-in list, it writes one distributor
' header row to DIST_DTL and one row per product of the chosen parties to SALE_DTL, with
' quantities, rates, tax and opening and closing stock. Finally it calls pkzip through
' RunWAreaProgram on every file named ?????DTL.DBF.
Imports DAO
Imports Microsoft.VisualBasic.Compatibility

Partial Module Module17

    ''' <summary>
    ''' Depends on shared state that is not declared here: the open database db, the table prefix
    ''' FILE, the folder WArea, the period dates cdt1 and cdt2, and the Mytable table objects. Calls
    ''' must run in the order shown, because each later query reads the rows that earlier steps
    ''' wrote.
    ''' </summary>
    Public Sub OpenTableAIOCD_G04042019()
        ' Every run-time error falls through to the next statement, so a failed open, seek or
        ' field read does not stop the export; variables keep whatever they held before the failed
        ' statement.
        On Error Resume Next

        Dim dbs1 As DAO.Database
        Dim myrs1 As DAO.Recordset
        Dim myrs2
        Dim s, st, newdir, testcode, check
        Dim myp()
        Dim drname
        Dim i, x, y, z
        Dim k, l
        Dim tablename
        Dim myrs12345, myrs12, myrs13, myrs1234 As DAO.Recordset
        Dim myrs123
        Dim rs7, rs1
        Dim s1
        Dim msg1
        Dim k1
        Dim mpno As Integer
        Dim dgstkst, j, p
        Dim oq, oa, pq, pa, sq, cp


        ' DefaultButton2 makes No the default button, so pressing Enter cancels the run before
        ' anything is touched.
        dgstkst = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If dgstkst = vbNo Then Exit Sub


        ' cdt1 comes from yearfrom minus one, read as an OLE Automation day count, and cdt2 from
        ' yearto plus one. Both dates are shared variables, so the rest of the routine uses
        ' whatever they hold after the modal Dialog returns.
        cdt1 = DateTime.FromOADate(Mytable1000.Fields("yearfrom").Value - 1)
        cdt2 = Mytable1000.Fields("yearto").Value + 1
        VB6.ShowForm(Dialog, 1)

        ' The code saved by the previous run is the first batchno in Mytable307, and it is offered
        ' as the default answer in the input box.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            msg1 = Mytable307.Fields("batchno").Value

        End If
        st = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", "", msg1)
        ' Input made only of spaces is rejected. An accepted st is stored as typed, without
        ' trimming, in Mytable307, DIST_DTL, SALE_DTL and the archive name.
        If Len(LTrim(RTrim(st))) > 0 Then
            MsgBox(st)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If

        ' The run stops here when cdt2 falls after a fixed cutoff literal. CDate parses that
        ' literal under the current culture, and nothing has been written yet at this point.
        If cdt2 > CDate("16/06/2019") Then
            Exit Sub
        End If

        ' WArea is the folder that the FoxPro 2.5 driver opens as a database, so each DBF file in
        ' it is a table.
        s = WArea

        ' Every existing row is deleted before one fresh row is added, so Mytable307 ends up
        ' holding only the latest code and period.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            While Mytable307.EOF = False
                Mytable307.Delete()
                Mytable307.MoveNext()
            End While
        End If

        Mytable307.AddNew()
        Mytable307.Fields("batchno").Value = st
        ' The dates are stored as dd/MM/yyyy text. Update(1, False) is a regular update without
        ' forcing over other changes.
        Mytable307.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307.Update(1, False)

        tablename = "acompsel"

        dbs1 = DAODBEngine_definst.Workspaces(0).OpenDatabase(s, False, False, "foxpro 2.5;")
        myrs1 = dbs1.OpenRecordset(tablename, RecordsetTypeEnum.dbOpenDynaset)

        ' myrs1 stays open on acompsel and is reused below for two jobs: first to pre-select the
        ' list, then to receive the new selection.
        If myrs1.RecordCount > 0 Then
            myrs1.MoveFirst()
        End If


        ' Lists parties with accounttype 2 sorted by pname. The list index i advances once per
        ' party row, so item i always matches the i-th row of myrs2.
        myrs2 = db.OpenRecordset("Select party.* from " & FILE & ".party where accounttype=2 order by pname", RecordsetTypeEnum.dbOpenDynaset)
        i = 0
        CustomParty.List1.Items.Clear()
        If myrs2.RecordCount > 0 Then
            myrs2.MoveFirst()
            While myrs2.EOF = False
                CustomParty.List1.Items.Add(LTrim(RTrim(myrs2.Fields("pname").Value)))
                ' For each party the whole acompsel recordset is rescanned from the start. A party
                ' is pre-selected when any compcode equals its pcode; duplicates just select it
                ' again.
                If myrs1.RecordCount > 0 Then myrs1.MoveFirst()
                Do While myrs1.EOF = False
                    If myrs1.Fields("compcode").Value = myrs2.Fields("pcode").Value Then
                        CustomParty.List1.SetSelected(i, True)
                    End If
                    myrs1.MoveNext()
                Loop
                i = i + 1
                myrs2.MoveNext()
            End While
        Else
            ' With no such parties the routine ends before the dialog opens, so acompsel and temp
            ' keep their old contents.
            Exit Sub
        End If
        ' Shown modally (style 1), so the selection is read only after the user closes
        ' CustomParty.
        VB6.ShowForm(CustomParty, 1)

        ' Both tables are cleared only after the dialog closes. They are then refilled with
        ' exactly the current selection, so earlier picks do not accumulate.
        s = "delete * from temp"
        db.Execute(s)

        s = "delete * from acompsel"
        dbs1.Execute(s)

        j = 0
        p = 0
        ' The party2 index is used to find a party by the name shown in the list. If two parties
        ' share a name, both picks resolve to whichever record Seek lands on.
        Mytable3.Index = "party2"
        Do While p < CustomParty.List1.Items.Count
            ' Each selected item yields one row with a dinteger field holding its pcode, and one
            ' new acompsel row with the same pcode. The product queries below choose companies
            ' through temp.dinteger.
            If CustomParty.List1.GetSelected(p) Then
                Mytable334.AddNew()
                Mytable3.Seek("=", CustomParty.List1.Items.Item(p))
                Mytable334.Fields("dinteger").Value = Mytable3.Fields("pcode").Value
                Mytable334.Update(1, False)

                myrs1.AddNew()
                myrs1.Fields("compcode").Value = Mytable3.Fields("pcode").Value
                myrs1.Update()
                ' j counts the selected parties here, but it is reused below as the loop index
                ' over the name list.
                j = j + 1
            End If
            p = p + 1
        Loop

        tablename = "SALE_DTL"
        drname = "DIST_DTL"
        ' Fresh copies of the template tables ai.dbf and AMASTER.dbf overwrite any earlier
        ' SALE_DTL.dbf and DIST_DTL.dbf. Each run therefore starts from the empty layout that the
        ' templates hold.
        FileCopy(WArea & "\ai.dbf", WArea & "\" + tablename + ".dbf")
        FileCopy(WArea & "\AMASTER.dbf", WArea & "\" + drname + ".dbf")


        myrs13 = dbs1.OpenRecordset(tablename, RecordsetTypeEnum.dbOpenDynaset)
        myrs12345 = dbs1.OpenRecordset(drname, RecordsetTypeEnum.dbOpenDynaset)

        ' Only the current, first record of the company table is read. Its name is the value
        ' checked against the list below.
        rs7 = db.OpenRecordset("Select company.* from " & FILE & ".company", RecordsetTypeEnum.dbOpenDynaset)
        testcode = rs7.Fields("name").Value
        ' ReDim(200) gives indexes 0 to 200, but only 1 to 86 are filled and searched.
        ReDim myp(200)
        myp(1) = "EXAMPLE CLIENT 01"
        myp(2) = "EXAMPLE CLIENT 02"
        myp(3) = "EXAMPLE CLIENT 03"
        myp(4) = "EXAMPLE CLIENT 04"
        myp(5) = "EXAMPLE CLIENT 05"
        myp(6) = "EXAMPLE CLIENT 06"
        myp(7) = "EXAMPLE CLIENT 07"
        myp(8) = "EXAMPLE CLIENT 08"
        myp(9) = "EXAMPLE CLIENT 09"
        myp(10) = "EXAMPLE CLIENT 10"
        myp(11) = "EXAMPLE CLIENT 11"
        myp(12) = "EXAMPLE CLIENT 12"
        myp(13) = "EXAMPLE CLIENT 13"
        myp(14) = "EXAMPLE CLIENT 14"
        myp(15) = "EXAMPLE CLIENT 15"
        myp(16) = "EXAMPLE CLIENT 16"
        myp(17) = "EXAMPLE CLIENT 17"
        myp(18) = "EXAMPLE CLIENT 18"
        myp(19) = "EXAMPLE CLIENT 19"
        myp(20) = "EXAMPLE CLIENT 20"
        myp(21) = "EXAMPLE CLIENT 21"
        myp(22) = "EXAMPLE CLIENT 22"
        myp(23) = "EXAMPLE CLIENT 23"
        myp(24) = "EXAMPLE CLIENT 24"
        myp(25) = "EXAMPLE CLIENT 25"
        myp(26) = "EXAMPLE CLIENT 26"
        myp(27) = "EXAMPLE CLIENT 27"
        myp(28) = "EXAMPLE CLIENT 28"
        myp(29) = "EXAMPLE CLIENT 29"
        myp(30) = "EXAMPLE CLIENT 30"
        myp(31) = "EXAMPLE CLIENT 31"
        myp(32) = "EXAMPLE CLIENT 32"
        myp(33) = "EXAMPLE CLIENT 33"
        myp(34) = "EXAMPLE CLIENT 34"
        myp(35) = "EXAMPLE CLIENT 35"
        myp(36) = "EXAMPLE CLIENT 36"
        myp(37) = "EXAMPLE CLIENT 37"
        myp(38) = "EXAMPLE CLIENT 38"
        myp(39) = "EXAMPLE CLIENT 39"
        myp(40) = "EXAMPLE CLIENT 40"
        myp(41) = "EXAMPLE CLIENT 41"
        myp(42) = "EXAMPLE CLIENT 42"
        myp(43) = "EXAMPLE CLIENT 43"
        myp(44) = "EXAMPLE CLIENT 44"
        myp(45) = "EXAMPLE CLIENT 45"
        myp(46) = "EXAMPLE CLIENT 46"
        myp(47) = "EXAMPLE CLIENT 47"
        myp(48) = "EXAMPLE CLIENT 48"
        myp(49) = "EXAMPLE CLIENT 49"
        myp(50) = "EXAMPLE CLIENT 50"
        myp(51) = "EXAMPLE CLIENT 51"
        myp(52) = "EXAMPLE CLIENT 52"
        myp(53) = "EXAMPLE CLIENT 53"
        myp(54) = "EXAMPLE CLIENT 54"
        myp(55) = "EXAMPLE CLIENT 55"
        myp(56) = "EXAMPLE CLIENT 56"
        myp(57) = "EXAMPLE CLIENT 57"
        myp(58) = "EXAMPLE CLIENT 58"
        myp(59) = "EXAMPLE CLIENT 59"
        myp(60) = "EXAMPLE CLIENT 60"
        myp(61) = "EXAMPLE CLIENT 61"
        myp(62) = "EXAMPLE CLIENT 62"
        myp(63) = "EXAMPLE CLIENT 63"
        myp(64) = "EXAMPLE CLIENT 64"
        myp(65) = "EXAMPLE CLIENT 65"
        myp(66) = "EXAMPLE CLIENT 66"
        myp(67) = "EXAMPLE CLIENT 67"
        myp(68) = "EXAMPLE CLIENT 68"
        myp(69) = "EXAMPLE CLIENT 69"
        myp(70) = "EXAMPLE CLIENT 70"
        myp(71) = "EXAMPLE CLIENT 71"
        myp(72) = "EXAMPLE CLIENT 72"
        myp(73) = "EXAMPLE CLIENT 73"
        myp(74) = "EXAMPLE CLIENT 74"
        myp(75) = "EXAMPLE CLIENT 75"
        myp(76) = "EXAMPLE CLIENT 76"
        myp(77) = "EXAMPLE CLIENT 77"
        myp(78) = "EXAMPLE CLIENT 78"
        myp(79) = "EXAMPLE CLIENT 79"
        myp(80) = "EXAMPLE CLIENT 80"
        myp(81) = "EXAMPLE CLIENT 81"
        myp(82) = "EXAMPLE CLIENT 82"
        myp(83) = "EXAMPLE CLIENT 83"
        myp(84) = "EXAMPLE CLIENT 84"
        myp(85) = "EXAMPLE CLIENT 85"
        myp(86) = "EXAMPLE CLIENT 86"

        k = testcode
        ' SK_FindString tests each entry against the company name. The loop stops at the first
        ' True, so check holds True on a match and the last entry's result otherwise.
        For j = 1 To 86
            check = SK_FindString(myp(j), k)
            If check = True Then
                Exit For
            End If
        Next j

        ' When nothing matches, the whole export block is skipped. By then temp, acompsel and the
        ' fresh empty DBF copies are already in place.
        If check = False Then
        Else

            ' DIST_DTL gets one header row: company name, city and state, the period as dd/MM/yyyy
            ' text, and the entered code in acode.
            myrs12345.AddNew()
            myrs12345.Fields("dist_name").Value = rs7.Fields("name").Value
            myrs12345.Fields("city_name").Value = rs7.Fields("city").Value
            myrs12345.Fields("stat_name").Value = rs7.Fields("STATE").Value
            myrs12345.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
            myrs12345.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")

            myrs12345.Fields("acode").Value = st

            myrs12345.Update(1, False)


            ' myrs12 holds every product whose company is among the selected parties. It drives
            ' the main loop, which writes one SALE_DTL row per product.
            myrs12 = db.OpenRecordset("Select product.* from " & FILE & ".product where company In (Select dinteger from " & FILE & ".temp)", RecordsetTypeEnum.dbOpenDynaset)
            myrs1234 = db.OpenRecordset("Select saledetail.* from " & FILE & ".saledetail where ((invno In (Select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) And (pno1 In (Select pno1 from " & FILE & ".product where company In (Select dinteger from " & FILE & ".temp))))", RecordsetTypeEnum.dbOpenDynaset)
            myrs123 = db.OpenRecordset("Select creditdetail.* from " & FILE & ".creditdetail where ((creditno In (Select credit.creditno from " & FILE & ".credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) And (pno1 In (Select pno1 from " & FILE & ".product where company In (Select dinteger from " & FILE & ".temp))))", RecordsetTypeEnum.dbOpenDynaset)
            If myrs12.RecordCount > 0 Then
                myrs12.MoveFirst()
            End If
            If myrs1234.RecordCount > 0 Then
                myrs1234.MoveFirst()
            End If
            ' The bar runs from 0 to the product count plus one, and each pass sets it from the
            ' recordset's current AbsolutePosition.
            Wait.ProgressBar1.Maximum = myrs12.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Products..."
            ' Party1 is used to look up a party by code, unlike party2 above, which works by name.
            ' taxplan1 is used to look up the tax plan by taxper.
            Mytable3.Index = "Party1"
            Mytable5.Index = "sale1"
            Mytable70.Index = "taxplan1"
            Do Until myrs12.EOF = True
                Wait.ProgressBar1.Value = (myrs12.AbsolutePosition)
                mpno = myrs12.Fields("pno1").Value
                myrs13.AddNew()
                ' Str puts a leading space before non-negative numbers, so LTrim strips it before
                ' the value is stored as text.
                myrs13.Fields("manu_code").Value = LTrim(Str(myrs12.Fields("company").Value))
                Mytable3.Seek("=", myrs12.Fields("company").Value)
                myrs13.Fields("manu_name").Value = Mytable3.Fields("pname").Value
                myrs13.Fields("item_code").Value = LTrim(Str(myrs12.Fields("pno1").Value))

                myrs13.Fields("item_name").Value = myrs12.Fields("pname").Value
                ' Packing is written as pack1 "x" pack2, so pack1 10 and pack2 15 give "10x15".
                myrs13.Fields("pack_size").Value = LTrim(Str(myrs12.Fields("pack1").Value)) & "x" & LTrim(Str(myrs12.Fields("pack2").Value))

                ' Jet date literals are built as #MM-dd-yyyy#, so day 5 of month 7 becomes
                ' #07-05-yyyy#. The between range includes both cdt1 and cdt2.
                rs1 = db.OpenRecordset("Select sum(quantity) As qt1 from " & FILE & ".saledetail where invno In (Select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                ' A SUM over no rows returns Null, which is stored as 0 rather than left empty.
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    x = rs1.Fields("qt1").Value
                Else
                    x = 0
                End If
                myrs13.Fields("sale_Qty").Value = x
                rs1 = db.OpenRecordset("Select sum(freequantity) As qt1 from " & FILE & ".saledetail where invno In (Select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    y = rs1.Fields("qt1").Value
                Else
                    y = 0
                End If
                myrs13.Fields("bon_qty").Value = y

                ' Dis_perc, Dis_Amt and Spr_ptr take the largest discountper, discount and rate
                ' seen in the period for this product. They are not averages or totals.
                rs1 = db.OpenRecordset("Select max(discountper) As qt1 from " & FILE & ".saledetail where invno In (Select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    z = rs1.Fields("qt1").Value
                Else
                    z = 0
                End If
                myrs13.Fields("Dis_perc").Value = z

                rs1 = db.OpenRecordset("Select max(discount) As qt1 from " & FILE & ".saledetail where invno In (Select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    k = rs1.Fields("qt1").Value
                Else
                    k = 0
                End If
                myrs13.Fields("Dis_Amt").Value = k

                rs1 = db.OpenRecordset("Select max(rate) As qt1 from " & FILE & ".saledetail where invno In (Select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    l = rs1.Fields("qt1").Value
                Else
                    l = 0
                End If
                myrs13.Fields("Spr_ptr").Value = l

                ' The first distinct taxper in the period is taken as the product's tax plan, and
                ' its percent field is then looked up through the taxplan1 index.
                rs1 = db.OpenRecordset("Select distinct taxper from " & FILE & ".saledetail where invno In (Select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                k1 = rs1.Fields("taxper").Value
                Mytable70.Seek("=", k1)
                myrs13.Fields("Stax_perc").Value = Mytable70.Fields("percent").Value

                ' sret_qty adds the billed plus free quantities from credit notes dated in the
                ' period to those from sales return rows whose creditno matches a sale invno in
                ' the period. For example, 5 from credits and 3 from returns give 8, and with both
                ' Null it stays 0.
                rs1 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from " & FILE & ".creditdetail where creditno In (Select credit.creditno from " & FILE & ".credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    dgstkst = rs1.Fields("qt1").Value
                Else
                    dgstkst = 0
                End If

                rs1 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from " & FILE & ".salesreturndetail where creditno In (Select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    dgstkst = dgstkst + rs1.Fields("qt1").Value
                End If
                myrs13.Fields("sret_qty").Value = dgstkst

                rs1 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from " & FILE & ".debitdetail where creditno In (Select debit.creditno from " & FILE & ".debit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    x = rs1.Fields("qt1").Value
                Else
                    x = 0
                End If

                rs1 = db.OpenRecordset("Select sum(qtybilled+qtyfree) As qt1 from " & FILE & ".purchasedetail where sno In (Select purchase.sno from " & FILE & ".purchase where sdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    y = rs1.Fields("qt1").Value
                Else
                    y = 0
                End If

                rs1 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from " & FILE & ".prodstockopening where pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    y = rs1.Fields("qt1").Value
                Else
                    y = 0
                End If

                rs1 = db.OpenRecordset("Select sum(qtybilled+qtyfree) As qt1 from " & FILE & ".purchasedetail where sno In (Select purchase.sno from " & FILE & ".purchase where sdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    l = rs1.Fields("qt1").Value
                Else
                    l = 0

                End If

                rs1 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from " & FILE & ".debitdetail where creditno In (Select debit.creditno from " & FILE & ".debit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    z = rs1.Fields("qt1").Value
                Else
                    z = 0
                End If

                rs1 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from " & FILE & ".creditdetail where creditno In (Select credit.creditno from " & FILE & ".credit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    k = rs1.Fields("qt1").Value
                Else
                    k = 0
                End If

                rs1 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from " & FILE & ".salesreturndetail where creditno In (Select sale.invno from " & FILE & ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    k = k + rs1.Fields("qt1").Value
                End If

                rs1 = db.OpenRecordset("Select sum(quantity) As qt1 from " & FILE & ".saledetail where invno In (Select sale.invno from " & FILE & ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    sq = rs1.Fields("qt1").Value
                Else
                    sq = 0
                End If
                rs1 = db.OpenRecordset("Select sum(freequantity) As qt1 from " & FILE & ".saledetail where invno In (Select sale.invno from " & FILE & ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mpno)), RecordsetTypeEnum.dbOpenDynaset)
                If IsDBNull(rs1.Fields("qt1").Value) = False Then
                    cp = rs1.Fields("qt1").Value
                Else
                    cp = 0
                End If
                oq = 0
                oa = 0
                ' ReturnOpeningStock is called for cdt1 to get the opening balance, and for the
                ' day after cdt2 to get the closing balance. Adding 1 to the OLE Automation value
                ' moves the date forward one whole day.
                oq = ReturnOpeningStock(mpno, cdt1)
                oa = ReturnOpeningStock(mpno, DateTime.FromOADate(cdt2.ToOADate() + 1))
                pq = 0
                pa = 0
                myrs13.Fields("op_bal").Value = oq
                myrs13.Fields("cl_bal").Value = oa
                ' Every product row carries the same acode and period text as the DIST_DTL header.
                ' That lets the two tables be matched after export.
                myrs13.Fields("acode").Value = st

                myrs13.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
                myrs13.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
                ' The row is saved before MoveNext; moving first would leave the added record
                ' unsaved.
                myrs13.Update(1, False)
                myrs12.MoveNext()
            Loop
            ' Closing the FoxPro database also closes its open recordsets, so the DBF files are no
            ' longer held open when pkzip reads them.
            dbs1.Close()
            MsgBox("Import Completed", MsgBoxStyle.Information)

            ' The archive name is the last four characters of st formatted as 0000, the days of
            ' cdt1 and cdt2, a dot, the month of cdt1 and the last digit of its year. For example,
            ' st "1234", cdt1 on day 1 of month 4 in a year ending in 8, and cdt2 on day 31 give
            ' "12340131.048".
            newdir = Right(Format(st, "0000"), 4) & Format(Microsoft.VisualBasic.Day(cdt1), "00") & Format(Microsoft.VisualBasic.Day(cdt2), "00") & "." & Format(Month(cdt1), "00") & Right(LTrim(Str(Year(cdt1))), 1)

            ' Both arguments are quoted so that spaces in WArea survive. The wildcard ?????DTL.DBF
            ' matches eight-character names ending in DTL, such as SALE_DTL and DIST_DTL.
            s1 = Chr(34) & WArea & "\" + newdir + Chr(34) & " " & Chr(34) & WArea + "\?????DTL.DBF" & Chr(34)

            ' pkzip is waited for, and only an exit code of zero counts as a written archive.
            x = -1
            x = RunWAreaProgram("pkzip", s1)
            If x = 0 Then
                MsgBox("!! Back Up Completed !!")
            Else
                MsgBox("!! Back Up Not Completed !!")
            End If
            ' Closes the Wait progress form after the result message is shown.
            Wait.Close()
            Exit Sub

            MsgBox(Err.Description)
            Resume Next
        End If

    End Sub
End Module
