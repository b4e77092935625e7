' Exports one period's sales data from the ADO database into four dBASE tables, which are copied
' from templates in WArea and then zipped. The period comes from the first row of Mytable1000_,
' widened by one day at each end. The user enters a stockist code, which is recorded in
' Mytable307_. Recordsets filtered on that period then feed row-by-row inserts through the OleDb
' connection dbfcon, while the shared lookup recordsets Mytable3_, Mytable5_, Mytable8_ and
' Mytable70_ are repositioned with MoveFirst and Find for each row. The templates must be copied
' before any insert, and dbfcon is closed before the files are zipped. Any runtime error after the
' handler is set jumps to Aa, which shows Err.Description and closes the Wait form.
Partial Module Module17
    Public Sub OpenTableIMS_OleDb()
        ' DefaultButton2 makes No the default, so pressing Enter cancels before anything happens.
        Dim msgg As MsgBoxResult = MsgBox("Insert  Data", MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2)
        If msgg = MsgBoxResult.No Then Exit Sub
        ' The handler is set only after the prompt. Rows already inserted into the dbf files and
        ' the Mytable307_ record stay in place when a later step fails and control reaches Aa.
        On Error GoTo Aa
        ' In VB.NET, As New here gives each of the six names its own Recordset. Mytable1 and
        ' Mytable2 are reopened once per row for stock lookups; the other four each hold one
        ' exported set.
        Dim Mytable31, Mytable30, Mytable20, Mytable11, Mytable1, Mytable2 As New ADODB.Recordset
        Dim win1 As String
        ' The period is widened and BETWEEN is inclusive, so the queries also take the day before
        ' yearfrom and the day after yearto. For example, 01/04/2019 to 30/06/2019 becomes
        ' 31/03/2019 to 01/07/2019.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        Dialog.ShowDialog()
        ' The check uses the widened end date as it stands after Dialog closes. Yearto 30/07/2020
        ' gives cdt2 31/07/2020 and passes; yearto 31/07/2020 gives 01/08/2020 and the method
        ' exits silently.
        If cdt2 > CDate("31/07/2020") Then Exit Sub
        win1 = WArea

        Dim PharmaTrack As String = ""
        PharmaTrack = ""
        ' The first batchno in Mytable307_ is offered as the default stockist code.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            PharmaTrack = Mytable307_.Fields("batchno").Value
        End If
        PharmaTrack = InputBox("Enter Stockist Code", , PharmaTrack)
        ' Cancel or an empty entry returns "", so the method exits before anything is written.
        If PharmaTrack = "" Then Exit Sub
        ' A record holding the code and the widened dates, as dd/MM/yyyy text, is appended now,
        ' before the name check at the party loop. It therefore remains even if the export stops
        ' there.
        If Mytable307_.RecordCount > 0 Then Mytable307_.MoveLast()
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = PharmaTrack
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()
        ' All four table names share the suffix code + MM + yyyy of cdt1, with prefixes c
        ' (parties), p (products), s (sales and returns) and m (M sales). Because cdt1 is widened,
        ' code AB12 with yearfrom 01/04/2019 gives pAB12032019, not pAB12042019.
        Dim aP As String = "p" + PharmaTrack + Format(cdt1, "MM") + Format(cdt1, "yyyy")
        Dim [aS] As String = "s" + PharmaTrack + Format(cdt1, "MM") + Format(cdt1, "yyyy")
        Dim aC As String = "c" + PharmaTrack + Format(cdt1, "MM") + Format(cdt1, "yyyy")
        Dim aM As String = "m" + PharmaTrack + Format(cdt1, "MM") + Format(cdt1, "yyyy")
        ' Overwrite is True, so a rerun for the same code and month replaces earlier export files
        ' with fresh copies of the templates instead of adding to them.
        System.IO.File.Copy(WArea & "\p.dbf", WArea & "\" & aP & ".dbf", True)
        System.IO.File.Copy(WArea & "\s.dbf", WArea & "\" & [aS] & ".dbf", True)
        System.IO.File.Copy(WArea & "\c.dbf", WArea & "\" & aC & ".dbf", True)
        System.IO.File.Copy(WArea & "\m.dbf", WArea & "\" & aM & ".dbf", True)
        Dim comd As New OleDb.OleDbCommand
        Dim comd11 As New OleDb.OleDbCommand
        Dim comm_1_ As New OleDb.OleDbCommand
        Dim comm_11 As New OleDb.OleDbCommand
        Dim comm_11Text As String = ""
        Dim com_11Text As String = ""
        Dim comm_1_Text As String = ""
        Dim comm_111Text As String = ""


        ' The commands are recreated here, and each loop then replaces its command with a new one
        ' bound to dbfcon for every row.
        comd = New OleDb.OleDbCommand
        comd11 = New OleDb.OleDbCommand
        comm_1_ = New OleDb.OleDbCommand
        comm_11 = New OleDb.OleDbCommand
        Dim sparty As String
        ' sparty comes from the name field of the first row of Mytable1000_ and is the value
        ' tested against the list below.
        If Mytable1000_.RecordCount > 0 Then
            Mytable1000_.MoveFirst()
            sparty = Mytable1000_.Fields("name").Value
        End If
        ' Slot 0 is never filled, and the search covers only indexes 1 to 87.
        Dim partyNames(200) As Object
        partyNames(1) = "SAMPLE STOCKIST 01"
        partyNames(2) = "SAMPLE STOCKIST 02"
        partyNames(3) = "SAMPLE STOCKIST 03"
        partyNames(4) = "SAMPLE STOCKIST 04"
        partyNames(5) = "SAMPLE STOCKIST 05"
        partyNames(6) = "SAMPLE STOCKIST 06"
        partyNames(7) = "SAMPLE STOCKIST 07"
        partyNames(8) = "SAMPLE STOCKIST 08"
        partyNames(9) = "SAMPLE STOCKIST 09"
        partyNames(10) = "SAMPLE STOCKIST 10"
        partyNames(11) = "SAMPLE STOCKIST 11"
        partyNames(12) = "SAMPLE STOCKIST 12"
        partyNames(13) = "SAMPLE STOCKIST 13"
        partyNames(14) = "SAMPLE STOCKIST 14"
        partyNames(15) = "SAMPLE STOCKIST 15"
        partyNames(16) = "SAMPLE STOCKIST 16"
        partyNames(17) = "SAMPLE STOCKIST 17"
        partyNames(18) = "SAMPLE STOCKIST 18"
        partyNames(19) = "SAMPLE STOCKIST 19"
        partyNames(20) = "SAMPLE STOCKIST 20"
        partyNames(21) = "SAMPLE STOCKIST 21"
        partyNames(22) = "SAMPLE STOCKIST 22"
        partyNames(23) = "SAMPLE STOCKIST 23"
        partyNames(24) = "SAMPLE STOCKIST 24"
        partyNames(25) = "SAMPLE STOCKIST 25"
        partyNames(26) = "SAMPLE STOCKIST 26"
        partyNames(27) = "SAMPLE STOCKIST 27"
        partyNames(28) = "SAMPLE STOCKIST 28"
        partyNames(29) = "SAMPLE STOCKIST 29"
        partyNames(30) = "SAMPLE STOCKIST 30"
        partyNames(31) = "SAMPLE STOCKIST 31"
        partyNames(32) = "SAMPLE STOCKIST 32"
        partyNames(33) = "SAMPLE STOCKIST 33"
        partyNames(34) = "SAMPLE STOCKIST 34"
        partyNames(35) = "SAMPLE STOCKIST 35"
        partyNames(36) = "SAMPLE STOCKIST 36"
        partyNames(37) = "SAMPLE STOCKIST 37"
        partyNames(38) = "SAMPLE STOCKIST 38"
        partyNames(39) = "SAMPLE STOCKIST 39"
        partyNames(40) = "SAMPLE STOCKIST 40"
        partyNames(41) = "SAMPLE STOCKIST 41"
        partyNames(42) = "SAMPLE STOCKIST 42"
        partyNames(43) = "SAMPLE STOCKIST 43"
        partyNames(44) = "SAMPLE STOCKIST 44"
        partyNames(45) = "SAMPLE STOCKIST 45"
        partyNames(46) = "SAMPLE STOCKIST 46"
        partyNames(47) = "SAMPLE STOCKIST 47"
        partyNames(48) = "SAMPLE STOCKIST 48"
        partyNames(49) = "SAMPLE STOCKIST 49"
        partyNames(50) = "SAMPLE STOCKIST 50"
        partyNames(51) = "SAMPLE STOCKIST 51"
        partyNames(52) = "SAMPLE STOCKIST 52"
        partyNames(53) = "SAMPLE STOCKIST 53"
        partyNames(54) = "SAMPLE STOCKIST 54"
        partyNames(55) = "SAMPLE STOCKIST 55"
        partyNames(56) = "SAMPLE STOCKIST 56"
        partyNames(57) = "SAMPLE STOCKIST 57"
        partyNames(58) = "SAMPLE STOCKIST 58"
        partyNames(59) = "SAMPLE STOCKIST 59"
        partyNames(60) = "SAMPLE STOCKIST 60"
        partyNames(61) = "SAMPLE STOCKIST 61"
        partyNames(62) = "SAMPLE STOCKIST 62"
        partyNames(63) = "SAMPLE STOCKIST 63"
        partyNames(64) = "SAMPLE STOCKIST 64"
        partyNames(65) = "SAMPLE STOCKIST 65"
        partyNames(66) = "SAMPLE STOCKIST 66"
        partyNames(67) = "SAMPLE STOCKIST 67"
        partyNames(68) = "SAMPLE STOCKIST 68"
        partyNames(69) = "SAMPLE STOCKIST 69"
        partyNames(70) = "SAMPLE STOCKIST 70"
        partyNames(71) = "SAMPLE STOCKIST 71"
        partyNames(72) = "SAMPLE STOCKIST 72"
        partyNames(73) = "SAMPLE STOCKIST 73"
        partyNames(74) = "SAMPLE STOCKIST 74"
        partyNames(75) = "SAMPLE STOCKIST 75"
        partyNames(76) = "SAMPLE STOCKIST 76"
        partyNames(77) = "SAMPLE STOCKIST 77"
        partyNames(78) = "SAMPLE STOCKIST 78"
        partyNames(79) = "SAMPLE STOCKIST 79"
        partyNames(80) = "ACME ENTERPRISES"
        partyNames(81) = "SAMPLE STOCKIST 81"
        partyNames(82) = "SAMPLE STOCKIST 82"
        partyNames(83) = "SAMPLE STOCKIST 83"
        partyNames(84) = "SAMPLE STOCKIST 84"
        partyNames(85) = "SAMPLE STOCKIST 85"
        partyNames(86) = "SAMPLE STOCKIST 86"
        partyNames(87) = "SAMPLE STOCKIST 87"
        Dim found As Boolean = False
        Dim cp As Integer
        ' The loop stops at the first index for which SK_FindString returns True. The export
        ' continues only if one of the 87 calls does.
        For cp = 1 To 87
            found = SK_FindString(partyNames(cp), sparty)
            If found Then Exit For
        Next
        ' Exiting here leaves the new Mytable307_ record and the four copied template files
        ' behind.
        If found = False Then Exit Sub

        ' cdt1 and cdt2 are written as the month-first #MM-dd-yyyy# literal. For example,
        ' 31/03/2019 becomes #03-31-2019#.
        comm_11Text = "select party.* from party where pcode in (select sale.pcode from sale where invdate between #" & _
            Format(cdt1, "MM") & "-" & _
            Format(cdt1, "dd") & "-" & _
            Format(cdt1, "yyyy") & _
            "# and #" & _
            Format(cdt2, "MM") & "-" & _
        Format(cdt2, "dd") & "-" & _
        Format(cdt2, "yyyy") & _
            "#)"
        ' Selects the parties that have at least one sale invoice dated inside the widened period.
        Mytable31.Open(comm_11Text, G_con, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        ' Selects the products that appear on any sale line of an invoice in the period.
        comm_1_Text = "select product.* from product where pno1 in " & _
            "(select saledetail.pno1 from saledetail" & _
            " where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))"
        Mytable30.Open(comm_1_Text, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)

        ' Selects all sale lines of invoices in the period. This set is read twice, first for the
        ' sales table and then, after a rewind, for the M-sales table.
        comm_11Text = "select saledetail.* from saledetail" & _
            " where invno in (select sale.invno from sale where invdate between #" & _
        Format(cdt1, "MM") & "-" & _
        Format(cdt1, "dd") & "-" & _
        Format(cdt1, "yyyy") & "# and #" & _
            Format(cdt2, "MM") & "-" & _
        Format(cdt2, "dd") & "-" & _
        Format(cdt2, "yyyy") & _
        "#)"
        Mytable20.Open(comm_11Text, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)

        ' Selects the credit lines whose credit header date falls in the period. These become the
        ' sales-return rows.
        comm_111Text = "select creditdetail.* from creditdetail" & _
            " where creditno in (select credit.creditno from credit where creditdate between #" & _
        Format(cdt1, "MM") & "-" & _
        Format(cdt1, "dd") & "-" & _
        Format(cdt1, "yyyy") & "# and #" & _
            Format(cdt2, "MM") & "-" & _
        Format(cdt2, "dd") & "-" & _
        Format(cdt2, "yyyy") & _
        "#)"
        Mytable11.Open(comm_111Text, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        If Mytable31.RecordCount > 0 Then Mytable31.MoveFirst()
        If Mytable30.RecordCount > 0 Then Mytable30.MoveFirst()
        If Mytable20.RecordCount > 0 Then Mytable20.MoveFirst()

        Wait.Show()
        ' AbsolutePosition is 1-based, so a Maximum of count + 1 keeps every assigned Value within
        ' range, including an empty set.
        Wait.ProgressBar1.Maximum = Mytable31.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Parties..."
        ' DoEvents lets the Wait form repaint the new caption. The loop itself never yields, so
        ' the form may not redraw while rows are inserted.
        Application.DoEvents()
        While Mytable31.EOF = False
            Wait.ProgressBar1.Value = Mytable31.AbsolutePosition
            ' OleDb binds ? placeholders by position, and the AddWithValue names are ignored. The
            ' Add calls must therefore follow the column list order exactly.
            comm_11Text = "insert into " & aC & ".dbf" & "(STK_CODE,CUST_CODE,CUST_NAME,CUST_ADD,cust_add1,city,state,zip,tel) values(?,?,?,?,?,?,?,?,?)"
            Using comd
                comd = New OleDb.OleDbCommand(comm_11Text, dbfcon)
                comd.Parameters.AddWithValue("@STK_CODE", PharmaTrack)
                ' Str leaves a leading space for non-negative numbers, which LTrim removes, so 125
                ' becomes " 125" and then "125".
                comd.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(Mytable31.Fields("pcode").Value)))
                ' Mid(…, 1, 30) cuts the party name to at most 30 characters.
                comd.Parameters.AddWithValue("@CUST_NAME", Mid(Mytable31.Fields("pname").Value, 1, 30))
                comd.Parameters.AddWithValue("@CUST_ADD", Mytable31.Fields("address1").Value)
                comd.Parameters.AddWithValue("@cust_add1", Mytable31.Fields("address2").Value)
                comd.Parameters.AddWithValue("@city", Mytable31.Fields("city").Value)
                comd.Parameters.AddWithValue("@state", Mytable31.Fields("state").Value)
                comd.Parameters.AddWithValue("@zip", Mytable31.Fields("pincode").Value)
                comd.Parameters.AddWithValue("@tel", Mytable31.Fields("phone1").Value)
                comd.ExecuteNonQuery()
            End Using
            Mytable31.MoveNext()
        End While

        Wait.ProgressBar1.Maximum = Mytable30.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        Application.DoEvents()
        While Mytable30.EOF = False
            Wait.ProgressBar1.Value = Mytable30.AbsolutePosition
            comm_11Text = "insert into " & aP & ".dbf" & "(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,price) values(?,?,?,?,?,?,?)"
            Using comm_11
                comm_11 = New OleDb.OleDbCommand(comm_11Text, dbfcon)
                comm_11.Parameters.AddWithValue("@STK_CODE", PharmaTrack)
                comm_11.Parameters.AddWithValue("@comp_CODE", LTrim(Str(Mytable30.Fields("company").Value)))
                ' Find searches forward from the current row, so MoveFirst is needed for every
                ' lookup. The company name is read from wherever Find leaves Mytable3_.
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(Mytable30.Fields("company").Value))
                comm_11.Parameters.AddWithValue("@comp_NAME", Mytable3_.Fields("pname").Value)
                comm_11.Parameters.AddWithValue("@prod_code", LTrim(Str(Mytable30.Fields("pno1").Value)))
                comm_11.Parameters.AddWithValue("@prod_name", Mytable30.Fields("pname").Value)
                ' For example, pack1 10 and pack2 15 give "10x15"; the M-sales table uses an
                ' uppercase X instead.
                comm_11.Parameters.AddWithValue("@pack_name", LTrim(Str(Mytable30.Fields("pack1").Value)) + "x" + LTrim(Str(Mytable30.Fields("pack2").Value)))
                ' Ordering by pno2 descending means the first row is the stock entry with the
                ' highest pno2, and its mrp becomes the price.
                Dim mypriceTxt As String = "select stock.mrp from " & _
                    " stock where pno1 = " & LTrim(Str(Mytable30.Fields("pno1").Value)) & " order by pno2 desc"
                ' Mytable1 is reused for every product, so it must be closed before it is
                ' reopened.
                If Mytable1.State <> ADODB.ObjectStateEnum.adStateClosed Then Mytable1.Close()
                Mytable1.Open(mypriceTxt, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
                If Mytable1.RecordCount > 0 Then
                    Mytable1.MoveFirst()
                    comm_11.Parameters.AddWithValue("@price", Mytable1.Fields("mrp").Value)
                Else
                    ' When a product has no stock rows, the product's own mrp is used as the
                    ' price.
                    comm_11.Parameters.AddWithValue("@price", Mytable30.Fields("mrp").Value)
                End If
                comm_11.ExecuteNonQuery()
            End Using
            Mytable30.MoveNext()
        End While

        Wait.ProgressBar1.Maximum = Mytable20.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales..."
        Application.DoEvents()
        While Mytable20.EOF = False
            Wait.ProgressBar1.Value = Mytable20.AbsolutePosition
            Using comm_1_
                ' Sales and returns go into the same table with the same 13 columns. They are told
                ' apart only by Tran_type, SO here and SR in the return loop.
                comm_1_Text = "insert into " & [aS] & ".dbf" & _
                    "(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                comm_1_ = New OleDb.OleDbCommand(comm_1_Text, dbfcon)
                comm_1_.Parameters.AddWithValue("@STK_CODE", PharmaTrack)

                Mytable5_.MoveFirst()
                ' Customer code and invoice date come from the sale header whose invno matches
                ' this line.
                Mytable5_.Find("invno='" & Mytable20.Fields("invno").Value & "'")
                comm_1_.Parameters.AddWithValue("@cust_CODE", LTrim(Str(Mytable5_.Fields("pcode").Value)))
                comm_1_.Parameters.AddWithValue("@prod_CODE", LTrim(Str(Mytable20.Fields("pNO1").Value)))
                ' tran_date uses a two-digit year (dd/MM/yy), whereas the M-sales inv_date uses
                ' dd/MM/yyyy.
                comm_1_.Parameters.AddWithValue("@tran_date", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
                comm_1_.Parameters.AddWithValue("@Inv_Num", Mytable20.Fields("invno").Value)
                comm_1_.Parameters.AddWithValue("@Batch_Num", Mytable20.Fields("batchno").Value)
                ' Expiry is written as month and year only, for example 09/2021.
                comm_1_.Parameters.AddWithValue("@exp_date", Format(Mytable20.Fields("expdate").Value, "MM/yyyy"))
                comm_1_.Parameters.AddWithValue("@Qty", Mytable20.Fields("quantity").Value)
                comm_1_.Parameters.AddWithValue("@Free_units", Mytable20.Fields("freequantity").Value)
                comm_1_.Parameters.AddWithValue("@Discounts", Mytable20.Fields("discountper").Value)
                comm_1_.Parameters.AddWithValue("@Sale_price", Mytable20.Fields("rate").Value)

                Mytable70_.MoveFirst()
                ' The tax percent is found by matching this line's taxper text against taxname in
                ' Mytable70_.
                Mytable70_.Find("taxname='" & Mytable20.Fields("taxper").Value & "'")
                comm_1_.Parameters.AddWithValue("@Sale_Tax", Mytable70_.Fields("percent").Value)
                comm_1_.Parameters.AddWithValue("@Tran_type", "SO")

                comm_1_.ExecuteNonQuery()
            End Using
            Mytable20.MoveNext()
        End While

        Wait.ProgressBar1.Maximum = Mytable11.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Return..."
        Application.DoEvents()
        While Mytable11.EOF = False
            Wait.ProgressBar1.Value = Mytable11.AbsolutePosition
            Using comm_1_
                comm_1_Text = "insert into " & [aS] & ".dbf" & _
                    "(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                comm_1_ = New OleDb.OleDbCommand(comm_1_Text, dbfcon)
                comm_1_.Parameters.AddWithValue("@STK_CODE", PharmaTrack)

                Mytable5_.MoveFirst()
                Dim retInv As String = Mytable11.Fields("RetInvno").Value
                ' The return's invoice reference is uppercased and "SALE-" is removed so it
                ' matches a sale invno. For example, "sale-1045" becomes "1045".
                retInv = Replace(retInv.ToUpper, "SALE-", "")
                Mytable5_.Find("invno='" & retInv & "'")
                ' The customer and tran_date come from the original sale invoice, while Inv_Num
                ' below carries the credit note number.
                comm_1_.Parameters.AddWithValue("@cust_CODE", LTrim(Str(Mytable5_.Fields("pcode").Value)))
                comm_1_.Parameters.AddWithValue("@prod_CODE", LTrim(Str(Mytable11.Fields("pNO1").Value)))
                comm_1_.Parameters.AddWithValue("@tran_date", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
                comm_1_.Parameters.AddWithValue("@Inv_Num", Mytable11.Fields("creditno").Value)
                comm_1_.Parameters.AddWithValue("@Batch_Num", Mytable11.Fields("batchno").Value)
                comm_1_.Parameters.AddWithValue("@exp_date", Format(Mytable11.Fields("expdate").Value, "MM/yyyy"))
                comm_1_.Parameters.AddWithValue("@Qty", Mytable11.Fields("quantity").Value)
                comm_1_.Parameters.AddWithValue("@Free_units", Mytable11.Fields("freequantity").Value)
                comm_1_.Parameters.AddWithValue("@Discounts", Mytable11.Fields("discountper").Value)
                ' Returns take their price from rate1 and their tax name from taxtype, whereas
                ' sale lines use rate and taxper.
                comm_1_.Parameters.AddWithValue("@Sale_price", Mytable11.Fields("rate1").Value)

                Mytable70_.MoveFirst()
                Mytable70_.Find("taxname='" & Mytable11.Fields("taxtype").Value & "'")
                comm_1_.Parameters.AddWithValue("@Sale_Tax", Mytable70_.Fields("percent").Value)
                comm_1_.Parameters.AddWithValue("@Tran_type", "SR")

                comm_1_.ExecuteNonQuery()
            End Using
            Mytable11.MoveNext()
        End While
        ' The sales loop left Mytable20 at EOF. Without this rewind the M-sales loop would run
        ' zero times.
        If Mytable20.RecordCount > 0 Then Mytable20.MoveFirst()

        Wait.ProgressBar1.Maximum = Mytable20.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting M Sales..."
        Application.DoEvents()
        While Mytable20.EOF = False
            Wait.ProgressBar1.Value = Mytable20.AbsolutePosition

            Using comd11
                comm_11Text = "insert into " & aM & ".dbf" & "(STK_CODE,Inv_No,inv_date,prod_CODE,prod_name,pack_size,comp_name,comp_code,BatchNum,expdate,pts,ptr,mrp,mrp_incvat,ptr_incvat,vat_value) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                comd11 = New OleDb.OleDbCommand(comm_11Text, dbfcon)
                comd11.Parameters.AddWithValue("@STK_CODE", PharmaTrack)
                comd11.Parameters.AddWithValue("@Inv_No", Mytable20.Fields("invno").Value)
                Mytable5_.MoveFirst()
                Mytable5_.Find("invno='" & Mytable20.Fields("invno").Value & "'")
                comd11.Parameters.AddWithValue("@inv_date", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yyyy"))

                comd11.Parameters.AddWithValue("@prod_CODE", LTrim(Str(Mytable20.Fields("pNO1").Value)))
                Mytable8_.MoveFirst()
                ' Product name, pack and company for M sales come from Mytable8_ by pno1, not from
                ' the Mytable30 product set.
                Mytable8_.Find("pno1=" & Val(Mytable20.Fields("pNO1").Value))
                comd11.Parameters.AddWithValue("@prod_name", Mytable8_.Fields("pname").Value)

                comd11.Parameters.AddWithValue("@pack_size", LTrim(Str(Mytable8_.Fields("pack1").Value)) + "X" + LTrim(Str(Mytable8_.Fields("pack2").Value)))
                Mytable3_.MoveFirst()
                Mytable3_.Find("pcode=" & Val(Mytable8_.Fields("company").Value))
                comd11.Parameters.AddWithValue("@comp_name", Mytable3_.Fields("pname").Value)
                ' comp_code is passed as the raw pcode value, not as LTrim(Str()) text as in the
                ' products table.
                comd11.Parameters.AddWithValue("@comp_code", Mytable3_.Fields("pcode").Value)

                comd11.Parameters.AddWithValue("@BatchNum", Mytable20.Fields("batchno").Value)
                comd11.Parameters.AddWithValue("@expdate", Format(Mytable20.Fields("expdate").Value, "MM/yyyy"))
                If Mytable2.State <> ADODB.ObjectStateEnum.adStateClosed Then Mytable2.Close()
                ' Looks up the purchase rate for the exact product and batch. Single quotes in
                ' batchno are doubled so the value stays inside the SQL string literal.
                Mytable2.Open("select stock.purchaserate from stock where pno1=" & LTrim(Str(Mytable20.Fields("pNO1").Value)) & " and batchno='" & Replace(Mytable20.Fields("batchno").Value & "", "'", "''") & "'", G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
                comd11.Parameters.AddWithValue("@pts", Mytable2.Fields("purchaserate").Value)
                comd11.Parameters.AddWithValue("@ptr", Mytable20.Fields("rate").Value)
                comd11.Parameters.AddWithValue("@mrp", Mytable20.Fields("mrp").Value)

                Mytable70_.MoveFirst()
                Mytable70_.Find("taxname='" & Mytable20.Fields("taxper").Value & "'")
                ' A taxonrate of 3 sets mrp_incvat to "Y", and any other value sets it to "N".
                ' ptr_incvat is "N" in both branches.
                If Mytable70_.Fields("taxonrate").Value = 3 Then
                    comd11.Parameters.AddWithValue("@mrp_incvat", "Y")
                    comd11.Parameters.AddWithValue("@ptr_incvat", "N")
                Else
                    comd11.Parameters.AddWithValue("@mrp_incvat", "N")
                    comd11.Parameters.AddWithValue("@ptr_incvat", "N")
                End If

                comd11.Parameters.AddWithValue("@vat_value", Mytable70_.Fields("percent").Value)
                comd11.ExecuteNonQuery()

            End Using
            Mytable20.MoveNext()
        End While

        ' dbfcon is closed once all inserts are done, before the files are zipped. Because it is
        ' then set to Nothing, it must be assigned again before this method can insert anything on
        ' a later call.
        dbfcon.Close()
        dbfcon = Nothing

        Dim chkstr As Integer
        ' An empty answer keeps WArea as the folder where the zip is written.
        Dim PJH As String = InputBox("Enter Target ")
        If PJH = "" Then
            win1 = WArea
        Else
            win1 = PJH
        End If
        ' The zip name is code + MM + yyyy without a prefix letter. For example, code AB12 with
        ' cdt1 in March 2019 gives AB12032019.zip in the target folder.
        Dim zipPath As String = win1 & "\" & PharmaTrack & Format(cdt1, "MM") & Format(cdt1, "yyyy")
        aP = "p" + PharmaTrack + Format(cdt1, "MM") + Format(cdt1, "yyyy")
        [aS] = "s" + PharmaTrack + Format(cdt1, "MM") + Format(cdt1, "yyyy")
        aC = "c" + PharmaTrack + Format(cdt1, "MM") + Format(cdt1, "yyyy")
        Dim Rzp As Ionic.Zip.ZipFile
        Rzp = New Ionic.Zip.ZipFile
        ' The pattern matches the four export files, plus any other dbf in WArea ending in the
        ' same code and month suffix. The empty directory argument stores them at the zip root.
        Dim fls() As String = System.IO.Directory.GetFiles(WArea, "*" + PharmaTrack + Format(cdt1, "MM") + Format(cdt1, "yyyy") + ".dbf")
        Dim Flt As String
        For Each Flt In fls
            Rzp.AddFile(Flt, "")
        Next

        ' The test is case-insensitive, so ".zip" is appended unless ".ZIP" already appears
        ' anywhere in the path.
        If zipPath.ToUpper.Contains(".ZIP") = False Then
            zipPath = zipPath & ".zip"
        End If
        Rzp.Save(zipPath)
        Rzp.Dispose()
        ' Success is judged only by whether the zip file exists after Save.
        If System.IO.File.Exists(zipPath) = True Then
            chkstr = 1
        End If
        If chkstr <> 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If
        ' This message appears whatever the backup result was.
        MsgBox("Import Completed", MsgBoxStyle.Information)
        Wait.Close()
        Exit Sub
Aa:
        MsgBox(Err.Description)
        Wait.Close()
        Exit Sub
    End Sub

End Module
