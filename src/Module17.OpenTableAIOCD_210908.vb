' Exports per-product sales, returns, purchases and stock balances for one accounting period and a
' user-chosen set of parties into two FoxPro tables, then archives them with pkzip. Control runs
' in a fixed order: confirm, take the code the user enters and store it with the period in
' Mytable307, let the user pick parties (preselected from the acompsel table), save that choice,
' copy the two template files, check the company name, then write one header row and one row per
' product. The party choice is saved to Mytable334 and to acompsel before any product query runs,
' and the product queries filter on temp.dinteger. The module-level tables, db, FILE and WArea are
' shared with the rest of the module.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module Module17
    Sub OpenTableAIOCD_210908()
        ' A failing statement is skipped and the next one runs, so a failed query or seek does not
        ' stop the export.
        On Error Resume Next
        Dim thispath, dbpath, tab2, str1, cons, ds, i, j, xx, acode1, pk As Object
        Dim val1, val2, val3, val4, val5, val6, val14, val19, val21, val28, val30, val31, val32, val35, val36, val37, val38 As Object
        Dim tdf6, tdf7, tdf17, TF1, QS1, DW As Object
        Dim fdb As DAO.Database
        Dim rs2, tdf2, tdf3, tdf4, tdf5 As DAO.Recordset
        ' vbDefaultButton2 makes No the default button, so pressing Enter cancels the whole
        ' export.
        val1 = MsgBox(("Insert  Data"), vbInformation + vbDefaultButton2 + vbYesNo)
        If val1 = vbNo Then
            Exit Sub
        End If

        ' The period is widened by one day at each end: cdt1 is the day before yearfrom and cdt2
        ' the day after yearto, and the Jet "between" filters below include both of these days.
        cdt1 = System.DateTime.FromOADate(Mytable1000.Fields("yearfrom").Value - 1)
        cdt2 = Mytable1000.Fields("yearto").Value + 1

        '--------------------- AIOCD APP
        VB6.ShowForm(Dialog, 1)

        ' The code stored on the last run becomes the default text of the prompt below.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            acode1 = Mytable307.Fields("batchno").Value
        End If
        acode1 = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", , acode1)
        ' Only spaces are trimmed before the length test, so an all-space entry or a cancelled
        ' prompt (an empty string) ends the sub.
        If Len(LTrim(RTrim(acode1))) > 0 Then
            MsgBox(acode1)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If
        ' Ends without writing anything when the widened end date is after a fixed cutoff; this
        ' check comes after the prompt, so the prompt still appears.
        If cdt2 > CDate("31/01/2009") Then
            Exit Sub
        End If

        dbpath = WArea
        ' All rows are deleted and one is added, so Mytable307 always ends up holding only the
        ' latest code and period.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            While Not Mytable307.EOF
                Mytable307.Delete()
                Mytable307.MoveNext()
            End While
        End If
        Mytable307.AddNew()
        Mytable307.Fields("batchno").Value = acode1

        ' Dates are stored as day-first text, not as date values.
        Mytable307.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")

        Mytable307.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307.Update(, )

        thispath = "acompsel"

        ' DAO opens the WArea folder itself as a FoxPro 2.5 database, so each .dbf file in it is a
        ' table named by its file name, such as acompsel.
        fdb = DAODBEngine_definst.Workspaces(0).OpenDatabase(dbpath, False, False, "foxpro 2.5;")

        rs2 = fdb.OpenRecordset(thispath, DAO.RecordsetTypeEnum.dbOpenDynaset)
        If rs2.RecordCount > 0 Then
            rs2.MoveFirst()
        End If

        ' Only parties whose accounttype is 2 are listed, in name order; FILE qualifies each table
        ' name in these queries.
        cons = "select party.* from " & FILE & ".party where accounttype=2 order by pname"
        tab2 = db.OpenRecordset(cons)

        i = 0

        CustomParty.List1.Items.Clear()

        ' Each party adds exactly one list item, so i stays equal to that party's list index and
        ' can be used to preselect it.
        If tab2.RecordCount > 0 Then
            tab2.MoveFirst()
            While tab2.EOF = False
                CustomParty.List1.Items.Add(LTrim(RTrim(tab2.Fields("pname").Value)))
                ' acompsel is rescanned from its start for each party; any row whose compcode
                ' equals the party's pcode marks that party selected.
                If rs2.RecordCount > 0 Then
                    rs2.MoveFirst()
                End If

                While rs2.EOF = False
                    If rs2.Fields("compcode").Value = tab2.Fields("pcode").Value Then
                        CustomParty.List1.SetSelected(i, True)
                    End If
                    rs2.MoveNext()
                End While
                i = i + 1
                tab2.MoveNext()
            End While
        Else
            ' With no such parties the sub ends before the selection form opens and before
            ' anything is cleared.
            Exit Sub
        End If

        ' The user may change the preselection; the list is read only after this modal form
        ' closes.
        VB6.ShowForm(CustomParty, 1)


        Dim FILE1, FILE2 As Object

        ' temp and acompsel are both emptied first, so after the loop they hold only the new
        ' selection.
        ds = "delete * from temp"
        db.Execute(ds)

        ds = "delete * from acompsel"
        fdb.Execute(ds)

        j = 0
        i = 0

        ' Seek on the party2 index uses the list text, which is the trimmed party name.
        Mytable3.Index = ("party2")

        While i < CustomParty.List1.Items.Count
            ' Each selected party's pcode is written to Mytable334's dinteger and to acompsel, so
            ' the next run preselects the same parties.
            If CustomParty.List1.GetSelected(i) = True Then

                Mytable334.AddNew()
                Mytable3.Seek("=", CustomParty.List1.Items.Item(i))
                Mytable334.Fields("dinteger").Value = Mytable3.Fields("pcode").Value
                Mytable334.Update()
                rs2.AddNew()
                rs2.Fields("compcode").Value = Mytable3.Fields("pcode").Value
                rs2.Update()

                j = j + 1
            End If
            i = i + 1
        End While

        FILE1 = "SALE_DTL"
        FILE2 = "DIST_DTL"
        ' The templates are copied over the output files, so each run starts from the template
        ' contents instead of appending to earlier output.
        FileCopy(WArea & "\ai.dbf", WArea & "\" + FILE1 + ".dbf")
        FileCopy(WArea & "\AMASTER.dbf", WArea & "\" + FILE2 + ".dbf")


        ' SALE_DTL receives one row per product and DIST_DTL a single header row.
        tdf2 = fdb.OpenRecordset(FILE1)
        tdf3 = fdb.OpenRecordset(FILE2)

        ' Only the first company row is read; its name decides whether the export goes on.
        tdf7 = db.OpenRecordset(("select company.* from " & FILE & ".company"))
        cons = tdf7.Fields("name").Value
        Dim str2(100) As Object
        str2(1) = "NORTHSTAR DRUGS"
        str2(2) = "BLUEBELL REMEDIES"
        str2(3) = "BLUBELL REMEDIES"
        str2(4) = "SUNVALE HEALTHCARE"
        str2(5) = "GREENFIELD TRADERS"
        str2(6) = "LOTUS DISTRIBUTOR"
        str2(7) = "LOTUS DISTRIBUTORS"
        str2(8) = "SILVERLINE DRUGS"
        str2(9) = "MAPLE DRUGS"
        str2(10) = "HORIZON DRUGS"
        str2(11) = "RIVERSIDE CHEMIST STORE"
        str2(12) = "RIVERSIDE CHEM. STORE"
        str2(13) = "CEDAR CHEMIST DEPOT"

        str1 = cons
        ' The loop stops at the first of the 13 entries found in the company name; if none is
        ' found xx stays False and the sub ends before any row is written.
        For i = 1 To 13
            xx = SK_FindString(str2(i), str1)
            If xx = True Then Exit For
        Next
        If xx = False Then Exit Sub

        ' The header row carries the company name, city and state with the period and the entered
        ' code.
        tdf3.AddNew()
        tdf3.Fields("dist_name").Value = tdf7.Fields("name").Value
        tdf3.Fields("city_name").Value = tdf7.Fields("city").Value
        tdf3.Fields("stat_name").Value = tdf7.Fields("STATE").Value
        tdf3.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
        tdf3.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
        tdf3.Fields("acode").Value = acode1

        tdf3.Update()

        ' Each date is written in the month-first order that Jet date literals use. For example,
        ' 05/04/2008 becomes #04-05-2008#.
        tdf4 = db.OpenRecordset(("select product.* from " & FILE & ".product where ((pno1 in (select saledetail.pno1 from " & FILE & _
                                 ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))) and (company in (select dinteger from " & FILE & ".temp)))"))

        tdf5 = db.OpenRecordset(("select saledetail.* from " & FILE & ".saledetail where ((invno in (select sale.invno from " & FILE & _
                                 ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                                  "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and (pno1 in (select pno1 from " & FILE & _
                                  ".product where company in (select dinteger from " & FILE & ".temp))))"))

        tdf6 = db.OpenRecordset(("select creditdetail.* from " & FILE & ".creditdetail where ((creditno in (select credit.creditno from " & FILE & _
                                 ".credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                                 "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and (pno1 in (select pno1 from " & FILE & _
                                 ".product where company in (select dinteger from " & FILE & ".temp))))"))

        ' tdf4 holds the products sold in the period whose company code is in temp.
        If tdf4.RecordCount > 0 Then tdf4.MoveFirst()
        If tdf5.RecordCount > 0 Then tdf5.MoveFirst()

        ' The bar runs from 0 to one more than the product recordset's RecordCount.
        Wait.ProgressBar1.Maximum = tdf4.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."

        ' Indexes are set before the loop because Seek works only on the current index: Party1
        ' finds a party by code, taxplan1 a tax plan by code.
        Mytable3.Index = ("Party1")
        Mytable5.Index = ("sale1")
        Mytable70.Index = ("taxplan1")
        While tdf4.EOF = False

            ' pk is the product number spliced into every per-product query below.
            pk = tdf4.Fields("pno1").Value
            tdf2.AddNew()
            tdf2.Fields("manu_code").Value = LTrim(Str(tdf4.Fields("company").Value))

            Mytable3.Seek("=", tdf4.Fields("company").Value)
            tdf2.Fields("manu_name").Value = Mytable3.Fields("pname").Value

            tdf2.Fields("item_code").Value = LTrim(Str(tdf4.Fields("pno1").Value))

            tdf2.Fields("item_name").Value = tdf4.Fields("pname").Value

            ' Str puts a leading space before positive numbers and LTrim removes it; pack1 10 and
            ' pack2 15 give "10x15".
            tdf2.Fields("pack_size").Value = LTrim(Str(tdf4.Fields("pack1").Value)) + "x" + LTrim(Str(tdf4.Fields("pack2").Value))

            ' A sum or max over no matching rows returns one row holding Null, which the IsDBNull
            ' checks turn into 0.
            tdf17 = db.OpenRecordset(("select sum(quantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & _
                            ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                              "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                            ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val1 = tdf17.Fields("qt1").Value
            Else
                val1 = 0
            End If
            tdf2.Fields("sale_Qty").Value = val1

            tdf17 = db.OpenRecordset(("select sum(freequantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & _
                           ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                             "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                           ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val2 = tdf17.Fields("qt1").Value
            Else
                val2 = 0
            End If
            tdf2.Fields("bon_qty").Value = val2

            ' Discount percent, discount amount and rate take the largest value in the period, not
            ' a total or an average.
            tdf17 = db.OpenRecordset(("select max(discountper) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & _
                         ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                           "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val3 = tdf17.Fields("qt1").Value
            Else
                val3 = 0
            End If
            tdf2.Fields("Dis_perc").Value = val3

            tdf17 = db.OpenRecordset(("select max(discount) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & _
                         ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                           "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val4 = tdf17.Fields("qt1").Value
            Else
                val4 = 0
            End If
            tdf2.Fields("Dis_Amt").Value = val4

            tdf17 = db.OpenRecordset(("select max(rate) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & _
                         ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                           "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val5 = tdf17.Fields("qt1").Value
            Else
                val5 = 0
            End If
            tdf2.Fields("Spr_ptr").Value = val5

            ' Only the first distinct tax code is used when a product was sold under several; its
            ' percent comes from the Mytable70 seek.
            tdf17 = db.OpenRecordset(("select distinct taxper from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & _
                       ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                         "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                       ), , )
            val6 = tdf17.Fields("taxper").Value
            Mytable70.Seek("=", val6)
            tdf2.Fields("Stax_perc").Value = Mytable70.Fields("percent").Value

            ' Returned quantity is credit-note quantity plus sales-return quantity, free units
            ' included; a Null return sum leaves val14 unchanged.
            tdf17 = db.OpenRecordset(("select sum(quantity+quantityfree) as qt1 from " & FILE & ".creditdetail where creditno in (select credit.creditno from " & FILE & _
                         ".credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                           "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val14 = tdf17.Fields("qt1").Value
            Else
                val14 = 0
            End If

            tdf17 = db.OpenRecordset(("select sum(quantity+quantityfree) as qt1 from " & FILE & ".salesreturndetail where creditno in (select sale.invno from " & FILE & _
                         ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                           "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val14 = val14 + tdf17.Fields("qt1").Value
            End If

            tdf2.Fields("sret_qty").Value = val14


            ' val21 is the quantity on debit notes in the period, free units included.
            tdf17 = db.OpenRecordset(("select sum(quantity+quantityfree) as qt1 from " & FILE & ".debitdetail where creditno in (select debit.creditno from " & FILE & _
                         ".debit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                           "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val21 = tdf17.Fields("qt1").Value
            Else
                val21 = 0
            End If


            ' val28 holds the period's purchased quantity, billed and free.
            tdf17 = db.OpenRecordset(("select sum(qtybilled+qtyfree) as qt1 from " & FILE & ".purchasedetail where sno in (select purchase.sno from " & FILE & _
                         ".purchase where sdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & _
                           "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val28 = tdf17.Fields("qt1").Value
            Else
                val28 = 0
            End If

            ' The queries from here to val36 repeat the earlier ones for dates strictly before
            ' cdt1, giving the figures for the opening balance.
            tdf17 = db.OpenRecordset(("select sum(qtybilled+qtyfree) as qt1 from " & FILE & ".purchasedetail where sno in (select purchase.sno from " & FILE & _
                         ".purchase where sdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )
            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val30 = tdf17.Fields("qt1").Value
            Else
                val30 = 0
            End If

            tdf17 = db.OpenRecordset(("select sum(quantity+quantityfree) as qt1 from " & FILE & ".debitdetail where creditno in (select debit.creditno from " & FILE & _
                         ".debit where creditdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )

            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val31 = tdf17.Fields("qt1").Value
            Else
                val31 = 0
            End If


            tdf17 = db.OpenRecordset(("select sum(quantity+quantityfree) as qt1 from " & FILE & ".creditdetail where creditno in (select credit.creditno from " & FILE & _
                         ".credit where creditdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )

            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val32 = tdf17.Fields("qt1").Value
            Else
                val32 = 0
            End If

            ' Sales returns before the period are added into the same total as earlier credit
            ' notes.
            tdf17 = db.OpenRecordset(("select sum(quantity+quantityfree) as qt1 from " & FILE & ".salesreturndetail where creditno in (select sale.invno from " & FILE & _
                         ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                         ), , )

            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val32 = val32 + tdf17.Fields("qt1").Value
            End If

            tdf17 = db.OpenRecordset(("select sum(quantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & _
                                ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                              ), , )

            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val35 = tdf17.Fields("qt1").Value
            Else
                val35 = 0
            End If

            tdf17 = db.OpenRecordset(("select sum(freequantity) as qt1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & _
                             ".sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) and pno1 = " & LTrim(Str(pk)) & "" _
                           ), , )

            If Not IsDBNull(tdf17.Fields("qt1").Value) Then
                val36 = tdf17.Fields("qt1").Value
            Else
                val36 = 0
            End If

            val37 = 0
            val38 = 0
            ' Opening balance is purchases, credit notes and returns before the period less debit
            ' notes, sales and free units before it; for example 100 + 5 - (10 + 60 + 5) = 30.
            val37 = val30 + val32 - (val31 + val35 + val36)
            ' Closing balance adds the period's returns to the opening figure and subtracts its
            ' sales, debit notes and free units; with val19 at 0, opening 30, returns 4, sales 20,
            ' debit 2 and free 1 give 30 + 4 - (20 + 2 + 1) = 11.
            val38 = val37 + val19 + val14 - (val1 + val21 + val2)

            tdf2.Fields("op_bal").Value = val37
            tdf2.Fields("cl_bal").Value = val38

            ' Each product row repeats the code and period written on the header row.
            tdf2.Fields("acode").Value = acode1
            tdf2.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
            tdf2.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
            tdf2.Update()
            tdf4.MoveNext()
        End While

        ' fdb is closed before the archive step reads the .dbf files.
        fdb.Close()

        MsgBox("Import Completed", MsgBoxStyle.Information, )


        '........................ Transaction Backup

        TF1 = Right(Format(acode1, "0000"), 4) & Format(Microsoft.VisualBasic.Day(cdt1), "00") & Format(Microsoft.VisualBasic.Day(cdt2), "00") & "." & Format(Month(cdt1), "00") & _
         Right(LTrim(Str(Year(cdt1))), 1)
        ' Any character other than letters, digits and the dot is removed so the archive name is a
        ' plain file name.
        TF1 = System.Text.RegularExpressions.Regex.Replace(TF1, "[^0-9A-Za-z.]", "")

        ' Both paths are quoted so a WArea with spaces survives; the pattern ?????DTL.DBF matches
        ' SALE_DTL.DBF and DIST_DTL.DBF.
        QS1 = Chr(34) & WArea & "\" + TF1 + Chr(34) & " " & Chr(34) & WArea + "\?????DTL.DBF" & Chr(34)
        ' pkzip is waited for, and only an exit code of zero counts as a written archive.
        DW = -1
        DW = RunWAreaProgram("pkzip", QS1)

        ' If the call raises an error it is skipped, DW keeps -1 and the failure message is shown.
        If DW = 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If


        Wait.Close()

        ' Exit Sub keeps normal flow from running into the errhand2 lines.
        Exit Sub
errhand2:
        MsgBox(Err.Description)
        Resume Next
    End Sub

End Module
