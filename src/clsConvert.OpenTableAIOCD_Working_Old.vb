' Exports a per-product sales and stock summary for the current financial year into a FoxPro DBF,
' then zips every *DTL.DBF file in the working folder. After the user confirms and enters a code,
' that code and the period dates become the only row of Mytable307_. Each saledetail row in the
' period then drives a set of aggregate queries keyed on its product number, and their results
' fill one record of SALE_DTL. The period bounds cdt1 and cdt2 are module-level values, widened by
' one day on each side before any query, file field or archive name uses them. The archive name is
' built from the code and the period dates, and a message reports whether the archive was written.
Imports ADODB
Imports Ionic.Zip
Imports System.Text

Partial Module clsConvert

    Public Sub OpenTableAIOCD_Working_Old()

        ' With On Error Resume Next active, a failing statement is skipped and execution carries
        ' on at the next one, so a failed query or field write leaves variables at their previous
        ' values and the loop keeps going.
        On Error Resume Next

        ' In a VB.NET Dim list, the trailing As Double applies to every name, so all of these are
        ' Double and string query results assigned to them are converted to numbers.
        Dim dpd3, dpd5, dpd7, dpd8, dpd9, dpd10, dpd11, dpd12, dpd13, dpd14, dpd16, dpd24, myqty1 As Double
        Dim dpd22 As String
        Dim dpd19, dpd20, dpd23, dpd25, dpd26 As Double
        Dim FoundAcc As Boolean
        Dim kap As Integer
        Dim cmpstr As String
        Dim GCompName As String
        Dim dpd31 As New ADODB.Recordset
        Dim dpd32 As New DataTable
        Dim WArea As String
        Dim WPassword As String
        Dim WLastCode As String
        Dim dpd36 As MsgBoxResult
        Dim dpd37 As DAO.Database
        Dim dpd38 As DAO.Recordset
        Dim dtmst As New DataTable
        Dim dtmst1 As New DataTable
        Dim dtOrd As New DataTable
        Dim dtpro As New DataTable
        Dim pa As Integer
        Dim dtsql As String = String.Empty
        Dim dtsql1 As String = String.Empty
        Dim dtsql2 As String = String.Empty
        Dim dtsql3 As String = String.Empty
        Dim dtsql4 As String = String.Empty
        Dim dtsql5 As String = String.Empty
        Dim dtsql6 As String = String.Empty
        Dim dtsql7 As String = String.Empty
        Dim dtsql8 As String = String.Empty
        Dim dtsql9 As String = String.Empty
        Dim dtsql10 As String = String.Empty
        Dim dtsql11 As String = String.Empty
        Dim dtsql12 As String = String.Empty
        Dim dtsql13 As String = String.Empty
        Dim dtsql14 As String = String.Empty
        Dim dtsql15 As String = String.Empty
        Dim dtsql16 As String = String.Empty
        Dim dtsql17 As String = String.Empty
        Dim dtsql18 As String = String.Empty
        Dim dtsql19 As String = String.Empty
        Dim dtsql20 As String = String.Empty

        ' DefaultButton2 makes No the default, so pressing Enter cancels the export before
        ' anything is read or written.
        dpd36 = MsgBox("Insert  Data", MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2, Nothing)
        If dpd36 = MsgBoxResult.No Then
            Exit Sub
        End If

        ' Both bounds are widened by a day, so a year from 01/04/2018 to 31/03/2019 becomes
        ' 31/03/2018 to 01/04/2019. These widened values are what the queries, the stored dates
        ' and the file name all use.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)

        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)

        ' ShowDialog blocks until the dialog is closed, so the code prompt appears only after it.
        Dialog.ShowDialog()

        ' The code saved by the previous run, kept in batchno of the first row, is offered as the
        ' default answer in the input box.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            WLastCode = Mytable307_.Fields("batchno").Value
        End If
        WPassword = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", "", WLastCode)
        ' A blank or whitespace-only entry aborts before Mytable307_ is cleared. Any other entry
        ' is echoed back to the user.
        If Len(LTrim(RTrim(WPassword))) > 0 Then
            MsgBox(WPassword)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If
        ' When the widened period end passes a fixed cutoff, the routine exits silently after the
        ' code was entered but before any table or file is touched.
        If ModuleGlobalMain.cdt2 > CDate("16/06/2019") Then Exit Sub

        ' WArea is the folder that holds the ai.dbf template, the SALE_DTL.dbf output and the
        ' other *DTL.DBF files that get zipped.
        WArea = ModuleGlobalMain.WArea

        '********************************************************************


        If Mytable307_.RecordCount > 0 Then
            ' Each existing row is deleted in turn, so after the AddNew below the table holds just
            ' the current code and period.
            Mytable307_.MoveFirst()
            While Not Mytable307_.EOF
                Mytable307_.Delete(AffectEnum.adAffectCurrent)
                Mytable307_.MoveNext()
            End While
        End If

        ' The dates are stored as dd/MM/yyyy text, for example 31/03/2018 and 01/04/2019 for the
        ' year in the example above.
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = WPassword
        Mytable307_.Fields("mfgdate").Value = Format(ModuleGlobalMain.cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(ModuleGlobalMain.cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        '***************************************'Company'***************************************

        dtsql1 = "select company.* from company"

        ' The firm name is read from the first row of the company table only.
        dpd31.Open(dtsql1, G_con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockPessimistic)
        GCompName = dpd31.Fields("name").Value
        dpd31.Close()

        ' The array has slots 0 to 200, and only the slots from 1 upward are filled. The search
        ' below walks slots 1 to 85.
        Dim newcmptable() As Object
        newcmptable = New Object(200) {}

        newcmptable(1) = "EXAMPLE FIRM 01" : newcmptable(2) = "EXAMPLE FIRM 02" : newcmptable(3) = "EXAMPLE FIRM 03"
        newcmptable(4) = "EXAMPLE FIRM 04" : newcmptable(5) = "EXAMPLE FIRM 05" : newcmptable(6) = "EXAMPLE FIRM 06"
        newcmptable(7) = "EXAMPLE FIRM 07" : newcmptable(8) = "EXAMPLE FIRM 08" : newcmptable(9) = "EXAMPLE FIRM 09"
        newcmptable(10) = "EXAMPLE FIRM 10" : newcmptable(11) = "EXAMPLE FIRM 11" : newcmptable(12) = "EXAMPLE FIRM 12"
        newcmptable(13) = "EXAMPLE FIRM 13" : newcmptable(14) = "EXAMPLE FIRM 14" : newcmptable(15) = "EXAMPLE FIRM 15"
        newcmptable(16) = "EXAMPLE FIRM 16" : newcmptable(17) = "EXAMPLE FIRM 17" : newcmptable(18) = "EXAMPLE FIRM 18"
        newcmptable(19) = "EXAMPLE FIRM 19" : newcmptable(20) = "EXAMPLE FIRM 20" : newcmptable(21) = "EXAMPLE FIRM 21"
        newcmptable(22) = "EXAMPLE FIRM 22" : newcmptable(23) = "EXAMPLE FIRM 23" : newcmptable(24) = "EXAMPLE FIRM 24"
        newcmptable(25) = "EXAMPLE FIRM 25" : newcmptable(26) = "EXAMPLE FIRM 26" : newcmptable(27) = "EXAMPLE FIRM 27"
        newcmptable(28) = "EXAMPLE FIRM 28" : newcmptable(29) = "EXAMPLE FIRM 29" : newcmptable(30) = "EXAMPLE FIRM 30"
        newcmptable(31) = "EXAMPLE FIRM 31" : newcmptable(32) = "EXAMPLE FIRM 32" : newcmptable(33) = "EXAMPLE FIRM 33"
        newcmptable(34) = "EXAMPLE FIRM 34" : newcmptable(35) = "EXAMPLE FIRM 35" : newcmptable(36) = "EXAMPLE FIRM 36"
        newcmptable(37) = "EXAMPLE FIRM 37" : newcmptable(38) = "EXAMPLE FIRM 38" : newcmptable(39) = "EXAMPLE FIRM 39"
        newcmptable(40) = "EXAMPLE FIRM 40" : newcmptable(41) = "EXAMPLE FIRM 41" : newcmptable(42) = "EXAMPLE FIRM 42"
        newcmptable(43) = "EXAMPLE FIRM 43" : newcmptable(44) = "EXAMPLE FIRM 44" : newcmptable(45) = "EXAMPLE FIRM 45"
        newcmptable(46) = "EXAMPLE FIRM 46" : newcmptable(47) = "EXAMPLE FIRM 47" : newcmptable(48) = "EXAMPLE FIRM 48"
        newcmptable(49) = "EXAMPLE FIRM 49" : newcmptable(50) = "EXAMPLE FIRM 50" : newcmptable(51) = "EXAMPLE FIRM 51"
        newcmptable(52) = "EXAMPLE FIRM 52" : newcmptable(53) = "EXAMPLE FIRM 53" : newcmptable(54) = "EXAMPLE FIRM 54"
        newcmptable(55) = "EXAMPLE FIRM 55" : newcmptable(56) = "EXAMPLE FIRM 56" : newcmptable(57) = "EXAMPLE FIRM 57"
        newcmptable(58) = "EXAMPLE FIRM 58" : newcmptable(59) = "EXAMPLE FIRM 59" : newcmptable(60) = "EXAMPLE FIRM 60"
        newcmptable(61) = "EXAMPLE FIRM 61" : newcmptable(62) = "EXAMPLE FIRM 62" : newcmptable(63) = "EXAMPLE FIRM 63"
        newcmptable(64) = "EXAMPLE FIRM 64" : newcmptable(65) = "EXAMPLE FIRM 65" : newcmptable(66) = "EXAMPLE FIRM 66"
        newcmptable(67) = "EXAMPLE FIRM 67" : newcmptable(68) = "EXAMPLE FIRM 68" : newcmptable(69) = "EXAMPLE FIRM 69"
        newcmptable(70) = "EXAMPLE FIRM 70" : newcmptable(71) = "EXAMPLE FIRM 71" : newcmptable(72) = "EXAMPLE FIRM 72"
        newcmptable(73) = "EXAMPLE FIRM 73" : newcmptable(74) = "EXAMPLE FIRM 74" : newcmptable(75) = "EXAMPLE FIRM 75"
        newcmptable(76) = "EXAMPLE FIRM 76" : newcmptable(77) = "EXAMPLE FIRM 77" : newcmptable(78) = "EXAMPLE FIRM 78"
        newcmptable(79) = "EXAMPLE FIRM 79" : newcmptable(80) = "EXAMPLE FIRM 80" : newcmptable(81) = "EXAMPLE FIRM 81"
        newcmptable(82) = "EXAMPLE FIRM 82" : newcmptable(83) = "EXAMPLE FIRM 83" : newcmptable(84) = "EXAMPLE FIRM 84"
        newcmptable(84) = "EXAMPLE FIRM 85" : newcmptable(85) = "EXAMPLE FIRM 86"


        ' The loop stops at the first slot for which SK_FindString returns True and leaves
        ' FoundAcc holding the last result, so FoundAcc is False only when no slot matched.
        cmpstr = GCompName
        kap = 1
        Do While kap <= 85
            FoundAcc = SK_FindString(newcmptable(kap), cmpstr)
            If FoundAcc = True Then
                Exit Do
            End If
            kap = kap + 1
        Loop
        If FoundAcc = False Then
        End If


        '********************************************************************************************************

        Dim dpd29 As String
        Dim y As Integer
        Dim dtcust, dtcust1, dtbillno, dtbillamt, dp8, dp9, dp10, dp11, dp12, dp13, TAcno, dp1, dtfile3, Dateapp As String

        dpd29 = ""
        ' Each date is written as an Access #MM-dd-yyyy# literal. For example, 31/03/2018
        ' becomes #03-31-2018#.
        dpd29 = "select saledetail.* from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)"
        ' dtpro holds every saledetail row whose invoice falls in the period. One SALE_DTL record
        ' is written per row, so a product on three detail lines yields three records carrying the
        ' same totals.
        dtpro = mpReturnDatatable(dpd29, G_DtoleCon)

        y = 0
        ' The bar runs from 0 to the row count, and each pass sets Value to the index of the row
        ' being written.
        Wait.ProgressBar1.Maximum = dtpro.Rows.Count
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Data..."

        dtcust = "" : dtcust1 = "" : dtbillno = "" : dtbillamt = "" : dp8 = "" : dp9 = "" : dp10 = ""
        dp11 = "" : dp12 = "" : dp13 = "" : TAcno = "" : dp1 = "" : dtfile3 = "" : Dateapp = ""

        Dim sb7 As New StringBuilder
        dtfile3 = "BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType"

        ' DoEvents lets the Wait form repaint its caption and bar before the file copy and the
        ' long loop start.
        Application.DoEvents()

        ' The product totals go into SALE_DTL.dbf, a fresh copy of the ai.dbf template in WArea,
        ' which the zip below picks up with the other *DTL.DBF files.
        FileCopy(WArea & "\ai.dbf", WArea & "\SALE_DTL.dbf")
        ' The folder is opened as a FoxPro 2.5 database through DAO, so each DBF in it is a table.
        ' A dynaset recordset is opened so that AddNew and Update can append records.
        dpd37 = DAODBEngine_definst.Workspaces(0).OpenDatabase(WArea, False, False, "foxpro 2.5;")
        dpd38 = dpd37.OpenRecordset("SALE_DTL", DAO.RecordsetTypeEnum.dbOpenDynaset)
        y = 0
        While y < dtpro.Rows.Count
            Wait.ProgressBar1.Value = y
            dpd38.AddNew()
            ' The product number is converted to an Integer, and every filter below writes it as
            ' LTrim(Str(pa)). Str puts a leading space before a positive number and LTrim removes
            ' it, so 42 becomes "42".
            pa = dtpro.Rows(y)("pno1").ToString
            dtcust = dtpro.Rows(y)("pno1").ToString
            dtcust1 = dtpro.Rows(y)("pno1").ToString
            dtbillno = dtpro.Rows(y)("invno").ToString
            dtbillamt = dtpro.Rows(y)("invdate").ToString
            dp8 = dtpro.Rows(y)("quantity").ToString
            dp9 = dtpro.Rows(y)("freequantity").ToString
            dp10 = dtpro.Rows(y)("rate").ToString
            dp11 = dtpro.Rows(y)("amount").ToString
            dp12 = dtpro.Rows(y)("batchno").ToString
            dp13 = dtpro.Rows(y)("expdate").ToString
            TAcno = dtpro.Rows(y)("pno1").ToString
            dp1 = dtpro.Rows(y)("pno1").ToString
            ' Total billed quantity of this product across all invoices in the period, written to
            ' sale_Qty.
            dtsql4 = "select sum(quantity) as qt1 from saledetail where invno in (select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) and pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql4, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                ' SUM over no matching rows still returns one row whose value is Null, so the Null
                ' check is what turns a product with no sales into 0.
                If Not IsDBNull(dtOrd.Rows(0)("qt1")) Then
                    dpd23 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd23 = 0
                End If
            Else
                dpd23 = 0
            End If
            dpd38.Fields("sale_Qty").Value = dpd23
            dtOrd = New DataTable
            ' Total free quantity for the product in the period, written to bon_qty, with Null or
            ' no row giving 0.
            dtsql5 = "Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql5, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1")) Then
                    dpd26 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd26 = 0
                End If
            Else
                dpd26 = 0
            End If
            dpd38.Fields("bon_qty").Value = dpd26
            dtOrd = New DataTable
            ' The highest discount percentage on any period invoice line for the product goes to
            ' Dis_perc.
            dtsql6 = "Select max(discountper) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql6, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1")) Then
                    dpd25 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd25 = 0
                End If
            Else
                dpd25 = 0
            End If
            dpd38.Fields("Dis_perc").Value = dpd25
            dtOrd = New DataTable
            ' The highest discount amount on any period invoice line for the product goes to
            ' Dis_Amt.
            dtsql7 = "Select max(discount) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql7, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1")) Then
                    dpd20 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd20 = 0
                End If
            Else
                dpd20 = 0
            End If
            dpd38.Fields("Dis_Amt").Value = dpd20
            dtOrd = New DataTable
            ' The highest rate charged for the product in the period goes to Spr_ptr.
            dtsql8 = "Select max(rate) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql8, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1")) Then
                    dpd19 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd19 = 0
                End If
            Else
                dpd19 = 0
            End If
            dpd38.Fields("Spr_ptr").Value = dpd19
            dtOrd = New DataTable
            ' DISTINCT can return several tax names, but only the first row is used, and a missing
            ' name leaves dpd22 empty.
            dtsql9 = "Select distinct taxper from saledetail where invno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql9, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("taxper")) Then
                    dpd22 = dtOrd.Rows(0)("taxper")
                Else
                    dpd22 = ""
                End If
            Else
                dpd22 = ""
            End If
            ' The tax name is looked up from the first record of Mytable70_, and that row's
            ' percent goes to Stax_perc. If no row matches, Find leaves the cursor at EOF, the
            ' field read raises an error, and the statement is skipped.
            Mytable70_.MoveFirst()
            Mytable70_.Find("taxname='" & dpd22 & "'")
            dpd38.Fields("Stax_perc").Value = Mytable70_.Fields("percent").Value
            dtOrd = New DataTable
            '**************************************************Derived Fields *********************************
            dtsql10 = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql10, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1")) Then
                    myqty1 = dtOrd.Rows(0)("qt1").ToString
                Else
                    myqty1 = 0
                End If
            Else
                myqty1 = 0
            End If
            '*************************************************************************************************

            dtOrd = New DataTable
            ' Sales return quantities are filtered by sale invoice numbers dated in the period and
            ' added to the credit quantity. The sum is written to sret_qty, so sret_qty is credit
            ' notes plus sales returns.
            dtsql11 = "Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql11, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    myqty1 = myqty1 + CDbl(dtOrd.Rows(0)("qt1").ToString)
                Else
                    myqty1 = 0
                End If
            Else
                myqty1 = 0
            End If
            dpd38.Fields("sret_qty").Value = myqty1
            dtOrd = New DataTable
            ' From here to the opening-stock calls, the queries collect period debit and purchase
            ' quantities, recorded opening stock, and pre-period purchases, debits, credits plus
            ' returns, sales and free sales into dpd24, dpd14, dpd16, dpd13, dpd3, dpd5, dpd7 and
            ' dpd10. The balances written to the record come from ReturnOpeningStock.
            dtsql12 = "Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql12, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd24 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd24 = 0
                End If
            Else
                dpd24 = 0
            End If
            dtOrd = New DataTable
            dtsql13 = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from purchase where sdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql13, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd14 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd14 = 0
                End If
            Else
                dpd14 = 0
            End If
            dtOrd = New DataTable
            dtsql14 = "Select sum(quantity+quantityfree) As qt1 from prodstockopening where pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql14, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd16 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd16 = 0
                End If
            Else
                dpd16 = 0
            End If
            dtOrd = New DataTable
            ' The pre-period queries use a strict less-than on the widened cdt1, so with cdt1 at
            ' 31/03/2018 they cover transactions up to 30/03/2018.
            dtsql15 = "Select sum(qtybilled+qtyfree) As qt1 from purchasedetail where sno In (Select purchase.sno from  purchase where sdate <#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql15, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd13 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd13 = 0
                End If
            Else
                dpd13 = 0
            End If
            dtOrd = New DataTable
            dtsql16 = "Select sum(quantity+quantityfree) As qt1 from debitdetail where creditno In (Select debit.creditno from debit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql16, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd3 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd3 = 0
                End If
            Else
                dpd3 = 0
            End If
            dtOrd = New DataTable
            dtsql17 = "Select sum(quantity+quantityfree) As qt1 from creditdetail where creditno In (Select credit.creditno from credit where creditdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql17, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd5 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd5 = 0
                End If
            Else
                dpd5 = 0
            End If
            dtOrd = New DataTable
            ' Returns against invoices dated before cdt1 are added to the pre-period credit
            ' quantity already in dpd5.
            dtsql18 = "Select sum(quantity+quantityfree) As qt1 from salesreturndetail where creditno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql18, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd5 = dpd5 + CDbl(dtOrd.Rows(0)("qt1").ToString)
                Else
                    dpd5 = 0
                End If
            Else
                dpd5 = 0
            End If
            dtOrd = New DataTable
            dtsql19 = "Select sum(quantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql19, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd7 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd7 = 0
                End If
            Else
                dpd7 = 0
            End If
            dtOrd = New DataTable
            dtsql20 = "Select sum(freequantity) As qt1 from saledetail where invno In (Select sale.invno from sale where invdate < #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#) And pno1 = " & LTrim(Str(pa))
            dtOrd = mpReturnDatatable(dtsql20, G_DtoleCon)
            If dtOrd.Rows.Count > 0 Then
                If Not IsDBNull(dtOrd.Rows(0)("qt1").ToString) Then
                    dpd10 = dtOrd.Rows(0)("qt1").ToString
                Else
                    dpd10 = 0
                End If
            Else
                dpd10 = 0
            End If
            dpd11 = 0
            dpd12 = 0
            ' The opening balance is the stock at cdt1. The closing balance is read as opening
            ' stock one day after cdt2, and since cdt2 was already moved past the year end, a year
            ' ending 31/03/2019 is measured at 02/04/2019.
            dpd11 = ReturnOpeningStock(pa, cdt1)
            dpd12 = ReturnOpeningStock(pa, cdt2.AddDays(1))
            dpd9 = 0
            dpd8 = 0

            dpd38.Fields("op_bal").Value = dpd11
            dpd38.Fields("cl_bal").Value = dpd12
            ' Each record carries the entered code in acode and the widened period as dd/MM/yyyy
            ' text. Update commits the record before the next row starts.
            dpd38.Fields("acode").Value = WPassword
            dpd38.Fields("from_date").Value = Format(ModuleGlobalMain.cdt1, "dd/MM/yyyy")
            dpd38.Fields("to_date").Value = Format(ModuleGlobalMain.cdt2, "dd/MM/yyyy")
            dpd38.Update()

            y += 1
        End While
        ' The database is closed after the loop, so SALE_DTL.dbf is no longer held open by DAO
        ' when the archive step reads it.
        dpd37.Close()
        MsgBox("Import Completed", MsgBoxStyle.Information, Nothing)

        Dim zip As ZipFile
        Dim i As Integer
        Dim FileName As String

        ' The name joins the last four characters of the code formatted with "0000", the day of
        ' cdt1, the day of cdt2, a dot, the month of cdt1 and the last digit of its year. For the
        ' example period this gives CCCC3101.038, where CCCC is the code part. The name has no
        ' folder, so it resolves against the process's current directory, not WArea.
        FileName = Right(Format(WPassword, "0000"), 4) & Format(ModuleGlobalMain.cdt1, "dd") & Format(ModuleGlobalMain.cdt2, "dd") & "." & Format(ModuleGlobalMain.cdt1, "MM") & Right(LTrim(Str(Format(ModuleGlobalMain.cdt1, "yyyy"))), 1)

        zip = New Ionic.Zip.ZipFile
        ' Every file in WArea matching *DTL.DBF, including the SALE_DTL.dbf just written, is added
        ' at the root of the archive with no folder path.
        For Each fl As String In IO.Directory.GetFiles(ModuleGlobalMain.WArea, "*DTL.DBF")
            zip.AddFile(fl, "")
        Next
        ' The name ends in a month-and-year suffix rather than .zip, so the extension is appended.
        ' The check is case-insensitive because of ToUpper.
        If FileName.ToUpper.Contains(".ZIP") = False Then FileName &= ".zip"
        ' Clearing Err first means the check after Save looks only at an error raised by Save or
        ' Dispose.
        Err.Clear()
        zip.Save(FileName)
        zip.Dispose()
        ' Success is judged by Save raising no error and the file existing after it, so an archive
        ' left from an earlier run with the same name does not count.
        If Err.Number = 0 AndAlso System.IO.File.Exists(FileName) = True Then
            i = 1
        End If

        ' i is zero unless the success check set it to 1, so any failed save reports the backup as
        ' not completed.
        If i <> 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If

        ' The Wait form, whose caption and progress bar were driven during the loop, is closed
        ' only after the backup message has been dismissed.
        Wait.Close()

        Exit Sub


        MsgBox(Err.Description)
        Resume Next

    End Sub

End Module
