' Exports sales data for selected companies over the financial year into four DBF files and packs
' them into one zip archive. The run starts with a confirmation prompt. It then takes the year
' window from Mytable1000_, lets the user pick companies in the Sk_LoadCusparty grid and asks for
' a stockist code, which is saved to Mytable307_. The blank templates p, s, c and m.dbf are copied
' to per-code names. Four queries on G_DtoleCon load DataTables whose rows are inserted through
' dbfcon, and the files are zipped to a folder the user picks. Every step shares the widened dates
' cdt1 and cdt2 and the company list SearchString, so the order of steps matters.
Imports System.IO
Imports System.Data.OleDb
Imports System.IO.StringReader
Imports System.IO.StringWriter
Imports System.Text.RegularExpressions
Partial Module clsConvert

    ''' <summary>
    ''' Runs the whole export in one pass. The dates and company list are fixed first, the four
    ''' source tables are read, and then the c, p, s (sales and returns) and m files are filled in
    ''' that order before zipping.
    ''' </summary>
    Sub OpenTableIMS_DtOleDbAll_Dbf()
        Dim created As Integer
        ' The handler is set before the first log write, so a failure anywhere, even while writing
        ' the log, jumps to Err1. There is no per-row recovery: the first bad row ends the run,
        ' and rows already inserted stay in the DBF copies.
        On Error GoTo Err1
        Dim StPath As String = WArea & "/operation/ImsError_DBF.txt"
        ' The first log line passes 0 and later lines pass 1; Err1 also uses 0 only when the log
        ' file does not exist yet.
        mpWriteToTextFile(StPath, "IMS DBF Started", 0)
        mpWriteToTextFile(StPath, "Date: " & Now.ToString, 1)
        Dim result As Integer
        Dim stPath2 As String
        Dim StArea1 As String
        Dim FinalPath As String
        Dim ddSaleret As New DataTable
        Dim ddProduct As New DataTable
        Dim dddsale As New DataTable
        Dim ddSale As New DataTable
        Dim ddParty As New DataTable
        Dim dtliss As String = String.Empty
        Dim dtdetail As String = String.Empty
        Dim dtSaledetail As String = String.Empty
        Dim dtSaleRetDetail As String = String.Empty
        Dim dtq1 As String = String.Empty

        ' DefaultButton2 makes No the default, so pressing Enter at once cancels the export.
        result = MsgBox("Do You Want To Start Making File?", _
                           vbYesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2, Nothing)
        If result = vbNo Then Exit Sub

        ' The window is widened by one day on each side, and the queries use the inclusive
        ' BETWEEN. If yearfrom is the 1st of month 04, cdt1 falls on the last day of month 03. The
        ' file names built below take their month and year digit from cdt1, so they get "03", not
        ' "04".
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)

        Dialog.ShowDialog()
        Dim pQuery As String = ""
        Dim pHead As String = ""
        Dim pWidths As String = ""
        Dim pFields As String = ""
        Dim SearchString As String = ""
        ' Parties with accounttype 2 are offered in a pick grid. In the loops below, grid column 1
        ' holds the tick and column 3 holds the code that is collected.
        pQuery = "Select pname, pcode from party where accounttype=2 order by pname"
        pHead = "1"
        pWidths = "4500, 800"
        pFields = "COMPANY NAME, NO "
        Sk_LoadCusparty(pQuery, 0, pFields, pWidths, pHead, 1, G_con, 1, "", "", Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, "IMSDBF", 1, 1, 0, 0, 0, 0, 0, False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", Nothing, Nothing, Nothing, Nothing, "Select The Range")
        ' The export continues only when this box on the selection form is checked after the form
        ' closes.
        If SK_FrmCusparty.cbCheckReject.CheckState = CheckState.Unchecked Then Exit Sub
        Dim cntR1 As Integer = 0
        Dim cntR As Integer = 0
        cntR1 = 0
        ' One row means the grid holds only its header row, so there is nothing to choose from.
        If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then Exit Sub
        cntR1 = 0
        If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then Exit Sub
        Dim dbcon As OleDbCommand
        Dim dbcon1 As OleDbCommand
        Dim dbcon2 As OleDbCommand
        Dim dbcon3 As OleDbCommand
        ' Ticked rows (column 1 equal to 1) are joined into a comma list, and cntR counts them.
        ' For example, codes 12 and 40 give "12, 40". The list is placed unquoted inside IN (...)
        ' in all four queries, so each code must be valid as a bare SQL literal.
        For cntR1 = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
            If SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cntR1, 1) = 1 Then
                If SearchString = "" Then
                    SearchString = SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cntR1, 3)
                Else
                    SearchString = SearchString & ", " & SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cntR1, 3)
                End If
                cntR = cntR + 1
            End If
        Next
        ' With nothing ticked, every row is taken. The first pass turns the empty string into "0",
        ' so codes 12 and 40 give "0, 12, 40".
        If cntR = 0 Then
            For cntR1 = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1

                If SearchString = "" Then SearchString = 0
                If SearchString = "" Then
                    SearchString = SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cntR1, 3)
                Else
                    SearchString = SearchString & ", " & SK_FrmCusparty.MSHFlexGrid1.TextMatrix(cntR1, 3)
                End If
            Next
        End If

        Dim stName As String = ""
        Dim stName1 As String = ""
        Dim stName2 As String = ""
        Dim stName3 As String = ""
        Dim stName4 As String = ""

        ' The input box offers the batchno of the first Mytable307_ record as the default. An
        ' empty reply, which is also what Cancel returns, ends the export.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            stName = Mytable307_.Fields("batchno").Value
        End If
        stName = InputBox("Please Enter Stockist Code", , stName)
        If stName = "" Then Exit Sub
        ' The code is stored with the widened dates as dd/MM/yyyy text. This happens before any
        ' file is made, so the record stays even if the export later fails.
        If Mytable307_.RecordCount > 0 Then Mytable307_.MoveLast()
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = stName
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        ' Each name is a letter, then the code, then cdt1's two-digit month, then the fourth
        ' character of its four-digit year. Code AB1 in month 03 of a year ending in 4 gives
        ' pAB1034.
        stName1 = "p" & stName & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        stName2 = "s" & stName & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        stName3 = "c" & stName & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        stName4 = "m" & stName & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        ' Old outputs for the same code and period are removed and fresh copies of the templates
        ' are made. Each run therefore starts from the template contents, not from an earlier
        ' run's rows.
        If System.IO.File.Exists(WArea & "\" & stName1 & ".dbf") Then System.IO.File.Delete(WArea & "\" & stName1 & ".dbf")
        If System.IO.File.Exists(WArea & "\" & stName2 & ".dbf") Then System.IO.File.Delete(WArea & "\" & stName2 & ".dbf")
        If System.IO.File.Exists(WArea & "\" & stName3 & ".dbf") Then System.IO.File.Delete(WArea & "\" & stName3 & ".dbf")
        If System.IO.File.Exists(WArea & "\" & stName4 & ".dbf") Then System.IO.File.Delete(WArea & "\" & stName4 & ".dbf")
        FileCopy(WArea & "\p.dbf", WArea & "\" & stName1 & ".dbf")
        FileCopy(WArea & "\s.dbf", WArea & "\" & stName2 & ".dbf")
        FileCopy(WArea & "\c.dbf", WArea & "\" & stName3 & ".dbf")
        FileCopy(WArea & "\m.dbf", WArea & "\" & stName4 & ".dbf")

        dbcon = New OleDbCommand
        dbcon1 = New OleDbCommand
        dbcon2 = New OleDbCommand
        dbcon3 = New OleDbCommand
        Dim dtInsert1 As String = ""
        Dim dtInsert2 As String = ""
        Dim dtInsert3 As String = ""
        Dim dtInsert4 As String = ""
        dbcon = New OleDbCommand
        dbcon1 = New OleDbCommand
        dbcon2 = New OleDbCommand
        dbcon3 = New OleDbCommand
        Dim Dval1 As String = ""
        Dim Dval2 As String = ""
        ' cdt1 and cdt2 are formatted as Jet literals #MM-dd-yyyy#; for example, 05/04/yyyy
        ' becomes #04-05-yyyy#.
        Dval1 = "#" + Format(cdt1, "MM-dd-yyyy") + "#"
        Dval2 = "#" + Format(cdt2, "MM-dd-yyyy") + "#"
        dtliss = "Select distinct p.pcode, p.pname, p.address1, p.address2, p.city, p.[state],p.pincode,p.phone1 from sale inner join party p On sale.pcode=p.pcode " & _
                  "  where sale.invdate between " & Dval1 & " And " & Dval2
        ' Finds each customer with at least one sale line in the window whose product belongs to a
        ' chosen company. DISTINCT gives one row per customer, and these rows fill the c file.
        dtliss = "Select distinct p.pcode, p.pname, p.address1, p.address2, p.city, p.[state],p.pincode,p.phone1 " & _
                  " from ((sale inner join party p On sale.pcode=p.pcode ) INNER JOIN SALEDETAIL On sale.invno=saledetail.invno) " & _
                   " left join product On saledetail.pno1=product.pno1 " & _
                  " where sale.invdate between " & Dval1 & " And " & Dval2 & " And product.company In (" & SearchString & ")"
        ddParty = mpReturnDatatable(dtliss, G_DtoleCon)
        ' Gives one row per product sold in the window for the chosen companies. The company name
        ' comes from party, matched on p.company. SMRP is Jet's Last over the joined stock rows,
        ' so it is the stock MRP of the last row read for that product, and it is null when the
        ' product has no stock row.
        dtdetail = "Select distinct p.pno1, p.pname,p.pack1, p.pack2, p.mrp As PMRP,p.company, party.pname As companyName, last(stock.mrp) As SMRP " & _
                     " from (((sale inner join saledetail On sale.invno=saledetail.invno ) inner join product p On saledetail.pno1=p.pno1) " & _
                     " left join stock On p.pno1=stock.pno1 ) left join party On p.company=party.pcode " & _
                     " where sale.invdate between " & Dval1 & " And " & Dval2 & " And p.company In (" & SearchString & ")" & _
                     " group by p.pno1, p.pname,p.pack1, p.pack2, p.mrp, party.pname,p.company"
        ddProduct = mpReturnDatatable(dtdetail, G_DtoleCon)

        ' Gives one row per sale line and matching stock batch, because sd.batchno must equal
        ' stock.batchno. The taxplan join can repeat a line once per row with the same tax name;
        ' grouping folds those repeats back. TaxPertot sums their percents, so two rows of 6 give
        ' 12, and taxONRateTAx takes the first taxonrate. This table feeds both the s and the m
        ' file.
        dtSaledetail = "Select s.invno, s.invdate, s.pcode,sd.pno1,P.PNAME As ProductName, sd.batchno,stock.expdate,sd.quantity,sd.freequantity," & _
               "sd.discountper,sd.rate,stock.purchaserate, sd.mrp, party.pname As CompanyName, p.company ,p.pack1, p.pack2,sd.taxper,first(taxplan.taxonrate) As taxONRateTAx,sum(taxplan.percent) As TaxPertot " & _
               " from(((((sale s inner join saledetail sd On s.invno=sd.invno) inner join stock On sd.pno1=stock.pno1) inner join taxplan On sd.taxper=taxplan.[taxname]) left join product p On sd.pno1=p.pno1) left join party On p.company=party.pcode) " & _
               " where s.invdate between  " & Dval1 & " And " & Dval2 & " And p.company In(" & SearchString & ") " & _
               " And sd.batchno=stock.batchno group by s.invno, s.invdate, s.pcode,sd.pno1, sd.batchno,stock.expdate,sd.quantity,sd.freequantity," & _
               "sd.discountper,sd.rate,sd.taxper,P.PNAME,stock.purchaserate,sd.mrp, party.pname,p.company,p.pack1, p.pack2"

        ddSale = mpReturnDatatable(dtSaledetail, G_DtoleCon)

        ' Credit note lines are tied to their sale by matching 'SALE-' plus sale.invno to
        ' RetInvno, so RetInvno SALE-105 matches invoice 105. Because this is a left join, a
        ' return with no matching sale keeps a null pcode and invdate. Tax percents are summed per
        ' line as in the sale query.
        dtSaleRetDetail = "Select c.creditno, c.creditdate,cd.pno1, cd.batchno, cd.expdate, cd.quantity, cd.quantityfree, cd.discountper, cd.rate1, cd.taxtype, cd.RetInvno," & _
                         "sale.pcode, sale.invdate, sum(taxplan.percent) As taxPerTot,sale.pcode  " & _
                         " from (((credit c inner join creditdetail cd On c.creditno=cd.creditno) left join sale On  'SALE-'+sale.invno=cd.retinvno ) left join taxplan on taxplan.taxname=cd.taxtype) left join product on cd.pno1=product.pno1 " & _
                         " where c.creditdate between  " & Dval1 & " And " & Dval2 & " and product.company in (" & SearchString & ")" & _
                         " group by c.creditno, c.creditdate,cd.pno1, cd.batchno, cd.expdate, cd.quantity, cd.quantityfree, cd.discountper, cd.rate1, cd.taxtype, cd.RetInvno, sale.invdate,sale.pcode"
        ddSaleret = mpReturnDatatable(dtSaleRetDetail, G_DtoleCon)

        ' Maximum is set one above the row count, so values 0 to count-1 stay in range even for an
        ' empty table. DoEvents lets the form repaint before the loop blocks the UI thread.
        Wait.Show()
        Wait.ProgressBar1.Maximum = ddParty.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Creating Parties File..."
        System.Windows.Forms.Application.DoEvents()
        Dim iii As Integer = 0
        mpWriteToTextFile(StPath, "Party Row:" & ddParty.Rows.Count.ToString, 1)
        Dim add1 As String
        Dim add2 As String
        Dim city As String
        Dim state As String
        Dim pin As String
        Dim ph As String

        ' Writes one c-file row per customer. OleDb binds each ? by position, not by parameter
        ' name, so the order of the AddWithValue calls must match the column list.
        While iii < ddParty.Rows.Count
            Wait.ProgressBar1.Value = iii
            dtInsert1 = "insert into " & stName3 & ".dbf(STK_CODE,CUST_CODE,CUST_NAME,CUST_ADD,cust_add1,city,state,zip,tel) values(?,?,?,?,?,?,?,?,?)"
            dbcon = New OleDbCommand
            add1 = ""
            add2 = ""
            city = ""
            state = ""
            ph = ""

            ' A null column becomes an empty string. Both address lines are then cut to 50
            ' characters.
            add1 = IIf(IsDBNull(ddParty.Rows(iii).Item("address1")), "", ddParty.Rows(iii).Item("address1").ToString)
            If add1.Length > 50 Then add1 = add1.Substring(0, 50)
            add2 = IIf(IsDBNull(ddParty.Rows(iii).Item("address2")), "", ddParty.Rows(iii).Item("address2").ToString)
            If add2.Length > 50 Then add2 = add2.Substring(0, 50)
            city = IIf(IsDBNull(ddParty.Rows(iii).Item("city")), "", ddParty.Rows(iii).Item("city").ToString)
            state = IIf(IsDBNull(ddParty.Rows(iii).Item("state")), "", ddParty.Rows(iii).Item("state").ToString)
            pin = IIf(IsDBNull(ddParty.Rows(iii).Item("pincode")), "", ddParty.Rows(iii).Item("pincode").ToString)
            ph = IIf(IsDBNull(ddParty.Rows(iii).Item("phone1")), "", ddParty.Rows(iii).Item("phone1").ToString)

            dbcon = New OleDbCommand(dtInsert1, dbfcon)


            dbcon.Parameters.AddWithValue("@STK_CODE", stName)
            ' Str puts a leading space before non-negative numbers, and LTrim removes it. The name
            ' is cut to its first 30 characters.
            dbcon.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(ddParty.Rows(iii).Item("pcode").ToString)))
            dbcon.Parameters.AddWithValue("@CUST_NAME", Mid(ddParty.Rows(iii).Item("pname").ToString, 1, 30))
            dbcon.Parameters.AddWithValue("@CUST_ADD", add1)
            dbcon.Parameters.AddWithValue("@cust_add1", add2)
            dbcon.Parameters.AddWithValue("@city", city)
            dbcon.Parameters.AddWithValue("@state", state)
            dbcon.Parameters.AddWithValue("@zip", pin)
            dbcon.Parameters.AddWithValue("@tel", ph)
            dbcon.ExecuteNonQuery()
            dbcon.Dispose()
            iii = iii + 1
        End While
        Wait.ProgressBar1.Maximum = ddProduct.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        System.Windows.Forms.Application.DoEvents()
        iii = 0
        mpWriteToTextFile(StPath, "Product Row:" & ddProduct.Rows.Count.ToString, 1)
        ' Writes one p-file row per product, with the positional parameters again in the same
        ' order as the column list.
        While iii < ddProduct.Rows.Count
            Wait.ProgressBar1.Value = iii
            dtInsert2 = "insert into " & stName1 & ".dbf(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,price) values(?,?,?,?,?,?,?)"

            Using dbcon1
                dbcon1 = New OleDbCommand(dtInsert2, dbfcon)
                dbcon1.Parameters.AddWithValue("@STK_CODE", stName)
                dbcon1.Parameters.AddWithValue("@comp_CODE", ddProduct.Rows(iii).Item("company").ToString.Trim)
                dbcon1.Parameters.AddWithValue("@comp_NAME", ddProduct.Rows(iii).Item("companyname").ToString)
                dbcon1.Parameters.AddWithValue("@prod_code", ddProduct.Rows(iii).Item("pno1").ToString.Trim)
                dbcon1.Parameters.AddWithValue("@prod_name", ddProduct.Rows(iii).Item("pname").ToString)
                ' The pack text joins both pack fields with an X, so 10 and 1 give "10X1".
                dbcon1.Parameters.AddWithValue("@pack_name", ddProduct.Rows(iii).Item("pack1").ToString.Trim + "X" + ddProduct.Rows(iii).Item("pack2").ToString.Trim)
                ' The stock MRP is used when it exists and is above zero; otherwise the product's
                ' own MRP is used. For example, SMRP 0 with PMRP 55 writes 55.
                If Not IsDBNull(ddProduct.Rows(iii).Item("smrp")) AndAlso ddProduct.Rows(iii).Item("smrp") > 0 Then
                    dbcon1.Parameters.AddWithValue("@price", ddProduct.Rows(iii).Item("smrp").ToString)
                Else
                    dbcon1.Parameters.AddWithValue("@price", ddProduct.Rows(iii).Item("pmrp").ToString)
                End If
                dbcon1.ExecuteNonQuery()
            End Using
            iii = iii + 1

        End While
        Wait.ProgressBar1.Maximum = ddSale.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales..."
        System.Windows.Forms.Application.DoEvents()
        iii = 0
        mpWriteToTextFile(StPath, "Sale Row:" & ddSale.Rows.Count.ToString, 1)

        ' Each sale line becomes one s-file row tagged SO. The values are passed as text, so the
        ' DBF field types do the conversion.
        While iii < ddSale.Rows.Count
            Wait.ProgressBar1.Value = iii
            Using dbcon2
                dtInsert3 = "insert into " & stName2 & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"


                dbcon2 = New OleDbCommand(dtInsert3, dbfcon)
                dbcon2.Parameters.AddWithValue("@STK_CODE", stName)
                dbcon2.Parameters.AddWithValue("@cust_CODE", ddSale.Rows(iii).Item("pcode").ToString)
                dbcon2.Parameters.AddWithValue("@prod_CODE", LTrim(Str(ddSale.Rows(iii).Item("pNO1").ToString)))
                Dim dt As String = ""
                ' A null invoice date is written as an empty string. Otherwise the date becomes
                ' dd/MM/yy text.
                dt = If(IsDBNull(ddSale.Rows(iii).Item("invdate")), "", Format(ddSale.Rows(iii).Item("invdate"), "dd/MM/yy"))
                dbcon2.Parameters.AddWithValue("@tran_date", dt)
                dbcon2.Parameters.AddWithValue("@Inv_Num", ddSale.Rows(iii).Item("invno").ToString)
                dbcon2.Parameters.AddWithValue("@Batch_Num", ddSale.Rows(iii).Item("batchno").ToString)
                ' The expiry becomes six-character MMyyyy text, such as 07 followed by the year. A
                ' null or empty expiry is written as a database null.
                If Not IsDBNull(ddSale.Rows(iii).Item("expdate")) Then
                    If ddSale.Rows(iii).Item("expdate").ToString <> "" Then
                        dbcon2.Parameters.AddWithValue("@exp_date", Format(ddSale.Rows(iii).Item("expdate"), "MMyyyy"))
                    Else
                        dbcon2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                    End If
                Else
                    dbcon2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                End If
                dbcon2.Parameters.AddWithValue("@Qty", ddSale.Rows(iii).Item("quantity").ToString)
                dbcon2.Parameters.AddWithValue("@Free_units", ddSale.Rows(iii).Item("freequantity").ToString)
                dbcon2.Parameters.AddWithValue("@Discounts", ddSale.Rows(iii).Item("discountper").ToString)
                dbcon2.Parameters.AddWithValue("@Sale_price", ddSale.Rows(iii).Item("rate").ToString)
                dbcon2.Parameters.AddWithValue("@Sale_Tax", ddSale.Rows(iii).Item("TaxPerTot").ToString)
                dbcon2.Parameters.AddWithValue("@Tran_type", "SO")
                dbcon2.ExecuteNonQuery()
            End Using
            iii = iii + 1
        End While
        Wait.ProgressBar1.Maximum = ddSaleret.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Return..."
        System.Windows.Forms.Application.DoEvents()
        iii = 0
        mpWriteToTextFile(StPath, "Sales Return Row:" & ddSaleret.Rows.Count.ToString, 1)

        ' Returns go into the same s file as sales, tagged SR. Inv_Num holds the credit note
        ' number, while tran_date is the matched sale's date, or null when no sale matched.
        While iii < ddSaleret.Rows.Count
            Wait.ProgressBar1.Value = iii
            Using dbcon2
                dtInsert3 = "insert into " & stName2 & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"


                dbcon2 = New OleDbCommand(dtInsert3, dbfcon)
                dbcon2.Parameters.AddWithValue("@STK_CODE", stName)
                dbcon2.Parameters.AddWithValue("@cust_CODE", ddSaleret.Rows(iii).Item("PCODE").ToString)
                dbcon2.Parameters.AddWithValue("@prod_CODE", ddSaleret.Rows(iii).Item("pNO1").ToString)
                If Not IsDBNull(ddSaleret.Rows(iii).Item("INVDATE")) Then
                    dbcon2.Parameters.AddWithValue("@tran_date", Format(ddSaleret.Rows(iii).Item("INVDATE"), "dd/MM/yy"))
                Else
                    dbcon2.Parameters.AddWithValue("@tran_date", DBNull.Value)
                End If

                dbcon2.Parameters.AddWithValue("@Inv_Num", ddSaleret.Rows(iii).Item("creditno").ToString)
                dbcon2.Parameters.AddWithValue("@Batch_Num", ddSaleret.Rows(iii).Item("batchno").ToString)
                If Not IsDBNull(ddSaleret.Rows(iii).Item("expdate")) Then
                    dbcon2.Parameters.AddWithValue("@exp_date", Format(ddSaleret.Rows(iii).Item("expdate"), "MMyyyy"))
                Else
                    dbcon2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                End If
                ' Val turns numeric text into a number, and empty text from a null column gives 0.
                ' Sales rows, by contrast, pass their raw text.
                dbcon2.Parameters.AddWithValue("@Qty", Val(ddSaleret.Rows(iii).Item("quantity").ToString))
                dbcon2.Parameters.AddWithValue("@Free_units", Val(ddSaleret.Rows(iii).Item("quantityfree").ToString))
                dbcon2.Parameters.AddWithValue("@Discounts", Val(ddSaleret.Rows(iii).Item("discountper").ToString))
                dbcon2.Parameters.AddWithValue("@Sale_price", Val(ddSaleret.Rows(iii).Item("rate1").ToString))
                dbcon2.Parameters.AddWithValue("@Sale_Tax", Val(ddSaleret.Rows(iii).Item("taxPerTot").ToString))
                dbcon2.Parameters.AddWithValue("@Tran_type", "SR")
                dbcon2.ExecuteNonQuery()
            End Using
            iii = iii + 1
        End While
        Wait.ProgressBar1.Maximum = ddSale.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting M Sales..."
        System.Windows.Forms.Application.DoEvents()
        iii = 0
        mpWriteToTextFile(StPath, "M Sales Row:" & ddSale.Rows.Count.ToString, 1)
        ' ddSale is read a second time to fill the m file. Each sale line gets a row here as well
        ' as in the s file, with different columns and date formats: dd/MM/yyyy for the invoice
        ' date and MM/yyyy for the expiry.
        While iii < ddSale.Rows.Count
            Wait.ProgressBar1.Value = iii
            Using dbcon3
                dtInsert4 = "insert into " & stName4 & ".dbf(STK_CODE,Inv_No,inv_date,prod_CODE,prod_name,pack_size,comp_name,comp_code,BatchNum,expdate,pts,ptr,mrp,mrp_incvat,ptr_incvat,vat_value) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                dbcon3 = New OleDbCommand(dtInsert4, dbfcon)
                dbcon3.Parameters.AddWithValue("@STK_CODE", stName)
                dbcon3.Parameters.AddWithValue("@Inv_No", ddSale.Rows(iii).Item("invno"))
                dbcon3.Parameters.AddWithValue("@inv_date", Format(ddSale.Rows(iii).Item("invdate"), "dd/MM/yyyy"))
                dbcon3.Parameters.AddWithValue("@prod_CODE", ddSale.Rows(iii).Item("pNO1").ToString.Trim)
                dbcon3.Parameters.AddWithValue("@prod_name", ddSale.Rows(iii).Item("ProductName"))
                dbcon3.Parameters.AddWithValue("@pack_size", ddSale.Rows(iii).Item("Pack1").ToString.Trim + "X" + ddSale.Rows(iii).Item("Pack2").ToString.Trim)
                dbcon3.Parameters.AddWithValue("@comp_name", ddSale.Rows(iii).Item("CompanyName").ToString)
                dbcon3.Parameters.AddWithValue("@comp_code", ddSale.Rows(iii).Item("company").ToString)
                dbcon3.Parameters.AddWithValue("@BatchNum", ddSale.Rows(iii).Item("batchno").ToString)
                If Not IsDBNull(ddSale.Rows(iii).Item("expdate")) Then
                    dbcon3.Parameters.AddWithValue("@expdate", Format(ddSale.Rows(iii).Item("expdate"), "MM/yyyy"))
                Else
                    dbcon3.Parameters.AddWithValue("@expdate", DBNull.Value)
                End If
                ' pts takes the stock purchase rate and ptr takes the sale rate. Empty values
                ' become 0 through Val.
                dbcon3.Parameters.AddWithValue("@pts", Val(ddSale.Rows(iii).Item("purchaserate").ToString))
                dbcon3.Parameters.AddWithValue("@ptr", Val(ddSale.Rows(iii).Item("rate").ToString))
                dbcon3.Parameters.AddWithValue("@mrp", Val(ddSale.Rows(iii).Item("mrp").ToString))
                ' mrp_incvat is Y only when the first taxonrate for the line's tax name equals 3.
                ' ptr_incvat is N in both branches.
                If ddSale.Rows(iii).Item("taxONRateTAx") = 3 Then
                    dbcon3.Parameters.AddWithValue("@mrp_incvat", "Y")
                    dbcon3.Parameters.AddWithValue("@ptr_incvat", "N")
                Else
                    dbcon3.Parameters.AddWithValue("@mrp_incvat", "N")
                    dbcon3.Parameters.AddWithValue("@ptr_incvat", "N")
                End If
                dbcon3.Parameters.AddWithValue("@vat_value", Val(ddSale.Rows(iii).Item("TaxPertot").ToString))
                dbcon3.ExecuteNonQuery()
            End Using
            iii = iii + 1
        End While
        ' A blank answer, or Cancel, keeps the archive in WArea.
        stPath2 = InputBox("Enter Directory Path Where You Want To Store Data." & Chr(13) & Chr(10) & "Default Path: " & WArea, "Directory Selection")
        If stPath2 = "" Then
            FinalPath = WArea
        Else
            FinalPath = stPath2
        End If

        ' The archive name is the code, month and year digit with no letter prefix, so code AB1
        ' gives AB1034.zip in the chosen folder. The file names are rebuilt the same way as
        ' before, so they point at the files just filled.
        StArea1 = FinalPath & "\" & stName & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        stName1 = "p" & stName & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        stName2 = "s" & stName & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        stName3 = "c" & stName & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

        Dim zipFiles As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile
        ' The four .dbf files written above for this code and period are added at the root of the
        ' archive.
        Dim filesToZip() As String = {WArea & "\" & stName1 & ".dbf", WArea & "\" & stName2 & ".dbf", WArea & "\" & stName3 & ".dbf", WArea & "\" & stName4 & ".dbf"}
        For Each fileName As String In filesToZip
            zipFiles.AddFile(fileName, "")
        Next fileName
        ' The .zip suffix is added unless the path already contains .zip in any letter case.
        If Not StArea1.ToUpper.Contains(".ZIP") Then StArea1 = StArea1 + ".zip"
        zipFiles.Save(StArea1)
        zipFiles.Dispose()
        ' Success is judged by the zip existing; a failed row has already stopped the export.
        If System.IO.File.Exists(StArea1) Then created = 1
        If created <> 0 Then
            MsgBox("File Created Sucessfully." & Chr(13) & Chr(10) & StArea1)
        Else
            MsgBox("File Creation Failed. Try Again.")
        End If
        Wait.Close()
        Exit Sub
Err1:
        ' The log is appended to when it exists and opened with 0 otherwise, so the error text
        ' still reaches a file if the run failed before or during the first log write.
        If System.IO.File.Exists(StPath) Then
            mpWriteToTextFile(StPath, Err.Description & " " & Err.Number, 1)
        Else
            mpWriteToTextFile(StPath, Err.Description & " " & Err.Number, 0)
        End If
        ' Any error is appended to ImsError_DBF.txt, and the export reports failure and stops.
        Wait.Close()
        MsgBox("File Creation Failed. Try Again.")
        Exit Sub
    End Sub


End Module
