' Exports one period's sales data into four dBase files named from a stockist code and the period,
' then packs them into a zip file. The period comes from Mytable1000_, and the stockist code is
' suggested from Mytable307_, where each run also adds a row. Template .dbf files in WArea are
' copied under the new names. Four select queries on G_DtoleCon fill DataTables, and each row is
' inserted into the matching copy through dbfcon. The work relies on shared module state (WArea,
' cdt1, cdt2, Mytable1000_, Mytable307_, G_DtoleCon, dbfcon) and on the Wait form, and each step
' is logged to ImsError.txt.
Imports DAO
Imports ADODB
Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports System.Drawing.Imaging
Imports Ionic.Zip
Partial Module clsConvert


    ''' <summary>
    ''' Takes no arguments and works only on module-level state. dbfcon must already be open,
    ''' because OleDbCommand.ExecuteNonQuery is called on it without opening it.
    ''' </summary>
    Sub OpenTableIMS_DtOleDbAll_Dbf_G160520()
        Dim k1 As Integer
        ' Any runtime error is logged and stops the export with a failure message.
        On Error GoTo ErrHandler
        ' The log file sits under WArea\operation. Windows accepts both the forward slash here and
        ' the backslashes used elsewhere.
        Dim strFilenameString As String = WArea & "/operation/ImsError.txt"
        ' Called with 0 here and with 1 for every later progress line. The error handler passes 0
        ' only when the log file does not exist yet.
        mpWriteToTextFile(strFilenameString, "IMS Started", 0)
        Dim dtqDtProductBillWise1 As New DataTable()
        Dim dtqDtExpired As New DataTable()
        Dim dtDtOleCustomer As New DataTable()
        Dim dtDtOleCompany As New DataTable()
        Dim dtDtOleProduct As New DataTable()
        Dim dtDtOleSale As New DataTable()
        Dim dtSaleReturn As New DataTable()
        Dim dtDtOleStockist As New DataTable()

        Dim q1DtProductBillWise As String = String.Empty
        Dim q2PatchTotal As String = String.Empty
        Dim q8DtProductBillWise As String = String.Empty
        Dim QUERY2 As String = String.Empty
        Dim QUERY4 As String = String.Empty
        Dim QUERY5 As String = String.Empty
        Dim cdt1M As String = ""
        Dim cdt2m As String = ""
        Dim m, m1, m2, Y, y1, bstk, bratio As String
        Dim MResult As MsgBoxResult

        ' vbDefaultButton2 makes No the default, so pressing Enter at this prompt cancels the
        ' export.
        MResult = MsgBox("Do You Want To Start Making File?", vbYesNo + vbInformation + vbDefaultButton2)
        If MResult = vbNo Then
            Exit Sub
        End If


        ' Both ends of the year are widened by one day. BETWEEN in the queries is inclusive, so
        ' the exported range also takes in the day before the start and the day after the end.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)
        ' The cutoff check and every generated name below use cdt1 and cdt2 as they are once this
        ' modal dialog closes.
        Dialog.ShowDialog()
        ' Periods whose extended end falls after this fixed cutoff end the routine with no
        ' message.
        If cdt2 > "31/07/2020" Then
            Exit Sub
        End If

        ' The first saved code becomes the default answer in the input box, or an empty default
        ' when the table has no rows.
        bstk = ""
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveFirst()
            bstk = Mytable307_.Fields("batchno").Value
        End If

        ' InputBox returns an empty string on Cancel, so cancelling and clearing the box both end
        ' the routine here.
        bstk = InputBox("Please Enter Stockist Code", , bstk)
        If bstk = "" Then Exit Sub
        ' The code is built into file names and into table names that are joined into SQL text, so
        ' only letters, digits and underscore get past this loop.
        For Each ch As Char In bstk
            If Not (Char.IsLetterOrDigit(ch) OrElse ch = "_"c) Then
                MsgBox("Invalid Stockist Code.")
                Exit Sub
            End If
        Next
        ' The history row is saved before any files are made, so it stays even when a later step
        ' fails.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveLast()
        End If
        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = bstk
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        ' Each name is a prefix, the code, the two-digit month of cdt1 and the last digit of its
        ' year (the fourth character of "yyyy"). For example, code AB12 with cdt1 in month 03 of a
        ' year ending in 9 gives pAB12039.
        m1 = "p" & bstk & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        m2 = "s" & bstk & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        m = "c" & bstk & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        Y = "m" & bstk & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

        ' Old outputs with the same names are removed so that each run starts from empty copies of
        ' the templates.
        If System.IO.File.Exists(WArea & "\" & m1 & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & m1 & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & m2 & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & m2 & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & m & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & m & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & Y & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & Y & ".dbf")
        End If
        ' The templates p, s, c and m .dbf in WArea supply the column layouts the inserts below
        ' expect. If a template is missing, FileCopy raises an error and control goes to
        ' ErrHandler.
        FileCopy(WArea & "\p.dbf", WArea & "\" & m1 & ".dbf")
        FileCopy(WArea & "\s.dbf", WArea & "\" & m2 & ".dbf")
        FileCopy(WArea & "\c.dbf", WArea & "\" & m & ".dbf")
        FileCopy(WArea & "\m.dbf", WArea & "\" & Y & ".dbf")
        Dim oDt As New OleDbCommand()
        Dim oDt1 As New OleDbCommand()
        Dim oDt4 As New OleDbCommand()
        Dim oDt2 As New OleDbCommand()
        Dim QUERY1 As String = ""
        Dim QUERY3 As String = ""
        Dim QUERY6 As String = ""
        Dim QUERY8 As String = ""
        oDt = New OleDbCommand()
        oDt1 = New OleDbCommand()
        oDt4 = New OleDbCommand()
        oDt2 = New OleDbCommand()
        Dim d1 As String = ""
        Dim d2 As String = ""
        ' Formats cdt1 and cdt2 as Access literals #MM-dd-yyyy#.
        d1 = "#" & Format(cdt1, "MM-dd-yyyy") & "#"
        d2 = "#" & Format(cdt2, "MM-dd-yyyy") & "#"
        ' The inner join on sale keeps only parties with at least one invoice in the period.
        ' DISTINCT makes each party appear once however many invoices it has.
        q1DtProductBillWise = "select distinct p.pcode, p.pname, p.address1, p.address2, p.city, p.[state],p.pincode,p.phone1 from sale inner join party p on sale.pcode=p.pcode " & _
        "  where sale.invdate between " & d1 & " And " & d2
        dtDtOleCustomer = mpReturnDatatable(q1DtProductBillWise, G_DtoleCon)
        ' Lists each product sold in the period. LAST(stock.mrp) gives SMRP from the product's
        ' stock rows, and the company name is read from the party table. The left joins keep
        ' products that have no stock or no company row, with nulls in those fields.
        q2PatchTotal = "select distinct p.pno1, p.pname,p.pack1, p.pack2, p.mrp as PMRP,p.company, party.pname as companyName, last(stock.mrp) as SMRP  from (((sale inner join saledetail on sale.invno=saledetail.invno ) inner join product p on saledetail.pno1=p.pno1)  " & _
        " left join stock on p.pno1=stock.pno1 ) left join party on p.company=party.pcode " & _
        " where sale.invdate between " & d1 & " And " & d2 & " group by p.pno1, p.pname,p.pack1, p.pack2, p.mrp, party.pname,p.company"
        dtDtOleCompany = mpReturnDatatable(q2PatchTotal, G_DtoleCon)
        ' Returns one row per invoice line, joined to its stock batch and tax plan. Grouping adds
        ' up taxplan.percent over every plan row that shares the line's tax name: two rows of 6
        ' give TaxPertot 12. The inner joins drop lines with no matching batch or tax plan.
        q8DtProductBillWise = "select s.invno, s.invdate, s.pcode,sd.pno1,P.PNAME AS ProductName, sd.batchno,stock.expdate,sd.quantity,sd.freequantity,sd.discountper,sd.rate,stock.purchaserate, sd.mrp" & _
        ", party.pname as CompanyName, p.company ,p.pack1, p.pack2,sd.taxper,first(taxplan.taxonrate) as taxONRateTAx,sum(taxplan.percent) as TaxPertot " & _
        " from(((((sale s inner join saledetail sd on s.invno=sd.invno) inner join stock On sd.pno1=stock.pno1 And sd.batchno=stock.batchno) inner join taxplan On sd.taxper=taxplan.[taxname]) left join product p on sd.pno1=p.pno1) left join party on p.company=party.pcode) " & _
        " where s.invdate between  " & d1 & " And " & d2 & " group by s.invno, s.invdate, s.pcode,sd.pno1, sd.batchno,stock.expdate,sd.quantity,sd.freequantity,sd.discountper,sd.rate,sd.taxper,P.PNAME,stock.purchaserate,sd.mrp, party.pname,p.company,p.pack1, p.pack2"
        dtDtOleSale = mpReturnDatatable(q8DtProductBillWise, G_DtoleCon)

        ' Links each credit-note line to its original sale by prefixing the invoice number, so
        ' invno 105 matches retinvno SALE-105. The left joins keep returns with no matching sale
        ' or tax plan, and those rows carry null sale fields.
        QUERY2 = "select c.creditno, c.creditdate,cd.pno1, cd.batchno, cd.expdate, cd.quantity, cd.quantityfree, cd.discountper, cd.rate1, cd.taxtype, cd.RetInvno,sale.pcode, sale.invdate, sum(taxplan.percent) as taxPerTot,sale.pcode  " & _
        " from ((credit c inner join creditdetail cd on c.creditno=cd.creditno) left join sale on  'SALE-'+sale.invno=cd.retinvno ) left join taxplan on taxplan.taxname=cd.taxtype where c.creditdate between  " & d1 & " And " & d2 & " group by c.creditno, c.creditdate,cd.pno1, cd.batchno, cd.expdate, cd.quantity, cd.quantityfree, cd.discountper, cd.rate1, cd.taxtype, cd.RetInvno, sale.invdate,sale.pcode"

        dtSaleReturn = mpReturnDatatable(QUERY2, G_DtoleCon)

        Wait.Show()
        ' The maximum is one more than the row count, so the value, which runs from 0 to count-1,
        ' stays within range.
        Wait.ProgressBar1.Maximum = dtDtOleCustomer.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Creating Parties File..."
        ' The loops run on the UI thread, so DoEvents is what lets the Wait form repaint with its
        ' new caption.
        Application.DoEvents()
        Dim kq As Integer = 0
        mpWriteToTextFile(strFilenameString, "Party Insert", 1)
        While kq < dtDtOleCustomer.Rows.Count
            mpWriteToTextFile(strFilenameString, "Party Row:" & kq + 1, 1)
            Wait.ProgressBar1.Value = kq
            ' The table name is the copied file's name, so dbfcon has to point at the folder that
            ' holds these copies.
            QUERY1 = "insert into " & m & ".dbf(STK_CODE,CUST_CODE,CUST_NAME,CUST_ADD,cust_add1,city,state,zip,tel) values(?,?,?,?,?,?,?,?,?)"

            oDt = New OleDbCommand()
            Dim addr1 As String = ""
            Dim addr2 As String = ""
            Dim city As String = ""
            Dim campus As String = ""
            Dim qual As String = ""
            Dim stat As String = ""
            oDt = New OleDbCommand()
            ' Null addresses become empty strings, and longer addresses are cut to 50 characters.
            ' City, state, pincode and phone are passed through at full length.
            addr1 = IIf(IsDBNull(dtDtOleCustomer.Rows(kq)("address1")), "", dtDtOleCustomer.Rows(kq)("address1").ToString())
            If addr1.Length > 50 Then
                addr1 = addr1.Substring(0, 50)
            End If
            addr2 = IIf(IsDBNull(dtDtOleCustomer.Rows(kq)("address2")), "", dtDtOleCustomer.Rows(kq)("address2").ToString())
            If addr2.Length > 50 Then
                addr2 = addr2.Substring(0, 50)
            End If
            city = IIf(IsDBNull(dtDtOleCustomer.Rows(kq)("city")), "", dtDtOleCustomer.Rows(kq)("city").ToString())
            stat = IIf(IsDBNull(dtDtOleCustomer.Rows(kq)("state")), "", dtDtOleCustomer.Rows(kq)("state").ToString())
            Dim zipCode As String = IIf(IsDBNull(dtDtOleCustomer.Rows(kq)("pincode")), "", dtDtOleCustomer.Rows(kq)("pincode").ToString())
            Dim tel As String = IIf(IsDBNull(dtDtOleCustomer.Rows(kq)("phone1")), "", dtDtOleCustomer.Rows(kq)("phone1").ToString())

            ' OleDb binds "?" markers by position, not by name, so the AddWithValue calls must
            ' follow the column order in QUERY1.
            oDt = New OleDbCommand(QUERY1, dbfcon)
            oDt.Parameters.AddWithValue("@STK_CODE", bstk)
            ' Str turns the code into a number and adds a leading space that LTrim removes, e.g.
            ' "0042" becomes "42"; a non-numeric code raises an error and the export stops.
            oDt.Parameters.AddWithValue("@CUST_CODE", LTrim(Str(dtDtOleCustomer.Rows(kq)("pcode").ToString())))
            ' Mid keeps the first 30 characters of the name. Shorter names are passed unchanged.
            oDt.Parameters.AddWithValue("@CUST_NAME", Mid(dtDtOleCustomer.Rows(kq)("pname").ToString(), 1, 30))
            oDt.Parameters.AddWithValue("@CUST_ADD", addr1)
            oDt.Parameters.AddWithValue("@cust_add1", addr2)
            oDt.Parameters.AddWithValue("@city", city)
            oDt.Parameters.AddWithValue("@state", stat)
            oDt.Parameters.AddWithValue("@zip", zipCode)
            oDt.Parameters.AddWithValue("@tel", tel)
            oDt.ExecuteNonQuery()
            oDt.Dispose()


            kq += 1

        End While


        Wait.ProgressBar1.Maximum = dtDtOleCompany.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        Application.DoEvents()
        kq = 0
        mpWriteToTextFile(strFilenameString, "Product Insert", 1)
        While kq < dtDtOleCompany.Rows.Count
            mpWriteToTextFile(strFilenameString, "Product Row:" & kq + 1, 1)
            Wait.ProgressBar1.Value = kq

            QUERY3 = "insert into " & m1 & ".dbf(STK_CODE,comp_CODE,comp_NAME,prod_code,prod_name,pack_name,price) values(?,?,?,?,?,?,?)"


            Using oDt1
                oDt1 = New OleDbCommand(QUERY3, dbfcon)
                oDt1.Parameters.AddWithValue("@STK_CODE", bstk)
                ' Company and product codes are trimmed. Names are copied as they are.
                oDt1.Parameters.AddWithValue("@comp_CODE", dtDtOleCompany.Rows(kq)("company").ToString().Trim())
                oDt1.Parameters.AddWithValue("@comp_NAME", dtDtOleCompany.Rows(kq)("companyname").ToString())
                oDt1.Parameters.AddWithValue("@prod_code", dtDtOleCompany.Rows(kq)("pno1").ToString().Trim())
                oDt1.Parameters.AddWithValue("@prod_name", dtDtOleCompany.Rows(kq)("pname").ToString())
                ' Joins the two pack fields with an X, for example 10 and 15 give 10X15.
                oDt1.Parameters.AddWithValue("@pack_name", dtDtOleCompany.Rows(kq)("pack1").ToString().Trim() & "X" & dtDtOleCompany.Rows(kq)("pack2").ToString().Trim())
                ' AndAlso skips the comparison when SMRP is null. A null, zero or negative stock
                ' MRP falls back to the product's own MRP.
                If Not IsDBNull(dtDtOleCompany.Rows(kq)("smrp")) AndAlso dtDtOleCompany.Rows(kq)("smrp") > 0 Then
                    oDt1.Parameters.AddWithValue("@price", dtDtOleCompany.Rows(kq)("smrp").ToString())
                Else
                    oDt1.Parameters.AddWithValue("@price", dtDtOleCompany.Rows(kq)("pmrp").ToString())
                End If
                oDt1.ExecuteNonQuery()
            End Using

            kq += 1
        End While

        Wait.ProgressBar1.Maximum = dtDtOleSale.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales..."
        Application.DoEvents()
        kq = 0
        mpWriteToTextFile(strFilenameString, "Sale Insert", 1)
        While kq < dtDtOleSale.Rows.Count
            mpWriteToTextFile(strFilenameString, "Sale Row:" & kq + 1, 1)
            Wait.ProgressBar1.Value = kq
            Using oDt2
                QUERY5 = "insert into " & m2 & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                oDt2 = New OleDbCommand(QUERY5, dbfcon)
                oDt2.Parameters.AddWithValue("@STK_CODE", bstk)
                ' The customer code is written as stored here, without the Str conversion used in
                ' the parties file.
                oDt2.Parameters.AddWithValue("@cust_CODE", dtDtOleSale.Rows(kq)("pcode").ToString())
                ' The product code goes through Str and LTrim here, so a non-numeric pno1 stops
                ' the export. The product file writes the same code as trimmed text.
                oDt2.Parameters.AddWithValue("@prod_CODE", LTrim(Str(dtDtOleSale.Rows(kq)("pNO1").ToString())))
                Dim dd1 As String = ""
                ' The date has a two-digit year. A null date becomes an empty string, not DBNull.
                dd1 = If(IsDBNull(dtDtOleSale.Rows(kq)("invdate")), "", Format(dtDtOleSale.Rows(kq)("invdate"), "dd/MM/yy"))

                oDt2.Parameters.AddWithValue("@tran_date", dd1)
                oDt2.Parameters.AddWithValue("@Inv_Num", dtDtOleSale.Rows(kq)("invno").ToString())
                oDt2.Parameters.AddWithValue("@Batch_Num", dtDtOleSale.Rows(kq)("batchno").ToString())
                ' Expiry is written as six digits, month then four-digit year. Both a null value
                ' and one whose text is empty become DBNull.
                If Not IsDBNull(dtDtOleSale.Rows(kq)("expdate")) Then
                    If dtDtOleSale.Rows(kq)("expdate").ToString() <> "" Then
                        oDt2.Parameters.AddWithValue("@exp_date", Format(dtDtOleSale.Rows(kq)("expdate"), "MMyyyy"))
                    Else
                        oDt2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                    End If
                Else
                    oDt2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                End If
                oDt2.Parameters.AddWithValue("@Qty", dtDtOleSale.Rows(kq)("quantity").ToString())
                oDt2.Parameters.AddWithValue("@Free_units", dtDtOleSale.Rows(kq)("freequantity").ToString())
                oDt2.Parameters.AddWithValue("@Discounts", dtDtOleSale.Rows(kq)("discountper").ToString())
                oDt2.Parameters.AddWithValue("@Sale_price", dtDtOleSale.Rows(kq)("rate").ToString())
                oDt2.Parameters.AddWithValue("@Sale_Tax", dtDtOleSale.Rows(kq)("TaxPerTot").ToString())
                ' Sales rows are marked SO. Returns go into the same file marked SR.
                oDt2.Parameters.AddWithValue("@Tran_type", "SO")

                oDt2.ExecuteNonQuery()
            End Using

            kq += 1
        End While

        Wait.ProgressBar1.Maximum = dtSaleReturn.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Return..."
        Application.DoEvents()
        kq = 0
        mpWriteToTextFile(strFilenameString, "Sales Return Insert", 1)
        While kq < dtSaleReturn.Rows.Count
            mpWriteToTextFile(strFilenameString, "Sales Return Row:" & kq + 1, 1)
            Wait.ProgressBar1.Value = kq
            Using oDt2
                QUERY5 = "insert into " & m2 & ".dbf(STK_CODE,cust_CODE,prod_CODE,tran_date,Inv_Num,Batch_Num,exp_date,Qty,Free_units,Discounts,Sale_price,Sale_Tax,Tran_type) values(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                oDt2 = New OleDbCommand(QUERY5, dbfcon)
                oDt2.Parameters.AddWithValue("@STK_CODE", bstk)
                ' PCODE comes from the joined sale. When no sale matched, it is null and ToString
                ' writes an empty string.
                oDt2.Parameters.AddWithValue("@cust_CODE", dtSaleReturn.Rows(kq)("PCODE").ToString())
                oDt2.Parameters.AddWithValue("@prod_CODE", dtSaleReturn.Rows(kq)("pNO1").ToString())
                If Not IsDBNull(dtSaleReturn.Rows(kq)("INVDATE")) Then
                    ' The transaction date is the original sale's invoice date, not the credit
                    ' date, so returns with no matching sale get a null date.
                    oDt2.Parameters.AddWithValue("@tran_date", Format(dtSaleReturn.Rows(kq)("INVDATE"), "dd/MM/yy"))
                Else
                    oDt2.Parameters.AddWithValue("@tran_date", DBNull.Value)
                End If

                ' Inv_Num holds the credit-note number for returns.
                oDt2.Parameters.AddWithValue("@Inv_Num", dtSaleReturn.Rows(kq)("creditno").ToString())
                oDt2.Parameters.AddWithValue("@Batch_Num", dtSaleReturn.Rows(kq)("batchno").ToString())
                If Not IsDBNull(dtSaleReturn.Rows(kq)("expdate")) Then
                    oDt2.Parameters.AddWithValue("@exp_date", Format(dtSaleReturn.Rows(kq)("expdate"), "MMyyyy"))
                Else
                    oDt2.Parameters.AddWithValue("@exp_date", DBNull.Value)
                End If
                ' Val converts text to Double. Empty text gives 0, and reading stops at the first
                ' non-numeric character, so 12abc gives 12.
                oDt2.Parameters.AddWithValue("@Qty", Val(dtSaleReturn.Rows(kq)("quantity").ToString()))
                oDt2.Parameters.AddWithValue("@Free_units", Val(dtSaleReturn.Rows(kq)("quantityfree").ToString()))
                oDt2.Parameters.AddWithValue("@Discounts", Val(dtSaleReturn.Rows(kq)("discountper").ToString()))
                oDt2.Parameters.AddWithValue("@Sale_price", Val(dtSaleReturn.Rows(kq)("rate1").ToString()))
                oDt2.Parameters.AddWithValue("@Sale_Tax", Val(dtSaleReturn.Rows(kq)("taxPerTot").ToString()))
                oDt2.Parameters.AddWithValue("@Tran_type", "SR")

                oDt2.ExecuteNonQuery()
            End Using

            kq += 1
        End While

        ' The M file reuses the sale rows, adding product, company and price detail per invoice
        ' line.
        Wait.ProgressBar1.Maximum = dtDtOleSale.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting M Sales..."
        Application.DoEvents()
        kq = 0
        mpWriteToTextFile(strFilenameString, "M Sales Insert", 1)
        While kq < dtDtOleSale.Rows.Count
            mpWriteToTextFile(strFilenameString, "M Sales Row:" & kq + 1, 1)
            Wait.ProgressBar1.Value = kq
            Using oDt2
                QUERY6 = "insert into " & Y & ".dbf(STK_CODE,Inv_No,inv_date,prod_CODE,prod_name,pack_size,comp_name,comp_code,BatchNum,expdate,pts,ptr,mrp,mrp_incvat,ptr_incvat,vat_value) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                oDt2 = New OleDbCommand(QUERY6, dbfcon)
                oDt2.Parameters.AddWithValue("@STK_CODE", bstk)
                ' The invoice number is passed as the raw field value, so the parameter takes the
                ' column's own type.
                oDt2.Parameters.AddWithValue("@Inv_No", dtDtOleSale.Rows(kq)("invno"))
                oDt2.Parameters.AddWithValue("@inv_date", Format(dtDtOleSale.Rows(kq)("invdate"), "dd/MM/yyyy"))
                oDt2.Parameters.AddWithValue("@prod_CODE", dtDtOleSale.Rows(kq)("pNO1").ToString().Trim())
                oDt2.Parameters.AddWithValue("@prod_name", dtDtOleSale.Rows(kq)("ProductName"))
                oDt2.Parameters.AddWithValue("@pack_size", dtDtOleSale.Rows(kq)("Pack1").ToString().Trim() & "X" & dtDtOleSale.Rows(kq)("Pack2").ToString().Trim())
                oDt2.Parameters.AddWithValue("@comp_name", dtDtOleSale.Rows(kq)("CompanyName").ToString())
                oDt2.Parameters.AddWithValue("@comp_code", dtDtOleSale.Rows(kq)("company").ToString())
                oDt2.Parameters.AddWithValue("@BatchNum", dtDtOleSale.Rows(kq)("batchno").ToString())
                If Not IsDBNull(dtDtOleSale.Rows(kq)("expdate")) Then
                    oDt2.Parameters.AddWithValue("@expdate", Format(dtDtOleSale.Rows(kq)("expdate"), "MM/yyyy"))
                Else
                    oDt2.Parameters.AddWithValue("@expdate", DBNull.Value)
                End If
                ' pts comes from the stock batch's purchase rate, and ptr from the sale line's
                ' rate.
                oDt2.Parameters.AddWithValue("@pts", Val(dtDtOleSale.Rows(kq)("purchaserate").ToString()))
                oDt2.Parameters.AddWithValue("@ptr", Val(dtDtOleSale.Rows(kq)("rate").ToString()))
                oDt2.Parameters.AddWithValue("@mrp", Val(dtDtOleSale.Rows(kq)("mrp").ToString()))
                ' Only a value of 3 marks MRP as tax-inclusive. ptr_incvat is N in both branches.
                If dtDtOleSale.Rows(kq)("taxONRateTAx") = 3 Then
                    oDt2.Parameters.AddWithValue("@mrp_incvat", "Y")
                    oDt2.Parameters.AddWithValue("@ptr_incvat", "N")
                Else
                    oDt2.Parameters.AddWithValue("@mrp_incvat", "N")
                    oDt2.Parameters.AddWithValue("@ptr_incvat", "N")
                End If

                oDt2.Parameters.AddWithValue("@vat_value", Val(dtDtOleSale.Rows(kq)("TaxPertot").ToString()))
                oDt2.ExecuteNonQuery()
            End Using
            kq += 1
        End While

        Dim DirPath As String
        Dim DirPath1 As String
        ' Both an empty answer and Cancel fall back to WArea as the output folder.
        DirPath = InputBox("Enter Directory Path Where You Want To Store Data." & vbCrLf & "Default Path: " & WArea, "Directory Selection")
        If DirPath = "" Then
            DirPath1 = WArea
        Else
            DirPath1 = DirPath
        End If

        Dim fh As String
        ' The zip name has no type prefix: the folder, the code, the month and the year digit, for
        ' example D:\out\AB12039.
        fh = DirPath1 & "\" & bstk & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        ' These give the same names as before, since bstk and cdt1 have not changed. Y still holds
        ' its earlier value.
        m1 = "p" & bstk & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        m2 = "s" & bstk & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)
        m = "c" & bstk & Format(cdt1, "MM") & Mid(LTrim(Format(cdt1, "yyyy")), 4, 1)

        Dim zip As New Ionic.Zip.ZipFile
        ' Picks the four .dbf files built above for this code and period.
        Dim files As String() = {WArea & "\" & m1 & ".dbf", WArea & "\" & m2 & ".dbf", WArea & "\" & m & ".dbf", WArea & "\" & Y & ".dbf"}
        For Each file As String In files
            ' An empty archive path puts each file at the root of the zip, not under its WArea
            ' folder.
            zip.AddFile(file, "")
        Next
        ' The check looks at the whole path, so a folder whose name contains .zip stops the
        ' extension from being added.
        If Not fh.ToUpper.Contains(".ZIP") Then
            fh = fh & ".zip"
        End If
        zip.Save(fh)
        zip.Dispose()


        ' Success is judged only by the zip file existing afterwards. k1 stays 0 otherwise.
        If System.IO.File.Exists(fh) Then
            k1 = 1
        End If


        ' Any non-zero integer counts as True, so k1 = 1 takes the success branch.
        If k1 Then
            MsgBox("File Created Sucessfully." & vbCrLf & fh)
        Else
            MsgBox("File Creation Failed. Try Again.")
        End If
        Wait.Close()
        Exit Sub
' Logs the error text and number, then reports failure and stops the export.
ErrHandler:    ' Error-handling routine.
        ' Appends to an existing log, and otherwise uses the same mode as the opening "IMS
        ' Started" call.
        If System.IO.File.Exists(strFilenameString) Then
            mpWriteToTextFile(strFilenameString, Err.Description & " " & Err.Number.ToString, 1)
        Else
            mpWriteToTextFile(strFilenameString, Err.Description & " " & Err.Number.ToString, 0)
        End If
        Wait.Close()
        MsgBox("File Creation Failed. Try Again.")
        Exit Sub

    End Sub

End Module
