' Exports a yearly stock and sales summary for a set of chosen manufacturers into two FoxPro
' tables, then zips them. The user confirms, enters a code and picks manufacturers. The picks are
' written as codes that every later query filters on. Both output tables are fresh copies of
' template files: one gets a single header row, the other one row per product sold in the period.
' Sums from the ledger tables give each product's opening and closing balances. Shared module
' recordsets (Mytable3, Mytable70, Mytable1000, Mytable334) and the db connection must already be
' open.
Imports DAO
Imports Microsoft.VisualBasic.Compatibility

Partial Module Module17
    Public Sub OpenTableAIOCD_old()
        ' A failing query, Seek or field write goes to the Err1 handler below.
        On Error GoTo Err1
        Dim ContStock, retqty, salerate, bonqty, dcp, stx, stxp, stx1, stx2, cldate, batch, dtc, dcr, op, cl, party1, pname, shell1, r As Object
        Dim shell11, idx, pno, taxp, debitop, freeqty, delsql, mastname, partyrs, mytable60, shellcmd As Object
        Dim acode As Object
        Dim party3 As DAO.Database
        Dim mytable1 As DAO.Recordset
        Dim mytable11 As DAO.Recordset
        Dim products As DAO.Recordset
        Dim opdate As DAO.Recordset


        ' DefaultButton2 makes No the default, so pressing Enter cancels the export before
        ' anything is written.
        Dim Res = MsgBox("Insert  Data", MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2)
        If Res = MsgBoxResult.No Then
            Exit Sub
        End If
        ' cdt1 is one less than the stored yearfrom value and cdt2 is one more than yearto, so
        ' each inclusive "between" range below starts and ends one day outside the stored year.
        cdt1 = System.DateTime.FromOADate(Mytable1000.Fields("yearfrom").Value - 1) 'VB 2005
        cdt2 = Mytable1000.Fields("yearto").Value + 1
        ' The second argument 1 shows the form modally, so the code waits here until it is closed.
        VB6.ShowForm(Dialog, 1)
        acode = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ")
        ' Trimming both ends means a code of only spaces, or the empty string InputBox returns on
        ' Cancel, is treated as missing and the run stops.
        If Len(LTrim(RTrim(acode))) > 0 Then
            MsgBox(acode)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If


        If cdt2 > "30/01/2008" Then Exit Sub
        ' The working folder itself is later opened as the FoxPro database, so its .dbf files act
        ' as its tables.
        party1 = WArea
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            batch = Mytable307.Fields("batchno").Value 'VB 2005
        End If
        ' Only parties with accounttype 2 are offered for selection; with none the routine exits
        ' before the temp table or any file is touched.
        partyrs = db.OpenRecordset("select party.* from " & FILE & ".party where accounttype=2 order by pname", RecordsetTypeEnum.dbOpenDynaset)
        CustomParty.List1.Items.Clear()
        If partyrs.RecordCount > 0 Then
            partyrs.MoveFirst()
            While partyrs.EOF = False
                CustomParty.List1.Items.Add(LTrim(RTrim(partyrs.Fields("pname").Value)))
                partyrs.MoveNext()
            End While
        Else
            Exit Sub
        End If

        partyrs.Close()
        ' Modal, so the selections read below are final when it returns.
        VB6.ShowForm(CustomParty, 1)

        ' temp is emptied first so that codes from an earlier run cannot widen the company filter
        ' used by the product queries.
        delsql = "delete * from temp"
        db.Execute(delsql)
        shell11 = 0
        idx = 0
        ' Index party2 is used to Seek by the name shown in the list; it is switched to Party1
        ' before the product loop, where lookups are by company code.
        Mytable3.Index = "party2"
        While idx < CustomParty.List1.Items.Count

            If CustomParty.List1.GetSelected(idx) Then

                ' Only selected names are looked up, and each one found adds one dinteger row
                ' holding that party's pcode; shell11 counts these rows.
                Mytable3.Seek("=", CustomParty.List1.Items.Item(idx))
                If Not Mytable3.NoMatch Then
                    Mytable334.AddNew()
                    Mytable334.Fields("dinteger").Value = Mytable3.Fields("pcode").Value 'VB 2005
                    Mytable334.Update()
                    shell11 = shell11 + 1
                End If
            End If
            idx = idx + 1
        End While


        pname = "Aidata"

        mastname = "AMASDATA"

        ' Copying over the template on every run makes the output tables start from the template
        ' contents rather than from the previous export.
        FileCopy(WArea & "\ai.dbf", WArea & "\" + pname + ".dbf")

        FileCopy(WArea & "\AMASTER.dbf", WArea & "\" + mastname + ".dbf")
        ' The FoxPro 2.5 connect string opens the working folder as a database, so the copied
        ' files are reachable by their base names Aidata and AMASDATA.
        party3 = DAODBEngine_definst.Workspaces(0).OpenDatabase(party1, False, False, "foxpro 2.5;")
        mytable1 = party3.OpenRecordset(pname, RecordsetTypeEnum.dbOpenDynaset)
        mytable11 = party3.OpenRecordset(mastname, RecordsetTypeEnum.dbOpenDynaset)
        mytable60 = db.OpenRecordset("select company.* from " & FILE & ".company", RecordsetTypeEnum.dbOpenDynaset)

        ' Exactly one header row is written, carrying the company name, city, state, the widened
        ' date range and the entered code.
        mytable11.AddNew()
        mytable11.Fields("dist_name").Value = mytable60.Fields("name").Value 'VB 2005
        mytable11.Fields("city_name").Value = mytable60.Fields("city").Value 'VB 2005
        mytable11.Fields("stat_name").Value = mytable60.Fields("STATE").Value 'VB 2005
        mytable11.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy") 'VB 2005
        mytable11.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy") 'VB 2005
        mytable11.Fields("acode").Value = acode
        mytable11.Update()
        ' Jet date literals are read month first, so 05/04/2007 is written as #04-05-2007#.
        products = db.OpenRecordset("select product.* from " & FILE & ".product where ((pno1 in (select saledetail.pno1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#))) and (company in (select dinteger from " & FILE & ".temp)))", RecordsetTypeEnum.dbOpenDynaset)
        opdate = db.OpenRecordset("select saledetail.* from " & FILE & ".saledetail where ((invno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#)) and (pno1 in (select pno1 from " & FILE & ".product where company in (select dinteger from " & FILE & ".temp))))", RecordsetTypeEnum.dbOpenDynaset)
        dcr = db.OpenRecordset("select creditdetail.* from " & FILE & ".creditdetail where ((creditno in (select credit.creditno from " & FILE & ".credit where creditdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#)) and (pno1 in (select pno1 from " & FILE & ".product where company in (select dinteger from " & FILE & ".temp))))", RecordsetTypeEnum.dbOpenDynaset)
        If products.RecordCount > 0 Then products.MoveFirst()
        If opdate.RecordCount > 0 Then opdate.MoveFirst()
        Wait.ProgressBar1.Maximum = products.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        ' Party1 lets the loop Seek the manufacturer by the numeric company code stored on each
        ' product.
        Mytable3.Index = "Party1"
        Mytable5.Index = "sale1"
        Mytable70.Index = "taxplan1"
        While products.EOF = False
            pno = products.Fields("pno1").Value 'VB 2005
            mytable1.AddNew()
            ' Str puts a leading space before non-negative numbers, so Str(5) gives " 5" and LTrim
            ' turns it into "5"; the same pattern builds item codes and the pno filters in the
            ' queries.
            mytable1.Fields("manu_code").Value = LTrim(Str(products.Fields("company").Value)) 'VB 2005
            Mytable3.Seek("=", products.Fields("company").Value) 'VB 2005
            mytable1.Fields("manu_name").Value = Mytable3.Fields("pname").Value 'VB 2005
            mytable1.Fields("item_code").Value = LTrim(Str(products.Fields("pno1").Value)) 'VB 2005
            mytable1.Fields("item_name").Value = products.Fields("pname").Value 'VB 2005
            ' Pack sizes are joined as text, e.g. pack1 10 and pack2 15 give "10x15".
            mytable1.Fields("pack_size").Value = LTrim(Str(products.Fields("pack1").Value)) + "x" + LTrim(Str(products.Fields("pack2").Value)) 'VB 2005
            mytable1.Fields("trans_date").Value = Format(cdt2, "dd/MM/yy") 'VB 2005
            ' Each aggregate is run as its own query; a sum over no rows returns Null, which is
            ' mapped to 0 so the balance arithmetic below stays numeric.
            r = db.OpenRecordset("select sum(quantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then ContStock = r.Fields("qt1").Value Else ContStock = 0
            r.Close()
            mytable1.Fields("sale_Qty").Value = ContStock
            r = db.OpenRecordset("select sum(freequantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            ' retqty holds the free quantity sold in the period, written to bon_qty and later
            ' subtracted in the closing balance.
            If IsDBNull(r.Fields("qt1").Value) <> True Then retqty = r.Fields("qt1").Value Else retqty = 0
            r.Close()
            mytable1.Fields("bon_qty").Value = retqty
            ' bonqty, salerate and dcp hold the highest discount percent, discount amount and rate
            ' seen on the product's sale lines in the period.
            r = db.OpenRecordset("select max(discountper) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then bonqty = r.Fields("qt1").Value Else bonqty = 0
            r.Close()
            mytable1.Fields("Dis_perc").Value = bonqty
            r = db.OpenRecordset("select max(discount) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then salerate = r.Fields("qt1").Value Else salerate = 0
            r.Close()
            mytable1.Fields("Dis_Amt").Value = salerate
            r = db.OpenRecordset("select max(rate) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then dcp = r.Fields("qt1").Value Else dcp = 0
            r.Close()
            mytable1.Fields("Spr_ptr").Value = dcp
            ' Only the first distinct tax code is read. A row exists because the product was
            ' chosen for having a sale line in this same range.
            r = db.OpenRecordset("select distinct taxper from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            taxp = r.Fields("taxper").Value
            r.Close()
            ' Stax_perc stays unset when the tax code has no matching taxplan1 entry.
            Mytable70.Seek("=", taxp)
            If Not Mytable70.NoMatch Then mytable1.Fields("Stax_perc").Value = Mytable70.Fields("percent").Value 'VB 2005


            ' stx collects incoming returns for the period: credit-note quantities plus
            ' sales-return quantities, free units included.
            r = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".creditdetail where creditno in (select credit.creditno from " & FILE & ".credit where creditdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then stx = r.Fields("qt1").Value Else stx = 0
            r.Close()
            r = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".salesreturndetail where creditno in (select sale.invno from " & FILE & ".sale where invdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then stx = stx + r.Fields("qt1").Value
            r.Close()
            mytable1.Fields("sret_qty").Value = stx
            ' stx1 is outgoing debit-note quantity in the period, and stx2 is purchased quantity
            ' including free units.
            r = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".debitdetail where creditno in (select debit.creditno from " & FILE & ".debit where creditdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then stx1 = r.Fields("qt1").Value Else stx1 = 0
            r.Close()
            r = db.OpenRecordset("select sum(qtybilled+qtyfree) as qt1 from " & FILE & ".purchasedetail where sno in (select purchase.sno from " & FILE & ".purchase where sdate between #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "# and #" + Format(cdt2, "MM") + "-" + Format(cdt2, "dd") + "-" + Format(cdt2, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then stx2 = r.Fields("qt1").Value Else stx2 = 0
            r.Close()
            ' The queries from here to the balance use "<" cdt1 with no lower bound, so they total
            ' every movement before the period to build the opening stock.
            r = db.OpenRecordset("select sum(qtybilled+qtyfree) as qt1 from " & FILE & ".purchasedetail where sno in (select purchase.sno from " & FILE & ".purchase where sdate <#" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "#) And pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then stxp = r.Fields("qt1").Value Else stxp = 0
            r.Close()
            r = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".debitdetail where creditno in (select debit.creditno from " & FILE & ".debit where creditdate <#" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then debitop = r.Fields("qt1").Value Else debitop = 0
            r.Close()
            r = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".creditdetail where creditno in (select credit.creditno from " & FILE & ".credit where creditdate <#" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then dtc = r.Fields("qt1").Value Else dtc = 0
            r.Close()
            r = db.OpenRecordset("select sum(quantity+quantityfree) as qt1 from " & FILE & ".salesreturndetail where creditno in (select sale.invno from " & FILE & ".sale where invdate < #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then dtc = dtc + r.Fields("qt1").Value
            r.Close()
            r = db.OpenRecordset("select sum(quantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate < #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then cldate = r.Fields("qt1").Value Else cldate = 0
            r.Close()
            r = db.OpenRecordset("select sum(freequantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate < #" + Format(cdt1, "MM") + "-" + Format(cdt1, "dd") + "-" + Format(cdt1, "yyyy") + "#) and pno1 = " + LTrim(Str(pno)), RecordsetTypeEnum.dbOpenDynaset)
            If IsDBNull(r.Fields("qt1").Value) <> True Then freeqty = r.Fields("qt1").Value Else freeqty = 0
            r.Close()
            op = 0
            cl = 0
            ' For example, 100 purchased before, 10 returned in before, 5 debited before, 40 sold
            ' and 5 free before give op = 110 - 50 = 60.
            op = (stxp + dtc) - (debitop + cldate + freeqty)
            ' Continuing, 50 purchased, 4 returned in, 30 sold, 2 debited and 3 free in the period
            ' give cl = 60 + 50 + 4 - 35 = 79.
            cl = op + stx2 + stx - (ContStock + stx1 + retqty)
            mytable1.Fields("op_bal").Value = op
            mytable1.Fields("cl_bal").Value = cl
            mytable1.Fields("acode").Value = acode
            mytable1.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy") 'VB 2005
            mytable1.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy") 'VB 2005
            mytable1.Update()
            products.MoveNext()
        End While


        products.Close()
        opdate.Close()
        dcr.Close()
        ' Closing the FoxPro database before zipping flushes the written rows to the .dbf files
        ' the archiver picks up.
        party3.Close()

        MsgBox("Import Completed", MsgBoxStyle.Information)
        ' The quoted arguments name the archive AIZIP in the working folder and add every A*.DBF
        ' file there, which covers both output tables and their templates.
        shellcmd = Chr(34) & WArea + "\AIZIP" & Chr(34) & " " & Chr(34) & WArea + "\A*.DBF" & Chr(34)
        ' pkzip is waited for, and only an exit code of zero counts as a written archive.
        shell1 = -1
        shell1 = RunWAreaProgram("pkzip", shellcmd)
        If shell1 = 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If
        Wait.Close()
        Exit Sub
Err1:
        ' Resume Next continues at the statement after the failing one, so a single failed query
        ' or write shows its message and the export carries on.
        MsgBox(Err.Description)
        Resume Next
    End Sub
End Module
