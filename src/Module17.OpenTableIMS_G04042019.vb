' Exports sale data for one period into four FoxPro tables named after a user-entered stockist
' code, then packs them with pkzip. The single routine asks for confirmation and the code, records
' the run in Mytable307, copies the p, s, c and m template tables under derived names, and opens
' the copies through DAO as one FoxPro database in WArea. Only if the name in Mytable1000 matches
' an entry of a fixed list does it query the source database db and fill the copies in four
' passes: customers, products, sales with returns, and a second pass over the sale lines. Lookups
' go through the indexed tables Mytable3, Mytable5, Mytable8 and Mytable70, whose Index is set
' before the Seeks that use it. The copies are closed before they are handed to pkzip.
Imports AxMSHierarchicalFlexGridLib
Imports DAO
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.Compatibility
Imports PmsGuidSource
Imports PmsGuidSource.Module1

Partial Module Module17


    ''' <summary>
    ''' Takes no arguments and returns nothing; all input comes from prompts, the module-level
    ''' tables and the names cdt1, cdt2, WArea, FILE and db declared outside this routine, and cdt1
    ''' and cdt2 keep the widened range after it returns.
    ''' </summary>
    Public Sub OpenTableIMS_G04042019()
        ' Any runtime error, such as a failed FileCopy or a table that will not open, is passed
        ' over and execution continues at the next statement, so the routine does not stop on its
        ' own errors; an If whose condition raises an error runs its Then part.
        On Error Resume Next
        Dim stkanp, RestorePath As String
        Dim TargetPath As String
        Dim S As Integer
        Dim pid As String
        Dim g4g44 As String
        ' DefaultButton2 makes No the preselected answer, so pressing Enter leaves without
        ' touching any table or file.
        Dim idx As MsgBoxResult = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If idx = MsgBoxResult.No Then Exit Sub


        Dim npathx As String
        Dim StkCode As String
        Dim CCode As String
        Dim BcCode As String
        Dim StkCodeexp As String


        ' The range is widened by one day on each side: cdt1 is the day before yearfrom and cdt2
        ' the day after yearto. When yearfrom is the first of a month, cdt1 falls in the previous
        ' month, and that earlier month is the one that goes into every file name below.
        cdt1 = Mytable1000.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        Dialog.ShowDialog()
        ' A cdt2 later than the fixed value in this comparison ends the routine here, before any
        ' row or file is written.
        If cdt2 > ("31/07/2019") Then Exit Sub

        npathx = WArea
        ' The first batchno in Mytable307 is only offered as the default answer of the prompt; on
        ' an empty table the prompt starts blank.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            StkCode = Mytable307.Fields("batchno").Value
        End If
        StkCode = InputBox("Enter Stockist Code", , StkCode)
        ' Cancel in the InputBox also returns an empty string, so it exits the same way as a blank
        ' answer.
        If StkCode = "" Then Exit Sub

        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveLast()
        End If
        ' Each run that gets past the prompt appends one Mytable307 row with the code and the
        ' widened range, before the file copies and the party check, so the row stays even when
        ' nothing is imported.
        Mytable307.AddNew()
        Mytable307.Fields("batchno").Value = StkCode
        Mytable307.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307.Update()

        ' Each table name is a one-letter prefix, the code, the two-digit month of cdt1 and the
        ' fourth character of its four-digit year; for code AB12, month 3 and a year ending in 8
        ' this gives pAB12038, sAB12038, cAB12038 and mAB12038. Str puts a leading space before a
        ' positive number, which LTrim removes before Mid picks the year digit.
        StkCodeexp = "p" & StkCode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
        stkanp = "s" & StkCode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)

        CCode = "c" & StkCode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)

        BcCode = "m" & StkCode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)

        ' The template tables p.dbf, s.dbf, c.dbf and m.dbf in WArea are copied over any earlier
        ' file of the same name, so a rerun for the same code and month starts again from the
        ' templates.
        FileCopy(WArea & "\p" & ".dbf", WArea & "\" & StkCodeexp & ".dbf")
        FileCopy(WArea & "\s" & ".dbf", WArea & "\" & stkanp & ".dbf")

        FileCopy(WArea & "\c" & ".dbf", WArea & "\" & CCode & ".dbf")

        FileCopy(WArea & "\m" & ".dbf", WArea & "\" & BcCode & ".dbf")


        Dim db2 As Database
        Dim StkAdb As Recordset
        Dim StkDataDet As Recordset
        Dim StkSer As Recordset
        Dim MCre As Recordset
        ' The WArea folder itself is opened as a FoxPro 2.5 database, in which each .dbf file is a
        ' table, so the copies are opened by their file names without extension; the exclusive and
        ' read-only flags are both off.
        db2 = DAODBEngine_definst.Workspaces(0).OpenDatabase(npathx, False, False, "foxpro 2.5;")
        ' Four dynasets receive the output: the c copy gets customers, the p copy products, the s
        ' copy sales and returns, and the m copy a second pass over the sale lines.
        StkAdb = db2.OpenRecordset(CCode, RecordsetTypeEnum.dbOpenDynaset)
        StkDataDet = db2.OpenRecordset(StkCodeexp, RecordsetTypeEnum.dbOpenDynaset)
        StkSer = db2.OpenRecordset(stkanp, RecordsetTypeEnum.dbOpenDynaset)
        MCre = db2.OpenRecordset(BcCode, RecordsetTypeEnum.dbOpenDynaset)
        Dim Partyarr() As Object
        Dim Territory As String = Mytable1000.Fields("name").Value
        Dim pcks As Boolean

        ' Slots 1 to 87 are filled and searched; slot 0 and slots 88 to 200 stay Nothing and are
        ' never read.
        ReDim Partyarr(200)

        Partyarr(1) = ("SAMPLE PARTY 01")
        Partyarr(2) = ("SAMPLE PARTY 02")
        Partyarr(3) = ("SAMPLE PARTY 03")
        Partyarr(4) = ("SAMPLE PARTY 04")
        Partyarr(5) = ("SAMPLE PARTY 05")
        Partyarr(6) = ("SAMPLE PARTY 06")
        Partyarr(7) = ("SAMPLE PARTY 07")
        Partyarr(8) = ("SAMPLE PARTY 08")
        Partyarr(9) = ("SAMPLE PARTY 09")
        Partyarr(10) = ("SAMPLE PARTY 10")
        Partyarr(11) = ("SAMPLE PARTY 11")
        Partyarr(12) = ("SAMPLE PARTY 12")

        Partyarr(13) = ("SAMPLE PARTY 13")
        Partyarr(14) = ("SAMPLE PARTY 14")
        Partyarr(15) = ("SAMPLE PARTY 15")
        Partyarr(16) = ("SAMPLE PARTY 16")
        Partyarr(17) = ("SAMPLE PARTY 17")
        Partyarr(18) = ("SAMPLE PARTY 18")

        Partyarr(19) = ("SAMPLE PARTY 19")
        Partyarr(20) = ("SAMPLE PARTY 20")
        Partyarr(21) = ("SAMPLE PARTY 21")
        Partyarr(22) = ("SAMPLE PARTY 22")
        Partyarr(23) = ("SAMPLE PARTY 23")
        Partyarr(24) = ("SAMPLE PARTY 24")
        Partyarr(25) = ("SAMPLE PARTY 25")
        Partyarr(26) = ("SAMPLE PARTY 26")
        Partyarr(27) = ("SAMPLE PARTY 27")
        Partyarr(28) = ("SAMPLE PARTY 28")
        Partyarr(29) = ("SAMPLE PARTY 29")
        Partyarr(30) = ("SAMPLE PARTY 30")
        Partyarr(31) = ("SAMPLE PARTY 31")
        Partyarr(32) = ("SAMPLE PARTY 32")
        Partyarr(33) = ("SAMPLE PARTY 33")
        Partyarr(34) = ("SAMPLE PARTY 34")
        Partyarr(35) = ("SAMPLE PARTY 35")

        Partyarr(36) = ("SAMPLE PARTY 36")
        Partyarr(37) = ("SAMPLE PARTY 37")
        Partyarr(38) = ("SAMPLE PARTY 38")
        Partyarr(39) = ("SAMPLE PARTY 39")
        Partyarr(40) = ("SAMPLE PARTY 40")
        Partyarr(41) = ("SAMPLE PARTY 41")
        Partyarr(42) = ("SAMPLE PARTY 42")
        Partyarr(43) = ("SAMPLE PARTY 43")

        Partyarr(44) = ("SAMPLE PARTY 44")
        Partyarr(45) = ("SAMPLE PARTY 45")
        Partyarr(46) = ("SAMPLE PARTY 46")
        Partyarr(47) = ("SAMPLE PARTY 47")
        Partyarr(48) = ("SAMPLE PARTY 48")
        Partyarr(49) = ("SAMPLE PARTY 49")
        Partyarr(50) = ("SAMPLE PARTY 50")
        Partyarr(51) = ("SAMPLE PARTY 51")
        Partyarr(52) = ("SAMPLE PARTY 52")
        Partyarr(53) = ("SAMPLE PARTY 53")
        Partyarr(54) = ("SAMPLE PARTY 54")
        Partyarr(55) = ("SAMPLE PARTY 55")
        Partyarr(56) = ("SAMPLE PARTY 56")

        Partyarr(57) = ("SAMPLE PARTY 57")

        Partyarr(58) = ("SAMPLE PARTY 58")
        Partyarr(59) = ("SAMPLE PARTY 59")

        Partyarr(60) = ("SAMPLE PARTY 60")
        Partyarr(61) = ("SAMPLE PARTY 61")

        Partyarr(62) = ("SAMPLE PARTY 62")
        Partyarr(63) = ("SAMPLE PARTY 63")
        Partyarr(64) = ("SAMPLE PARTY 64")
        Partyarr(65) = ("SAMPLE PARTY 65")
        Partyarr(66) = ("SAMPLE PARTY 66")
        Partyarr(67) = ("SAMPLE PARTY 67")
        Partyarr(68) = ("SAMPLE PARTY 68")
        Partyarr(69) = ("SAMPLE PARTY 69")
        Partyarr(70) = ("SAMPLE PARTY 70")
        Partyarr(71) = ("SAMPLE PARTY 71")
        Partyarr(72) = ("SAMPLE PARTY 72")
        Partyarr(73) = ("SAMPLE PARTY 73")
        Partyarr(74) = ("SAMPLE PARTY 74")
        Partyarr(75) = ("SAMPLE PARTY 75")
        Partyarr(76) = ("SAMPLE PARTY 76")
        Partyarr(77) = ("SAMPLE PARTY 77")
        Partyarr(78) = ("SAMPLE PARTY 78")
        Partyarr(79) = ("SAMPLE PARTY 79")
        Partyarr(80) = ("SAMPLE PARTY 80")
        Partyarr(81) = ("SAMPLE PARTY 81")
        Partyarr(82) = ("SAMPLE PARTY 82")
        Partyarr(83) = ("SAMPLE PARTY 83")
        Partyarr(84) = ("SAMPLE PARTY 84")
        Partyarr(85) = ("SAMPLE PARTY 85")
        Partyarr(86) = ("SAMPLE PARTY 86")
        Partyarr(87) = ("SAMPLE PARTY 87")

        ' no need to import if party name not found
        pid = Territory
        ' The search stops at the first entry for which SK_FindString returns True against the
        ' Mytable1000 name, leaving pcks True; if no entry matches, pcks keeps the False from its
        ' last call.
        For S = 1 To 87
            pcks = SK_FindString(Partyarr(S), pid)
            If pcks Then Exit For
        Next
        If pcks Then
            Dim MdbPartySale As Recordset

            ' All four source queries use the widened cdt1 to cdt2 range with BETWEEN, which
            ' includes both ends, and write the dates as #MM-dd-yyyy# literals, the month-first
            ' order Jet reads regardless of regional settings. This one picks each party that has
            ' at least one sale invoice in the range, once per party.
            MdbPartySale = db.OpenRecordset("select party.* from " & FILE & ".party " & _
           "where pcode in (select sale.pcode from " & FILE & ".sale " & _
           "where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and " & _
           "#" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)


            Dim MdbZone As Recordset
            ' Products that appear on at least one sale line of an invoice in the range, each
            ' product once.
            MdbZone = db.OpenRecordset("select product.* from " & FILE & ".product " & _
           "where pno1 in (select saledetail.pno1 from " & FILE & ".saledetail " & _
           "where invno in (select sale.invno from " & FILE & ".sale " & _
           "where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and " & _
           "#" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))", RecordsetTypeEnum.dbOpenDynaset)

            Dim MdbBrand As Recordset
            ' Every sale line of the invoices in the range; this recordset is walked twice, first
            ' for the s copy and then for the m copy.
            MdbBrand = db.OpenRecordset("select saledetail.* from " & FILE & ".saledetail " & _
            "where invno in (select sale.invno from " & FILE & ".sale " & _
            "where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and " & _
            "#" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)

            Dim MdbBrandcreditDetail As Recordset
            ' Every credit line whose credit note date is in the range; these become the returns
            ' in the s copy.
            MdbBrandcreditDetail = db.OpenRecordset("select creditdetail.* from " & FILE & ".creditdetail " & _
            "where creditno in (select credit.creditno from " & FILE & ".credit " & _
            "where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and " & _
            "#" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)

            ' Only non-empty recordsets are moved, since MoveFirst on an empty one raises an
            ' error.
            If MdbPartySale.RecordCount > 0 Then MdbPartySale.MoveFirst()
            If MdbZone.RecordCount > 0 Then MdbZone.MoveFirst()
            If MdbBrand.RecordCount > 0 Then MdbBrand.MoveFirst()
            Wait.Show()

            ' Each pass resets the bar to its own RecordCount + 1 and sets Value from
            ' AbsolutePosition, which counts from zero, so the current record's position drives
            ' the bar.
            Wait.ProgressBar1.Maximum = MdbPartySale.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0

            Wait.Command1.Text = "Inserting Parties..."

            While Not MdbPartySale.EOF
                Wait.ProgressBar1.Value = MdbPartySale.AbsolutePosition
                StkAdb.AddNew()
                StkAdb.Fields("STK_CODE").Value = StkCode
                ' Str plus LTrim turn the numeric pcode into text without the leading space Str
                ' adds, so pcode 45 is stored as 45.
                StkAdb.Fields("CUST_CODE").Value = LTrim(Str(MdbPartySale.Fields("pcode").Value))
                ' Mid keeps at most the first 30 characters of the party name.
                StkAdb.Fields("CUST_NAME").Value = Mid(MdbPartySale.Fields("pname").Value, 1, 30)
                StkAdb.Fields("CUST_ADD").Value = MdbPartySale.Fields("address1").Value
                StkAdb.Fields("cust_add1").Value = MdbPartySale.Fields("address2").Value
                StkAdb.Fields("city").Value = MdbPartySale.Fields("city").Value
                StkAdb.Fields("state").Value = MdbPartySale.Fields("state").Value
                StkAdb.Fields("zip").Value = MdbPartySale.Fields("pincode").Value
                StkAdb.Fields("tel").Value = MdbPartySale.Fields("phone1").Value
                StkAdb.Update()
                MdbPartySale.MoveNext()
            End While

            Wait.ProgressBar1.Maximum = MdbZone.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0

            Wait.Command1.Text = "Inserting Products..."
            ' Party1 is the index the company Seek below relies on; it is set once, before the
            ' loop, and is still in force for the m pass.
            Mytable3.Index = "Party1"

            While Not MdbZone.EOF
                Wait.ProgressBar1.Value = MdbZone.AbsolutePosition
                StkDataDet.AddNew()
                StkDataDet.Fields("STK_CODE").Value = StkCode
                StkDataDet.Fields("comp_CODE").Value = LTrim(Str(MdbZone.Fields("company").Value))

                ' The product's company number is looked up in Mytable3, and that record's pname
                ' is copied as the company name.
                Mytable3.Seek("=", MdbZone.Fields("company").Value)
                StkDataDet.Fields("comp_NAME").Value = Mytable3.Fields("pname").Value

                StkDataDet.Fields("prod_code").Value = LTrim(Str(MdbZone.Fields("pno1").Value))
                StkDataDet.Fields("prod_name").Value = MdbZone.Fields("pname").Value
                ' Pack size is the two pack numbers joined by a lower-case x, so pack1 10 and
                ' pack2 15 give 10x15; the m pass below joins them with an upper-case X.
                StkDataDet.Fields("pack_name").Value = LTrim(Str(MdbZone.Fields("pack1").Value)) & "x" & LTrim(Str(MdbZone.Fields("pack2").Value))
                Dim xa As Recordset

                ' A new recordset per product lists that product's stock rows by pno2, highest
                ' first, so the price is the mrp of the row with the largest pno2; with no stock
                ' row the product's own mrp is used.
                xa = db.OpenRecordset("select stock.mrp from  " & FILE & ".stock where pno1 = " & LTrim(Str(MdbZone.Fields("pno1").Value)) & " order by pno2 desc", RecordsetTypeEnum.dbOpenDynaset)
                If xa.RecordCount > 0 Then
                    xa.MoveFirst()
                    StkDataDet.Fields("price").Value = xa.Fields("mrp").Value
                Else
                    StkDataDet.Fields("price").Value = MdbZone.Fields("mrp").Value
                End If
                StkDataDet.Update()
                MdbZone.MoveNext()
            End While


            Wait.ProgressBar1.Maximum = MdbBrand.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0


            Wait.Command1.Text = "Inserting Sales..."
            ' sale1 lets Seek find the invoice header by invno for customer and date, and taxplan1
            ' lets Seek find the tax plan by the line's taxper for its percent.
            Mytable5.Index = "sale1"
            Mytable70.Index = "taxplan1"
            While Not MdbBrand.EOF
                Wait.ProgressBar1.Value = MdbBrand.AbsolutePosition

                StkSer.AddNew()
                StkSer.Fields("STK_CODE").Value = StkCode
                Mytable5.Seek("=", MdbBrand.Fields("invno").Value)
                StkSer.Fields("cust_CODE").Value = LTrim(Str(Mytable5.Fields("pcode").Value))
                StkSer.Fields("prod_CODE").Value = LTrim(Str(MdbBrand.Fields("pNO1").Value))
                ' Transaction dates get a two-digit year here, while the m table gets four digits;
                ' expiry keeps only month and four-digit year.
                StkSer.Fields("tran_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yy")
                StkSer.Fields("Inv_Num").Value = MdbBrand.Fields("invno").Value
                StkSer.Fields("Batch_Num").Value = MdbBrand.Fields("batchno").Value
                StkSer.Fields("exp_date").Value = Format(MdbBrand.Fields("expdate").Value, "MM/yyyy")
                StkSer.Fields("Qty").Value = MdbBrand.Fields("quantity").Value
                StkSer.Fields("Free_units").Value = MdbBrand.Fields("freequantity").Value
                StkSer.Fields("Discounts").Value = MdbBrand.Fields("discountper").Value
                StkSer.Fields("Sale_price").Value = MdbBrand.Fields("rate").Value
                Mytable70.Seek("=", MdbBrand.Fields("taxper").Value)
                StkSer.Fields("Sale_Tax").Value = Mytable70.Fields("percent").Value
                ' SO marks a sale line; returns written to the same table below get SR, which is
                ' how the two kinds are told apart.
                StkSer.Fields("Tran_type").Value = "SO"
                StkSer.Update()

                MdbBrand.MoveNext()

            End While

            'Credit Note
            Wait.ProgressBar1.Maximum = MdbBrandcreditDetail.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0

            Wait.Command1.Text = "Inserting Sales Return..."

            ' A freshly opened DAO dynaset already stands on its first row, so this loop reads
            ' every credit line without a MoveFirst.
            While Not MdbBrandcreditDetail.EOF
                Wait.ProgressBar1.Value = MdbBrandcreditDetail.AbsolutePosition

                StkSer.AddNew()
                StkSer.Fields("STK_CODE").Value = StkCode
                ' Customer and date come from the sale invoice that the return names in RetInvno,
                ' less a "SALE-" prefix, looked up through the sale1 index.
                Mytable5.Seek("=", Replace(UCase(MdbBrandcreditDetail.Fields("RetInvno").Value & ""), "SALE-", ""))
                StkSer.Fields("cust_CODE").Value = LTrim(Str(Mytable5.Fields("pcode").Value))
                StkSer.Fields("prod_CODE").Value = LTrim(Str(MdbBrandcreditDetail.Fields("pNO1").Value))
                StkSer.Fields("tran_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yy")
                ' The credit number, not the original invoice number, goes into Inv_Num, while
                ' customer and date come from the original invoice found above; free units come
                ' from quantityfree, price from rate1 and tax from the line's taxtype through the
                ' same taxplan1 index.
                StkSer.Fields("Inv_Num").Value = MdbBrandcreditDetail.Fields("creditno").Value
                StkSer.Fields("Batch_Num").Value = MdbBrandcreditDetail.Fields("batchno").Value
                StkSer.Fields("exp_date").Value = Format(MdbBrandcreditDetail.Fields("expdate").Value, "MM/yyyy")
                StkSer.Fields("Qty").Value = MdbBrandcreditDetail.Fields("quantity").Value
                StkSer.Fields("Free_units").Value = MdbBrandcreditDetail.Fields("quantityfree").Value
                StkSer.Fields("Discounts").Value = MdbBrandcreditDetail.Fields("discountper").Value
                StkSer.Fields("Sale_price").Value = MdbBrandcreditDetail.Fields("rate1").Value
                Mytable70.Seek("=", MdbBrandcreditDetail.Fields("taxtype").Value)
                StkSer.Fields("Sale_Tax").Value = Mytable70.Fields("percent").Value
                StkSer.Fields("Tran_type").Value = "SR"
                StkSer.Update()

                MdbBrandcreditDetail.MoveNext()

            End While


            ' MdbBrand is at EOF after the sales pass, so it is rewound to read the same sale
            ' lines again for the m copy.
            If MdbBrand.RecordCount > 0 Then MdbBrand.MoveFirst()
            Wait.ProgressBar1.Maximum = MdbBrand.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0

            Wait.Command1.Text = "Inserting M Sales..."
            Mytable5.Index = "sale1"
            Mytable70.Index = "taxplan1"
            ' product1 lets Seek find the product by pNO1 for name, pack and company; Mytable3
            ' still uses the Party1 index set in the product pass, so this pass depends on that
            ' pass having run first.
            Mytable8.Index = "product1"
            While Not MdbBrand.EOF
                Wait.ProgressBar1.Value = MdbBrand.AbsolutePosition

                MCre.AddNew()

                MCre.Fields("STK_CODE").Value = StkCode
                MCre.Fields("Inv_No").Value = MdbBrand.Fields("invno").Value
                Mytable5.Seek("=", MdbBrand.Fields("invno").Value)
                MCre.Fields("inv_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yyyy")

                MCre.Fields("prod_CODE").Value = LTrim(Str(MdbBrand.Fields("pNO1").Value))
                Mytable8.Seek("=", MdbBrand.Fields("pNO1").Value)
                MCre.Fields("prod_name").Value = Mytable8.Fields("pname").Value
                MCre.Fields("pack_size").Value = LTrim(Str(Mytable8.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8.Fields("pack2").Value))

                Mytable3.Seek("=", Mytable8.Fields("company").Value)
                MCre.Fields("comp_name").Value = Mytable3.Fields("pname").Value
                MCre.Fields("comp_code").Value = Mytable3.Fields("pcode").Value

                MCre.Fields("BatchNum").Value = MdbBrand.Fields("batchno").Value
                MCre.Fields("expdate").Value = Format(MdbBrand.Fields("expdate").Value, "MM/yyyy")
                Dim StkAdb1 As Recordset
                ' The purchase rate comes from the stock row with the same product and batch;
                ' single quotes in the batch number are doubled so the SQL string literal stays
                ' intact, and the first matching row is used if several match.
                StkAdb1 = db.OpenRecordset("select stock.purchaserate from " & FILE & ".stock where pno1=" & LTrim(Str(MdbBrand.Fields("pNO1").Value)) & " and batchno='" & Replace(MdbBrand.Fields("batchno").Value & "", "'", "''") & "'", RecordsetTypeEnum.dbOpenDynaset)
                MCre.Fields("pts").Value = StkAdb1.Fields("purchaserate").Value

                MCre.Fields("ptr").Value = MdbBrand.Fields("rate").Value
                MCre.Fields("mrp").Value = MdbBrand.Fields("mrp").Value
                Mytable70.Seek("=", MdbBrand.Fields("taxper").Value)
                ' Only taxonrate 3 marks the MRP as including VAT; every other value gives N, and
                ' ptr_incvat is N in both branches.
                If Mytable70.Fields("taxonrate").Value = 3 Then
                    MCre.Fields("mrp_incvat").Value = "Y"
                    MCre.Fields("ptr_incvat").Value = "N"
                Else
                    MCre.Fields("mrp_incvat").Value = "N"
                    MCre.Fields("ptr_incvat").Value = "N"
                End If
                MCre.Fields("vat_value").Value = Mytable70.Fields("percent").Value

                MCre.Update()

                MdbBrand.MoveNext()

            End While


            ' The copies are closed before pkzip reads them; all four recordsets belong to db2 and
            ' are closed with it.
            db2.Close()


            ' An empty answer, including Cancel, puts the archive in WArea; otherwise the text is
            ' used as the folder exactly as typed.
            RestorePath = InputBox("Enter Target ")
            If RestorePath = "" Then
                TargetPath = WArea
            Else
                TargetPath = RestorePath
            End If

            ' The archive path is the folder plus the same code without a prefix letter, for
            ' example AB12038 in the chosen folder.
            g4g44 = TargetPath & "\" & StkCode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
            Dim StkAex1 As String
            ' These recomputed names equal the ones built before the copies, as StkCode and cdt1
            ' have not changed since.
            StkCodeexp = "p" & StkCode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)
            stkanp = "s" & StkCode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)

            CCode = "c" & StkCode & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1)


            ' The pkzip arguments are the quoted archive path and a quoted file pattern in which ?
            ' stands for exactly one character, so WArea\?AB12038.dbf takes in the p, s, c and m
            ' copies together, along with any other one-letter-prefixed file of that name.
            StkAex1 = Chr(34) & g4g44 & Chr(34) & "  " & Chr(34) & WArea & "\" & "?" & LTrim(StkCode) & LTrim(Format(Month(cdt1), "00")) & Mid(LTrim(Str(Year(cdt1))), 4, 1) & ".dbf" & Chr(34)

            Dim RetValx1 As Integer = -1
            RetValx1 = RunWAreaProgram("pkzip", StkAex1)

            ' pkzip is waited for, and only an exit code of zero counts as a written archive.
            If RetValx1 = 0 Then
                MsgBox("!! Back Up Completed !!")
            Else
                MsgBox("!! Back Up Not Completed !!")
            End If


            ' Import Completed is shown whatever pkzip returned, after which the progress form is
            ' closed.
            MsgBox("Import Completed", MsgBoxStyle.Information)
            Wait.Close()
            Exit Sub
40:         MsgBox(Err.Description)
            Resume Next
        Else
            ' When no list entry matched, only the FoxPro connection is closed; the Mytable307 row
            ' and the four template copies made earlier stay in WArea.
            db2.Close()
        End If

    End Sub


End Module
