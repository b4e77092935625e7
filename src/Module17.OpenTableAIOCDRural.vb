' Exports one business period's parties, products and stock movements as three pipe-delimited text
' files in WArea, then packs them into a rar archive. The routine runs in a fixed order. It asks
' for confirmation and derives the period from Mytable1000. It then prompts for an access code and
' keeps it in Mytable307, and stops unless the first company name matches a built-in list. Only
' then does it write the customer, product and transaction files one after another. Each data line
' starts with the access code and ends with the period bounds, and each file closes with a
' COMPLETED line.
Imports DAO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module Module17
    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are the module tables Mytable1000,
    ''' Mytable307, Mytable3 and Mytable70, the db connection, WArea, FILE and the user's answers to
    ''' prompts.
    ''' </summary>
    Public Sub OpenTableAIOCDRural()
        ' A failing statement is skipped and execution carries on with the next one, so a missing
        ' field leaves a blank or earlier value instead of raising an exception. The preset of Pp
        ' near the end relies on this.
        On Error Resume Next
        Dim custFile, idx, qry, accessCode, lastCode, tranFile, prodFile, Pp, q, cmpname, Backup
        Dim st1 As Object


        ' The default button is No, so pressing Enter leaves before any table or file is touched.
        ' Only the vbNo answer is tested.
        st1 = MsgBox("Insert  Data", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        If st1 = vbNo Then Exit Sub
        ' cdt1 is one day before yearfrom and cdt2 one day after yearto. These two values feed
        ' every BETWEEN filter, each From_Date and To_Date column, the dates saved in Mytable307
        ' and the archive name built at the end.
        cdt1 = DateTime.FromOADate(Mytable1000.Fields("yearfrom").Value - 1)
        cdt2 = CDate(Mytable1000.Fields("yearto").Value + 1)

        ' Style 1 shows the form modally, so the routine waits here until Dialog is closed.
        VB6.ShowForm(Dialog, 1, Nothing)

        ' The first row of Mytable307 holds the code saved by the previous run, and it becomes the
        ' default text of the prompt below. With an empty table, lastCode stays unset and the
        ' prompt starts blank.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            lastCode = Mytable307.Fields("batchno").Value
        End If

        accessCode = InputBox("ENTER YOUR CODE GIVEN FROM AIOCD ", , lastCode)
        ' A blank or all-space entry ends the run. Any other text is echoed back and used
        ' unchanged as the Acode column of every exported line.
        If Len(LTrim(RTrim(accessCode))) > 0 Then
            MsgBox(accessCode)
        Else
            MsgBox("Please Run Patch Again & Enter Your Code Properly")
            Exit Sub
        End If
        ' A period whose end falls after this fixed cutoff stops the run here. This happens before
        ' Mytable307 or temp is changed and before any file is opened.
        If CDate(cdt2) > CDate("16/06/2012") Then
            Exit Sub
        End If
        Dim ff As String = WArea

        Dim v As Object



        ' Each row is deleted and the cursor then advanced until EOF. This empties the table, so
        ' the row added next is the only one, which is what lets the first-row read above find the
        ' latest code.
        If Mytable307.RecordCount > 0 Then
            Mytable307.MoveFirst()
            Do Until Mytable307.EOF
                Mytable307.Delete()
                Mytable307.MoveNext()
            Loop
        End If

        ' Stores the code with the period bounds as dd/MM/yyyy text produced by Format, not as
        ' Date values, so the next run offers this code as its default.
        Mytable307.AddNew()
        Mytable307.Fields("batchno").Value = accessCode
        Mytable307.Fields("mfgdate").Value = (Format(cdt1, "dd/MM/yyyy"))
        Mytable307.Fields("expdate").Value = (Format(cdt2, "dd/MM/yyyy"))
        Mytable307.Update()

        Dim V1, V2 As Integer
        ' Empties the temp table before the export starts.
        qry = "delete * from temp"
        db.Execute(qry)

        V1 = 0
        V2 = 0
        ' The three names share one ddMMyy stamp taken from Today and differ only in their leading
        ' C, P or T letter. The rar command at the end picks all three with a single ? wildcard in
        ' that position. Opening a name with Output replaces any file written under it earlier the
        ' same day.
        custFile = "C" & Format(Today, "ddMMyy") & "1.Txt"
        prodFile = "P" & Format(Today, "ddMMyy") & "1.Txt"
        tranFile = "T" & Format(Today, "ddMMyy") & "1.Txt"

        Dim rscompany As Object
        Dim rscustomer As Recordset

        ' Table names are qualified with FILE. Only the first company row is read, and its name is
        ' the one searched for in the list below.
        rscompany = db.OpenRecordset("Select company.* from " & FILE & ".company", RecordsetTypeEnum.dbOpenDynaset)
        Dim cname As Object = rscompany.Fields("name").Value


        ' Slots 1 to 95 are filled, and the search loop reads exactly that range, so a name added
        ' past slot 95 also needs the loop bound raised. Some names appear twice or in several
        ' spellings. That changes nothing, because the search stops at the first hit.
        Dim cmparray(200) As Object

        cmparray(1) = "ALDER DISTRIBUTORS"
        cmparray(2) = "BIRCH WHOLESALE"
        cmparray(3) = "BIRK WHOLESALE"
        cmparray(4) = "CEDAR HEALTHCARE"
        cmparray(5) = "DOGWOOD VENTURES"
        cmparray(6) = "ELM DEPOT"
        cmparray(7) = "ELM DEPOTS"
        cmparray(8) = "FIR DISTRIBUTORS"
        cmparray(9) = "GINKGO DISTRIBUTORS"
        cmparray(10) = "HAZEL DISTRIBUTORS"
        cmparray(11) = "IVY CHEMISTS"
        cmparray(12) = "IVY CHEM."
        cmparray(13) = "JUNIPER HEALTH DEPOT"
        cmparray(14) = "KAPOK CHEMIST"
        cmparray(15) = "LARCH VENTURES"
        cmparray(16) = "MAPLE VENTURES"
        cmparray(17) = "NUTMEG CHEMIST DEPOT"
        cmparray(18) = "OAKLEY"
        cmparray(19) = "PINEWAY"
        cmparray(20) = "Q.T. DISTRIBUTORS"
        cmparray(21) = "Q T DISTRIBUTORS"
        cmparray(22) = "QT DISTRIBUTORS"
        cmparray(23) = "Q.T.DISTRIBUTORS"
        cmparray(24) = "ROWAN HEALTH STORES"
        cmparray(25) = "SPRUCE CHEMISTS"
        cmparray(26) = "TAMARIND HEALTH"
        cmparray(27) = "UMBER VENTURES"
        cmparray(28) = "VIOLET HEALTH DEPOT"
        cmparray(29) = "W. X. DISTRIBUTORS"
        cmparray(30) = "W.X. DISTRIBUTORS"
        cmparray(31) = "W.X.DISTRIBUTORS"
        cmparray(32) = "WILLOW SIBLINGS"
        cmparray(33) = "YEW CHEMIST DEPOT"
        cmparray(34) = "ZINNIA HEALTH DEPOT"
        cmparray(35) = "STEADFAST HEALTH"
        cmparray(36) = "ACORN TRADING"
        cmparray(37) = "BRAMBLE CHEMISTS"
        cmparray(38) = "BRAMBEL CHEMISTS"
        cmparray(39) = "CLOVER HEALTH"
        cmparray(40) = "DAISY HILL HEALTH"
        cmparray(41) = "JUNIPER WHOLESALE"
        cmparray(42) = "FERN DISTRIBUTORS"
        cmparray(43) = "GARDENIA DEPOTS"
        cmparray(44) = "U.V.WHOLESALE"
        cmparray(45) = "U.V WHOLESALE"
        cmparray(46) = "U.V. WHOLESALE"
        cmparray(47) = "HEALCO"
        cmparray(48) = "IRIS HEALTH"
        cmparray(49) = "K.L. HEALTH"
        cmparray(50) = "K.L HEALTH"
        cmparray(51) = "K.L.HEALTH"
        cmparray(52) = "LOTUSWAY DISTRIBUTORS"
        cmparray(53) = "FERN CHEMIST DEPOT"
        cmparray(54) = "OCEANSIDE CURES PVT. CO."
        cmparray(55) = "MARIGOLD DEPOT"
        cmparray(56) = "N.N. VENTURES"
        cmparray(57) = "N.N.VENTURES"
        cmparray(58) = "DAISY HILL HEALTH DEPOT"
        cmparray(59) = "ORIENT CURES AND CURES"
        cmparray(60) = "POPPY HEALTHSTORE"
        cmparray(61) = "Y.Z. VENTURES"
        cmparray(62) = "Y.Z.VENTURES"
        cmparray(63) = "QUINCE DISTRIBUTORS"
        cmparray(64) = "N.N. HEALTH DEPOT"
        cmparray(65) = "N.N.HEALTH DEPOT"
        cmparray(66) = "N.N HEALTH DEPOT"
        cmparray(67) = "NUTMEG CHEMIST DEPOT"
        cmparray(68) = "FERN CHEMIST DEPOT"
        cmparray(69) = "REDWOOD HEALTH DEPOT"
        cmparray(70) = "IRIS HEALTH DEPOT"
        cmparray(71) = "SAFFRON DISTRIBUTORS"
        cmparray(72) = "TULIP HEALTH DEPOT"
        cmparray(73) = "JUNIPER CHEMISTS"
        cmparray(74) = "IVY CHEMISTS"
        cmparray(75) = "VERBENA HEALTH DEPOT"

        cmparray(76) = "WISTERIA HEALTH"
        cmparray(77) = "EMERALD CHEMISTS"
        cmparray(78) = "ASPEN HEALTH DEPOT"
        cmparray(79) = "CONTINENTAL HEALTH DEPOT"
        cmparray(80) = "MARIGOLD DEPOT"
        cmparray(81) = "BAYLEAF HEALTH DEPOT"
        cmparray(82) = "CYPRESS HEALTH DEPOT"
        cmparray(83) = "Y.Z. VENTURES"
        cmparray(84) = "Y.Z.VENTURES"
        cmparray(85) = "DUNE HEALTH DEPOT"
        cmparray(86) = "EBONY HEALTHSTORES"
        cmparray(87) = "EBONI HEALTHSTORES"
        cmparray(88) = "FOXGLOVE DISTRIBUTORS"
        cmparray(89) = "GLADE HILL DISTRIBUTORS"
        cmparray(90) = "HEATHER HEALTH"
        cmparray(91) = "DUNE HEALTH DEPOT"
        cmparray(92) = "DAYBREAK DISTRIBUTORS"
        cmparray(93) = "INDIGO DISTRIBUTORS"
        cmparray(94) = "JASMINE DISTRIBUTORS"
        cmparray(95) = "KESTREL VENTURES"


        cmpname = (cname)
        Dim chk As Object
        ' Stops at the first entry for which SK_FindString reports True. If no entry does, chk
        ' ends the loop as False and the routine exits before any output file is created.
        For idx = 1 To 95
            chk = SK_FindString(cmparray(idx), cmpname)
            If chk = True Then Exit For
        Next
        If chk = False Then
            Exit Sub
        End If

        ' Selects only parties with accounttype 1 or 2, sorted by name. accounttype later decides
        ' the Cust_Type column.
        rscustomer = db.OpenRecordset("Select party.* from " & FILE & ".party where accounttype=2 Or Accounttype=1 order by pname", RecordsetTypeEnum.dbOpenDynaset)
        Dim accr As Object

        accr = 0
        ' The header has 14 columns, and the loop below prints 14 fields in the same order. A new
        ' column needs a Print at the same position, or every field after it shifts.
        FileOpen(1, (WArea & "\") & custFile, OpenMode.Output)
        PrintLine(1, "Acode|Cust_Code|Cust_Name|Cust_Add|Cust_Add1|Cust_Add2|City|State|Pin|Tel|Mobile|Cust_Type|From_Date|To_Date")
        ' On a freshly opened DAO dynaset, a nonzero RecordCount shows that at least one row
        ' exists. The full count is only known once the cursor has visited every row.
        accr = rscustomer.RecordCount
        If accr > 0 Then
            rscustomer.MoveFirst()
            ' Wait is shown only in this branch. Its progress bar and caption are reused by every
            ' later loop in the routine.
            Wait.Show()
            ' Maximum is one above the count because AbsolutePosition is zero-based. With 40
            ' parties the bar runs from 0 on the first row to 39 on the last.
            Wait.ProgressBar1.Maximum = rscustomer.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Parties..."
            Do Until rscustomer.EOF
                Wait.ProgressBar1.Value = rscustomer.AbsolutePosition
                ' Print writes without ending the line. Only the PrintLine of To_Date finishes the
                ' record, so each party becomes one line.
                Print(1, accessCode & "|")
                ' Str puts a space before a positive number, so Str(125) gives " 125". The trims
                ' remove that space.
                Print(1, LTrim(RTrim(Str(rscustomer.Fields("pcode").Value))) & "|")
                ' A name that is empty or only spaces is written as 0, so this column never
                ' appears empty between two pipes. The address, city, state, pin and phone fields
                ' below follow the same rule.
                If Len(LTrim(RTrim(rscustomer.Fields("pname").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("pname").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                If Len(LTrim(RTrim(rscustomer.Fields("address1").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("address1").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                If Len(LTrim(RTrim(rscustomer.Fields("address2").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("address2").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                If Len(LTrim(RTrim(rscustomer.Fields("address3").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("address3").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                If Len(LTrim(RTrim(rscustomer.Fields("city").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("city").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                ' DAO field names are not case-sensitive, so state and STATE read the same column.
                If Len(LTrim(RTrim(rscustomer.Fields("state").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("STATE").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                If Len(LTrim(RTrim(rscustomer.Fields("pincode").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("pincode").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                If Len(LTrim(RTrim(rscustomer.Fields("phone1").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("phone1").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                If Len(LTrim(RTrim(rscustomer.Fields("phone2").Value))) > 0 Then
                    Print(1, (rscustomer.Fields("phone2").Value) & "|")
                Else
                    Print(1, "0" & "|")
                End If
                ' accounttype 1 is exported as R, and the only other selected type, 2, as C.
                If rscustomer.Fields("accounttype").Value = 1 Then q = "R" Else q = "C"
                Print(1, (q) & "|")
                ' The period bounds go out as eight digits with no separators, in ddMMyyyy order.
                Print(1, Format(cdt1, "ddMMyyyy") & "|")
                PrintLine(1, Format(cdt2, "ddMMyyyy"))

                rscustomer.MoveNext()
            Loop
        End If
        ' complete parties and write value done here
        PrintLine(1, "COMPLETED")

        ' Handle 1 is closed before handle 2 is opened, and 2 before 3, so only one output file is
        ' open at a time. The COMPLETED trailer above is written even when no party was selected.
        FileClose(1)
        Dim rsproduct1 As Recordset
        ' No count check wraps the product loop. On an empty product table EOF is true at once, so
        ' only the header and COMPLETED are written.
        rsproduct1 = db.OpenRecordset("Select product.* from " & FILE & ".product", RecordsetTypeEnum.dbOpenDynaset)
        If rsproduct1.RecordCount > 0 Then
            rsproduct1.MoveFirst()
        End If

        ' Seek searches by the table's current index, so the indexes must be set before the first
        ' Seek. Party1 serves the manufacturer lookup by company code, and taxplan1 serves the tax
        ' lookups in all six transaction loops.
        Mytable3.Index = "Party1"
        Mytable5.Index = "sale1"
        Mytable70.Index = "taxplan1"
        FileOpen(2, (WArea & "\") & prodFile, OpenMode.Output)
        ' The product header has 9 columns, matched one for one by the Prints in the loop.
        PrintLine(2, "Acode|Manu_Code|Manu_Name|Item_Code|UPC|Item_Name|Pack_Size|From_Date|To_Date")
        Wait.ProgressBar1.Maximum = rsproduct1.RecordCount + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        Do Until rsproduct1.EOF
            Wait.ProgressBar1.Value = rsproduct1.AbsolutePosition
            Print(2, accessCode & "|")
            ' Val turns a zero, negative or non-numeric company code into a 0 column.
            If Val(rsproduct1.Fields("company").Value) > 0 Then
                Print(2, LTrim(RTrim(Str(rsproduct1.Fields("company").Value))) & "|")
            Else
                Print(2, "0" & "|")
            End If
            ' Looks up the product's company code among the parties. When Seek finds no row,
            ' NoMatch is set and Manu_Name is written as 0.
            Mytable3.Seek("=", rsproduct1.Fields("company").Value)
            If Not Mytable3.NoMatch AndAlso Len(LTrim(Mytable3.Fields("pName").Value)) > 0 Then
                Print(2, LTrim(Mytable3.Fields("pName").Value) & "|")
            Else
                Print(2, "0" & "|")
            End If
            ' pno1 is the numeric item code: it is Item_Code here and the join key in every
            ' transaction query. pno is written as the UPC column.
            If Val(rsproduct1.Fields("pno1").Value) > 0 Then
                Print(2, LTrim(Str(rsproduct1.Fields("pno1").Value)) & "|")
            Else
                Print(2, "0" & "|")
            End If
            If Len(LTrim(RTrim(rsproduct1.Fields("pno").Value))) > 0 Then
                Print(2, LTrim(rsproduct1.Fields("pno").Value) & "|")
            Else
                Print(2, "0" & "|")
            End If

            If Len(LTrim(RTrim(rsproduct1.Fields("pname").Value))) > 0 Then
                Print(2, LTrim(rsproduct1.Fields("pname").Value) & "|")
            Else
                Print(2, "0" & "|")
            End If
            ' Pack size is pack1, an X, then pack2, with the Str spaces trimmed. For example,
            ' pack1 10 and pack2 15 give 10X15.
            Print(2, LTrim(Str(rsproduct1.Fields("pack1").Value)) & "X" & LTrim(Str(rsproduct1.Fields("pack2").Value)) & "|")

            Print(2, Format(cdt1, "ddMMyyyy") & "|")
            PrintLine(2, Format(cdt2, "ddMMyyyy"))

            rsproduct1.MoveNext()
        Loop
        PrintLine(2, "COMPLETED")
        FileClose(2)

        ' File 3 stays open across all six queries below. Sales, sales returns, credit notes,
        ' purchases, debit notes and purchase returns therefore land in one file in that order,
        ' each line tagged with a Tran_Type code.
        FileOpen(3, (WArea & "\") & tranFile, OpenMode.Output)
        ' The header has 17 columns. Each of the six loops prints 17 fields in this order, ending
        ' the record with the PrintLine of To_Date.
        PrintLine(3, "Acode|Cust_Code|Item_Code|Item_Name|Pack_Size|Trans_Date|Inv_Num|Batch_Num|Exp_Date|Units|Free_Units|Discounts|Price|Sale_Tax|Tran_Type|From_Date|To_Date")
        Dim rssale, rssaleret, rscredit, rscreditret, rspur, rspurret As Recordset
        accr = 0
        ' Expiry comes from the stock row with the same product and batch. cdt1 and cdt2 are
        ' written as #mm-dd-yyyy#, the order Jet date literals use: 07/11/yyyy becomes
        ' #11-07-yyyy#. The date filter is on the joined sale table, so detail rows without a
        ' sale header fail BETWEEN and are dropped.
        rssale = db.OpenRecordset("Select sale.pcode As Custcode,sale.invdate As Invdate,sale.invno As Invno,product.pack1,product.pack2,product.pname As Product, saledetail.pno1 As pno1,saledetail.batchno As batchno,saledetail.quantity As Qty,saledetail.freequantity As Free,saledetail.discountper As Dis,saledetail.Rate As Rate,saledetail.taxper As taxper,stock.expdate   from ((((saledetail left join sale On saledetail.invno=sale.invno)left join product On saledetail.pno1 = product.pno1) left join stock On saledetail.pno1 = stock.pno1 And saledetail.batchno = stock.batchno)) where sale.invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "# order by sale.invdate,sale.invno", RecordsetTypeEnum.dbOpenDynaset)
        accr = rssale.RecordCount

        ' When the query returns no rows, the loop is skipped, but the recordset is still closed
        ' after the If.
        If accr > 0 Then
            rssale.MoveFirst()
            Wait.ProgressBar1.Maximum = rssale.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales..."
            Do Until rssale.EOF
                Wait.ProgressBar1.Value = rssale.AbsolutePosition
                Print(3, accessCode & "|")
                Print(3, LTrim(RTrim(Str(rssale.Fields("custcode").Value))) & "|")
                If Val(rssale.Fields("pno1").Value) > 0 Then
                    Print(3, LTrim(RTrim(Str(rssale.Fields("pno1").Value))) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If Len(LTrim(RTrim(rssale.Fields("product").Value))) > 0 Then
                    Print(3, LTrim(rssale.Fields("product").Value) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                Print(3, LTrim(Str(rssale.Fields("pack1").Value)) & "X" & LTrim(Str(rssale.Fields("pack2").Value)) & "|")
                ' A missing invoice date is written as 0 in place of a date.
                If rssale.Fields("invdate").Value <> "" Then
                    Print(3, Format(rssale.Fields("invdate").Value, "ddMMyyyy") & "|")
                Else
                    Print(3, "0" & "|")
                End If

                ' Invoice and batch numbers are trimmed only on the left, so trailing spaces in
                ' the stored value reach the file.
                If Len(LTrim(RTrim(rssale.Fields("invno").Value))) > 0 Then
                    Print(3, LTrim(rssale.Fields("invno").Value) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If Len(LTrim(RTrim(rssale.Fields("batchno").Value))) > 0 Then
                    Print(3, LTrim(rssale.Fields("batchno").Value) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                ' Expiry is cut to month and year, in MMyyyy order, unlike the day-level dates
                ' elsewhere on the line.
                If rssale.Fields("expdate").Value <> "" Then
                    Print(3, Format(rssale.Fields("expdate").Value, "MMyyyy") & "|")
                Else
                    Print(3, "0" & "|")
                End If
                ' In the sales loop, quantity and free units must be above zero to be printed.
                ' Zero or negative values are written as 0.
                If Val(rssale.Fields("qty").Value) > 0 Then
                    Print(3, LTrim(Str(rssale.Fields("qty").Value)) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If Val(rssale.Fields("free").Value) > 0 Then
                    Print(3, LTrim(Str(rssale.Fields("free").Value)) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                ' Discount uses a not-equal test, so a negative discount is exported as it stands.
                If rssale.Fields("dis").Value <> 0 Then
                    Print(3, LTrim(Str(rssale.Fields("dis").Value)) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                ' The format gives two decimals and at least one digit before the point, so 12.5
                ' becomes 12.50 and 0 becomes 0.00.
                Print(3, (Format(rssale.Fields("rate").Value, "######0.00")) & "|")
                ' taxper is used as the key for a tax-plan row, and the printed figure is that
                ' row's percent. An unknown key, or a plan with zero percent, gives 0.
                v = rssale.Fields("taxper").Value
                Mytable70.Seek("=", v)
                If Not Mytable70.NoMatch AndAlso Mytable70.Fields("percent").Value <> 0 Then
                    Print(3, LTrim(Str(Mytable70.Fields("percent").Value)) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                ' S marks a sale line, and sales have no status filter.
                Print(3, "S" & "|")
                Print(3, (Format(cdt1, "ddMMyyyy") & "|"))
                PrintLine(3, Format(cdt2, "ddMMyyyy"))
                rssale.MoveNext()
            Loop
        End If
        ' Each source recordset is closed before the next one opens, while Mytable70 and file 3
        ' stay open throughout.
        rssale.Close()
        rssale = Nothing
        accr = 0

        ' Return details are joined to sale on creditno = invno. Customer code, date and invoice
        ' number therefore come from the sale row, and the period filter applies to that sale's
        ' date. Expiry comes from the return detail itself, not from stock.
        rssaleret = db.OpenRecordset("Select sale.pcode As Custcode,sale.invdate As Invdate,sale.invno As Invno,product.pack1,product.pack2,product.pname As Product, salesreturndetail.pno1 As pno1,salesreturndetail.batchno As batchno,salesreturndetail.quantity As Qty,salesreturndetail.quantityfree As Free,salesreturndetail.discountper As Dis,salesreturndetail.Rate1 As Rate,salesreturndetail.taxtype As taxper,salesreturndetail.expdate,salesreturndetail.Status from (((salesreturndetail left join sale On salesreturndetail.creditno=sale.invno)left join product On salesreturndetail.pno1 = product.pno1) ) where sale.invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "# order by sale.invdate,sale.invno", RecordsetTypeEnum.dbOpenDynaset)
        accr = rssaleret.RecordCount

        If accr > 0 Then
            rssaleret.MoveFirst()
            Wait.ProgressBar1.Maximum = rssaleret.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Return..."
            Do Until rssaleret.EOF
                Wait.ProgressBar1.Value = rssaleret.AbsolutePosition
                ' Only lines with status F or E are exported. Lines with any other status are
                ' skipped, though the cursor still moves on below.
                If rssaleret.Fields("status").Value = "F" Or rssaleret.Fields("status").Value = "E" Then

                    Print(3, accessCode & "|")
                    Print(3, LTrim(RTrim(Str(rssaleret.Fields("custcode").Value))) & "|")
                    If Val(rssaleret.Fields("pno1").Value) > 0 Then
                        Print(3, LTrim(RTrim(Str(rssaleret.Fields("pno1").Value))) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rssaleret.Fields("product").Value))) > 0 Then
                        Print(3, LTrim(rssaleret.Fields("product").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    Print(3, LTrim(Str(rssaleret.Fields("pack1").Value)) & "X" & LTrim(Str(rssaleret.Fields("pack2").Value)) & "|")
                    If rssaleret.Fields("invdate").Value <> "" Then
                        Print(3, Format(rssaleret.Fields("invdate").Value, "ddMMyyyy") & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rssaleret.Fields("invno").Value))) > 0 Then
                        Print(3, LTrim(rssaleret.Fields("invno").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If

                    If Len(LTrim(RTrim(rssaleret.Fields("batchno").Value))) > 0 Then
                        Print(3, LTrim(rssaleret.Fields("batchno").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If

                    If rssaleret.Fields("expdate").Value <> "" Then
                        Print(3, Format(rssaleret.Fields("expdate").Value, "MMyyyy") & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Val(rssaleret.Fields("qty").Value) > 0 Then
                        Print(3, LTrim(Str(rssaleret.Fields("qty").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Val(rssaleret.Fields("free").Value) > 0 Then
                        Print(3, LTrim(Str(rssaleret.Fields("free").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    ' Sales returns pass quantity and free units through Val and keep only
                    ' positive values, while any nonzero discount is kept.
                    If Val(rssaleret.Fields("dis").Value) <> 0 Then
                        Print(3, LTrim(Str(rssaleret.Fields("dis").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    Print(3, (Format(rssaleret.Fields("rate").Value, "######0.00")) & "|")
                    ' Returns and notes keep their tax key in taxtype, aliased as taxper in the
                    ' query, so the same Mytable70 lookup serves them.
                    v = rssaleret.Fields("taxper").Value
                    Mytable70.Seek("=", v)

                    If Not Mytable70.NoMatch AndAlso Val(Mytable70.Fields("percent").Value) <> 0 Then

                        Print(3, LTrim(Str(Mytable70.Fields("percent").Value)) & "|")

                    Else
                        Print(3, "0" & "|")
                    End If
                    ' Status F is exported as type T and status E as type E.
                    If rssaleret.Fields("status").Value = "F" Then
                        Print(3, "T" & "|")
                    Else
                        Print(3, "E" & "|")
                    End If
                    Print(3, (Format(cdt1, "ddMMyyyy") & "|"))
                    PrintLine(3, Format(cdt2, "ddMMyyyy"))
                End If
                rssaleret.MoveNext()
            Loop
        End If

        rssaleret.Close()
        rssaleret = Nothing
        accr = 0
        ' Credit notes are filtered and ordered by their own creditdate and creditno, not by a
        ' sale date.
        rscredit = db.OpenRecordset("Select credit.pcode As Custcode,credit.creditdate As Invdate,credit.creditno As Invno,product.pack1,product.pack2,product.pname As Product, creditdetail.pno1 As pno1,creditdetail.batchno As batchno,creditdetail.quantity As Qty,creditdetail.quantityfree As Free,creditdetail.discountper As Dis,creditdetail.Rate1 As Rate,creditdetail.taxtype As taxper,creditdetail.expdate,creditdetail.Status from (((creditdetail left join credit On creditdetail.creditno=credit.creditno)left join product On creditdetail.pno1 = product.pno1) ) where credit.creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "# order by credit.creditdate,credit.creditno", RecordsetTypeEnum.dbOpenDynaset)
        accr = rscredit.RecordCount

        If accr > 0 Then
            rscredit.MoveFirst()
            Wait.ProgressBar1.Maximum = rscredit.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Credit Notes..."
            Do Until rscredit.EOF
                Wait.ProgressBar1.Value = rscredit.AbsolutePosition
                ' Credit notes use the same F or E status filter as sales returns.
                If rscredit.Fields("status").Value = "F" Or rscredit.Fields("status").Value = "E" Then
                    Print(3, accessCode & "|")

                    Print(3, LTrim(RTrim(Str(rscredit.Fields("custcode").Value))) & "|")
                    If Val(rscredit.Fields("pno1").Value) > 0 Then
                        Print(3, LTrim(RTrim(Str(rscredit.Fields("pno1").Value))) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rscredit.Fields("product").Value))) > 0 Then
                        Print(3, LTrim(rscredit.Fields("product").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    Print(3, LTrim(Str(rscredit.Fields("pack1").Value)) & "X" & LTrim(Str(rscredit.Fields("pack2").Value)) & "|")
                    If rscredit.Fields("invdate").Value <> "" Then
                        Print(3, Format(rscredit.Fields("invdate").Value, "ddMMyyyy") & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rscredit.Fields("invno").Value))) > 0 Then
                        Print(3, LTrim(rscredit.Fields("invno").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rscredit.Fields("batchno").Value))) > 0 Then
                        Print(3, LTrim(rscredit.Fields("batchno").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rscredit.Fields("expdate").Value <> "" Then
                        Print(3, Format(rscredit.Fields("expdate").Value, "MMyyyy") & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Val(rscredit.Fields("qty").Value) > 0 Then
                        Print(3, LTrim(Str(rscredit.Fields("qty").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    ' Free units here pass any nonzero value, including negative ones, while
                    ' quantity still has to be above zero.
                    If Val(rscredit.Fields("free").Value) <> 0 Then
                        Print(3, LTrim(Str(rscredit.Fields("free").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Val(rscredit.Fields("dis").Value) <> 0 Then
                        Print(3, LTrim(Str(rscredit.Fields("dis").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    Print(3, (Format(rscredit.Fields("rate").Value, "######0.00")) & "|")
                    v = rscredit.Fields("taxper").Value
                    Mytable70.Seek("=", v)

                    If Not Mytable70.NoMatch AndAlso Mytable70.Fields("percent").Value <> 0 Then
                        Print(3, LTrim(Str(Mytable70.Fields("percent").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rscredit.Fields("status").Value = "F" Then
                        Print(3, "T" & "|")
                    Else
                        Print(3, "E" & "|")
                    End If
                    Print(3, (Format(cdt1, "ddMMyyyy") & "|"))
                    PrintLine(3, Format(cdt2, "ddMMyyyy"))
                End If
                rscredit.MoveNext()
            Loop
        End If
        rscredit.Close()
        rscredit = Nothing
        accr = 0
        ' Purchase details are joined on sno. Custcode here is the supplier's party code from the
        ' purchase header, and Qty is the billed quantity.
        rspur = db.OpenRecordset("Select purchase.pcode As Custcode,purchase.invdate As Invdate,purchase.invno As Invno,product.pack1,product.pack2,product.pname As Product, purchasedetail.pno1 As pno1,purchasedetail.batchno As batchno,purchasedetail.qtybilled As Qty,purchasedetail.qtyfree As Free,purchasedetail.discountper As Dis,purchasedetail.Purchaserate As Rate,purchasedetail.taxper As taxper,purchasedetail.expdate from (((purchasedetail left join purchase On purchasedetail.sno=purchase.sno)left join product On purchasedetail.pno1 = product.pno1) ) where purchase.invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "# order by purchase.invdate,purchase.invno", RecordsetTypeEnum.dbOpenDynaset)
        '#mm-dd-yyyy#
        accr = rspur.RecordCount

        If accr > 0 Then
            rspur.MoveFirst()
            Wait.ProgressBar1.Maximum = rspur.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Purchases..."
            Do Until rspur.EOF
                Wait.ProgressBar1.Value = rspur.AbsolutePosition
                Print(3, accessCode & "|")
                Print(3, LTrim(RTrim(Str(rspur.Fields("custcode").Value))) & "|")
                If Val(rspur.Fields("pno1").Value) > 0 Then
                    Print(3, LTrim(RTrim(Str(rspur.Fields("pno1").Value))) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If Len(LTrim(RTrim(rspur.Fields("product").Value))) > 0 Then
                    Print(3, LTrim(rspur.Fields("product").Value) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                Print(3, LTrim(Str(rspur.Fields("pack1").Value)) & "X" & LTrim(Str(rspur.Fields("pack2").Value)) & "|")
                If rspur.Fields("invdate").Value <> "" Then
                    Print(3, Format(rspur.Fields("invdate").Value, "ddMMyyyy") & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If Len(LTrim(RTrim(rspur.Fields("invno").Value))) > 0 Then
                    Print(3, LTrim(rspur.Fields("invno").Value) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If Len(LTrim(RTrim(rspur.Fields("batchno").Value))) > 0 Then
                    Print(3, LTrim(rspur.Fields("batchno").Value) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If rspur.Fields("expdate").Value <> "" Then
                    Print(3, Format(rspur.Fields("expdate").Value, "MMyyyy") & "|")
                Else
                    Print(3, "0" & "|")
                End If
                ' Purchases print only positive quantities but keep any nonzero free units and
                ' discount.
                If Val(rspur.Fields("qty").Value) > 0 Then
                    Print(3, LTrim(Str(rspur.Fields("qty").Value)) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If Val(rspur.Fields("free").Value) <> 0 Then
                    Print(3, LTrim(Str(rspur.Fields("free").Value)) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                If Val(rspur.Fields("dis").Value) <> 0 Then
                    Print(3, LTrim(Str(rspur.Fields("dis").Value)) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                Print(3, (Format(rspur.Fields("rate").Value, "######0.00")) & "|")
                v = rspur.Fields("taxper").Value
                Mytable70.Seek("=", v)
                If Not Mytable70.NoMatch AndAlso Val(Mytable70.Fields("percent").Value) <> 0 Then
                    Print(3, LTrim(Str(Mytable70.Fields("percent").Value)) & "|")
                Else
                    Print(3, "0" & "|")
                End If
                ' P marks a purchase line. With no status filter, every purchase line in range is
                ' exported.
                Print(3, "P" & "|")
                Print(3, (Format(cdt1, "ddMMyyyy") & "|"))
                PrintLine(3, Format(cdt2, "ddMMyyyy"))
                rspur.MoveNext()
            Loop
        End If
        rspur.Close()
        rspur = Nothing
        accr = 0
        ' Debit notes mirror credit notes, read from debit and debitdetail and filtered on
        ' debit.creditdate.
        rscreditret = db.OpenRecordset("Select debit.pcode As Custcode,debit.creditdate As Invdate,debit.creditno As Invno,product.pack1,product.pack2,product.pname As Product, debitdetail.pno1 As pno1,debitdetail.batchno As batchno,debitdetail.quantity As Qty,debitdetail.quantityfree As Free,debitdetail.discountper As Dis,debitdetail.Rate1 As Rate,debitdetail.taxtype As taxper,debitdetail.expdate,debitdetail.Status from (((debitdetail left join debit On debitdetail.creditno=debit.creditno)left join product On debitdetail.pno1 = product.pno1) ) where debit.creditdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# And #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "# order by debit.creditdate,debit.creditno", RecordsetTypeEnum.dbOpenDynaset)
        accr = rscreditret.RecordCount

        If accr > 0 Then
            rscreditret.MoveFirst()
            Wait.ProgressBar1.Maximum = rscreditret.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Return To Supp..."
            Do Until rscreditret.EOF
                Wait.ProgressBar1.Value = rscreditret.AbsolutePosition
                ' Only status F or E is exported. F becomes type R and E becomes O below.
                If rscreditret.Fields("status").Value = "F" Or rscreditret.Fields("status").Value = "E" Then
                    Print(3, accessCode & "|")
                    Print(3, LTrim(RTrim(Str(rscreditret.Fields("custcode").Value))) & "|")
                    If Val(rscreditret.Fields("pno1").Value) > 0 Then
                        Print(3, LTrim(RTrim(Str(rscreditret.Fields("pno1").Value))) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rscreditret.Fields("product").Value))) > 0 Then
                        Print(3, LTrim(rscreditret.Fields("product").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If

                    Print(3, LTrim(Str(rscreditret.Fields("pack1").Value)) & "X" & LTrim(Str(rscreditret.Fields("pack2").Value)) & "|")
                    If rscreditret.Fields("invdate").Value <> "" Then
                        Print(3, Format(rscreditret.Fields("invdate").Value, "ddMMyyyy") & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rscreditret.Fields("invno").Value))) > 0 Then
                        Print(3, LTrim(rscreditret.Fields("invno").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rscreditret.Fields("batchno").Value))) > 0 Then
                        Print(3, LTrim(rscreditret.Fields("batchno").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rscreditret.Fields("expdate").Value <> "" Then
                        Print(3, Format(rscreditret.Fields("expdate").Value, "MMyyyy") & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    ' Quantity, free units and discount are compared with the field directly using
                    ' <> 0, so negative values go out unchanged. A quantity of -2 is written as
                    ' -2.
                    If rscreditret.Fields("qty").Value <> 0 Then
                        Print(3, LTrim(Str(rscreditret.Fields("qty").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rscreditret.Fields("free").Value <> 0 Then
                        Print(3, LTrim(Str(rscreditret.Fields("free").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rscreditret.Fields("dis").Value <> 0 Then
                        Print(3, LTrim(Str(rscreditret.Fields("dis").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    Print(3, (Format(rscreditret.Fields("rate").Value, "######0.00")) & "|")
                    v = rscreditret.Fields("taxper").Value
                    Mytable70.Seek("=", v)

                    If Not Mytable70.NoMatch AndAlso Mytable70.Fields("percent").Value <> 0 Then
                        Print(3, LTrim(Str(Mytable70.Fields("percent").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rscreditret.Fields("status").Value = "F" Then
                        Print(3, "R" & "|")
                    Else
                        Print(3, "O" & "|")
                    End If
                    Print(3, (Format(cdt1, "ddMMyyyy") & "|"))
                    PrintLine(3, Format(cdt2, "ddMMyyyy"))
                End If
                rscreditret.MoveNext()
            Loop
        End If
        rscreditret.Close()
        rscreditret = Nothing
        accr = 0
        ' Purchase returns join purreturndetail.creditno to purchase.sno and filter on that
        ' purchase's invoice date. Supplier code, date and invoice number therefore come from the
        ' original purchase.
        rspurret = db.OpenRecordset("select purchase.pcode as Custcode,purchase.invdate as Invdate,purchase.invno as Invno,product.pack1,product.pack2,product.pname as Product,purreturndetail.pno1 as pno1,purreturndetail.batchno as batchno,purreturndetail.quantity as Qty,purreturndetail.quantityfree as Free,purreturndetail.discountper as Dis,purreturndetail.Rate1 as Rate,purreturndetail.taxtype as taxper,purreturndetail.expdate,purreturndetail.Status from (((purreturndetail left join purchase on purreturndetail.creditno=purchase.sno)left join product on purreturndetail.pno1 = product.pno1) ) where purchase.invdate between #" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "# and #" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "# order by purchase.invdate,purchase.invno", RecordsetTypeEnum.dbOpenDynaset)
        accr = rspurret.RecordCount

        If accr > 0 Then
            rspurret.MoveFirst()
            Wait.ProgressBar1.Maximum = rspurret.RecordCount + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Pur. Return..."
            Do Until rspurret.EOF
                Wait.ProgressBar1.Value = rspurret.AbsolutePosition
                ' Only status F or E is exported, with the same R and O type codes as debit notes.
                If rspurret.Fields("status").Value = "F" Or rspurret.Fields("status").Value = "E" Then
                    Print(3, accessCode & "|")
                    Print(3, LTrim(RTrim(Str(rspurret.Fields("custcode").Value))) & "|")
                    ' pno1 is compared directly instead of through Val. A positive code is
                    ' printed, and anything else is written as 0.
                    If rspurret.Fields("pno1").Value > 0 Then
                        Print(3, LTrim(RTrim(Str(rspurret.Fields("pno1").Value))) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rspurret.Fields("product").Value))) > 0 Then
                        Print(3, LTrim(rspurret.Fields("product").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If

                    Print(3, LTrim(Str(rspurret.Fields("pack1").Value)) & "X" & LTrim(Str(rspurret.Fields("pack2").Value)) & "|")
                    If rspurret.Fields("invdate").Value <> "" Then
                        Print(3, Format(rspurret.Fields("invdate").Value, "ddMMyyyy") & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rspurret.Fields("invno").Value))) > 0 Then
                        Print(3, LTrim(rspurret.Fields("invno").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If Len(LTrim(RTrim(rspurret.Fields("batchno").Value))) > 0 Then
                        Print(3, LTrim(rspurret.Fields("batchno").Value) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rspurret.Fields("expdate").Value <> "" Then
                        Print(3, Format(rspurret.Fields("expdate").Value, "MMyyyy") & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rspurret.Fields("qty").Value <> 0 Then
                        Print(3, LTrim(Str(rspurret.Fields("qty").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rspurret.Fields("free").Value <> 0 Then
                        Print(3, LTrim(Str(rspurret.Fields("free").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rspurret.Fields("dis").Value <> 0 Then
                        Print(3, LTrim(Str(rspurret.Fields("dis").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    Print(3, (Format(rspurret.Fields("rate").Value, "######0.00")) & "|")
                    v = rspurret.Fields("taxper").Value
                    Mytable70.Seek("=", v)

                    If Not Mytable70.NoMatch AndAlso Mytable70.Fields("percent").Value <> 0 Then
                        Print(3, LTrim(Str(Mytable70.Fields("percent").Value)) & "|")
                    Else
                        Print(3, "0" & "|")
                    End If
                    If rspurret.Fields("status").Value = "F" Then
                        Print(3, "R" & "|")
                    Else
                        Print(3, "O" & "|")
                    End If
                    Print(3, (Format(cdt1, "ddMMyyyy") & "|"))
                    PrintLine(3, Format(cdt2, "ddMMyyyy"))
                End If
                rspurret.MoveNext()
            Loop

        End If

        rspurret.Close()
        rspurret = Nothing

        PrintLine(3, "COMPLETED")

        ' A single COMPLETED line follows all six sections, so the T file has one trailer at its
        ' very end.
        FileClose(3)

        ' The Wait form closes only after this message is dismissed.
        MsgBox("Import Completed", MsgBoxStyle.Information)

        Wait.Close()

        Dim yr

        ' The archive name is R, then the two-digit day of cdt1, the two-digit day of cdt2, the
        ' two-digit month of cdt1 and the last digit of cdt1's year. With cdt1 on day 31 of month
        ' 3 in a year ending in 4, and cdt2 on day 1, yr is R3101034.
        yr = "R" & Format(Microsoft.VisualBasic.Day(cdt1), "00") & Format(Microsoft.VisualBasic.Day(cdt2), "00") & Format(Month(cdt1), "00") & Right(LTrim(Str(Year(cdt1))), 1)
        ' rar's a command adds to archive yr every WArea file matching ?ddMMyy1.Txt for today.
        ' That pattern covers the C, P and T files above as long as Today still gives the date
        ' their names were built from.
        Backup = "a -y-std-av " + yr + "  " + WArea + "\?" + Format(Today, "ddMMyy") + "1" + ".Txt"
        ' rar is waited for, and only an exit code of zero counts as a written archive.
        Pp = -1
        ' Pp is preset to -1 so that, if this call raises an error and the resume-next handling
        ' skips it, the test below still reports the backup as not completed.
        Pp = RunWAreaProgram("rar", Backup)

        If Pp = 0 Then
            MsgBox("!! Back Up Completed !!")
        Else
            MsgBox("!! Back Up Not Completed !!")
        End If

        ' Exit Sub keeps execution from running into the MExit block below.
        Exit Sub
MExit:
        MsgBox(Err.Description)
        Resume Next
    End Sub

End Module
