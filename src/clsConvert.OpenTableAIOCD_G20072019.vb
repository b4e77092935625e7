' Exports per-product sales and stock figures for one accounting year into FoxPro tables and zips
' them for sending. After the user confirms, it builds a date window one day wider than the year
' on each side and keeps the entered code and that window as the only row of Mytable307_. The user
' then picks parties (accounttype 2) in CustomParty; each choice is written both through
' Mytable334_ (field dinteger, the field the product filters later read from temp) and into
' acompsel. Template DBFs are copied to DIST_DTL and SALE_DTL, which receive one company header
' row and one row per product of the chosen companies, filled from aggregate queries on G_con.
' Finally every *DTL.DBF in WArea is packed into a zip named from the code and the window.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System
Imports ADODB.ConnectionTypeEnum
Imports System.Data.OleDb
Imports DAO
Imports ADODB
Imports Ionic.Zip
Partial Module clsConvert
    Public Sub OpenTableAIOCD_G20072019()
        ' With On Error Resume Next in force, a failing statement is skipped and the next one
        ' runs, so a missing record, table or file does not stop the export; any variable or field
        ' that statement would have set keeps its previous value.
        On Error Resume Next
        Dim _Dao_db As DAO.Database
        Dim _dao_rs1, _dao_rs2 As DAO.Recordset
        Dim CurrentPath As String
        Dim retstrcode As String
        Dim Mrs1, Mrs2, Mrs_t As New ADODB.Recordset()
        Dim REC1 As String
        Dim j1 As Integer
        Dim temp3, chk1 As String
        Dim temp2 As String
        Dim y, n As Integer
        Dim Mrs70 As New ADODB.Recordset()
        Dim _dao_rs7 As DAO.Recordset
        Dim MRST As New ADODB.Recordset
        Dim x As Integer
        Dim mlibno As Integer
        Dim tempx, sql1, sql2, sql3, sql4, sql5, sql6, sql7, sql8, sql9, sql10 As String
        Dim sql, sql11, sql12, sql13, sql12l, sql13l, sql14l As String
        Dim sqt1, fqt1, dqt1, rqt1, dif1, popqty, dis_perc, dis_amt, spr_ptr, lst As Double
        Dim lqt1l, cqt1l, lsqt1l, fsqt1l As Double
        Dim state_all As String
        Dim SMRS1 As New ADODB.Recordset
        Dim op_bal, cl_bal As Double
        Dim nresp1 As MsgBoxResult
        Dim bbak As Integer
        Dim code_n As String
        Dim f As String
        Dim ext() As Object
        Dim zp As ZipFile
        Dim mfile() As String
        Dim code_agn As String
        Dim i1 As Integer
        ' DefaultButton2 makes No the default button, so pressing Enter cancels before anything is
        ' read or written.
        nresp1 = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If nresp1 = MsgBoxResult.No Then
            Exit Sub
        End If
        ' cdt1 and cdt2 are not declared here, so they are module-level and keep the window after
        ' this method returns. The window is widened by one day on each side: a yearfrom on the
        ' 1st of a month gives a cdt1 on the last day of the previous month, and cdt2 is the day
        ' after yearto.
        cdt1 = CDate(Mytable1000_.Fields("yearfrom").Value)
        cdt1 = cdt1.AddDays(-1)
        cdt2 = CDate(Mytable1000_.Fields("yearto").Value)
        cdt2 = cdt2.AddDays(+1)
        ' The dialog is modal, so the run waits here until it is closed, before the code is asked
        ' for.
        Dialog.ShowDialog()
        ' The batchno saved by the previous run becomes the default text in the input box, so a
        ' rerun offers the last code entered.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            code_agn = Mytable307_.Fields("batchno").Value
        End If


        code_n = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", , code_agn)
        ' Trimmed length zero means a blank or spaces-only entry, which aborts before any table is
        ' changed.
        If Len(LTrim(RTrim(code_n))) > 0 Then
            MsgBox(code_n)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If
        ' The run stops silently when the widened end date lies after a fixed cutoff. Because cdt2
        ' is already yearto plus one day, that extra day counts in the comparison. Nothing has
        ' been written yet at this point.
        If cdt2 > CDate("16/06/2019") Then
            Exit Sub
        End If
        CurrentPath = WArea
        ' Every existing row is deleted so that, after the AddNew below, Mytable307_ holds exactly
        ' one row: the code and the window.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            Do Until Mytable307_.EOF
                Mytable307_.Delete()
                Mytable307_.MoveNext()
            Loop
        End If
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = code_n
        ' Both dates are stored as dd/MM/yyyy text, the same layout used for from_date and to_date
        ' in the exported tables.
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()
        REC1 = "acompsel"
        ' The WArea folder is opened through DAO as a FoxPro 2.5 database, in which each DBF file
        ' is a table; acompsel, SALE_DTL and DIST_DTL are therefore files in that folder.
        _Dao_db = DAODBEngine_definst.Workspaces(0).OpenDatabase(CurrentPath, False, False, "foxpro 2.5;")
        _dao_rs1 = _Dao_db.OpenRecordset(REC1, DAO.RecordsetTypeEnum.dbOpenDynaset)
        If _dao_rs1.RecordCount > 0 Then _dao_rs1.MoveFirst()
        ' Parties are listed in pname order, and j1 counts rows in that same order, so j1 is the
        ' list index of the current party. For each party the whole of acompsel is scanned, and a
        ' party whose pcode is already stored there as compcode starts out selected.
        chk1 = "select party.* from party where accounttype=2 order by pname"
        Mrs70.Open(chk1, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        j1 = 0
        CustomParty.List1.Items.Clear()
        If Mrs70.RecordCount > 0 Then
            Mrs70.MoveFirst()
            Do While Not Mrs70.EOF
                CustomParty.List1.Items.Add(LTrim(RTrim(Mrs70.Fields("pname").Value)))
                If _dao_rs1.RecordCount > 0 Then _dao_rs1.MoveFirst()
                Do While Not _dao_rs1.EOF
                    If (_dao_rs1.Fields("compcode").Value) = Mrs70.Fields("pcode").Value Then
                        CustomParty.List1.SetSelected(j1, True)
                    End If
                    _dao_rs1.MoveNext()
                Loop
                j1 = j1 + 1
                Mrs70.MoveNext()
            Loop
            ' MultiSimple is set only after the preselection is done. List1 takes over the width
            ' of List2 and the height of List3, and the other three lists are hidden, so only the
            ' party list is shown.
            CustomParty.List1.SelectionMode = SelectionMode.MultiSimple
            CustomParty.List1.Width = CustomParty.List1.Width + CustomParty.List2.Width
            CustomParty.List1.Height = CustomParty.List1.Height + CustomParty.List3.Height
            CustomParty.List2.Visible = False
            CustomParty.List3.Visible = False
            CustomParty.List4.Visible = False
        Else
            Mrs70.Close()
            _dao_rs1.Close()
            _Dao_db.Close()
            Exit Sub
        End If

        ' Selections are read back after the dialog returns, whatever button closed it.
        CustomParty.ShowDialog()
        ' temp and acompsel are emptied first, so after the loop they hold only the parties chosen
        ' in this run, and acompsel becomes the preselection for the next run.
        sql2 = "delete * from temp"
        G_con.Execute(sql2)
        sql1 = "delete * from acompsel"
        _Dao_db.Execute(sql1)
        y = 0
        x = 0
        ' Each selected name is looked up in Mytable3_ with single quotes doubled so that names
        ' containing apostrophes still match; a name such as O'Neil becomes the criterion
        ' pname='O''Neil'. If two parties share a name, Find stops at the first one from the top.
        Do While x < CustomParty.List1.Items.Count
            If CustomParty.List1.GetSelected(x) = True Then
                Mytable334_.AddNew()
                Mytable3_.MoveFirst()
                Mytable3_.Find("pname='" & Replace(CustomParty.List1.Items.Item(x), "'", "''") & "'")
                Mytable334_.Fields("dinteger").Value = Mytable3_.Fields("pcode").Value
                Mytable334_.Update()
                _dao_rs1.AddNew()
                _dao_rs1.Fields("compcode").Value = Mytable3_.Fields("pcode").Value
                _dao_rs1.Update()
                y = y + 1
            End If
            x = x + 1
        Loop
        ' FileCopy overwrites any existing SALE_DTL.dbf and DIST_DTL.dbf, so each run starts from
        ' the templates' contents and output from the previous run is replaced.
        tempx = "SALE_DTL"
        temp3 = "DIST_DTL"
        FileCopy(WArea + "\ai.dbf", WArea + "\" & tempx & ".dbf")
        FileCopy(WArea + "\AMASTER.dbf", WArea + "\" & temp3 & ".dbf")
        _dao_rs2 = _Dao_db.OpenRecordset(tempx, DAO.RecordsetTypeEnum.dbOpenDynaset)
        _dao_rs7 = _Dao_db.OpenRecordset(temp3, DAO.RecordsetTypeEnum.dbOpenDynaset)
        temp2 = "select company.* from company"
        SMRS1.Open(temp2, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        ' Only the first company row is read, and its name is the text matched against the client
        ' labels below.
        state_all = SMRS1.Fields("name").Value
        ' Slots 1 to 85 hold client labels; slot 0 and slots 86 to 200 stay Nothing.
        ext = New Object(200) {}
        ext(1) = "CLIENT 01"
        ext(2) = "CLIENT 02"
        ext(3) = "CLIENT 03"
        ext(4) = "CLIENT 04"
        ext(5) = "CLIENT 05"
        ext(6) = "CLIENT 06"
        ext(7) = "CLIENT 07"
        ext(8) = "CLIENT 08"
        ext(9) = "CLIENT 09"
        ext(10) = "CLIENT 10"
        ext(11) = "CLIENT 11"
        ext(12) = "CLIENT 12"
        ext(13) = "CLIENT 13"
        ext(14) = "CLIENT 14"
        ext(15) = "CLIENT 15"
        ext(16) = "CLIENT 16"
        ext(17) = "CLIENT 17"
        ext(18) = "CLIENT 18"
        ext(19) = "CLIENT 19"
        ext(20) = "CLIENT 20"
        ext(21) = "CLIENT 21"
        ext(22) = "CLIENT 22"
        ext(23) = "CLIENT 23"
        ext(24) = "CLIENT 24"
        ext(25) = "CLIENT 25"
        ext(26) = "CLIENT 26"
        ext(27) = "CLIENT 27"
        ext(28) = "CLIENT 28"
        ext(29) = "CLIENT 29"
        ext(30) = "CLIENT 30"
        ext(31) = "CLIENT 31"
        ext(32) = "CLIENT 32"
        ext(33) = "CLIENT 33"
        ext(34) = "CLIENT 34"
        ext(35) = "CLIENT 35"
        ext(36) = "CLIENT 36"
        ext(37) = "CLIENT 37"
        ext(38) = "CLIENT 38"
        ext(39) = "CLIENT 39"
        ext(40) = "CLIENT 40"
        ext(41) = "CLIENT 41"
        ext(42) = "CLIENT 42"
        ext(43) = "CLIENT 43"
        ext(44) = "CLIENT 44"
        ext(45) = "CLIENT 45"
        ext(46) = "CLIENT 46"
        ext(47) = "CLIENT 47"
        ext(48) = "CLIENT 48"
        ext(49) = "CLIENT 49"
        ext(50) = "CLIENT 50"
        ext(51) = "CLIENT 51"
        ext(52) = "CLIENT 52"
        ext(53) = "CLIENT 53"
        ext(54) = "CLIENT 54"
        ext(55) = "CLIENT 55"
        ext(56) = "CLIENT 56"
        ext(57) = "CLIENT 57"
        ext(58) = "CLIENT 58"
        ext(59) = "CLIENT 59"
        ext(60) = "CLIENT 60"
        ext(61) = "CLIENT 61"
        ext(62) = "CLIENT 62"
        ext(63) = "CLIENT 63"
        ext(64) = "CLIENT 64"
        ext(65) = "CLIENT 65"
        ext(66) = "CLIENT 66"
        ext(67) = "CLIENT 67"
        ext(68) = "CLIENT 68"
        ext(69) = "CLIENT 69"
        ext(70) = "CLIENT 70"
        ext(71) = "CLIENT 71"
        ext(72) = "CLIENT 72"
        ext(73) = "CLIENT 73"
        ext(74) = "CLIENT 74"
        ext(75) = "CLIENT 75"
        ext(76) = "CLIENT 76"
        ext(77) = "CLIENT 77"
        ext(78) = "CLIENT 78"
        ext(79) = "CLIENT 79"
        ext(80) = "CLIENT 80"
        ext(81) = "CLIENT 81"
        ext(82) = "CLIENT 82"
        ext(83) = "CLIENT 83"
        ext(84) = "CLIENT 84"
        ext(84) = "CLIENT 85"
        ext(85) = "CLIENT 86"
        ' The loop ends at the first label that SK_FindString reports for state_all, leaving i1 at
        ' that index; when none matches, the For loop finishes with i1 at 86.
        For i1 = 1 To 85
            If SK_FindString(ext(i1), state_all) = True Then Exit For
        Next
        ' DIST_DTL gets a single header row: the company's name, city and state, the widened
        ' window and the entered code.
        _dao_rs7.AddNew()
        _dao_rs7.Fields("dist_name").Value = SMRS1.Fields("name").Value
        _dao_rs7.Fields("city_name").Value = SMRS1.Fields("city").Value
        _dao_rs7.Fields("stat_name").Value = SMRS1.Fields("STATE").Value
        Dim a1 As String = String.Empty


        a1 = Format(cdt1, "dd/MM/yyyy")
        _dao_rs7.Fields("from_date").Value = a1
        _dao_rs7.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
        _dao_rs7.Fields("acode").Value = code_n
        _dao_rs7.Update()
        ' Mrs1 drives the per-product loop: every product whose company is among the dinteger
        ' values in temp, so it depends on the party choices stored above.
        Mrs1.Open("select product.* from product where company in (select dinteger from temp)", G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        ' Each date is written as MM-dd-yyyy inside # #, which Jet reads month first. For example,
        ' 31/03/2018 becomes #03-31-2018#. Every date filter below is built the same way.
        sql6 = "select saledetail.* from saledetail where ((invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and (pno1 in (select pno1 from product where company in (select dinteger from temp))))"
        ' Mrs2 and Mrs_t hold the window's sale and credit detail lines for those products; the
        ' per-product figures below come from separate aggregate queries, not from these sets.
        Mrs2.Open(sql6, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        sql7 = "select creditdetail.* from creditdetail where ((creditno in (select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and (pno1 in (select pno1 from product where company in (select dinteger from temp))))"
        Mrs_t.Open(sql7, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        If (Mrs1.RecordCount > 0) Then Mrs1.MoveFirst()
        If (Mrs2.RecordCount > 0) Then Mrs2.MoveFirst()
        ' AbsolutePosition starts at 1, so a maximum of RecordCount + 1 keeps the bar's value
        ' inside its range even on the last product.
        Wait.ProgressBar1.Maximum = Mrs1.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        Application.DoEvents()
        ' For each product, a fresh MRST is opened for every aggregate and closed afterwards
        ' (State 1 is the open state). An aggregate with no matching rows returns Null, which is
        ' stored as 0.
        Do While Mrs1.EOF = False
            Wait.ProgressBar1.Value = Mrs1.AbsolutePosition
            mlibno = Mrs1.Fields("pno1").Value
            _dao_rs2.AddNew()
            ' Str puts a leading space before a positive number and LTrim removes it, so company
            ' 12 is written as "12".
            _dao_rs2.Fields("manu_code").Value = LTrim(Str(Mrs1.Fields("company").Value))
            Mytable3_.MoveFirst()
            ' The two extra arguments are SkipRecords 0 and a forward search direction, so the
            ' first party whose pcode equals the product's company supplies manu_name.
            Mytable3_.Find("pcode = " & Val(LTrim(Str(Mrs1.Fields("company").Value))), 0, 1)

            _dao_rs2.Fields("manu_name").Value = Mytable3_.Fields("pname").Value
            _dao_rs2.Fields("item_code").Value = LTrim(Str(Mrs1.Fields("pno1").Value))
            _dao_rs2.Fields("item_name").Value = Mrs1.Fields("pname").Value
            ' pack_size joins the two pack numbers with an x; pack1 10 and pack2 15 give "10x15".
            _dao_rs2.Fields("pack_size").Value = LTrim(Str(Mrs1.Fields("pack1").Value)) + "x" + LTrim(Str(Mrs1.Fields("pack2").Value))
            ' sale_Qty is the total billed quantity of this product on sale invoices dated inside
            ' the window; free quantity is summed separately into bon_qty.
            sql8 = "select sum(quantity) as qt1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql8, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()
                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    sqt1 = MRST.Fields("qt1").Value
                Else
                    sqt1 = 0
                End If
            Else
                sqt1 = 0
            End If
            _dao_rs2.Fields("sale_Qty").Value = sqt1
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            sql1 = "Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql1, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    fqt1 = MRST.Fields("qt1").Value
                Else
                    fqt1 = 0
                End If
            Else
                fqt1 = 0
            End If
            _dao_rs2.Fields("bon_qty").Value = fqt1
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            ' Dis_perc and Dis_Amt take the largest discount percent and discount amount seen on
            ' the product's sale lines in the window, not a sum or an average.
            sql2 = "Select max(discountper) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql2, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    dis_perc = MRST.Fields("qt1").Value
                Else
                    dis_perc = 0
                End If
            Else
                dis_perc = 0
            End If
            _dao_rs2.Fields("Dis_perc").Value = dis_perc
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            sql3 = "Select max(discount) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql3, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    dis_amt = MRST.Fields("qt1").Value
                Else
                    dis_amt = 0
                End If
            Else
                dis_amt = 0
            End If
            _dao_rs2.Fields("Dis_Amt").Value = dis_amt
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            ' Spr_ptr is the highest sale rate charged for the product in the window.
            sql5 = "Select max(rate) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql5, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    spr_ptr = MRST.Fields("qt1").Value
                Else
                    spr_ptr = 0
                End If
            Else
                spr_ptr = 0
            End If
            _dao_rs2.Fields("Spr_ptr").Value = spr_ptr
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            ' Only the first distinct tax name on the product's sale lines is used. It is then
            ' looked up by taxname in Mytable70_, whose percent becomes Stax_perc; when the
            ' product has no sale lines, retstrcode is blank and that blank is the name looked up.
            sql4 = "Select distinct taxper from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql4, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()
                If Not IsDBNull(MRST.Fields("taxper").Value) Then
                    retstrcode = MRST.Fields("taxper").Value
                Else
                    retstrcode = ""
                End If
            Else
                retstrcode = ""
            End If
            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & retstrcode & "'")
            _dao_rs2.Fields("Stax_perc").Value = Mytable70_.Fields("percent").Value
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            ' sret_qty starts as billed plus free quantity on credit notes dated in the window.
            sql9 = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql9, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    dqt1 = MRST.Fields("qt1").Value
                Else
                    dqt1 = 0
                End If
            Else
                dqt1 = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            ' Sales-return lines are added to that total when their creditno equals a sale invno
            ' dated in the window; when this sum is Null, dqt1 keeps the credit-note total alone.
            sql10 = "Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql10, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    dqt1 = dqt1 + MRST.Fields("qt1").Value
                End If
            End If
            _dao_rs2.Fields("sret_qty").Value = dqt1
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            ' rqt1 is billed plus free quantity on debit notes in the window, and popqty the same
            ' for purchases dated in the window.
            sql12 = "Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql12, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    rqt1 = MRST.Fields("qt1").Value
                Else
                    rqt1 = 0
                End If
            Else
                rqt1 = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            sql13 = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from purchase where sdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql13, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    popqty = MRST.Fields("qt1").Value
                Else
                    popqty = 0
                End If
            Else
                popqty = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            ' dif1 is the product's whole opening-stock quantity from prodstockopening, with no
            ' date filter.
            sql = "Select sum(quantity+quantityfree) As qt1 from prodstockopening where pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    dif1 = MRST.Fields("qt1").Value
                Else
                    dif1 = 0
                End If
            Else
                dif1 = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            ' The following queries use dates strictly before cdt1: lst totals purchases, lqt1l
            ' debit notes, cqt1l credit notes plus sales returns, lsqt1l billed sales and fsqt1l
            ' free sales, all before the window.
            sql6 = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from  purchase where sdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql6, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    lst = (MRST.Fields("qt1").Value)
                Else
                    lst = 0
                End If
            Else
                lst = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            sql7 = "Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql7, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    lqt1l = (MRST.Fields("qt1").Value)
                Else
                    lqt1l = 0
                End If
            Else
                lqt1l = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            sql11 = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql11, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    cqt1l = (MRST.Fields("qt1").Value)
                Else
                    cqt1l = 0
                End If
            Else
                cqt1l = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            sql12l = "Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql12l, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    cqt1l = cqt1l + (MRST.Fields("qt1").Value)
                Else
                    cqt1l = 0
                End If
            Else
                cqt1l = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            sql13l = "Select sum(quantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql13l, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    lsqt1l = (MRST.Fields("qt1").Value)
                Else
                    lsqt1l = 0
                End If
            Else
                lsqt1l = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset
            sql14l = "Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(mlibno))
            MRST.Open(sql14l, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If MRST.RecordCount > 0 Then
                MRST.MoveFirst()

                If Not IsDBNull(MRST.Fields("qt1").Value) Then
                    fsqt1l = (MRST.Fields("qt1").Value)
                Else
                    fsqt1l = 0
                End If
            Else
                fsqt1l = 0
            End If
            If MRST.State = 1 Then MRST.Close()
            MRST = New ADODB.Recordset

            ' Opening balance is asked for as of cdt1, and closing balance as of the day after
            ' cdt2, which is two days after yearto.
            op_bal = 0
            cl_bal = 0
            op_bal = ReturnOpeningStock(mlibno, cdt1)
            cl_bal = ReturnOpeningStock(mlibno, cdt2.AddDays(+1))
            n = 0
            y = 0
            _dao_rs2.Fields("op_bal").Value = op_bal
            _dao_rs2.Fields("cl_bal").Value = cl_bal
            ' Every product row repeats the entered code and the window, so each SALE_DTL row
            ' stands on its own.
            _dao_rs2.Fields("acode").Value = code_n
            _dao_rs2.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
            _dao_rs2.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
            _dao_rs2.Update()
            Mrs1.MoveNext()
        Loop
        ' Every recordset and the DAO database are closed before the DBF files are read into the
        ' zip.
        Mrs70.Close()
        SMRS1.Close()
        Mrs1.Close()
        Mrs2.Close()
        Mrs_t.Close()
        _dao_rs1.Close()
        _dao_rs2.Close()
        _dao_rs7.Close()
        _Dao_db.Close()
        MsgBox("Import Completed", MsgBoxStyle.Information)
        ' The zip name is the last four characters of the code formatted as "0000", then the day
        ' of cdt1, the day of cdt2, a dot, the month of cdt1 and the last digit of its year. Code
        ' 25, a cdt1 on the 31st of month 03 in a year ending in 8 and a cdt2 on the 1st give
        ' "00253101.038", and ".zip" is appended below.
        f = Strings.Right(Strings.Format(code_n, "0000"), 4) + Format(cdt1, "dd") + Format(cdt2, "dd") + "." + Format(cdt1, "MM")
        f = f & Strings.Right(LTrim(Str(Format(cdt1, "yyyy"))), 1)
        zp = New ZipFile
        ' Every file in WArea ending in DTL.DBF is added, which includes SALE_DTL and DIST_DTL; an
        ' empty directory name puts each entry at the root of the archive.
        mfile = Directory.GetFiles(WArea, "*DTL.DBF")
        For Each f1 As String In mfile
            zp.AddFile(f1, "")
        Next
        If f.ToUpper.Contains(".ZIP") = False Then
            f = f & ".zip"
        End If
        ' f has no folder part, so the archive is saved in the process's current directory, not
        ' necessarily in WArea.
        zp.Save(f)
        zp.Dispose()
        ' bbak starts at 0 and becomes 1 only when the zip file is found after saving, which
        ' decides the message shown.
        If System.IO.File.Exists(f) = True Then
            bbak = 1
        End If
        If bbak = 0 Then
            MsgBox("!! Back Up Not Completed !!")
        Else
            MsgBox("!! Back Up Completed !!")
        End If
        Wait.Close()
        Exit Sub
err1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

End Module
