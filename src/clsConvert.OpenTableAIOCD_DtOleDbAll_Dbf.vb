' Exports one period of sales and stock figures to dBASE files in the WArea folder and packs them
' into a zip archive. After confirmation it takes a code from the user and stores it with the
' period dates in Mytable307_, then lets the user pick parties, saving the choice to acompsel and
' Mytable334_. It then rebuilds SALE_DTL.dbf and DIST_DTL.dbf from template files and writes one
' distributor row. For every saledetail line in the period it writes one SALE_DTL row of
' per-product totals gathered by separate Jet queries, and finally zips every *DTL.dbf file. On
' Error Resume Next is in force throughout, so failing statements are skipped rather than stopping
' the export.
Imports System.Text
Imports ADODB
Imports DAO
Imports Ionic.Zip

Partial Module clsConvert

    Public Sub OpenTableAIOCD_DtOleDbAll_Dbf()
        ' From here on any statement that raises an error is skipped and the next one runs. The
        ' only place Err is inspected is around the zip save at the end.
        On Error Resume Next
        Dim dbCommand As String
        Dim dtoleread4 As System.Data.DataTable = New System.Data.DataTable
        Dim stz As String

        Dim zgodv As String
        Dim sBuyerCode As Double, sProductCode As Double, sbillnu As Double, sBdate As Double,
            sBdate1 As Double, sQuantity As Double,
            sOthers As Double, sDisc As Double, sModeoftrans As Double, samount As Double, sBatchNo As Double,
            sExpiryDate As Double, Mfgdate As Double, smrp As Double
        Dim zGo As Boolean
        Dim sBatchNo1 As Integer

        Dim s500 As String

        Dim kodv As Double

        Dim wADD As Double
        Dim k As Double
        Dim ei As Integer
        Dim j As Integer
        Dim adodn As DAO.Recordset

        Dim ader As Integer
        Dim found, found2 As Boolean

        Dim wReason As String
        Dim wins90, wdel90 As Integer

        Dim adon1 As DAO.Field

        Dim adordst6 As ADODB.Recordset = New ADODB.Recordset
        Dim s6compname As String

        Dim rptobj As DAO.Database
        Dim rptuse, rptuse0, rptuse1 As DAO.Recordset
        Dim dtoleread As System.Data.DataTable = New System.Data.DataTable

        Dim dtoleread6 As System.Data.DataTable = New System.Data.DataTable
        Dim dtoleread7 As System.Data.DataTable = New System.Data.DataTable
        Dim dtoleread2 As System.Data.DataTable = New System.Data.DataTable

        Dim i, j11 As Integer
        Dim i10 As Long
        Dim bi As Integer
        Dim wty As String

        Dim s1 As Double
        Dim s2 As Double
        Dim s3 As String
        Dim s4 As Double
        Dim s5 As String
        Dim s6 As String

        Dim string1 As String = String.Empty
        Dim string2 As String = String.Empty
        Dim string3 As String = String.Empty
        Dim string4 As String = String.Empty
        Dim string5 As String = String.Empty
        Dim string6 As String = String.Empty
        Dim string7 As String = String.Empty
        Dim string8 As String = String.Empty
        Dim string9 As String = String.Empty
        Dim string10 As String = String.Empty
        Dim string11 As String = String.Empty
        Dim string12 As String = String.Empty
        Dim abc As String = String.Empty
        Dim wby As String = String.Empty
        Dim wby1 As String = String.Empty

        Dim sale As Double = 0
        Dim free As Double = 0
        Dim dis As Double = 0
        Dim pty As Double = 0
        Dim bon As Double = 0
        Dim wcredit As Double = 0
        Dim wopbal As Double = 0
        Dim wclbal As Double = 0
        Dim wpurr As Double = 0
        Dim purccr As Double = 0
        Dim pcode As Integer
        Dim wstq As Double = 0
        Dim purchasereturn As Double = 0
        Dim salereturn As Double = 0
        Dim Tax As String = ""

        ' vbDefaultButton2 makes No the default, so pressing Enter leaves before any table is
        ' touched.
        Dim x = MsgBox("Insert  Data", vbYesNo + vbInformation + vbDefaultButton2)
        If x = vbNo Then Exit Sub
        ' The period is widened by a day at each end. A year running from day D to day E gives
        ' cdt1 = D-1 and cdt2 = E+1, and because Jet BETWEEN is inclusive the period queries also
        ' take in those two outer days.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(+1)
        ' cdt1 and cdt2 are not declared in this sub, so the modal Dialog may change them;
        ' everything below uses the values they hold once it closes.
        Dialog.ShowDialog()

        ' The code saved by the previous run, kept in the first Mytable307_ row, becomes the
        ' InputBox default.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            wby = Mytable307_.Fields("batchno").Value
        End If

        ' Cancel or a blank entry gives a string that trims to length 0 and ends the run. Any
        ' other text is accepted as the code and echoed back.
        wby1 = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", DefaultResponse:=wby)
        If Len(LTrim(RTrim(wby1))) > 0 Then
            MsgBox(wby1)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If

        Dim warea0 As String

        warea0 = WArea

        ' Every existing row is deleted, so the table ends up holding only the single row added
        ' below, with the code and both widened dates stored as dd/MM/yyyy text.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            While Mytable307_.EOF = False
                Mytable307_.Delete()
                Mytable307_.MoveNext()
            End While
        End If

        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = wby1
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        Dim tblfromtable As String = "acompsel"

        ' DAO opens the WArea folder as a FoxPro 2.5 database, non-exclusive and read-write, so
        ' each .dbf file there is a table. acompsel, SALE_DTL and DIST_DTL are all reached through
        ' this one object.
        Dim wdist As DAO.Database = DAODBEngine_definst.Workspaces(0).OpenDatabase(warea0, False, False, "foxpro 2.5;")
        Dim tblatad As DAO.Recordset = wdist.OpenRecordset(tblfromtable, DAO.RecordsetTypeEnum.dbOpenDynaset)
        If tblatad.RecordCount > 0 Then tblatad.MoveFirst()
        ' Parties with accounttype 2 are read through G_DtoleCon in name order. Each name is added
        ' to List1 in the same order as the rows, so row index i is also the list index used by
        ' SetSelected.
        string1 = "Select party.* from party where accounttype=2 order by pname"
        dtoleread = mpReturnDatatable(string1, G_DtoleCon)
        i = 0
        CustomParty.List1.Items.Clear()
        If dtoleread.Rows.Count > 0 Then
            Do Until i >= dtoleread.Rows.Count
                CustomParty.List1.Items.Add(LTrim(RTrim(dtoleread.Rows(i).Item("pname"))))

                ' acompsel is rescanned from its first row for every party. Any party whose pcode
                ' is already stored there as compcode starts out selected, which restores the
                ' previous run's choice.
                If tblatad.RecordCount > 0 Then tblatad.MoveFirst()
                Do While tblatad.EOF = False
                    If tblatad.Fields("compcode").Value = dtoleread.Rows(i).Item("pcode") Then
                        CustomParty.List1.SetSelected(i, True)
                    End If

                    tblatad.MoveNext()

                Loop
                i += 1
            Loop
            ' MultiSimple lets each click toggle one party. List1 is widened and heightened into
            ' the space of List2 and List3, which are hidden along with List4.
            CustomParty.List1.SelectionMode = Windows.Forms.SelectionMode.MultiSimple

            CustomParty.List1.Width = CustomParty.List1.Width + CustomParty.List2.Width
            CustomParty.List1.Height = CustomParty.List1.Height + CustomParty.List3.Height
            CustomParty.List2.Visible = False
            CustomParty.List3.Visible = False
            CustomParty.List4.Visible = False
        Else
            ' With no matching party the sub ends here, before temp and acompsel are emptied.
            Exit Sub
        End If
        CustomParty.ShowDialog()
        ' temp is cleared through G_con and acompsel through the FoxPro database. acompsel is then
        ' refilled only from what is selected when the dialog closes, so selecting nothing leaves
        ' it empty.
        string3 = "delete * from temp"
        G_con.Execute(string3)
        dbCommand = "delete * from acompsel"
        wdist.Execute(dbCommand)
        Dim j111 As Integer = 0
        Dim ib As Integer = 0
        ' Each selected name is looked up in Mytable3_ from its first row, with single quotes
        ' doubled so a name containing an apostrophe still forms a valid criterion. Its pcode is
        ' stored in both Mytable334_.dinteger and acompsel.compcode.
        Do Until ib >= CustomParty.List1.Items.Count
            If CustomParty.List1.GetSelected(ib) = True Then
                Mytable334_.AddNew()
                Mytable3_.MoveFirst()
                Mytable3_.Find("pname='" & Replace(CStr(CustomParty.List1.Items(ib)), "'", "''") & "'")
                Mytable334_.Fields("dinteger").Value = Mytable3_.Fields("pcode").Value
                Mytable334_.Update()

                tblatad.AddNew()
                tblatad.Fields("compcode").Value = Mytable3_.Fields("pcode").Value
                tblatad.Update(DAO.UpdateTypeEnum.dbUpdateRegular, False)
                j111 += 1
            End If
            ib += 1
        Loop

        Dim tablei, tabledist As String

        tablei = "SALE_DTL"
        tabledist = "DIST_DTL"
        Dim dpcomp As String
        Dim src, dst As String
        Dim tbl1 As DAO.Recordset
        Dim tbl2 As DAO.Recordset
        Dim tdbffiles() As String

        ' The output files are replaced by fresh copies of the template files ai.dbf and
        ' AMASTER.dbf on every run. Rows from earlier exports therefore do not carry over, and
        ' every field written below must exist in those templates.
        FileCopy(WArea & "\" & "ai.dbf", WArea & "\" & tablei & ".dbf")
        FileCopy(WArea & "\" & "AMASTER.dbf", WArea & "\" & tabledist & ".dbf")
        tbl1 = wdist.OpenRecordset(tablei, DAO.RecordsetTypeEnum.dbOpenDynaset)
        tbl2 = wdist.OpenRecordset(tabledist, DAO.RecordsetTypeEnum.dbOpenDynaset)
        string1 = "select company.* from company"
        ' Only the current, first row of company is read; its name, city and STATE fill the
        ' distributor row.
        adordst6.Open(string1, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        s6compname = adordst6.Fields("name").Value

        Dim patchcno(0 To 200) As Object
        patchcno(1) = "CUSTOMER 01"
        patchcno(2) = "CUSTOMER 02"
        patchcno(3) = "CUSTOMER 03"
        patchcno(4) = "CUSTOMER 04"
        patchcno(5) = "CUSTOMER 05"
        patchcno(6) = "CUSTOMER 06"
        patchcno(7) = "CUSTOMER 07"
        patchcno(8) = "CUSTOMER 08"
        patchcno(9) = "CUSTOMER 09"
        patchcno(10) = "CUSTOMER 10"
        patchcno(11) = "CUSTOMER 11"
        patchcno(12) = "CUSTOMER 12"
        patchcno(13) = "CUSTOMER 13"
        patchcno(14) = "CUSTOMER 14"
        patchcno(15) = "CUSTOMER 15"
        patchcno(16) = "CUSTOMER 16"
        patchcno(17) = "CUSTOMER 17"
        patchcno(18) = "CUSTOMER 18"
        patchcno(19) = "CUSTOMER 19"
        patchcno(20) = "CUSTOMER 20"
        patchcno(21) = "CUSTOMER 21"
        patchcno(22) = "CUSTOMER 22"
        patchcno(23) = "CUSTOMER 23"
        patchcno(24) = "CUSTOMER 24"
        patchcno(25) = "CUSTOMER 25"
        patchcno(26) = "CUSTOMER 26"
        patchcno(27) = "CUSTOMER 27"
        patchcno(28) = "CUSTOMER 28"
        patchcno(29) = "CUSTOMER 29"
        patchcno(30) = "CUSTOMER 30"
        patchcno(31) = "CUSTOMER 31"
        patchcno(32) = "CUSTOMER 32"
        patchcno(33) = "CUSTOMER 33"
        patchcno(34) = "CUSTOMER 34"
        patchcno(35) = "CUSTOMER 35"
        patchcno(36) = "CUSTOMER 36"
        patchcno(37) = "CUSTOMER 37"
        patchcno(38) = "CUSTOMER 38"
        patchcno(39) = "CUSTOMER 39"
        patchcno(40) = "CUSTOMER 40"
        patchcno(41) = "CUSTOMER 41"
        patchcno(42) = "CUSTOMER 42"
        patchcno(43) = "CUSTOMER 43"
        patchcno(44) = "CUSTOMER 44"
        patchcno(45) = "CUSTOMER 45"
        patchcno(46) = "CUSTOMER 46"
        patchcno(47) = "CUSTOMER 47"
        patchcno(48) = "CUSTOMER 48"
        patchcno(49) = "CUSTOMER 49"
        patchcno(50) = "CUSTOMER 50"
        patchcno(51) = "CUSTOMER 51"
        patchcno(52) = "CUSTOMER 52"
        patchcno(53) = "CUSTOMER 53"
        patchcno(54) = "CUSTOMER 54"
        patchcno(55) = "CUSTOMER 55"
        patchcno(56) = "CUSTOMER 56"
        patchcno(57) = "CUSTOMER 57"
        patchcno(58) = "CUSTOMER 58"
        patchcno(59) = "CUSTOMER 59"
        patchcno(60) = "CUSTOMER 60"
        patchcno(61) = "CUSTOMER 61"
        patchcno(62) = "CUSTOMER 62"
        patchcno(63) = "CUSTOMER 63"
        patchcno(64) = "CUSTOMER 64"
        patchcno(65) = "CUSTOMER 65"
        patchcno(66) = "CUSTOMER 66"
        patchcno(67) = "CUSTOMER 67"
        patchcno(68) = "CUSTOMER 68"
        patchcno(69) = "CUSTOMER 69"
        patchcno(70) = "CUSTOMER 70"
        patchcno(71) = "CUSTOMER 71"
        patchcno(72) = "CUSTOMER 72"
        patchcno(73) = "CUSTOMER 73"
        patchcno(74) = "CUSTOMER 74"
        patchcno(75) = "CUSTOMER 75"
        patchcno(76) = "CUSTOMER 76"
        patchcno(77) = "CUSTOMER 77"
        patchcno(78) = "CUSTOMER 78"
        patchcno(79) = "CUSTOMER 79"
        patchcno(80) = "CUSTOMER 80"
        patchcno(81) = "CUSTOMER 81"
        patchcno(82) = "CUSTOMER 82"
        patchcno(83) = "CUSTOMER 83"
        patchcno(84) = "CUSTOMER 84"
        patchcno(84) = "CUSTOMER 85"
        patchcno(85) = "CUSTOMER 86"

        Dim s500i As String = s6compname
        Dim i100 As Integer
        Dim valFound As Boolean

        For i100 = 1 To 85

            valFound = SK_FindString(patchcno(i100), s500i)
            If valFound = True Then
                Exit For
            End If

        Next

        ' DIST_DTL gets one row: distributor name, city and state, the widened period as
        ' dd/MM/yyyy text, and the entered code in acode.
        tbl2.AddNew()
        tbl2.Fields("dist_name").Value = adordst6.Fields("name").Value
        tbl2.Fields("city_name").Value = adordst6.Fields("city").Value
        tbl2.Fields("stat_name").Value = adordst6.Fields("STATE").Value
        Dim datei As String = String.Empty
        datei = Format(cdt1, "dd/MM/yyyy")
        tbl2.Fields("from_date").Value = datei
        tbl2.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
        tbl2.Fields("acode").Value = wby1
        tbl2.Update(DAO.UpdateTypeEnum.dbUpdateRegular, False)

        string1 = ""

        ' The Jet date literals are the month, the day and the year of cdt1 and cdt2, so
        ' dd/MM/yyyy becomes #MM-dd-yyyy# whatever the machine's short date setting.
        string1 = "select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
        & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
        & Format(cdt2, "yyyy") & "#)"

        ' dtoleread now holds every saledetail line whose invoice date falls within cdt1..cdt2
        ' inclusive. One SALE_DTL row is written per line, so a product sold on three invoice
        ' lines gets three rows carrying the same per-product totals.
        dtoleread = mpReturnDatatable(string1, G_DtoleCon)

        j111 = 0

        ' Before each row is written, the bar is set to that row's zero-based index.
        Wait.ProgressBar1.Maximum = dtoleread.Rows.Count
        Wait.ProgressBar1.Minimum = 0

        Wait.Command1.Text = "Inserting Sales Data..."
        Dim ss, ss1, ss2, ss3, ss4, ss5, ss6, ss7, ss8, ss9, ss10, ss11, ss12, ss13 As String
        Dim uploadlines As StringBuilder
        ss = ""
        ss1 = ""
        ss2 = ""
        ss3 = ""
        ss4 = ""
        ss5 = ""
        ss6 = ""
        ss7 = ""
        ss8 = ""
        ss9 = ""
        ss10 = ""
        ss11 = ""
        ss12 = ""
        ss13 = ""
        uploadlines = New StringBuilder
        ss12 = "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType"

        Application.DoEvents()

        j111 = 0

        ' For each line, the figures written are recomputed for the whole product by queries
        ' filtered on pno1 = pcode. Each query covers either the period or everything dated before
        ' cdt1.
        Do Until j111 >= dtoleread.Rows.Count
            tbl1.AddNew()
            Wait.ProgressBar1.Value = j111

            ' pcode is an Integer taken from pno1. Str puts a leading space before a positive
            ' number and LTrim removes it, so pcode 42 yields the clause "pno1 = 42".
            pcode = dtoleread.Rows.Item(j111).Item("pno1").ToString
            ss = dtoleread.Rows.Item(j111).Item("pno1").ToString

            ss1 = dtoleread.Rows.Item(j111).Item("pno1").ToString

            ss2 = dtoleread.Rows.Item(j111).Item("invno").ToString
            ss3 = dtoleread.Rows.Item(j111).Item("invdate").ToString
            ss4 = dtoleread.Rows.Item(j111).Item("quantity").ToString
            ss5 = dtoleread.Rows.Item(j111).Item("freequantity").ToString
            ss6 = dtoleread.Rows.Item(j111).Item("rate").ToString
            ss7 = dtoleread.Rows.Item(j111).Item("amount").ToString
            ss8 = dtoleread.Rows.Item(j111).Item("batchno").ToString
            ss9 = dtoleread.Rows.Item(j111).Item("expdate").ToString
            ss10 = dtoleread.Rows.Item(j111).Item("pno1").ToString
            ss11 = dtoleread.Rows.Item(j111).Item("pno1").ToString

            ' sale_Qty is the product's total billed quantity across all period sales, not the
            ' quantity on this line. SUM over no rows gives NULL, which becomes 0.
            string3 = "select sum(quantity) as qt1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                      & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pcode))
            dtoleread7 = mpReturnDatatable(string3, G_DtoleCon)
            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1")) = False Then
                    sale = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    sale = 0
                End If
            Else
                sale = 0
            End If

            tbl1.Fields("sale_Qty").Value = sale

            ' The table is replaced before each query. If a query call raises an error, the
            ' assignment is skipped and Rows.Count is 0, so the figure falls to 0 instead of
            ' reusing the previous query's result.
            dtoleread7 = New DataTable

            ' bon_qty is built the same way from freequantity.
            string8 = "Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                      & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))
            dtoleread7 = mpReturnDatatable(string8, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1")) = False Then
                    free = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    free = 0
                End If
            Else
                free = 0
            End If

            tbl1.Fields("bon_qty").Value = free

            dtoleread7 = New DataTable
            ' Dis_perc takes the highest discountper among the product's period lines; the next
            ' query puts the highest discount amount into Dis_Amt.
            string2 = "Select max(discountper) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                      & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string2, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1")) = False Then
                    dis = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    dis = 0
                End If
            Else
                dis = 0
            End If

            tbl1.Fields("Dis_perc").Value = dis

            dtoleread7 = New DataTable
            string3 = "Select max(discount) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                      & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string3, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1")) = False Then
                    dis = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    dis = 0
                End If
            Else
                dis = 0
            End If

            tbl1.Fields("Dis_Amt").Value = dis

            dtoleread7 = New DataTable
            ' Spr_ptr takes the highest rate the product was sold at in the period.
            string6 = "Select max(rate) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                      & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string6, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1")) = False Then
                    pty = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    pty = 0
                End If
            Else
                pty = 0
            End If

            tbl1.Fields("Spr_ptr").Value = pty
            dtoleread7 = New DataTable

            ' Only the first distinct taxper row is used. The query has no ORDER BY, so a product
            ' sold under two tax names gets whichever row Jet returns first.
            string4 = "Select distinct taxper from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                      & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string4, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("taxper")) = False Then
                    Dim ttax As String = dtoleread7.Rows(0).Item("taxper")
                    Tax = ttax
                Else
                    Tax = ""
                End If
            Else
                Tax = ""
            End If

            ' The tax name is used as the key into Mytable70_, searched from its first row, and
            ' that row's percent becomes Stax_perc. With no tax found, the search is for an empty
            ' taxname.
            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & Tax & "'")
            tbl1.Fields("Stax_perc").Value = Mytable70_.Fields("percent").Value

            dtoleread7 = New DataTable
            ' The period's credit-note quantity plus free quantity is the first part of sret_qty.
            string1 = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                      & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))
            dtoleread7 = mpReturnDatatable(string1, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1")) = False Then
                    wcredit = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    wcredit = 0
                End If
            Else
                wcredit = 0
            End If

            dtoleread7 = New DataTable

            ' sret_qty counts returned quantity plus free quantity: the credit notes above plus the
            ' sales returns. salesreturndetail.creditno is matched against invoice numbers of sales
            ' dated in the period.
            string10 = "Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                       & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                       & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))
            dtoleread7 = mpReturnDatatable(string10, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1")) = False Then
                    wcredit = wcredit + dtoleread7.Rows(0).Item("qt1").ToString()
                End If
            End If

            tbl1.Fields("sret_qty").Value = wcredit

            dtoleread7 = New DataTable
            ' This and the queries down to the opening-stock lookup gather the period's debit-note
            ' and purchase quantities, each including free quantity, into purccr and wpurr.
            string5 = "Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                      & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string5, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    purccr = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    purccr = 0
                End If
            Else
                purccr = 0
            End If

            dtoleread7 = New DataTable

            string11 = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from purchase where sdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                       & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" _
                       & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))
            dtoleread7 = mpReturnDatatable(string11, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    wpurr = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    wpurr = 0
                End If
            Else
                wpurr = 0
            End If

            dtoleread7 = New DataTable
            ' prodstockopening has no date filter, so this is the product's whole recorded opening
            ' quantity plus free quantity.
            string12 = "Select sum(quantity+quantityfree) As qt1 from prodstockopening where pno1 = " & LTrim(Str(pcode))
            dtoleread7 = mpReturnDatatable(string12, G_DtoleCon)
            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    purchasereturn = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    purchasereturn = 0
                End If
            Else
                purchasereturn = 0
            End If

            dtoleread7 = New DataTable
            ' The queries from here to the stock figures repeat the purchase, debit-note,
            ' credit-note, sales-return, sale and free totals for everything dated strictly before
            ' cdt1. They reuse the same variables, so each one replaces the earlier value.
            string11 = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from  purchase where sdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                       & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))
            dtoleread7 = mpReturnDatatable(string11, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    wpurr = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    wpurr = 0
                End If
            Else
                wpurr = 0
            End If

            dtoleread7 = New DataTable

            string5 = "Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string5, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    wcredit = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    wcredit = 0
                End If
            Else
                wcredit = 0
            End If

            dtoleread7 = New DataTable
            string1 = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))
            dtoleread7 = mpReturnDatatable(string1, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    wcredit = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    wcredit = 0
                End If
            Else
                wcredit = 0
            End If

            dtoleread7 = New DataTable

            ' Sales returns are again matched by creditno against invoice numbers of sales dated
            ' before cdt1 and added to the credit-note total.
            string10 = "Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                       & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string10, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    wcredit = wcredit + dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    wcredit = 0
                End If
            Else
                wcredit = 0
            End If

            dtoleread7 = New DataTable
            string9 = "Select sum(quantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                      & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string9, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    sale = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    sale = 0
                End If
            Else
                sale = 0
            End If

            dtoleread7 = New DataTable

            string12 = "Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" _
                       & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pcode))

            dtoleread7 = mpReturnDatatable(string12, G_DtoleCon)

            If dtoleread7.Rows.Count > 0 Then
                If IsDBNull(dtoleread7.Rows(0).Item("qt1").ToString()) = False Then
                    free = dtoleread7.Rows(0).Item("qt1").ToString()
                Else
                    free = 0
                End If
            Else
                free = 0
            End If

            ' op_bal is taken from ReturnOpeningStock at cdt1 and cl_bal at the day after cdt2.
            ' Since cdt2 is already one day past yearto, the closing call is made for two days
            ' past yearto.
            wopbal = 0
            wclbal = 0
            wopbal = ReturnOpeningStock(pcode, cdt1)
            wclbal = ReturnOpeningStock(pcode, cdt2.AddDays(+1))
            s1 = 0
            s2 = 0

            tbl1.Fields("op_bal").Value = wopbal
            tbl1.Fields("cl_bal").Value = wclbal
            ' Each row repeats the code and the period as dd/MM/yyyy text, matching the DIST_DTL
            ' row, so both files carry the same key and range.
            tbl1.Fields("acode").Value = wby1
            tbl1.Fields("from_date").Value = Format(cdt1, "dd/MM/yyyy")
            tbl1.Fields("to_date").Value = Format(cdt2, "dd/MM/yyyy")
            tbl1.Update(DAO.UpdateTypeEnum.dbUpdateRegular, False)
            j111 = j111 + 1
        Loop

        ' The FoxPro database is closed before zipping, so the zip reads the dbf files after DAO
        ' has finished writing them.
        wdist.Close()

        MsgBox("Import Completed", vbInformation)
        ' The name is the code formatted with "0000" and cut to its last four characters, then the
        ' day of cdt1, the day of cdt2, a dot, the month of cdt1 and the last digit of its year. A
        ' code rendered as 0123, days 05 and 07, month 06 and a year ending in 9 give
        ' 01230507.069, and .zip is appended below.
        zgodv = Right(Format(wby1, "0000"), 4) & Format(cdt1, "dd") & Format(cdt2, "dd") & "." & Format(cdt1, "MM") & Right(LTrim(Str(Format(cdt1, "yyyy"))), 1)

        Dim zip1 As New ZipFile()

        ' Every file in WArea whose name ends in DTL.dbf is taken, which includes SALE_DTL and
        ' DIST_DTL and any other file matching the pattern. The empty directory argument puts each
        ' one at the root of the archive.
        Dim tbffiles As String() = System.IO.Directory.GetFiles(WArea, "*DTL.dbf")

        For Each filename As String In tbffiles
            zip1.AddFile(filename, "")
        Next
        ' The generated name contains no ".ZIP" unless the code itself does, so .zip is normally
        ' appended. The name has no folder, so the archive is saved relative to the process's
        ' current directory, not WArea.
        If zgodv.ToUpper.Contains(".ZIP") = False Then
            zgodv = zgodv + ".zip"
        End If
        ' Errors skipped earlier leave Err set, so it is cleared here; Err.Number then reflects
        ' only the save and dispose.
        Err.Clear()
        zip1.Save(zgodv)
        zip1.Dispose()
        ' ei starts at 0. Success is judged by Save raising no error and the zip file existing
        ' after it, so a zip left from an earlier run with the same name does not count.
        If Err.Number = 0 AndAlso System.IO.File.Exists(zgodv) = True Then
            ei = 1
        End If
        If ei <> 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If

        Wait.Close()
        Exit Sub
Progerror:
        MsgBox(Err.Description)
        Resume Next
    End Sub

End Module
