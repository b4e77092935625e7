' Exports one period's sales data for a stockist into FoxPro DBF files and then zips them. After
' the user confirms, the period comes from Mytable1000 and the stockist code from the user, with
' Mytable307 supplying the default. The run continues only when the company name matches ARR(1).
' Template files p, s, c and m in WArea are copied to names built from the stockist and period,
' opened through a second DAO database, and filled in passes from queries on the main db:
' customers, products, sales plus sales returns, and a master of sale lines. The keyed tables
' Mytable3, Mytable5, Mytable8 and Mytable70 are positioned by Seek for lookups inside the passes,
' and pkzip then packs the copied files.
Imports DAO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module Module17

#Region "Export SFA Data"
    '-----------------------------------------------------------export SFA data
    Public Sub OpenTableIMSLock()

        ' A statement that fails is skipped and execution goes on with the next one. So a Seek
        ' that finds no row does not stop the export; the target field whose read failed can
        ' simply be left unset.
        On Error Resume Next
        Dim MYFILE As Object
        Dim pres As Object
        Dim stkcode As Object
        Dim prodfile, salefile, custfile, mastfile As Object
        Dim fname As Object
        Dim NM, compname As Object
        Dim deex, found As Object
        ' Holds the names the company must match; only ARR(1) is filled and the search loop reads
        ' only that entry.
        Dim ARR(200)
        Dim db1 As DAO.Database
        Dim mytable200, mytable201, mytable202, mytable210, mytable211, mytable212, mytable140 As Recordset
        Dim mytable203, mytable10, mytable141 As Object
        Dim target, dirname, zipname, ret As Object

        MYFILE = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If MYFILE = MsgBoxResult.No Then Exit Sub

        ' yearfrom is read as an OLE Automation date number and moved back one day, and yearto is
        ' moved forward one day. The inclusive "between" filters below therefore take in one extra
        ' day on each side of the year.
        cdt1 = Date.FromOADate(Mytable1000.Fields("yearfrom").Value - 1)
        cdt2 = CDate(Mytable1000.Fields("yearto").Value + 1)
        ' The Dialog form is shown modally first. The run then stops if cdt2 is later than the
        ' fixed cutoff.
        VB6.ShowForm(Dialog, 1) : If cdt2 > "31/07/2012" Then Exit Sub

        pres = WArea

        ' The batchno of the first Mytable307 row becomes the default shown in the stockist
        ' prompt.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            stkcode = Mytable307.Fields("batchno").Value
        End If

        stkcode = InputBox("Enter Stockist Code", "", stkcode)
        If stkcode = "" Then Exit Sub

        ' A row recording the stockist code and the period as dd/MM/yyyy text is appended here.
        ' This happens before the company check, so the row stays even when that check ends the
        ' run.
        If Mytable307.RecordCount > 0 Then Mytable307.MoveLast(0)
        Mytable307.AddNew()
        Mytable307.Fields("batchno").Value = stkcode
        Mytable307.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307.Update(1, False)

        ' Each name is a prefix letter, the stockist code, a two-digit month and the last digit of
        ' the year. Str puts a leading space before a positive number, which LTrim removes, so
        ' Mid(...,4,1) takes the fourth digit of the year. For example, code AB12 in month 3 of a
        ' year ending in 7 gives pAB12037.
        prodfile = "p" + stkcode + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1)
        salefile = "s" + stkcode + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1)
        custfile = "c" + stkcode + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1)
        mastfile = "m" + stkcode + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1)

        ' Reads the company name from the first row of the company table in the FILE database.
        fname = db.OpenRecordset("select company.* from " & FILE & ".company", RecordsetTypeEnum.dbOpenDynaset)
        NM = fname.Fields("name").Value

        ARR(1) = "MULTINATIONAL DRUG DISTRIBUTOR"

        compname = NM

        ' The loop covers only ARR(1). found stays True only if SK_FindString reports a match, and
        ' otherwise the sub ends before any file is copied.
        For deex = 1 To 1
            found = SK_FindString(ARR(deex), compname)
            If found = True Then
                Exit For
            End If
        Next

        If found = False Then Exit Sub

        ' The empty templates are copied before db1 opens them by the new names. The later
        ' OpenRecordset calls depend on these copies existing.
        FileCopy(WArea & "\" & "p.dbf", WArea & "\" + prodfile + ".dbf")
        FileCopy(WArea & "\" & "s.dbf", WArea & "\" + salefile + ".dbf")
        FileCopy(WArea & "\" & "c.dbf", WArea & "\" + custfile + ".dbf")
        FileCopy(WArea & "\" & "m.dbf", WArea & "\" + mastfile + ".dbf")

        ' pres holds WArea, so the FoxPro 2.5 database is the WArea directory, and each table name
        ' passed to OpenRecordset is a DBF file in it.
        db1 = DAODBEngine_definst.Workspaces(0).OpenDatabase(pres, False, False, "foxpro 2.5;")
        mytable200 = db1.OpenRecordset(CStr(custfile), RecordsetTypeEnum.dbOpenDynaset)
        mytable201 = db1.OpenRecordset(CStr(prodfile), RecordsetTypeEnum.dbOpenDynaset)
        mytable202 = db1.OpenRecordset(CStr(salefile), RecordsetTypeEnum.dbOpenDynaset)
        mytable203 = db1.OpenRecordset(CStr(mastfile), RecordsetTypeEnum.dbOpenDynaset)

        ' Jet date literals between # signs are built as MM-dd-yyyy so the month is read first.
        ' This query keeps only parties with at least one sale dated in the window.
        mytable210 = db.OpenRecordset("select party.* from " & FILE & ".party where pcode in (select sale.pcode from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)
        ' Products are kept when some saledetail line of an invoice dated in the window refers to
        ' them.
        mytable211 = db.OpenRecordset("select product.* from " & FILE & ".product where pno1 in (select saledetail.pno1 from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#))", RecordsetTypeEnum.dbOpenDynaset)
        mytable212 = db.OpenRecordset("select saledetail.* from " & FILE & ".saledetail where invno in (select sale.invno from " & FILE & ".sale where invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)

        ' Credit lines are taken from credits dated in the window; this recordset feeds the
        ' sales-return pass.
        mytable10 = db.OpenRecordset("select creditdetail.* from " & FILE & ".creditdetail where creditno in (select credit.creditno from " & FILE & ".credit where creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#)", RecordsetTypeEnum.dbOpenDynaset)

        If mytable210.RecordCount > 0 Then mytable210.MoveFirst()
        If mytable211.RecordCount > 0 Then mytable211.MoveFirst()
        If mytable212.RecordCount > 0 Then mytable212.MoveFirst()

        Wait.Show()
        ' The maximum is the record count plus one, so the zero-based AbsolutePosition fits inside
        ' the bar's range.
        Wait.ProgressBar1.Maximum = mytable210.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Parties..."
        Do While mytable210.EOF = False
            Wait.ProgressBar1.Value = mytable210.AbsolutePosition
            mytable200.AddNew()
            mytable200.Fields("STK_CODE").Value = stkcode
            ' Numeric codes go through Str and LTrim so that they are written as text without the
            ' sign space. The name is cut to its first 30 characters.
            mytable200.Fields("CUST_CODE").Value = LTrim(Str(mytable210.Fields("pcode").Value))
            mytable200.Fields("CUST_NAME").Value = Mid(mytable210.Fields("pname").Value, 1, 30)
            mytable200.Fields("CUST_ADD").Value = mytable210.Fields("address1").Value
            mytable200.Fields("cust_add1").Value = mytable210.Fields("address2").Value
            mytable200.Fields("city").Value = mytable210.Fields("city").Value
            mytable200.Fields("state").Value = mytable210.Fields("state").Value

            mytable200.Fields("zip").Value = mytable210.Fields("pincode").Value
            mytable200.Fields("tel").Value = mytable210.Fields("phone1").Value

            mytable200.Update(1, False)
            mytable210.MoveNext()
        Loop

        Wait.ProgressBar1.Maximum = mytable211.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."

        ' Mytable3 is searched on its Party1 index by company code. The company name therefore
        ' comes from the same table that holds party names.
        Mytable3.Index = "Party1"

        Do While mytable211.EOF = False
            Wait.ProgressBar1.Value = mytable211.AbsolutePosition
            mytable201.AddNew()
            mytable201.Fields("STK_CODE").Value = stkcode
            mytable201.Fields("comp_CODE").Value = LTrim(Str(mytable211.Fields("company").Value))

            Mytable3.Seek("=", mytable211.Fields("company").Value)

            mytable201.Fields("comp_NAME").Value = Mytable3.Fields("pname").Value
            mytable201.Fields("prod_code").Value = LTrim(Str(mytable211.Fields("pno1").Value))

            mytable201.Fields("prod_name").Value = mytable211.Fields("pname").Value
            mytable201.Fields("pack_name").Value = LTrim(Str(mytable211.Fields("pack1").Value)) & "x" & LTrim(Str(mytable211.Fields("pack2").Value))

            ' The stock rows of the product are sorted by pno2 descending, so the first row gives
            ' the MRP of the highest pno2. When there is no stock row, the product's own mrp is
            ' used.
            mytable140 = db.OpenRecordset("select stock.mrp from  " & FILE & ".stock where pno1 = " & LTrim(Str(mytable211.Fields("pno1").Value)) & " order by pno2 desc", RecordsetTypeEnum.dbOpenDynaset)

            If mytable140.RecordCount > 0 Then
                mytable140.MoveFirst()
                mytable201.Fields("price").Value = mytable140.Fields("mrp").Value
            Else
                mytable201.Fields("price").Value = mytable211.Fields("mrp").Value
            End If

            mytable201.Update(1, False)

            mytable211.MoveNext()
        Loop

        Wait.ProgressBar1.Maximum = mytable212.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales..."

        ' Mytable5 is searched by invoice number for the sale header, and Mytable70 by tax code
        ' for the tax rate.
        Mytable5.Index = "sale1"
        Mytable70.Index = "taxplan1"

        Do While mytable212.EOF = False
            Wait.ProgressBar1.Value = mytable212.AbsolutePosition
            mytable202.AddNew()
            mytable202.Fields("STK_CODE").Value = stkcode

            ' Customer and invoice date are not in the detail line; they come from the sale header
            ' found here.
            Mytable5.Seek("=", mytable212.Fields("invno").Value)
            mytable202.Fields("cust_CODE").Value = LTrim(Str(Mytable5.Fields("pcode").Value))

            mytable202.Fields("prod_CODE").Value = LTrim(Str(mytable212.Fields("pNO1").Value))


            mytable202.Fields("tran_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yy")

            mytable202.Fields("Inv_Num").Value = mytable212.Fields("invno").Value

            mytable202.Fields("Batch_Num").Value = mytable212.Fields("batchno").Value

            mytable202.Fields("exp_date").Value = Format(mytable212.Fields("expdate").Value, "MM/yyyy")

            mytable202.Fields("Qty").Value = mytable212.Fields("quantity").Value
            mytable202.Fields("Free_units").Value = mytable212.Fields("freequantity").Value
            mytable202.Fields("Discounts").Value = mytable212.Fields("discountper").Value

            mytable202.Fields("Sale_price").Value = mytable212.Fields("rate").Value

            ' taxper in the line is a key into the tax plan table, and the percentage written out
            ' is that plan's percent field.
            Mytable70.Seek("=", mytable212.Fields("taxper").Value)

            mytable202.Fields("Sale_Tax").Value = Mytable70.Fields("percent").Value
            ' Sales are marked SO and returns SR. Both go into the same sale file.
            mytable202.Fields("Tran_type").Value = "SO"


            mytable202.Update(1, False)
            mytable212.MoveNext()
        Loop

        Wait.ProgressBar1.Maximum = mytable10.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Return..."

        Do While mytable10.EOF = False
            Wait.ProgressBar1.Value = mytable10.AbsolutePosition
            mytable202.AddNew()
            mytable202.Fields("STK_CODE").Value = stkcode
            ' Customer and date for a return come from the Mytable5 row whose sale1 key matches
            ' the invoice the return names in RetInvno, less a "SALE-" prefix.
            Mytable5.Seek("=", Replace(UCase(mytable10.Fields("RetInvno").Value & ""), "SALE-", ""))

            mytable202.Fields("cust_CODE").Value = LTrim(Str(Mytable5.Fields("pcode").Value))

            mytable202.Fields("prod_CODE").Value = LTrim(Str(mytable10.Fields("pNO1").Value))


            mytable202.Fields("tran_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yy")

            ' For a return, Inv_Num holds the credit note number, while tran_date is the date of
            ' the invoice it refers to.
            mytable202.Fields("Inv_Num").Value = mytable10.Fields("creditno").Value

            mytable202.Fields("Batch_Num").Value = mytable10.Fields("batchno").Value

            mytable202.Fields("exp_date").Value = Format(mytable10.Fields("expdate").Value, "MM/yyyy")


            mytable202.Fields("Qty").Value = mytable10.Fields("quantity").Value
            mytable202.Fields("Free_units").Value = mytable10.Fields("quantityfree").Value
            mytable202.Fields("Discounts").Value = mytable10.Fields("discountper").Value

            mytable202.Fields("Sale_price").Value = mytable10.Fields("rate1").Value
            ' Returns look up the tax plan by their taxtype field.
            Mytable70.Seek("=", mytable10.Fields("taxtype").Value)

            mytable202.Fields("Sale_Tax").Value = Mytable70.Fields("percent").Value
            mytable202.Fields("Tran_type").Value = "SR"


            mytable202.Update(1, False)
            mytable10.MoveNext()

        Loop

        ' The sales pass left mytable212 at EOF. It is moved back to the first row so the same
        ' lines can be walked again for the master file.
        If mytable212.RecordCount > 0 Then mytable212.MoveFirst()

        Wait.ProgressBar1.Maximum = mytable212.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting M Sales..."

        Mytable5.Index = "sale1"

        Mytable70.Index = "taxplan1"
        Mytable8.Index = "product1"
        Do While mytable212.EOF = False
            Wait.ProgressBar1.Value = mytable212.AbsolutePosition

            mytable203.AddNew()
            mytable203.Fields("STK_CODE").Value = stkcode
            mytable203.Fields("Inv_No").Value = mytable212.Fields("invno").Value

            ' Each master row takes the invoice date from the sale header, the name and pack from
            ' the product (Mytable8), and the company name and code from Mytable3 through the
            ' product's company field.
            Mytable5.Seek("=", mytable212.Fields("invno").Value)
            mytable203.Fields("inv_date").Value = Format(Mytable5.Fields("invdate").Value, "dd/MM/yy")
            mytable203.Fields("prod_CODE").Value = LTrim(Str(mytable212.Fields("pNO1").Value))

            Mytable8.Seek("=", mytable212.Fields("pNO1").Value)
            mytable203.Fields("prod_name").Value = Mytable8.Fields("pname").Value
            mytable203.Fields("pack_size").Value = LTrim(Str(Mytable8.Fields("pack1").Value)) & "X" & LTrim(Str(Mytable8.Fields("pack2").Value))

            Mytable3.Seek("=", Mytable8.Fields("company").Value)
            mytable203.Fields("comp_name").Value = Mytable3.Fields("pname").Value
            mytable203.Fields("comp_code").Value = Mytable3.Fields("pcode").Value

            mytable203.Fields("BatchNum").Value = mytable212.Fields("batchno").Value

            mytable203.Fields("expdate").Value = Format(mytable212.Fields("expdate").Value, "MM/yyyy")

            ' Single quotes in the batch number are doubled so that the quoted SQL literal stays
            ' valid. The purchase rate of the matching stock row becomes pts.
            mytable141 = db.OpenRecordset("select stock.purchaserate from " & FILE & ".stock where pno1=" & LTrim(Str(mytable212.Fields("pNO1").Value)) & " and batchno='" & Replace(mytable212.Fields("batchno").Value & "", "'", "''") & "'", RecordsetTypeEnum.dbOpenDynaset)

            mytable203.Fields("pts").Value = mytable141.Fields("purchaserate").Value


            mytable203.Fields("ptr").Value = mytable212.Fields("rate").Value

            mytable203.Fields("mrp").Value = mytable212.Fields("mrp").Value

            Mytable70.Seek("=", mytable212.Fields("taxper").Value)

            ' A tax plan whose taxonrate is 3 marks the MRP as VAT-inclusive. ptr_incvat is N in
            ' both branches.
            If Mytable70.Fields("taxonrate").Value = 3 Then
                mytable203.Fields("mrp_incvat").Value = "Y"
                mytable203.Fields("ptr_incvat").Value = "N"
            Else
                mytable203.Fields("mrp_incvat").Value = "N"
                mytable203.Fields("ptr_incvat").Value = "N"
            End If

            mytable203.Fields("vat_value").Value = Mytable70.Fields("percent").Value


            mytable203.Update()
            mytable212.MoveNext()
        Loop

        ' db1 is closed before zipping so the filled DBF files are written out before pkzip reads
        ' them.
        db1.Close()

        'backup command ms dos

        target = InputBox("Enter Target ", "", "")
        ' An empty answer puts the archive in WArea itself.
        If target = "" Then

            dirname = WArea
        Else
            dirname = target
        End If

        ' The archive name has the same form as the data files but without a prefix letter or
        ' extension. For example, AB12037 in the chosen directory.
        zipname = dirname + "\" + stkcode + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1)

        prodfile = "p" + stkcode + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1)
        salefile = "s" + stkcode + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1)
        custfile = "c" + stkcode + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1)

        ' The argument is the quoted archive path, two spaces, and a quoted file pattern. The ?
        ' wildcard stands for any single prefix letter, so the pattern covers the p, s, c and m
        ' files of this stockist and period.
        fname = Chr(34) & zipname + Chr(34) & "  " & Chr(34) & WArea + "\?" + LTrim(stkcode) + LTrim(Format(Month(cdt1), "00")) + Mid(LTrim(Str(Year(cdt1))), 4, 1) + ".dbf" & Chr(34)

        ' pkzip is waited for, and only an exit code of zero counts as a written archive.
        ret = -1
        ret = RunWAreaProgram("pkzip", fname)
        If ret = 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If

        ' This message and the closing of the Wait form follow whichever backup message was shown.
        MsgBox("Import Completed", MsgBoxStyle.Information)
        Wait.Close()

        Exit Sub

' Shows the current error's description and resumes at the statement after the one that failed.
Err:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    '-----------------------------------------------------------------------------

#End Region


End Module
