' Exports per-product sales figures for a user-chosen set of companies into two FoxPro tables,
' then zips them. The procedure asks for confirmation and widens the financial-year bounds by one
' day on each side. It asks for a code, prefilled from Mytable307, and stores that code with the
' period back into Mytable307. It then lets the user pick companies: their codes go to acompsel,
' which preselects them next run, and to temp, which every later product query reads. Only when
' SK_FindString matches the company name against the licensee list does it write one DIST_DTL
' header row and one SALE_DTL row per product, then launch pkzip on both files.
Partial Module Module17
    ''' <summary>
    ''' Reads module-level state set elsewhere: db, WArea, Mytable1000, Mytable3, Mytable5,
    ''' Mytable70, Mytable307 and Mytable334, plus the Wait, Dialog and CustomParty forms. Nothing
    ''' is returned; all results are rows written to tables and the archive built by pkzip.
    ''' </summary>
    Public Sub OpenTableAIOCD_DAO_G04042019()
        ' Applies to the whole procedure: any statement that raises an error is skipped and
        ' execution carries on with the next one, so no step below ends the run by throwing.
        On Error Resume Next
        Dim x As Integer
        Dim sqlstr As String
        Dim patchcode As String
        Dim Tdb As DAO.Database
        Dim ct As Integer
        Dim companyname As String
        Dim tcompany As DAO.Recordset
        Dim mcode As String
        Dim tableopen As String
        Dim tname As String
        Dim i As Integer
        Dim TableCustDetail As DAO.Recordset
        Dim msgs As MsgBoxResult
        Dim sale, Bouns, DiscountPer, DiscountAmount, SalePharmaRate, Schemeqty, SalesReturnQty, PurchaseQty, OpeningQty, sttlqty, debitqty, oppurchaseqty, opdebitqty As Double
        Dim msg As String : msg = "Insert  Data"
        Dim PCode As Integer
        Dim RetOp, retcl As Double
        Dim itp As Double
        Dim i1, j1 As Integer
        Dim tablesale As DAO.Recordset
        Dim tsale As DAO.Recordset
        Dim mbill As String
        Dim mtable As String
        Dim TableOpen_1, TableOpeningdetail_2, CompName As DAO.Recordset
        Dim table_name As String
        Dim x_Qty As Double
        Dim strs_1 As String
        Dim fs_2 As String
        Dim flag1 As Boolean
        ' DefaultButton2 makes No the default, so pressing Enter at the prompt leaves without
        ' changing anything.
        msgs = MsgBox(msg, MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2)
        If msgs = MsgBoxResult.No Then
            Exit Sub
        End If
        ' cdt1 and cdt2 are shared with code outside this procedure. Widening them by a day each
        ' side means the inclusive BETWEEN filters below also take in the day before yearfrom and
        ' the day after yearto; for example, a yearfrom on the 1st becomes the last day of the
        ' previous month.
        cdt1 = Mytable1000.Fields.Item("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000.Fields.Item("yearto").Value
        cdt2 = cdt2.AddDays(+1)
        Dialog.ShowDialog()
        ' The code saved by the previous run becomes the default text of the input box.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            patchcode = Mytable307.Fields.Item("batchno").Value
        End If
        mcode = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", , patchcode, -1, -1)
        ' InputBox returns an empty string on Cancel, so Cancel and an all-blank entry both end
        ' the run here, before Mytable307 is touched.
        If Len(LTrim(RTrim(mcode))) > 0 Then
            MsgBox(mcode)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If
        ' Compares the widened end date with a fixed date literal; VB converts the string to a
        ' Date under the current culture before comparing. A later end date ends the run silently.
        If cdt2 > "16/06/2019" Then
            Exit Sub
        End If
        ' tname holds the working folder; with the FoxPro ISAM that folder is the database, and
        ' each .dbf inside it is a table.
        tname = WArea
        ' Every existing row of Mytable307 is removed, so after the AddNew and Update below it
        ' holds exactly one row: the new code and the widened period. This is saved even if the
        ' licensee check later skips the export.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            While Mytable307.EOF = False
                Mytable307.Delete()
                Mytable307.MoveNext()
            End While
        End If

        Mytable307.AddNew()

        Mytable307.Fields.Item("batchno").Value = mcode
        ' The period is stored as dd/MM/yyyy text, not as date values.
        Mytable307.Fields.Item("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307.Fields.Item("expdate").Value = Format(cdt2, "dd/MM/yyyy")

        Mytable307.Update()


        tableopen = "acompsel"

        ' Opens the working folder as a FoxPro 2.5 database, not exclusive and not read-only.
        ' acompsel, SALE_DTL and DIST_DTL are all read and written through this same Tdb.
        Tdb = DAODBEngine_definst.Workspaces(0).OpenDatabase(tname, False, False, "foxpro 2.5;")
        Dim tcompsel As DAO.Recordset
        ' acompsel keeps the company codes chosen on the previous run; it is read here to
        ' preselect list entries and rewritten after the dialog closes.
        tcompsel = Tdb.OpenRecordset(tableopen, Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
        If tcompsel.RecordCount > 0 Then
            tcompsel.MoveFirst()
        End If

        ' Parties with accounttype 2, sorted by pname, fill CustomParty.List1. The counter ct
        ' tracks the list index of each name as it is added, so SetSelected marks the right row.
        tcompany = db.OpenRecordset("select party.* from party where accounttype=2 order by pname", Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
        ct = 0
        CustomParty.List1.Items.Clear()

        If tcompany.RecordCount > 0 Then

            tcompany.MoveFirst()
            While tcompany.EOF = False
                CustomParty.List1.Items.Add(LTrim(RTrim(tcompany.Fields.Item("pname").Value)))
                ' For every party the whole acompsel recordset is rescanned from the first row. A
                ' party is preselected when any saved compcode equals its pcode, and duplicates in
                ' acompsel just select it again.
                If tcompsel.RecordCount > 0 Then
                    tcompsel.MoveFirst()
                End If
                While tcompsel.EOF = False
                    If tcompsel.Fields.Item("compcode").Value = tcompany.Fields.Item("pcode").Value Then
                        CustomParty.List1.SetSelected(ct, True)
                    End If
                    tcompsel.MoveNext()
                End While
                ct = ct + 1
                tcompany.MoveNext()
            End While
        Else
            ' With no parties, the run stops before any table other than Mytable307 has been
            ' changed.
            Exit Sub
        End If

        ' Shown modally; the selections the user leaves in List1 drive everything below.
        CustomParty.ShowDialog()

        ' temp and acompsel are emptied before the new selection is written, so each run holds
        ' only the companies chosen this time. The product subqueries read temp.dinteger.
        sqlstr = "delete * from temp"
        db.Execute(sqlstr)
        sqlstr = "delete * from acompsel"
        Tdb.Execute(sqlstr)

        j1 = 0 : i1 = 0
        ' The party2 index is searched with the list text, a party name. For each selected entry
        ' the matching pcode is written through Mytable334.dinteger and into acompsel.compcode.
        Mytable3.Index = "party2"
        While i1 < CustomParty.List1.Items.Count
            If CustomParty.List1.GetSelected(i1) = True Then
                Mytable334.AddNew()
                ' Seek positions Mytable3 on the first row whose index key equals the trimmed list
                ' text; the pcode copied on the next lines comes from that row.
                Mytable3.Seek("=", CustomParty.List1.Items.Item(i1))
                Mytable334.Fields.Item("dinteger").Value = Mytable3.Fields.Item("pcode").Value
                Mytable334.Update(1)
                tcompsel.AddNew()

                tcompsel.Fields.Item("compcode").Value = Mytable3.Fields.Item("pcode").Value
                tcompsel.Update()
                j1 = j1 + 1
            End If
            i1 = i1 + 1

        End While


        mtable = "SALE_DTL"
        table_name = "DIST_DTL"

        ' Copies ai.dbf and AMASTER.dbf over any previous SALE_DTL.dbf and DIST_DTL.dbf, so every
        ' run writes into a fresh copy of those two files.
        FileCopy(WArea & "\ai.dbf", WArea & "\" & mtable & ".dbf")
        FileCopy(WArea & "\AMASTER.dbf", WArea & "\" & table_name & ".dbf")

        tablesale = Tdb.OpenRecordset(mtable, Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
        tsale = Tdb.OpenRecordset(table_name, Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' Only the first row of the company table is used: its name is matched against the
        ' licensee list and copied into the DIST_DTL header.
        CompName = db.OpenRecordset("select company.* from company", Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
        mbill = CompName.Fields.Item("name").Value

        ' Only slots 1 to 86 are filled and searched.
        Dim distlist(200) As Object
        distlist(1) = "LICENSEE 01"
        distlist(2) = "LICENSEE 02"
        distlist(3) = "LICENSEE 03"
        distlist(4) = "LICENSEE 04"
        distlist(5) = "LICENSEE 05"
        distlist(6) = "LICENSEE 06"
        distlist(7) = "LICENSEE 07"
        distlist(8) = "LICENSEE 08"
        distlist(9) = "LICENSEE 09"
        distlist(10) = "LICENSEE 10"
        distlist(11) = "LICENSEE 11"
        distlist(12) = "LICENSEE 12"
        distlist(13) = "LICENSEE 13"
        distlist(14) = "LICENSEE 14"
        distlist(15) = "LICENSEE 15"
        distlist(16) = "LICENSEE 16"
        distlist(17) = "LICENSEE 17"
        distlist(18) = "LICENSEE 18"
        distlist(19) = "LICENSEE 19"
        distlist(20) = "LICENSEE 20"
        distlist(21) = "LICENSEE 21"
        distlist(22) = "LICENSEE 22"
        distlist(23) = "LICENSEE 23"
        distlist(24) = "LICENSEE 24"
        distlist(25) = "LICENSEE 25"
        distlist(26) = "LICENSEE 26"
        distlist(27) = "LICENSEE 27"
        distlist(28) = "LICENSEE 28"
        distlist(29) = "LICENSEE 29"
        distlist(30) = "LICENSEE 30"
        distlist(31) = "LICENSEE 31"
        distlist(32) = "LICENSEE 32"
        distlist(33) = "LICENSEE 33"
        distlist(34) = "LICENSEE 34"
        distlist(35) = "LICENSEE 35"
        distlist(36) = "LICENSEE 36"
        distlist(37) = "LICENSEE 37"
        distlist(38) = "LICENSEE 38"
        distlist(39) = "LICENSEE 39"
        distlist(40) = "LICENSEE 40"
        distlist(41) = "LICENSEE 41"
        distlist(42) = "LICENSEE 42"
        distlist(43) = "LICENSEE 43"
        distlist(44) = "LICENSEE 44"
        distlist(45) = "LICENSEE 45"
        distlist(46) = "LICENSEE 46"
        distlist(47) = "LICENSEE 47"
        distlist(48) = "LICENSEE 48"
        distlist(49) = "LICENSEE 49"
        distlist(50) = "LICENSEE 50"
        distlist(51) = "LICENSEE 51"
        distlist(52) = "LICENSEE 52"
        distlist(53) = "LICENSEE 53"
        distlist(54) = "LICENSEE 54"
        distlist(55) = "LICENSEE 55"
        distlist(56) = "LICENSEE 56"
        distlist(57) = "LICENSEE 57"
        distlist(58) = "LICENSEE 58"
        distlist(59) = "LICENSEE 59"
        distlist(60) = "LICENSEE 60"
        distlist(61) = "LICENSEE 61"
        distlist(62) = "LICENSEE 62"
        distlist(63) = "LICENSEE 63"
        distlist(64) = "LICENSEE 64"
        distlist(65) = "LICENSEE 65"
        distlist(66) = "LICENSEE 66"
        distlist(67) = "LICENSEE 67"
        distlist(68) = "LICENSEE 68"
        distlist(69) = "LICENSEE 69"
        distlist(70) = "LICENSEE 70"
        distlist(71) = "LICENSEE 71"
        distlist(72) = "LICENSEE 72"
        distlist(73) = "LICENSEE 73"
        distlist(74) = "LICENSEE 74"
        distlist(75) = "LICENSEE 75"
        distlist(76) = "LICENSEE 76"
        distlist(77) = "LICENSEE 77"
        distlist(78) = "LICENSEE 78"
        distlist(79) = "LICENSEE 79"
        distlist(80) = "LICENSEE 80"
        distlist(81) = "LICENSEE 81"
        distlist(82) = "LICENSEE 82"
        distlist(83) = "LICENSEE 83"
        distlist(84) = "LICENSEE 84"
        distlist(85) = "LICENSEE 85"
        distlist(86) = "LICENSEE 86"
        companyname = mbill
        ' The loop stops at the first entry for which SK_FindString returns True for the company
        ' name. If none does, flag1 stays False and the export block below is skipped entirely.
        For i = 1 To 86
            flag1 = SK_FindString(distlist(i), companyname)
            If flag1 Then
                Exit For
            End If
        Next


        If flag1 = True Then



            ' DIST_DTL gets a single header row: the company's name, city and state, the widened
            ' period as dd/MM/yyyy text, and the entered code.
            tsale.AddNew()
            tsale.Fields.Item("dist_name").Value = CompName.Fields.Item("name").Value
            tsale.Fields.Item("city_name").Value = CompName.Fields.Item("city").Value
            tsale.Fields.Item("stat_name").Value = CompName.Fields.Item("STATE").Value
            tsale.Fields.Item("from_date").Value = Format(cdt1, "dd/MM/yyyy")
            tsale.Fields.Item("to_date").Value = Format(cdt2, "dd/MM/yyyy")
            tsale.Fields.Item("acode").Value = mcode
            tsale.Update()
            ' One SALE_DTL row is written for each product whose company code is in temp.
            TableOpen_1 = db.OpenRecordset("select product.* from product where company in (select dinteger from temp)", Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
            ' Jet reads a #...# literal as month-day-year, so cdt1 and cdt2 are written as
            ' MM-dd-yyyy: day 25 and month 04 come out as 04-25-yyyy. Every date filter below uses
            ' this layout.
            TableOpeningdetail_2 = db.OpenRecordset("select saledetail.* from saledetail where ((invno in (select sale.invno from sale" & _
        " where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and" & _
        " (pno1 in (select pno1 from product where company in (select dinteger from temp))))", Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)

            TableCustDetail = db.OpenRecordset("select creditdetail.* from creditdetail where ((creditno in (select credit.creditno from credit" & _
                   " where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and" & _
                   " (pno1 in (select pno1 from product where company in (select dinteger from temp))))", Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)

            If TableOpen_1.RecordCount > 0 Then
                TableOpen_1.MoveFirst()
            End If

            If TableOpeningdetail_2.RecordCount > 0 Then
                TableOpeningdetail_2.MoveFirst()
            End If

            ' AbsolutePosition is zero-based, so the extra 1 keeps the progress value inside the
            ' bar's range.
            Wait.ProgressBar1.Maximum = TableOpen_1.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Products..."
            ' Party1 is searched by company code at the Seek below, to fetch the manufacturer's
            ' name; taxplan1 is searched by the tax code taken from saledetail.
            Mytable3.Index = "Party1"
            Mytable5.Index = "sale1"


            Mytable70.Index = "taxplan1"
            While TableOpen_1.EOF = False
                Wait.ProgressBar1.Value = TableOpen_1.AbsolutePosition

                PCode = TableOpen_1.Fields.Item("pno1").Value
                tablesale.AddNew()
                ' Str puts a leading space before a non-negative number, which LTrim removes:
                ' company 42 becomes "42", not " 42".
                tablesale.Fields.Item("manu_code").Value = LTrim(Str(TableOpen_1.Fields.Item("company").Value))
                Mytable3.Seek("=", TableOpen_1.Fields.Item("company").Value)
                tablesale.Fields.Item("manu_name").Value = Mytable3.Fields.Item("pname").Value
                tablesale.Fields.Item("item_code").Value = LTrim(Str(TableOpen_1.Fields.Item("pno1").Value))
                tablesale.Fields.Item("item_name").Value = TableOpen_1.Fields.Item("pname").Value
                ' Builds the pack text from the two pack fields; pack1 10 and pack2 15 give
                ' "10x15".
                tablesale.Fields.Item("pack_size").Value = LTrim(Str(TableOpen_1.Fields.Item("pack1").Value)) + "x" + LTrim(Str(TableOpen_1.Fields.Item("pack2").Value))


                Dim Rs2 As DAO.Recordset

                ' SUM returns Null when the product has no sale lines in the period, which the
                ' IsDBNull test turns into 0. The same pattern repeats for each figure below.
                Rs2 = db.OpenRecordset("select sum(quantity) as qt1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    x_Qty = Rs2.Fields.Item("qt1").Value
                Else
                    x_Qty = 0
                End If


                tablesale.Fields.Item("sale_Qty").Value = x_Qty
                ' Free quantity on sale lines goes to bon_qty; the maximum discountper, maximum
                ' discount and maximum rate found in the period go to Dis_perc, Dis_Amt and
                ' Spr_ptr.
                Rs2 = db.OpenRecordset("Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    Schemeqty = Rs2.Fields.Item("qt1").Value
                Else
                    Schemeqty = 0
                End If
                tablesale.Fields.Item("bon_qty").Value = Schemeqty

                Rs2 = db.OpenRecordset("Select max(discountper) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    DiscountPer = Rs2.Fields.Item("qt1").Value
                Else
                    DiscountPer = 0
                End If
                tablesale.Fields.Item("Dis_perc").Value = DiscountPer
                Rs2 = db.OpenRecordset("Select max(discount) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    DiscountAmount = Rs2.Fields.Item("qt1").Value
                Else
                    DiscountAmount = 0
                End If
                tablesale.Fields.Item("Dis_Amt").Value = DiscountAmount

                Rs2 = db.OpenRecordset("Select max(rate) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    SalePharmaRate = Rs2.Fields.Item("qt1").Value
                Else
                    SalePharmaRate = 0
                End If

                tablesale.Fields.Item("Spr_ptr").Value = SalePharmaRate
                ' Only the tax code on the first row of the DISTINCT result is used, even when the
                ' product was sold under several codes. Its percent is then read from Mytable70
                ' for Stax_perc.
                Rs2 = db.OpenRecordset("Select distinct taxper from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)

                itp = Rs2.Fields.Item("taxper").Value
                Mytable70.Seek("=", itp)
                tablesale.Fields.Item("Stax_perc").Value = Mytable70.Fields.Item("percent").Value

                ' sret_qty adds two sums, each counting quantity plus free quantity. The first
                ' comes from credit-note lines in the period; the second from salesreturndetail
                ' lines whose creditno matches a sale invno dated in the period. For example, 5
                ' and 3 give 8. A Null second sum leaves the first unchanged.
                Rs2 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    SalesReturnQty = Rs2.Fields.Item("qt1").Value
                Else
                    SalesReturnQty = 0
                End If



                Rs2 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)

                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    SalesReturnQty = SalesReturnQty + Rs2.Fields.Item("qt1").Value
                End If
                tablesale.Fields.Item("sret_qty").Value = SalesReturnQty

                Rs2 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    debitqty = Rs2.Fields.Item("qt1").Value
                Else
                    debitqty = 0
                End If

                Rs2 = db.OpenRecordset("Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from purchase where sdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    PurchaseQty = Rs2.Fields.Item("qt1").Value
                Else
                    PurchaseQty = 0
                End If


                Rs2 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from prodstockopening where pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    OpeningQty = Rs2.Fields.Item("qt1").Value
                Else
                    OpeningQty = 0
                End If

                Rs2 = db.OpenRecordset("Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from  purchase where sdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    oppurchaseqty = Rs2.Fields.Item("qt1").Value
                Else
                    oppurchaseqty = 0
                End If


                Rs2 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    opdebitqty = Rs2.Fields.Item("qt1").Value
                Else
                    opdebitqty = 0
                End If

                Rs2 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    sttlqty = Rs2.Fields.Item("qt1").Value
                Else
                    sttlqty = 0
                End If


                Rs2 = db.OpenRecordset("Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    sttlqty = sttlqty + Rs2.Fields.Item("qt1").Value
                End If
                Rs2 = db.OpenRecordset("Select sum(quantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)

                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    sale = Rs2.Fields.Item("qt1").Value
                Else
                    sale = 0
                End If

                Rs2 = db.OpenRecordset("Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(PCode)), Type:=DAO.RecordsetTypeEnum.dbOpenDynaset)


                If Not IsDBNull(Rs2.Fields.Item("qt1").Value) Then
                    Bouns = Rs2.Fields.Item("qt1").Value
                Else
                    Bouns = 0
                End If
                Dim CrtOp, Cl As Double
                CrtOp = 0 : Cl = 0
                ' op_bal is ReturnOpeningStock at cdt1. cl_bal is ReturnOpeningStock at the day
                ' after cdt2, found by adding 1 to the OLE Automation date value.
                CrtOp = ReturnOpeningStock(PCode, cdt1)
                Cl = ReturnOpeningStock(PCode, System.DateTime.FromOADate(cdt2.ToOADate + 1))
                retcl = 0
                RetOp = 0
                tablesale.Fields.Item("op_bal").Value = CrtOp
                tablesale.Fields.Item("cl_bal").Value = Cl

                ' Each product row repeats the code and the period, so SALE_DTL rows can be read
                ' without the header.
                tablesale.Fields.Item("acode").Value = mcode
                tablesale.Fields.Item("from_date").Value = Format(cdt1, "dd/MM/yyyy")
                tablesale.Fields.Item("to_date").Value = Format(cdt2, "dd/MM/yyyy")

                ' The row is committed before the cursor advances; MoveNext ends the loop once the
                ' last product is written.
                tablesale.Update()
                TableOpen_1.MoveNext()

            End While

            ' Closing Tdb also closes the recordsets opened on it before the archive step reads
            ' the two .dbf files.
            Tdb.Close()


            MsgBox("Import Completed", MsgBoxStyle.Information)


            ' The archive name is the last four characters of the formatted code, the two-digit
            ' days of cdt1 and cdt2, a dot, the two-digit month of cdt1 and the last digit of its
            ' year. A code part of 1234, days 31 and 1, month 3 and a year ending in 5 give
            ' "12343101.035".
            strs_1 = Right(Format(mcode, "0000"), 4) + Format(Microsoft.VisualBasic.Day(cdt1), "00") + Format(Microsoft.VisualBasic.Day(cdt2), "00") + "." + Format(Month(cdt1), "00") + Right(LTrim(Str(Year(cdt1))), 1)

            ' The pattern ?????DTL.DBF matches five characters followed by DTL.DBF, which covers
            ' both SALE_DTL.DBF and DIST_DTL.DBF.
            fs_2 = WArea + "\pkzip " + WArea + "\" & strs_1 + " " + WArea + "\" + "?????DTL.DBF"

            ' With Wait set to False, Shell returns the new process ID as soon as pkzip starts.
            ' The message therefore reflects whether the process was launched, not whether the
            ' archive was written.
            x = Shell(fs_2, AppWinStyle.MaximizedFocus, False)
            If x <> 0 Then
                MsgBox("!! Back Up Completed !!")
            Else
                MsgBox("!! Back Up Not Completed !!")
            End If

            Wait.Close()
            Exit Sub
            MsgBox(Err.Description)
            Resume Next
        End If
    End Sub

End Module
