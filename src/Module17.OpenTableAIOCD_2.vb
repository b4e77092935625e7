' Exports yearly stock figures for chosen manufacturers into dBase tables and zips them for upload
' under a code the user enters. The user confirms, types the code and picks companies on the
' CustomParty form. The chosen codes go into temp and into acompsel in the FoxPro workspace at
' WArea, and the product queries read them back from temp. One header row is written to AMASDATA,
' then one row per product to Aidata with period sales, returns, free goods, tax and opening and
' closing balances. Finally the period and code name the archive, and pkzip packs the workspace
' tables.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module Module17
    Public Sub OpenTableAIOCD_2()
        ' A failing statement is skipped and the next one runs, so no step below stops the run by
        ' raising an error.
        On Error Resume Next
        Dim rstemp1, rsSaleTemp, rsSaleTemp1, rsSaleDetailSale, rsSaleDetailSale1 As DAO.Recordset
        Dim Dbpath2 As DAO.Database
        Dim rsSratSel, Wzong, mycompany, rsPurChaseDet As Object
        Dim sqtyop, sfqtyop, anstemp7, compayqty, bqy As Object
        Dim sqty1, anstemp, anstemp5, anstemp6, sprate, Dis_perc, Dis_Amt As Object
        Dim TaxPer, STaxpct, anstemp4, anstemp9 As Object
        Dim ack, outcode, ans, RdPath As Object
        Dim itemname As Object
        Dim a, b, c As Object
        Dim e, r, sqlf As Object
        Dim sql, sql1, sql2, FAREXP, FAREXP1 As Object

        ans = MsgBox("Insert  Data", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Information + MsgBoxStyle.YesNo)
        If ans = MsgBoxResult.No Then Exit Sub
        ' The period is widened by one day at each end: cdt1 is the day before yearfrom and cdt2
        ' the day after yearto. Every "between" and "<" filter below uses these two bounds.
        cdt1 = System.DateTime.FromOADate(Mytable1000.Fields("yearfrom").Value - 1)
        cdt2 = Mytable1000.Fields("yearto").Value + 1
        ' The Dialog form opens modally, so the code prompt waits until it is closed.
        VB6.ShowForm(Dialog, 1)

        ' The code saved on the last run, kept in batchno of the first Mytable307 row, becomes the
        ' default answer of the input box.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            outcode = Mytable307.Fields("batchno").Value
        End If
        ack = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", , outcode)
        ' A blank or all-space answer ends the run before any table is changed.
        If Len(LTrim(RTrim(ack))) > 0 Then
            MsgBox(ack)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If

        ' This check comes before Mytable307 is cleared, so a run stopped here keeps the previous
        ' code and period.
        If cdt2 > "30/01/2008" Then
            Exit Sub
        End If

        RdPath = WArea
        ' Mytable307 is emptied so that it holds exactly one row after this step. That row keeps
        ' the code in batchno and the period bounds in mfgdate and expdate.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            Do Until Mytable307.EOF
                Mytable307.Delete()
                Mytable307.MoveNext()
            Loop
        End If
        Mytable307.AddNew()
        Mytable307.Fields("batchno").Value = ack
        Mytable307.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307.Update()

        sql = "acompsel"

        ' WArea is opened as a FoxPro 2.5 database, so each .dbf file there is a table. acompsel
        ' holds the company codes chosen on the last run.
        Dbpath2 = DAODBEngine_definst.Workspaces(0).OpenDatabase(RdPath, False, False, "foxpro 2.5;")
        rsSaleTemp = Dbpath2.OpenRecordset(sql, DAO.RecordsetTypeEnum.dbOpenDynaset)
        If rsSaleTemp.RecordCount > 0 Then rsSaleTemp.MoveFirst()

        ' Parties with accounttype 2 are listed in name order and are the companies the user can
        ' choose from.
        Wzong = db.OpenRecordset("select party.* from " & FILE & ".party where accounttype=2 order by pname", DAO.RecordsetTypeEnum.dbOpenDynaset)
        b = 0

        CustomParty.List1.Items.Clear()

        ' With no such parties, the run ends before the selection form is shown.
        If Wzong.RecordCount > 0 Then
            Wzong.MoveFirst()
            Do While Wzong.EOF = False
                ' b counts the rows added so far, so it is the list index of the name just added.
                ' Each party is preselected when its pcode appears anywhere in acompsel, which
                ' restores the last run's choice.
                CustomParty.List1.Items.Add(LTrim(RTrim(Wzong.Fields("pname").Value)))
                If rsSaleTemp.RecordCount > 0 Then rsSaleTemp.MoveFirst()
                Do Until rsSaleTemp.EOF
                    If rsSaleTemp.Fields("compcode").Value = Wzong.Fields("pcode").Value Then
                        CustomParty.List1.SetSelected(b, True)
                    End If
                    rsSaleTemp.MoveNext()
                Loop
                b = b + 1
                Wzong.MoveNext()
            Loop
        Else
            Exit Sub
        End If

        ' The selection is read only after this modal form closes.
        VB6.ShowForm(CustomParty, 1)
        ' Both stores of chosen companies are emptied first, so only the selection just made is
        ' kept.
        sql1 = "delete * from temp"
        db.Execute(sql1)
        sql2 = "delete * from acompsel"
        Dbpath2.Execute(sql2)
        a = 0
        c = 0
        ' Index party2 lets Seek find a party by the name shown in the list, which turns each
        ' selected name back into its pcode.
        Mytable3.Index = "party2"
        Do While c < CustomParty.List1.Items.Count
            If CustomParty.List1.GetSelected(c) = True Then
                ' Each chosen pcode is added to Mytable334 as dinteger and to acompsel as
                ' compcode. The export queries below filter on temp.dinteger, and acompsel
                ' preselects these companies next time.
                Mytable334.AddNew()
                Mytable3.Seek("=", CustomParty.List1.Items(c))
                Mytable334.Fields("dinteger").Value = Mytable3.Fields("pcode").Value
                Mytable334.Update()
                rsSaleTemp.AddNew()
                rsSaleTemp.Fields("compcode").Value = Mytable3.Fields("pcode").Value
                rsSaleTemp.Update()
                a = a + 1
            End If
            c = c + 1
        Loop

        FAREXP = "Aidata"
        FAREXP1 = "AMASDATA"
        ' ai.dbf and AMASTER.dbf are copied to Aidata.dbf and AMASDATA.dbf, so each run starts
        ' from their contents and fills fresh copies.
        FileCopy(WArea & "\ai.dbf", WArea & "\" + FAREXP + ".dbf")
        FileCopy(WArea & "\AMASTER.dbf", WArea & "\" + FAREXP1 + ".dbf")
        rstemp1 = Dbpath2.OpenRecordset(FAREXP, DAO.RecordsetTypeEnum.dbOpenDynaset)
        rsSaleTemp1 = Dbpath2.OpenRecordset(FAREXP1, DAO.RecordsetTypeEnum.dbOpenDynaset)
        mycompany = db.OpenRecordset("select company.* from " & FILE & ".company", DAO.RecordsetTypeEnum.dbOpenDynaset)

        ' AMASDATA gets one header row: the firm's name, city and state from the company table,
        ' the period bounds and the entered code.
        rsSaleTemp1.AddNew()
        rsSaleTemp1.Fields("dist_name").Value = mycompany.Fields("name").Value
        rsSaleTemp1.Fields("city_name").Value = mycompany.Fields("city").Value
        rsSaleTemp1.Fields("stat_name").Value = mycompany.Fields("STATE").Value
        rsSaleTemp1.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
        rsSaleTemp1.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
        rsSaleTemp1.Fields("acode").Value = ack
        rsSaleTemp1.Update()
        ' Only products that were sold in the period and belong to a chosen company are exported.
        ' cdt1 and cdt2 are written as Jet month-day-year literals, for example 05/03/2007 as
        ' #03-05-2007#.
        rsSaleDetailSale = db.OpenRecordset("select product.* from " & FILE & ".product where ((pno1 in (select saledetail.pno1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))) and (company in (select dinteger from " & FILE & ".temp)))", DAO.RecordsetTypeEnum.dbOpenDynaset)

        rsSaleDetailSale1 = db.OpenRecordset("select saledetail.* from " & FILE & ".saledetail where ((invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and (pno1 in (select pno1 from " & FILE & ".product where company in (select dinteger from " & FILE & ".temp))))", DAO.RecordsetTypeEnum.dbOpenDynaset)
        rsPurChaseDet = db.OpenRecordset("select creditdetail.* from " & FILE & ".creditdetail where ((creditno in (select credit.creditno from " & FILE & ".credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and (pno1 in (select pno1 from " & FILE & ".product where company in (select dinteger from " & FILE & ".temp))))", DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' Only rsSaleDetailSale drives the loop below. Each of its rows is one product and becomes
        ' one Aidata row.
        If rsSaleDetailSale.RecordCount > 0 Then rsSaleDetailSale.MoveFirst()
        If rsSaleDetailSale1.RecordCount > 0 Then rsSaleDetailSale1.MoveFirst()
        ' The progress maximum is one more than the product count.
        Wait.ProgressBar1.Maximum = rsSaleDetailSale.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        ' Party1 makes Seek look up a party by code, here the product's company code. sale1 and
        ' taxplan1 are set here for the seeks in the loop.
        Mytable3.Index = "Party1"
        Mytable5.Index = "sale1"

        Mytable70.Index = "taxplan1"
        Do Until rsSaleDetailSale.EOF
            itemname = rsSaleDetailSale.Fields("pno1").Value
            rstemp1.AddNew()
            rstemp1.Fields("manu_code").Value = LTrim(Str(rsSaleDetailSale.Fields("company").Value))
            Mytable3.Seek("=", rsSaleDetailSale.Fields("company").Value)

            rstemp1.Fields("manu_name").Value = Mytable3.Fields("pname").Value
            rstemp1.Fields("item_code").Value = LTrim(Str(rsSaleDetailSale.Fields("pno1").Value))
            rstemp1.Fields("item_name").Value = rsSaleDetailSale.Fields("pname").Value
            ' pack_size joins the two pack fields with an "x", so pack1 10 and pack2 15 give
            ' "10x15".
            rstemp1.Fields("pack_size").Value = LTrim(Str(rsSaleDetailSale.Fields("pack1").Value)) & "x" & LTrim(Str(rsSaleDetailSale.Fields("pack2").Value))

            ' Every row carries cdt2 as its transaction date, in two-digit-year form.
            rstemp1.Fields("trans_date").Value = Format(cdt2, "dd/MM/yy")
            ' Each of the following figures is its own aggregate query on the chosen product
            ' (itemname) in cdt1 to cdt2. A product with no matching rows gets a null sum, which
            ' is stored as 0.
            rsSratSel = db.OpenRecordset("select sum(quantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                sqty1 = rsSratSel.Fields("qt1").Value
            Else
                sqty1 = 0
            End If
            rstemp1.Fields("sale_Qty").Value = sqty1


            rsSratSel = db.OpenRecordset("select sum(freequantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                anstemp = rsSratSel.Fields("qt1").Value
            Else
                anstemp = 0
            End If

            rstemp1.Fields("bon_qty").Value = anstemp

            ' The highest discount percent, discount amount and rate seen in the period are
            ' exported, not averages.
            rsSratSel = db.OpenRecordset("select max(discountper) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                Dis_perc = rsSratSel.Fields("qt1").Value
            Else
                Dis_perc = 0
            End If

            rstemp1.Fields("Dis_perc").Value = Dis_perc

            rsSratSel = db.OpenRecordset("select max(discount) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                Dis_Amt = rsSratSel.Fields("qt1").Value
            Else
                Dis_Amt = 0
            End If

            rstemp1.Fields("Dis_Amt").Value = Dis_Amt
            rsSratSel = db.OpenRecordset("select max(rate) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                sprate = rsSratSel.Fields("qt1").Value
            Else
                sprate = 0
            End If

            rstemp1.Fields("Spr_ptr").Value = sprate

            ' Only the first distinct tax code of the period is used. It is looked up in taxplan1
            ' to get the percent written as Stax_perc.
            rsSratSel = db.OpenRecordset("select distinct taxper from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            TaxPer = rsSratSel.Fields("taxper").Value
            Mytable70.Seek("=", TaxPer)
            rstemp1.Fields("Stax_perc").Value = Mytable70.Fields("percent").Value
            ' STaxpct collects goods coming back in the period: creditdetail quantities plus
            ' salesreturndetail quantities. Both include free units, and the total is written as
            ' sret_qty.
            rsSratSel = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".creditdetail where creditno in (select credit.creditno from " & FILE & ".credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                STaxpct = rsSratSel.Fields("qt1").Value
            Else
                STaxpct = 0
            End If

            ' Sales returns are matched by sale invoice date, through creditno against sale.invno.
            rsSratSel = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".salesreturndetail where creditno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                STaxpct = STaxpct + rsSratSel.Fields("qt1").Value
            End If
            rstemp1.Fields("sret_qty").Value = STaxpct

            ' sfqtyop is debitdetail quantity in the period, goods going out. compayqty, just
            ' below, is purchased quantity (billed plus free) in the period.
            rsSratSel = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".debitdetail where creditno in (select debit.creditno from " & FILE & ".debit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                sfqtyop = rsSratSel.Fields("qt1").Value
            Else
                sfqtyop = 0
            End If
            rsSratSel = db.OpenRecordset("select sum(qtybilled+qtyfree) as qt1 from " & FILE & ".purchasedetail where sno in (select purchase.sno from " & FILE & ".purchase where sdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                compayqty = rsSratSel.Fields("qt1").Value
            Else
                compayqty = 0
            End If

            ' The next five sums use "< cdt1", so they cover everything before the period and feed
            ' the opening balance.
            rsSratSel = db.OpenRecordset("select sum(qtybilled+qtyfree) as qt1 from " & FILE & ".purchasedetail where sno in (select purchase.sno from " & FILE & ".purchase where sdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                anstemp7 = rsSratSel.Fields("qt1").Value
            Else
                anstemp7 = 0
            End If


            rsSratSel = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".debitdetail where creditno in (select debit.creditno from " & FILE & ".debit where creditdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                anstemp6 = rsSratSel.Fields("qt1").Value
            Else
                anstemp6 = 0
            End If

            rsSratSel = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".creditdetail where creditno in (select credit.creditno from " & FILE & ".credit where creditdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                anstemp4 = rsSratSel.Fields("qt1").Value
            Else
                anstemp4 = 0
            End If

            ' anstemp4 ends up holding all goods returned in before the period, credits plus sales
            ' returns.
            rsSratSel = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".salesreturndetail where creditno in (select sale.invno from " & FILE & ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                anstemp4 = anstemp4 + rsSratSel.Fields("qt1").Value
            End If

            rsSratSel = db.OpenRecordset("select sum(quantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                sqtyop = rsSratSel.Fields("qt1").Value
            Else
                sqtyop = 0
            End If
            rsSratSel = db.OpenRecordset("select sum(freequantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(itemname)), DAO.RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(rsSratSel.Fields("qt1").Value) = False Then
                bqy = rsSratSel.Fields("qt1").Value
            Else
                bqy = 0
            End If

            anstemp5 = 0
            anstemp9 = 0
            ' Opening balance equals stock in (purchases and returns) minus stock out (debits,
            ' sales and free sales) before the period. For example, 100 purchased plus 5 returned,
            ' minus 10 debited, 60 sold and 4 given free, gives 31.
            anstemp5 = anstemp7 + anstemp4 - (anstemp6 + sqtyop + bqy)
            ' Closing balance equals opening plus period purchases and returns, minus period
            ' sales, debits and free goods. Carrying on the example: 31 + 50 + 2 - (40 + 6 + 3) =
            ' 34.
            anstemp9 = (anstemp5 + compayqty + STaxpct) - (sqty1 + sfqtyop + anstemp)

            rstemp1.Fields("op_bal").Value = anstemp5
            rstemp1.Fields("cl_bal").Value = anstemp9

            rstemp1.Fields("acode").Value = ack
            rstemp1.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
            rstemp1.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")

            rstemp1.Update()

            rsSaleDetailSale.MoveNext()
        Loop
        ' The FoxPro database is closed before pkzip runs, so the archive reads the finished
        ' Aidata and AMASDATA files.
        Dbpath2.Close()
        MsgBox("Import Completed", MsgBoxStyle.Information)
        ' The archive name is built from parts. The code is padded to four digits and its last
        ' four are kept. Then come the two-digit days of cdt1 and cdt2, a dot, the two-digit month
        ' of cdt1 and the last digit of its year. For example, code 123, days 31 and 1, month 3
        ' and a year ending in 7 give "01233101.037".
        sqlf = Right(Format(ack, "0000"), 4) & Format(Microsoft.VisualBasic.Day(cdt1), "00") & Format(Microsoft.VisualBasic.Day(cdt2), "00") & "." & Format(Month(cdt1), "00") & Right(LTrim(Str(Year(cdt1))), 1)
        ' pkzip gets the quoted archive path and then the quoted pattern WArea\A*.DBF. Every .dbf
        ' there whose name starts with A is packed, including Aidata and AMASDATA.
        r = Chr(34) & WArea & "\" + sqlf + Chr(34) & " " & Chr(34) & WArea + "\A*.DBF" & Chr(34)
        ' pkzip is waited for, and only an exit code of zero counts as a written archive.
        e = -1
        e = RunWAreaProgram("pkzip", r)
        If e = 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If


        ' The Wait form, whose progress text was set for the export, is closed before the
        ' procedure ends.
        Wait.Close()
        Exit Sub
ERR1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

End Module
