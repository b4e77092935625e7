' Copies products, opening stock and party accounts from an older FoxPro table set in a
' user-chosen directory into the current database, after the user confirms. Products are read
' grouped by company. Each new company name becomes a party row, and each product is linked to
' that party's code and numbered after the highest existing product number. The stock pass then
' revisits only the products added in this run, found by the first new number, and writes their
' batches to both Mytable2 and Mytable319. Customer accounts are appended last, and every exit
' after setup passes through Lbl1, which restores Mytable7's index and closes the source database.
Imports DAO
Imports System.Math
Imports System.IO
Partial Module Module17
    Sub OpenTableObdalio()
        ' With errors ignored, a failing statement is skipped and execution moves to the next one,
        ' so a bad field in one row does not stop a loop; only opening the source directory is
        ' routed to lbl.
        On Error Resume Next
        Dim ptotsundry As Object, ptot As Object, rec As DAO.Recordset, rec1 As DAO.Recordset, rec2 As DAO.Recordset
        Dim product As Object, party As Object, stock As Object, groups As Object
        Dim ch As Object, companymast As String, yr1_sql As String, yr2_sql As Object, ptotsupp As Object, comp1 As Object
        Dim pf As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString, temp_comp1 As String, comp As String
        ' The fixed length of 6 means each product code copied into pf is padded with spaces or
        ' cut to six characters before it goes into the stock query.
        pf = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(6)

        Dim spack1 As Object, spack2 As Object, scomp As Object, spcode As String, mst102 As DAO.Recordset, pcod As String, yr2 As Object, yr1 As Object
        Dim yr As Object, ptot1 As Object, ptot1sundry As Object, sptot1 As Object, ptotsryan As Object, ptotsryancustomer As Object, sqty As Object
        Dim tds As Object, ret_Renamed As Object, val1 As Object, pack1 As Object, pack2 As Object, calpack As Object, pos As Object, lenght As Object
        Dim sdate As Object, syr As Object, smonth As Object, sqty1 As Object, sdrate As Object, nrate As Object, q1 As Object, num As Object
        Dim temp_name As Object, name As Object, name1 As String, ch1 As Object, q As Object, n As Object, smrp As Object
        Dim cust As String, ch4 As Object, Cust1 As String, mst9 As DAO.Recordset, mst10 As DAO.Recordset, mst11 As DAO.Recordset, ch3 As Object
        Dim stcv As Object, stc As Object, sflag As Object, mst8 As DAO.Recordset, mst309 As DAO.Recordset, inv As Object, exdt As Object
        Dim bchl As Object, trd As Object, mst9a As DAO.Recordset, tdate As Object, ans As Object, ct As Object, cnt As Object, mst7 As DAO.Recordset
        Dim mst5 As DAO.Recordset, nst_stock As Object, amt1 As Object, amt As Object, tamt_stock As Object, batch As String, gflag_int As Object
        Dim pname As Object, pnames As Object, nstock As Object, qty1 As Object, qty As Object, sales As Object, sale_return As Object
        Dim i As Object, nst_old As Object, bal_stock1 As Object, bal_stock As Object, stock1 As Object, sstock As Object, mst3 As DAO.Recordset
        Dim old_year As String, Today_Renamed As String, mst5_t As DAO.Recordset, date2 As Object, date1 As Object, current_year1 As Object
        Dim mst6_ledger As DAO.Recordset, mst2_t As DAO.Recordset, book6_min_dt As Object, k As Object, m As Object, ob_qty As Object
        Dim bal_qty As Object, key2 As Object, mst6 As DAO.Recordset, key1 As Object, pqty As Object, sqty_old1 As Object, salgst As Object
        Dim csgst As Object, profarea As Object, nno As Object, to_old_year As Object, to_new_year As Object, s_new As Object
        Dim s_old As Object, mst337 As DAO.Recordset, date6 As Object, date4 As Object, mst37 As DAO.Recordset, mst36 As DAO.Recordset
        Dim mm As Object, rstdum As DAO.Recordset, ddate As Object, dnumber As Object, series As Object, cpgst As Object, new_date2 As Object
        Dim new_date1 As Object, ptot2 As Object, iqty As Object, mst20 As DAO.Recordset, mst19 As DAO.Recordset, mst173 As DAO.Recordset
        Dim mst333 As DAO.Recordset, mst17 As DAO.Recordset, mst104 As DAO.Recordset, mst16 As DAO.Recordset, mst14 As DAO.Recordset
        Dim mst337_new As DAO.Recordset, mst33 As DAO.Recordset, mst32 As DAO.Recordset, mst31 As DAO.Recordset, mst30 As DAO.Recordset
        Dim mst24 As DAO.Recordset, fullpcode As String, g_amount As Object, c_indamt As Object, c_indigst As Object, g_indamt As Object
        Dim excise As Object, round As Object, mst337_new1 As DAO.Recordset, mst337_new2 As DAO.Recordset, mst7_new As DAO.Recordset
        Dim mst7_new1 As DAO.Recordset, mst7_new2 As DAO.Recordset, mst6_new As DAO.Recordset, mst6_new1 As DAO.Recordset, mst6_new2 As DAO.Recordset
        Dim mst5_new As DAO.Recordset, mst5_new1 As DAO.Recordset, mst5_new2 As DAO.Recordset, mst3_new As DAO.Recordset, mst3_new1 As DAO.Recordset
        Dim mst3_new2 As DAO.Recordset, mst35 As DAO.Recordset, mst2_new As DAO.Recordset, mst2_new1 As DAO.Recordset, mst2_new2 As DAO.Recordset
        Dim mst34 As DAO.Recordset, mst21 As DAO.Recordset, mst111 As DAO.Recordset, mst201 As DAO.Recordset
        Dim olddb As DAO.Database, rst As DAO.Recordset, rno1 As Object, notused As Object
        Dim firstpno As Object, lastbatch As String


        ch = MsgBox("  Convert Data From  " & vbCr & " Old Application ? ", MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2)
        ' A result of 7 is the No button, which is also the default, so pressing Enter leaves
        ' before anything is changed.
        If ch = 7 Then Exit Sub
        ' The index stays switched for the whole run and is set back to group1 at Lbl1, which
        ' every later path to the end passes through.
        Mytable7.Index = "group2"


        temp_name = InputBox("Enter Directory Name", "")
        If temp_name = "" Then GoTo Lbl1

        ' The chosen directory is opened as a FoxPro 2.5 database, so each table file in it is
        ' read as a table of the same name.
        ' A directory that can't be opened stops the import at lbl.
        On Error GoTo lbl
        olddb = DAODBEngine_definst.Workspaces(0).OpenDatabase(temp_name, False, False, "foxpro 2.5;")
        On Error Resume Next
        groups = "adcomp"
        party = "acmast"
        stock = "pb1"
        product = "prodmast"

        ' Rows are sorted by comp so that all products of one manufacturer come together; the name
        ' check in the loop depends on this order.
        ' Blank manufacturer names in the source are changed to GENERAL.
        yr2_sql = "update prodmast set comp = 'GENERAL' WHERE len(ltrim(rtrim(comp))) = 0 "
        olddb.Execute(yr2_sql)
        mst9a = olddb.OpenRecordset("select prodmast.* from prodmast order by comp")
        MsgBox(mst9a.RecordCount)

        '  product

        mytemp = db.OpenRecordset("select max(product.pno1) as sn from " & FILE & ".product ")
        ' An empty product table gives a Null maximum, so numbering starts at 1; otherwise it
        ' continues one past the highest, e.g. a maximum of 250 gives 251.
        If IsDBNull(mytemp.Fields("sn").Value) = True Then
            rno1 = 1
        Else
            rno1 = mytemp.Fields("sn").Value + 1
        End If
        ' firstpno marks where this run's products begin, so the stock pass can select exactly
        ' these rows with pno1 >= firstpno.
        firstpno = rno1

        'company
        cnt = 1
        ptotsundry = db.OpenRecordset("select max(party.pcode) as ptot from " & FILE & ".party")
        ' New party codes continue after the highest existing one; with no parties the count
        ' starts from 11, so the first company added gets 12.
        If IsDBNull(ptotsundry.Fields("ptot").Value) = False Then
            ptot = ptotsundry.Fields("ptot").Value
        Else
            ptot = 11
        End If

        ' Moving to the last row and back makes RecordCount cover the whole recordset, which DAO
        ' otherwise counts only up to the rows visited; the progress bar maximum depends on it.
        If mst9a.RecordCount > 0 Then mst9a.MoveLast()
        If mst9a.RecordCount > 0 Then mst9a.MoveFirst()
        Wait.Show()
        With Wait.ProgressBar1
            .Minimum = 0
            .Maximum = mst9a.RecordCount
        End With
        Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."
        ' name starts as a single space, which a trimmed name can never equal, so the first row
        ' always creates a company party.
        name = " "
        Do While mst9a.EOF <> True
            With Wait.ProgressBar1
                Wait.Command1.Text = mst9a.AbsolutePosition & "  of  " & mst9a.RecordCount
                .Value = .Value + 1
            End With
            ' Because rows arrive in company order, a change in the trimmed upper-case name marks
            ' a new company; ptot then holds that party's code and is used as the company link of
            ' each following product until the name changes again.
            If UCase(LTrim(RTrim(mst9a.Fields("comp").Value))) <> name Then
                Mytable3.AddNew()
                ptot = ptot + 1
                Mytable3.Fields("pcode").Value = ptot
                Mytable3.Fields("accounttype").Value = 2
                Mytable3.Fields("pname").Value = UCase(LTrim(RTrim(mst9a.Fields("comp").Value)))
                pname = UCase(LTrim(RTrim(mst9a.Fields("comp").Value)))
                Mytable3.Update()
                name = UCase(LTrim(RTrim(mst9a.Fields("comp").Value)))
            End If
            ' Each source product becomes one product row numbered consecutively from rno1, with
            ' the old product code kept in pno so the stock pass can find its batches.
            Mytable8.AddNew()
            Mytable8.Fields("pno1").Value = rno1
            Mytable8.Fields("company").Value = ptot
            Mytable8.Fields("pname").Value = mst9a.Fields("brand").Value
            Mytable8.Fields("saletax").Value = "STP"
            Mytable8.Fields("purchasetax").Value = "PTP"
            Mytable8.Fields("groupname").Value = "GENERAL"
            Mytable8.Fields("pno").Value = mst9a.Fields("pcode").Value
            val1 = mst9a.Fields("size").Value
            val1 = UCase(val1)
            ' The size text is split into two pack numbers at an X or, failing that, a star: 10X15
            ' and 10*15 both give pack1 10 and pack2 15, while a plain 15 gives pack1 1 and pack2
            ' 15. Val reads only the leading number of each part, so 10X15ML still gives 15.
            pos = InStr(val1, "X")
            If pos = 0 Then
                lenght = InStr(val1, "*")
                If lenght = 0 Then
                    pack1 = Val(1)
                    pack2 = Val(val1)
                Else
                    sdate = Len(LTrim(RTrim(val1)))
                    pack1 = Val(Mid(val1, 1, lenght - 1))
                    pack2 = Val(Mid(val1, lenght + 1, sdate))
                End If
            Else
                calpack = Len(LTrim(RTrim(val1)))
                pack1 = Val(Mid(val1, 1, pos - 1))
                pack2 = Val(Mid(val1, pos + 1, calpack))
            End If

            Mytable8.Fields("pack1").Value = pack1
            Mytable8.Fields("pack2").Value = pack2
            ' mfg gets pname, the name of the company party that was created for the current
            ' company group.
            Mytable8.Fields("mfg").Value = pname
            Mytable8.Update()
            rno1 = rno1 + 1
            cnt = cnt + 1
            mst9a.MoveNext()
        Loop
        MsgBox("Product Completed")
        Wait.Close()

        '  stock

        With Wait.ProgressBar1
            Wait.Show()
            .Minimum = 0
            .Maximum = 100
        End With
        Wait.Command1.Text = "PROCESSING ! PLEASE WAIT .........."

        rno1 = Chr(34) + temp_name + Chr(34) + " " + Chr(34) + "dBASE IV;" + Chr(34)
        rst = Nothing
        ' Only the products added in this run are revisited; their pno holds the old code that is
        ' matched against pcode in pb1.
        rst = db.OpenRecordset("select product.* from " & FILE & ".product where product.pno1 >= " & firstpno)
        rst.MoveFirst()
        While rst.EOF <> True
            With Wait.ProgressBar1
                ' Progress here is a percentage through the product recordset, matching the
                ' maximum of 100 set above.
                .Value = rst.PercentPosition
            End With
            Wait.Command1.Text = rst.Fields("pno1").Value & "   " & notused & "   " & rst.RecordCount
            pf.Value = rst.Fields("pno").Value
            ch3 = 0
            rec2 = Nothing
            ' Batch rows come sorted by batch, so equal batch names are adjacent, which the
            ' renaming of repeats below relies on.
            rec2 = olddb.OpenRecordset("select " + stock + ".* from " + stock + " where pcode = " + pf.Value + " order by batch")
            rec2.MoveFirst()
            ' notused counts the batches written for the current product and is stored as pno2, so
            ' batches are numbered 0, 1, 2 within each product; a value of 0 after the loop means
            ' none were written.
            notused = 0
            batch = ""
            lastbatch = ""
            Do While rec2.EOF <> True
                iqty = rec2.Fields("bal_qty").Value
                ' Only batches with a positive balance become stock in this first pass.
                If iqty > 0 Then
                    Mytable2.AddNew()
                    Mytable2.Fields("pno1").Value = rst.Fields("pno1").Value
                    Mytable2.Fields("pno2").Value = notused
                    ' Consecutive positive rows with the same batch name are kept apart by adding
                    ' one more dot per repeat: three B1 rows become B1, B1. and B1.. in turn.
                    If lastbatch = rec2.Fields("batch").Value Then
                        batch = batch & "."
                    Else
                        batch = rec2.Fields("batch").Value
                    End If
                    lastbatch = rec2.Fields("batch").Value
                    ' A blank batch name writes nothing for that row and jumps straight to the
                    ' next one.
                    If Len(LTrim(RTrim(batch))) = 0 Then
                        GoTo lbl0
                    Else
                        ' The month and year fields are joined behind a day of 01 and read by
                        ' CDate under the machine's date settings, so expiry becomes the first day
                        ' of the stored month.
                        exdt = CDate("01" & "/" + rec2.Fields("exp_mon").Value + "/" + rec2.Fields("exp_yr").Value)
                        Mytable2.Fields("expdate").Value = Format(exdt, "dd/MM/yyyy")
                        Mytable2.Fields("batchno").Value = batch
                        Mytable2.Fields("quantity").Value = Mytable2.Fields("quantity").Value + iqty
                        ' The source sale rate fills traderate, salerate and instrate, and its
                        ' purchase rate fills both Purchaserate and netrate.
                        Mytable2.Fields("traderate").Value = rec2.Fields("s_rate").Value
                        Mytable2.Fields("mrp").Value = rec2.Fields("mrp").Value
                        Mytable2.Fields("salerate").Value = rec2.Fields("s_rate").Value
                        Mytable2.Fields("instrate").Value = rec2.Fields("s_rate").Value
                        Mytable2.Fields("Purchaserate").Value = rec2.Fields("p_rate").Value
                        Mytable2.Fields("netrate").Value = rec2.Fields("p_rate").Value
                        Mytable2.Update()
                        ' The same batch is written again to Mytable319, which also records an
                        ' opening date taken from the yearfrom field of Mytable1000's current row.
                        Mytable319.AddNew()
                        Mytable319.Fields("pno1").Value = rst.Fields("pno1").Value
                        Mytable319.Fields("batchno").Value = batch
                        Mytable319.Fields("expdate").Value = Format(exdt, "dd/MM/yyyy")
                        Mytable319.Fields("quantity").Value = Mytable319.Fields("quantity").Value + iqty
                        Mytable319.Fields("traderate").Value = rec2.Fields("s_rate").Value
                        Mytable319.Fields("mrp").Value = rec2.Fields("mrp").Value
                        Mytable319.Fields("salerate").Value = rec2.Fields("s_rate").Value
                        Mytable319.Fields("instrate").Value = rec2.Fields("s_rate").Value
                        Mytable319.Fields("netrate").Value = rec2.Fields("p_rate").Value
                        Mytable319.Fields("Purchaserate").Value = rec2.Fields("p_rate").Value
                        Mytable319.Fields("openingdate").Value = Mytable1000.Fields("yearfrom").Value
                        Mytable319.Update()
                        ' ch3 records that at least one batch was written, so the product is
                        ' flagged as having opening stock after its batches are done.
                        ch3 = 1
                        notused = notused + 1
                    End If
                End If
