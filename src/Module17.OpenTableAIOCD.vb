' Exports sales and stock figures for a user-chosen set of companies into two FoxPro DBF files,
' then zips them under a name built from a user-entered code and the period dates. The run goes in
' order: confirm, widen the financial-year bounds by a day on each side, prompt for the code, and
' let the user pick companies in the CustomParty dialog. It then copies the template DBFs, writes
' one distributor row and one SALE_DTL row per product of the chosen companies, and archives every
' *DTL.DBF file. The chosen companies persist in acompsel and temp, and the code and dates persist
' in Mytable307_, so the next run starts preselected. The routine shares module-level state (cdt1,
' cdt2, WArea, G_con and several open recordsets) with the rest of the module.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Ionic.Zip

Partial Module Module17
    Public Sub OpenTableAIOCD()
        ' A failing statement never stops the routine: it is skipped and execution resumes at the
        ' next one. A failed open, find or field write therefore leaves later steps working with
        ' whatever state is left behind.
        On Error Resume Next
        Dim MT As String = ""
        Dim Mp As String, MW As String = "", mr As New ADODB.Recordset
        Dim Mv As String
        Dim C As Integer
        Dim mY_ As New ADODB.Recordset, mZ As New ADODB.Recordset, mK As Boolean, J As Integer, MODTABLE As String
        Dim Resp As Integer, MyTable As String, MyTableDist As String
        Dim R As Integer, Mck1 As New ADODB.Recordset
        Dim DB As DAO.Database, RsImport As DAO.Recordset
        Dim RsImportDist As DAO.Recordset, SQL As String
        Dim myRs5 As New ADODB.Recordset()
        Dim compp As String, COMP As String
        Dim fname1 As String
        Dim C2 As Integer, openstck As Double
        Dim tmgfdate As Date
        Dim mym As String, m21 As Double, m22 As Double, m23 As Double
        Dim Rs1 As New ADODB.Recordset
        Dim m1, m2, m4, m5, m6, m9, m10, m11, m14, m15, m16, m17, m19, m20 As Double
        Dim m7 As String
        Dim SC As String = String.Empty
        Dim QUERY As String = String.Empty
        Dim MT1 As String = String.Empty
        Dim YN As MsgBoxResult
        Dim MaxIntCodecall As String
        YN = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If YN = vbNo Then Exit Sub
        ' Both bounds are pushed one day outward. For example, yearfrom 01/04/2018 gives cdt1
        ' 31/03/2018, and yearto 31/03/2019 gives cdt2 01/04/2019. Every "between" filter below is
        ' inclusive, so it also picks up documents dated on those two outer days.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        Dialog.ShowDialog()
        ' The previous run's code, stored as batchno in the first row of Mytable307_, becomes the
        ' default answer in the prompt. When the table is empty, MaxIntCodecall stays unassigned.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            MaxIntCodecall = Mytable307_.Fields("batchno").Value
        End If
        SC = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", "", MaxIntCodecall)
        ' A code that is empty or only spaces ends the routine before anything is deleted or
        ' written. Any other text is echoed back and used unchanged as acode in both output
        ' tables.
        If Len(LTrim(RTrim(SC))) > 0 Then
            MsgBox(SC)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If
        ' Returns without touching any table when the widened period end is later than the fixed
        ' cutoff date.
        If CDate(cdt2) > CDate("16/06/2019") Then Exit Sub
        Dim YR As String = WArea
        ' Mytable307_ is emptied row by row and then given exactly one row. Because of this, the
        ' batchno default read above always comes from the most recent run.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            Do While Mytable307_.EOF = False
                Mytable307_.Delete(ADODB.AffectEnum.adAffectCurrent)
                Mytable307_.MoveNext()
            Loop
        End If
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = SC
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()
        SQL = "acompsel"
        ' Opens the work folder WArea as a FoxPro 2.5 database through DAO, so each .dbf file in
        ' it is a table. acompsel holds the company codes chosen on the previous run.
        DB = DAODBEngine_definst.Workspaces(0).OpenDatabase(YR, False, False, "foxpro 2.5;")
        RsImport = DB.OpenRecordset(SQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
        If RsImport.RecordCount > 0 Then
            RsImport.MoveFirst()
        End If
        ' Lists parties with accounttype 2 in name order. C tracks the list index of each added
        ' name, because each party adds exactly one item, so C always matches the item just added.
        QUERY = "select party.* from party where accounttype=2 order by pname"
        myRs5.Open(QUERY, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        C = 0
        CustomParty.List1.Items.Clear()
        If myRs5.RecordCount > 0 Then
            myRs5.MoveFirst()
            Do Until myRs5.EOF
                CustomParty.List1.Items.Add(LTrim(RTrim(myRs5.Fields("pname").Value)))
                ' For every party, acompsel is rescanned from its first row. A party is
                ' preselected when any acompsel row carries its pcode, which restores the previous
                ' run's choice.
                If RsImport.RecordCount > 0 Then
                    RsImport.MoveFirst()
                End If
                Do Until RsImport.EOF
                    If RsImport.Fields("compcode").Value = myRs5.Fields("pcode").Value Then
                        CustomParty.List1.SetSelected(C, True)
                    End If
                    RsImport.MoveNext()
                Loop
                C = C + 1
                myRs5.MoveNext()
            Loop
            ' Switches the list to multi-select and enlarges it over the space of List2 and List3,
            ' which are hidden together with List4.
            CustomParty.List1.SelectionMode = SelectionMode.MultiSimple
            CustomParty.List1.Width = CustomParty.List1.Width + CustomParty.List2.Width
            CustomParty.List1.Height = CustomParty.List1.Height + CustomParty.List3.Height
            CustomParty.List2.Visible = False
            CustomParty.List3.Visible = False
            CustomParty.List4.Visible = False
        Else
            RsImport.Close()
            DB.Close()
            Exit Sub
        End If
        CustomParty.ShowDialog()
        ' temp and acompsel are cleared only after the dialog closes. Both are then refilled from
        ' the current selection. The product and detail queries read company codes from
        ' temp.dinteger.
        MT = "delete * from temp"
        G_con.Execute(MT)
        SQL = "delete * from acompsel"
        DB.Execute(SQL)
        J = 0
        Dim i As Integer = 0
        ' Each selected name is matched back to its party row by pname, and its pcode is stored
        ' twice: once in Mytable334_ and once in acompsel, for the next run's preselection.
        ' Duplicate names resolve to the first party Find reaches. J counts the selected
        ' companies.
        Do While i < CustomParty.List1.Items.Count
            If (CustomParty.List1.GetSelected(i)) Then
                Mytable334_.AddNew()
                Mytable3_.MoveFirst()
                ' Single quotes in the name are doubled before building the Find criterion. For
                ' example, O'Neil becomes pname='O''Neil'.
                Mytable3_.Find("pname='" & Replace(CStr(CustomParty.List1.Items.Item(i)), "'", "''") & "'")
                Mytable334_.Fields("dinteger").Value = Mytable3_.Fields("pcode").Value
                Mytable334_.Update()
                RsImport.AddNew()
                RsImport.Fields("compcode").Value = Mytable3_.Fields("pcode").Value
                RsImport.Update()
                J = J + 1
            End If
            i = i + 1
        Loop
        MODTABLE = "SALE_DTL"
        MyTableDist = "DIST_DTL"
        ' FileCopy overwrites SALE_DTL.dbf and DIST_DTL.dbf with fresh copies of the ai.dbf and
        ' AMASTER.dbf templates, so every run starts with empty output tables of the template
        ' layout.
        FileCopy(WArea & "\ai.dbf", WArea & "\" & MODTABLE & ".dbf")
        FileCopy(WArea & "\AMASTER.dbf", WArea & "\" & MyTableDist & ".dbf")
        ' RsImport is reassigned from acompsel to the new SALE_DTL table. Writes to acompsel must
        ' therefore all happen before this line.
        RsImport = DB.OpenRecordset(MODTABLE, DAO.RecordsetTypeEnum.dbOpenDynaset)
        RsImportDist = DB.OpenRecordset(MyTableDist, DAO.RecordsetTypeEnum.dbOpenDynaset)
        MT1 = "select company.* from company"
        ' Only the first company row is read. Its name, city and state fill the single distributor
        ' record.
        Rs1.Open(MT1, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        COMP = Rs1.Fields("name").Value
        Dim CompArr(200) As Object
        CompArr(1) = "CLIENT 01"
        CompArr(2) = "CLIENT 02"
        CompArr(3) = "CLIENT 03"
        CompArr(4) = "CLIENT 04"
        CompArr(5) = "CLIENT 05"
        CompArr(6) = "CLIENT 06"
        CompArr(7) = "CLIENT 07"
        CompArr(8) = "CLIENT 08"
        CompArr(9) = "CLIENT 09"
        CompArr(10) = "CLIENT 10"
        CompArr(11) = "CLIENT 11"
        CompArr(12) = "CLIENT 12"
        CompArr(13) = "CLIENT 13"
        CompArr(14) = "CLIENT 14"
        CompArr(15) = "CLIENT 15"
        CompArr(16) = "CLIENT 16"
        CompArr(17) = "CLIENT 17"
        CompArr(18) = "CLIENT 18"
        CompArr(19) = "CLIENT 19"
        CompArr(20) = "CLIENT 20"
        CompArr(21) = "CLIENT 21"
        CompArr(22) = "CLIENT 22"
        CompArr(23) = "CLIENT 23"
        CompArr(24) = "CLIENT 24"
        CompArr(25) = "CLIENT 25"
        CompArr(26) = "CLIENT 26"
        CompArr(27) = "CLIENT 27"
        CompArr(28) = "CLIENT 28"
        CompArr(29) = "CLIENT 29"
        CompArr(30) = "CLIENT 30"
        CompArr(31) = "CLIENT 31"
        CompArr(32) = "CLIENT 32"
        CompArr(33) = "CLIENT 33"
        CompArr(34) = "CLIENT 34"
        CompArr(35) = "CLIENT 35"
        CompArr(36) = "CLIENT 36"
        CompArr(37) = "CLIENT 37"
        CompArr(38) = "CLIENT 38"
        CompArr(39) = "CLIENT 39"
        CompArr(40) = "CLIENT 40"
        CompArr(41) = "CLIENT 41"
        CompArr(42) = "CLIENT 42"
        CompArr(43) = "CLIENT 43"
        CompArr(44) = "CLIENT 44"
        CompArr(45) = "CLIENT 45"
        CompArr(46) = "CLIENT 46"
        CompArr(47) = "CLIENT 47"
        CompArr(48) = "CLIENT 48"
        CompArr(49) = "CLIENT 49"
        CompArr(50) = "CLIENT 50"
        CompArr(51) = "CLIENT 51"
        CompArr(52) = "CLIENT 52"
        CompArr(53) = "CLIENT 53"
        CompArr(54) = "CLIENT 54"
        CompArr(55) = "CLIENT 55"
        CompArr(56) = "CLIENT 56"
        CompArr(57) = "CLIENT 57"
        CompArr(58) = "CLIENT 58"
        CompArr(59) = "CLIENT 59"
        CompArr(60) = "CLIENT 60"
        CompArr(61) = "CLIENT 61"
        CompArr(62) = "CLIENT 62"
        CompArr(63) = "CLIENT 63"
        CompArr(64) = "CLIENT 64"
        CompArr(65) = "CLIENT 65"
        CompArr(66) = "CLIENT 66"
        CompArr(67) = "CLIENT 67"
        CompArr(68) = "CLIENT 68"
        CompArr(69) = "CLIENT 69"
        CompArr(70) = "CLIENT 70"
        CompArr(71) = "CLIENT 71"
        CompArr(72) = "CLIENT 72"
        CompArr(73) = "CLIENT 73"
        CompArr(74) = "CLIENT 74"
        CompArr(75) = "CLIENT 75"
        CompArr(76) = "CLIENT 76"
        CompArr(77) = "CLIENT 77"
        CompArr(78) = "CLIENT 78"
        CompArr(79) = "CLIENT 79"
        CompArr(80) = "CLIENT 80"
        CompArr(81) = "CLIENT 81"
        CompArr(82) = "CLIENT 82"
        CompArr(83) = "CLIENT 83"
        CompArr(84) = "CLIENT 84"
        CompArr(84) = "CLIENT 85"
        CompArr(85) = "CLIENT 86"
        compp = COMP
        For C2 = 1 To 85
            mK = SK_FindString(CompArr(C2), compp)
            If mK Then Exit For
        Next
        If Not mK Then
        End If
        ' DIST_DTL gets one row per run. It carries the same code and dd/MM/yyyy date range that
        ' every SALE_DTL row carries.
        RsImportDist.AddNew()
        RsImportDist.Fields("dist_name").Value = Rs1.Fields("name").Value
        RsImportDist.Fields("city_name").Value = Rs1.Fields("city").Value
        RsImportDist.Fields("stat_name").Value = Rs1.Fields("STATE").Value
        Mp = String.Empty
        Mp = Format(cdt1, "dd/MM/yyyy")
        RsImportDist.Fields("from_date").Value = Mp
        RsImportDist.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
        RsImportDist.Fields("acode").Value = SC
        RsImportDist.Update()

        MODTABLE = ""
        ' Products whose company code is in temp drive the main loop. Each of them produces
        ' exactly one SALE_DTL row, even if it had no movement in the period.
        MODTABLE = "select product.* from product where company in (select dinteger from temp)"
        mr.Open(MODTABLE, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        ' Date literals are built from the month, day and year of cdt1 and cdt2, joined as
        ' MM-dd-yyyy for the # literal. For example, 31/03/2018 becomes #03-31-2018#.
        Mv = "select saledetail.* from saledetail where ((invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and (pno1 in (select pno1 from product where company in (select dinteger from temp))))"
        mY_.Open(Mv, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        MW = "select creditdetail.* from creditdetail where ((creditno in (select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)) and (pno1 in (select pno1 from product where company in (select dinteger from temp))))"
        mZ.Open(MW, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        If mr.RecordCount > 0 Then mr.MoveFirst()
        If mY_.RecordCount > 0 Then mY_.MoveFirst()
        ' The maximum is one above the record count because AbsolutePosition starts at 1. For
        ' example, 40 products give a maximum of 41, and the bar ends at 40.
        Wait.ProgressBar1.Maximum = mr.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        Application.DoEvents()
        Do While mr.EOF = False
            Wait.ProgressBar1.Value = mr.AbsolutePosition
            R = mr.Fields("pno1").Value
            RsImport.AddNew()
            ' Str puts a leading space before non-negative numbers and LTrim removes it. For
            ' example, company 12 becomes "12". The same pattern turns R into the numeric literal
            ' used in every query below.
            RsImport.Fields("manu_code").Value = LTrim(Str(mr.Fields("company").Value))
            Mytable3_.MoveFirst()
            ' Finds the manufacturer's name by its numeric pcode. Find starts from the first row,
            ' so the first match wins.
            Mytable3_.Find("pcode = " & Val(LTrim(Str(mr.Fields("company").Value))))
            RsImport.Fields("manu_name").Value = Mytable3_.Fields("pname").Value
            RsImport.Fields("item_code").Value = LTrim(Str(mr.Fields("pno1").Value))
            RsImport.Fields("item_name").Value = mr.Fields("pname").Value
            ' Pack size is written as the two pack fields joined by x. For example, pack1 10 and
            ' pack2 15 give "10x15".
            RsImport.Fields("pack_size").Value = LTrim(Str(mr.Fields("pack1").Value)) & "x" & LTrim(Str(mr.Fields("pack2").Value))
            ' Each figure below comes from a separate aggregate query for this product, limited to
            ' documents inside the widened period. SUM over no rows returns Null, and a Null
            ' result is stored as 0.
            mym = "select sum(quantity) as qt1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(R))
            Mck1.Open(mym, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m1 = Mck1.Fields("qt1").Value
                Else
                    m1 = 0
                End If
            Else
                m1 = 0
            End If
            RsImport.Fields("sale_Qty").Value = m1
            ' The recordset is closed only when it is open (State 1) and replaced with a new one,
            ' so the next query can be opened on it.
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m2 = Mck1.Fields("qt1").Value
                Else
                    m2 = 0
                End If
            Else
                m2 = 0
            End If
            RsImport.Fields("bon_qty").Value = m2
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            ' The discount percentage, discount amount and rate are the highest values seen on
            ' this product's sale lines in the period, not averages or totals.
            MyTable = "Select max(discountper) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m4 = Mck1.Fields("qt1").Value
                Else
                    m4 = 0
                End If
            Else
                m4 = 0
            End If
            RsImport.Fields("Dis_perc").Value = m4
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select max(discount) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m5 = Mck1.Fields("qt1").Value
                Else
                    m5 = 0
                End If
            Else
                m5 = 0
            End If
            RsImport.Fields("Dis_Amt").Value = m5
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select max(rate) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m6 = Mck1.Fields("qt1").Value
                Else
                    m6 = 0
                End If
            Else
                m6 = 0
            End If
            RsImport.Fields("Spr_ptr").Value = m6
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            ' Only the first distinct tax name returned is used. A product sold under several tax
            ' names reports just one of them, and with no sales m7 stays empty.
            MyTable = "Select distinct taxper from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("taxper").Value) = False Then
                    m7 = Mck1.Fields("taxper").Value
                Else
                    m7 = ""
                End If
            Else
                m7 = ""
            End If
            ' Looks up the rate of the tax name in Mytable70_ by exact name. When no row matches,
            ' reading the percent raises an error that is skipped, so Stax_perc is not set from
            ' this lookup.
            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & m7 & "'")
            RsImport.Fields("Stax_perc").Value = Mytable70_.Fields("percent").Value
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            ' Return quantities include both billed and free quantity. Credit-note lines are
            ' filtered by credit date in the period.
            MyTable = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m9 = Mck1.Fields("qt1").Value
                Else
                    m9 = 0
                End If
            Else
                m9 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            ' Sales-return lines are matched on creditno against sale invoice numbers dated in the
            ' period.
            MyTable = "Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m10 = Mck1.Fields("qt1").Value
                Else
                    m10 = 0
                End If
            Else
                m10 = 0
            End If
            ' The reported return quantity is the sum of both return sources. For example, 5 on
            ' credit notes plus 2 on sales returns gives 7.
            RsImport.Fields("sret_qty").Value = m9 + m10
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m11 = Mck1.Fields("qt1").Value
                Else
                    m11 = 0
                End If
            Else
                m11 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from purchase where sdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m14 = Mck1.Fields("qt1").Value
                Else
                    m14 = 0
                End If
            Else
                m14 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(quantity+quantityfree) As qt1 from prodstockopening where pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m15 = Mck1.Fields("qt1").Value
                Else
                    m15 = 0
                End If
            Else
                m15 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from  purchase where sdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m17 = Mck1.Fields("qt1").Value
                Else
                    m17 = 0
                End If
            Else
                m17 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m19 = Mck1.Fields("qt1").Value
                Else
                    m19 = 0
                End If
            Else
                m19 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m21 = Mck1.Fields("qt1").Value
                Else
                    m21 = 0
                End If
            Else
                m21 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m21 = m21 + Mck1.Fields("qt1").Value
                Else
                    m21 = 0
                End If
            Else
                m21 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(quantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m22 = Mck1.Fields("qt1").Value
                Else
                    m22 = 0
                End If
            Else
                m22 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            MyTable = "Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(R))
            Mck1.Open(MyTable, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            If Mck1.RecordCount > 0 Then
                Mck1.MoveFirst()
                If IsDBNull(Mck1.Fields("qt1").Value) = False Then
                    m23 = Mck1.Fields("qt1").Value
                Else
                    m23 = 0
                End If
            Else
                m23 = 0
            End If
            If Mck1.State = 1 Then Mck1.Close()
            Mck1 = New ADODB.Recordset
            openstck = 0
            m16 = 0
            ' The opening balance is ReturnOpeningStock at cdt1. The closing balance uses the same
            ' function at the day after cdt2, so it is the opening figure for that following day.
            openstck = ReturnOpeningStock(R, cdt1)
            tmgfdate = cdt2.AddDays(1)
            m16 = ReturnOpeningStock(R, tmgfdate)
            m20 = 0
            m10 = 0
            RsImport.Fields("op_bal").Value = openstck
            RsImport.Fields("cl_bal").Value = m16
            ' Every product row carries the user's code and the same dd/MM/yyyy range as the
            ' distributor row.
            RsImport.Fields("acode").Value = SC
            RsImport.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
            RsImport.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
            RsImport.Update()
            mr.MoveNext()
        Loop
        ' Closing the database here releases SALE_DTL and DIST_DTL before they are read into the
        ' archive.
        DB.Close()
        MsgBox("Import Completed", MsgBoxStyle.Information)
        ' The archive name is the last four characters of the code, the day of cdt1, the day of
        ' cdt2, a dot, the month of cdt1 and the last digit of its year. For example, code 4567
        ' with 31/03/2018 to 01/04/2019 gives 45673101.038.
        fname1 = Right(Format(SC, "0000"), 4) & Format(cdt1, "dd") & Format(cdt2, "dd") & "." & Format(cdt1, "MM") & Right(LTrim(Str(Format(cdt1, "yyyy"))), 1)
        Dim zip As ZipFile = New ZipFile
        Dim movefiles() As String
        ' Every file in the work folder matching *DTL.DBF goes into the archive, placed at its
        ' root with no folder path.
        movefiles = Directory.GetFiles(WArea, "*DTL.DBF")
        For Each sFile As String In movefiles
            zip.AddFile(sFile, "")
        Next
        ' ".zip" is appended because the built name never contains it. The example above becomes
        ' 45673101.038.zip.
        If fname1.ToUpper.Contains(".ZIP") = False Then
            fname1 = fname1 & ".zip"
        End If
        ' The name has no folder part, so the archive is written to the process's current
        ' directory.
        zip.Save(fname1)
        zip.Dispose()
        ' The outcome message depends only on whether the archive file exists after saving.
        If System.IO.File.Exists(fname1) = True Then
            Resp = 1
        End If
        If Resp Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If
        Wait.Close()
        Exit Sub
PrintError:
        MsgBox(Err.Description)
        Resume Next
    End Sub
End Module