lbl0:
                rec2.MoveNext()
            Loop
            ' When no batch had a positive balance, the product still gets one batch: after
            ' MoveLast the loop handles only the last row in batch order, because the next
            ' MoveNext reaches EOF, and that row is written with its own zero or negative balance
            ' unless its batch name is blank.
            If notused = 0 Then
                If rec2.RecordCount > 0 Then rec2.MoveLast()
                notused = 0
                batch = " "
                Do While rec2.EOF <> True
                    iqty = rec2.Fields("bal_qty").Value
                    batch = rec2.Fields("batch").Value
                    exdt = CDate("01" & "/" + rec2.Fields("exp_mon").Value + "/" + rec2.Fields("exp_yr").Value)
                    If Len(LTrim(RTrim(batch))) = 0 Then
                    Else
                        Mytable2.AddNew()
                        Mytable2.Fields("pno1").Value = rst.Fields("pno1").Value
                        Mytable2.Fields("pno2").Value = notused
                        Mytable2.Fields("batchno").Value = batch
                        Mytable2.Fields("expdate").Value = Format(exdt, "dd/MM/yyyy")
                        Mytable2.Fields("quantity").Value = Mytable2.Fields("quantity").Value + iqty
                        Mytable2.Fields("traderate").Value = rec2.Fields("s_rate").Value
                        Mytable2.Fields("mrp").Value = rec2.Fields("mrp").Value
                        Mytable2.Fields("salerate").Value = rec2.Fields("s_rate").Value
                        Mytable2.Fields("instrate").Value = rec2.Fields("s_rate").Value
                        Mytable2.Fields("Purchaserate").Value = rec2.Fields("p_rate").Value
                        Mytable2.Fields("netrate").Value = rec2.Fields("p_rate").Value
                        Mytable2.Update()
                        Mytable319.AddNew()
                        Mytable319.Fields("pno1").Value = rst.Fields("pno1").Value
                        Mytable319.Fields("batchno").Value = batch
                        Mytable319.Fields("expdate").Value = Format(exdt, "dd/MM/yyyy")
                        Mytable319.Fields("quantity").Value = Mytable319.Fields("quantity").Value + iqty
                        Mytable319.Fields("traderate").Value = rec2.Fields("s_rate").Value
                        Mytable319.Fields("mrp").Value = rec2.Fields("mrp").Value
                        Mytable319.Fields("salerate").Value = rec2.Fields("s_rate").Value
                        Mytable319.Fields("instrate").Value = rec2.Fields("s_rate").Value
                        Mytable319.Fields("netrate").Value = rec2.Fields("p_rate").Value
                        Mytable319.Fields("Purchaserate").Value = rec2.Fields("p_rate").Value
                        Mytable319.Fields("openingdate").Value = Mytable1000.Fields("yearfrom").Value
                        Mytable319.Update()
                        ch3 = 1
                        notused = notused + 1
                    End If
                    rec2.MoveNext()
                Loop
            End If
            ' opening is set only for products that received at least one batch row in either
            ' pass.
            If ch3 = 1 Then
                rst.Edit()
                rst.Fields("opening").Value = True
                rst.Update()
            End If
            rst.MoveNext()
        End While
        MsgBox("Stock Completed")
        Wait.Hide()

        stcv = 11
        ' Customer codes continue after the highest party code, which now includes the companies
        ' added above; with no parties, numbering starts after 11.
        If Mytable3.RecordCount > 0 Then
            ptotsundry = db.OpenRecordset("select max(party.pcode) as ptot from " & FILE & ".party")
            If IsDBNull(ptotsundry.Fields("ptot").Value) = False Then
                stcv = ptotsundry.Fields("ptot").Value
            Else
                stcv = 11
            End If
        End If
        ' An empty answer ends the import here without customers, while the products and stock
        ' already written remain.
        ptot = InputBox("Enter Customer Code", , "")
        If ptot = "" Then GoTo Lbl1
        ' Every source account is added in name order with account type 1, status Continue and
        ' billing on sale rate.
        mst2_t = olddb.OpenRecordset("select " + party + ".* from " + party + " order by acname")

        If mst2_t.RecordCount > 0 Then
            mst2_t.MoveFirst()
            Do While mst2_t.EOF <> True
                Mytable3.AddNew()
                stcv = stcv + 1
                Mytable3.Fields("pcode").Value = stcv
                Mytable3.Fields("accounttype").Value = 1
                Mytable3.Fields("pname").Value = mst2_t.Fields("acname").Value
                Mytable3.Fields("status").Value = "Continue"
                Mytable3.Fields("address1").Value = mst2_t.Fields("addr1").Value
                Mytable3.Fields("address2").Value = mst2_t.Fields("addr2").Value
                Mytable3.Fields("city").Value = mst2_t.Fields("addr").Value
                ' The two number fields are joined with a slash when the second is not blank, e.g.
                ' AB-1 and CD-2 give AB-1/CD-2; otherwise the first is kept alone.
                dnumber = LTrim(RTrim(mst2_t.Fields("drg_no1").Value))
                If Len(LTrim(RTrim(mst2_t.Fields("drg_no2").Value))) > 0 Then
                    dnumber = dnumber + "/" + LTrim(RTrim(mst2_t.Fields("drg_no2").Value))
                End If
                Mytable3.Fields("dlno").Value = dnumber
                Mytable3.Fields("billingon").Value = "salerate"
                Mytable3.Update()
                mst2_t.MoveNext()
            Loop
        End If
        MsgBox("Party Completed")

' Every exit after the index change passes here to restore group1 and to close the source database
' when it was opened.
Lbl1:
        Mytable7.Index = "group1"
        If Not olddb Is Nothing Then olddb.Close()
        Exit Sub
' Reached only from a failed OpenDatabase; the error text is shown and control resumes at Lbl1 for
' the usual cleanup.
lbl:
        MsgBox(Err.Description)
        Resume Lbl1
    End Sub
End Module
