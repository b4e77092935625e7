Partial Module clsConvert

#Region "clsConvert"
#Region "Reports"
    ''' <summary>
    ''' Uses the shared connection's connection string and leaves Gname and BATCH_NO empty, so the
    ''' result covers the product across all godowns and batches. ReturnOpeningStock_Oledb does the
    ''' work and opens and closes its own connection.
    ''' </summary>
    Public Function ReturnOpeningStock(ByVal pno1 As Long, ByVal cdtt As Date) As Object
        Return ReturnOpeningStock_Oledb(pno1, cdtt, G_con.ConnectionString)
    End Function
    ''' <summary>
    ''' Returns the stock of product pno1 at the start of day cdtt. It takes the quantity in
    ''' prodstockopening, adds every inward movement and subtracts every outward movement dated from
    ''' the financial-year start (company.yearfrom) through the day before cdtt. A non-empty Gname
    ''' limits every query to that godown, and a non-empty BATCH_NO limits every query to those
    ''' batches. The result is a Double returned as Object, and the connection is closed before each
    ''' return.
    ''' </summary>
    Public Function ReturnOpeningStock_Oledb(ByVal pno1 As Long, ByVal cdtt As Date, ByVal constring As String, Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "") As Object
        ' The connection is built from constring alone, so this method shares no open connection
        ' or transaction with the caller.
        Dim cn As New ADODB.Connection
        If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
        cn.Open(constring)
        ' Running total: it starts as the opening quantity and then gets each signed movement sum.
        ' It is a Double so that fractional quantities are kept.
        Dim temp As Double
        Dim cdt As Date
        Dim cdt_1 As Date
        Dim sqlstr As String
        Dim sqlstr1 As String
        Dim strWHERE_BATCH As String
        Dim strWHERE_BATCH2 As String
        Dim strWHERE_BATCH3 As String
        ' BATCH_NO is pasted into an IN list exactly as given, so the caller must pass it already
        ' in SQL list form, for example '101','102' with quotes if batch numbers are text. An
        ' empty value means no batch filter. There are three variants because the two processing
        ' queries name the detail table on the column, while every other query uses the bare
        ' BATCHNO.
        If BATCH_NO <> "" Then
            strWHERE_BATCH = " And BATCHNO In (" & BATCH_NO & ") "
            ' Used only by the processing-input query (inpto1). The next variant is used only by
            ' the processing-output query (outpto1).
            strWHERE_BATCH2 = " And processingindetail.BATCHNO In (" & BATCH_NO & ") "
            strWHERE_BATCH3 = " And processingoutdetail.BATCHNO In (" & BATCH_NO & ") "
        Else
            strWHERE_BATCH = ""
            strWHERE_BATCH2 = ""
            strWHERE_BATCH3 = ""
        End If
        ' Doubles single quotes so the name can sit inside the '...' literals below; for example,
        ' Main's Store becomes Main''s Store. This is done once here, so every query below uses
        ' Gname as it is and must not escape it again.
        If Gname <> "" Then Gname = Gname.Replace("'", "''")
        Dim strPPROD_OK As String
        Dim strPPROD_BATCH As String  : Dim strPPROD_BATCHohne As String
        Dim Debit As String
        Dim Credit As String
        Dim Purchase As String
        Dim TransferIn As String
        Dim Hold As String
        Dim Surplus As String
        Dim Sale As String
        Dim Sample As String
        Dim TransferOut As String
        Dim Debitdn As String
        Dim Purchasert As String
        Dim tinreturn As String
        Dim shortcash As String
        Dim shortage As String
        Dim repin As String
        Dim repout As String
        Dim release As String
        Dim packing As String
        Dim challan As String
        Dim saletr As String
        Dim toutc As String
        Dim packtr As String
        Dim outpto1 As String
        Dim inpto1 As String

        Dim strQuery As String
        Dim Rsa As New ADODB.Recordset
        ' Scans the database's table list, ignoring case, for a table named PROCESSING and stops
        ' at the first match. The flag decides later whether the two processing queries join the
        ' union, so a database without that table can still be queried.
        Rsa = cn.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
        Dim Ispprod_ok_pmsplus As Boolean
        Ispprod_ok_pmsplus = False
        While Not Rsa.EOF
            If Rsa.Fields("TABLE_NAME").Value.ToString().ToUpper() = "PROCESSING".ToUpper() Then
                Ispprod_ok_pmsplus = True
                Exit While
            End If
            Rsa.MoveNext()
        End While
        Rsa.Close()
        Dim Rs2 As New ADODB.Recordset
        ' Movements are counted only up to the day before cdtt, so anything dated cdtt itself is
        ' left out and the figure is the stock at the start of that day. For example, a cdtt on
        ' the 10th counts movements through the 9th.
        cdt_1 = cdtt.AddDays(-1)
        Dim Rs As New ADODB.Recordset
        ' Only yearfrom from the first company row is used. It is the lower bound of every date
        ' range below, so anything dated before it reaches the result only through
        ' prodstockopening.
        strQuery = "Select yearfrom, yearto,prefix From company"
        Rs.Open(strQuery, cn, ADODB.CursorTypeEnum.adOpenStatic)
        cdt = Rs.Fields("yearfrom").Value
        If Gname = "" Then
            ' Sums quantity plus free quantity for the product. Str puts a leading space before
            ' positive numbers, and LTrim removes it. SUM over no matching rows gives NULL, which
            ' is handled next.
            strQuery = "Select sum(quantity+quantityfree) As temp from prodstockopening where pno1 = " & LTrim(Str(pno1)) & strWHERE_BATCH
        Else
            strQuery = "Select sum(quantity+quantityfree) As temp from prodstockopening where pno1 = " & LTrim(Str(pno1)) & " And Godownname ='" & Gname & "'" & strWHERE_BATCH
        End If
        Rs2.Open(strQuery, cn, ADODB.CursorTypeEnum.adOpenStatic)
        temp = 0
        ' A NULL sum (no opening rows for this product, godown or batch) leaves temp at 0 instead
        ' of failing the addition.
        If IsDBNull(Rs2.Fields("Temp").Value) Then
        Else
            temp = temp + Rs2.Fields("Temp").Value
        End If
        ' Rs2 is closed here so the same recordset object can be reopened for the movement union.
        Rs2.Close()
        ' When cdtt is on or before yearfrom, there is no period to scan. For example, a cdtt
        ' equal to yearfrom gives a cdt_1 one day earlier, so only the opening quantity is
        ' returned and none of the movement queries run.
        If cdt_1 < cdt Then
            If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
            Return temp
        Else
            ' Without Gname, each query covers all godowns. The Else branch builds the same
            ' queries with a godownname condition added, so a change to one query must be mirrored
            ' in the other branch.
            If Gname = "" Then
                ' Each movement query is an aggregate with no GROUP BY, so it yields exactly one
                ' row. The row is tagged Type1 '1' for stock coming in, which is added later, or
                ' '2' for stock going out, which is subtracted. Dates are written as #MM-dd-yyyy#
                ' literals built from separate Format parts, so the machine's regional date format
                ' does not change them. BETWEEN includes both end dates.
                sqlstr = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and purchasedetail.pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                ' Credit notes count only when their status is 'F', and they add stock. Debit
                ' notes (Debitdn) follow the same status rule and subtract stock.
                Credit = "select '1' as Type1, sum(quantity+quantityfree) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and (status='F' and creditdetail.pno1=" & RTrim(LTrim(Str(pno1))) & ")" & strWHERE_BATCH
                ' Transfers in, holds, transfers out, replace-outs and releases count only when
                ' postinginaccount is true. Entries not posted to accounts are left out of the
                ' stock figure.
                TransferIn = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where postinginaccount=true and (sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# ) and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & strWHERE_BATCH
                ' Hold quantities leave stock as type '2', while surplus entries on the next query
                ' add stock as type '1'.
                Hold = "select '2' as Type1, sum(quantity+freequantity) as temp from holddetail inner join hold on holddetail.invno = hold.invno where postinginaccount=true and  invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                Surplus = "select '1' as Type1, sum(quantity+freequantity) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                ' Sales, samples and transfers out each subtract quantity plus free quantity plus
                ' replacement quantity.
                Sale = "select '2' as Type1,sum(quantity+freequantity+repqty) as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and saledetail.pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                Sample = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# ) and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & strWHERE_BATCH
                TransferOut = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where postinginaccount=true and  invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#  and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & strWHERE_BATCH
                Debitdn = "select '2' as Type1, sum(quantity+quantityfree) as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")" & strWHERE_BATCH
                ' Purchase returns are chosen by the date of the purchase they point to (creditno
                ' matched to purchase.sno), not by a date on the return itself. Transfer-in
                ' returns, sales returns, transfer-out returns and pack returns below follow the
                ' same pattern with their own parent tables.
                Purchasert = "select '2' as Type1, sum(quantity+quantityfree) as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strWHERE_BATCH
                tinreturn = "select '2' as Type1, sum(quantity+quantityfree) as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strWHERE_BATCH
                ' Breakage (held in shortcash) and shortage both subtract stock.
                shortcash = "select '2' as Type1, sum(quantity+freequantity) as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                shortage = "select '2' as Type1, sum(quantity+freequantity) as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & strWHERE_BATCH
                ' Replace-in entries with status 'F' add stock, and replace-out entries subtract
                ' it.
                repin = "select '1' as Type1,sum(quantity+quantityfree) as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")" & strWHERE_BATCH
                repout = "select '2' as Type1, sum(quantity+freequantity) as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where postinginaccount=true and  invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                release = "select '1' as Type1, sum(quantity+freequantity) as temp from releasedetail inner join release on releasedetail.invno=release.invno where postinginaccount=true and   invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                ' Packing subtracts quantity net of convqty: 10 packed plus 2 free with 3
                ' converted subtracts 10 + 2 + 0 - 3 = 9. Challan, two queries later, adds billed
                ' plus free quantity, also net of convqty.
                packing = "select '2' as Type1, sum(quantity+freequantity+repqty-convqty) as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                challan = "select '1' as Type1,sum((qtybilled+qtyfree)-convqty) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH
                ' Sales returns and transfer-out returns add stock back.
                saletr = "select '1' as Type1, sum(quantity+quantityfree) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strWHERE_BATCH
                toutc = "select '1' as Type1, sum(quantity+quantityfree) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strWHERE_BATCH
                ' Pack returns count only when the pack they point to has convert = false.
                packtr = "select '1' as Type1, sum(quantity+quantityfree) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and convert=false) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strWHERE_BATCH
                ' Processing output of this product (outpno1) adds stock, and processing input
                ' (INpno1) subtracts it. Both are dated by processing.dateofprocessing and use the
                ' qualified batch filters. They are only joined into the union when the PROCESSING
                ' table was found.
                outpto1 = "select '1' as Type1, sum(processingoutdetail.outpno1qty) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname" & " where Processing.dateofprocessing between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and processingoutdetail.outpno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH3
                inpto1 = "select '2' as Type1, sum(processingindetail.inpno1qty) as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname" & " where Processing.dateofprocessing between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and processingindetail.INpno1 = " & RTrim(LTrim(Str(pno1))) & strWHERE_BATCH2
            Else
                ' Same queries as the branch above, each with godownname='Gname' appended. Gname
                ' was already escaped above.
                sqlstr = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and purchasedetail.pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                Credit = "select '1' as Type1, sum(quantity+quantityfree) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and (status='F' and creditdetail.pno1=" & RTrim(LTrim(Str(pno1))) & ") And godownname='" & Gname & "'" & strWHERE_BATCH
                TransferIn = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where postinginaccount=true and (sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# ) and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & " And godownname='" & Gname & "'" & strWHERE_BATCH
                Hold = "select '2' as Type1, sum(quantity+freequantity) as temp from holddetail inner join hold on holddetail.invno = hold.invno where postinginaccount=true and  invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                Surplus = "select '1' as Type1, sum(quantity+freequantity) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                Sale = "select '2' as Type1,sum(quantity+freequantity+repqty) as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and saledetail.pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                Sample = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# ) and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & " And godownname='" & Gname & "'" & strWHERE_BATCH
                TransferOut = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where postinginaccount=true and  invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#  and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & " And godownname='" & Gname & "'" & strWHERE_BATCH
                Debitdn = "select '2' as Type1, sum(quantity+quantityfree) as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")" & " And godownname='" & Gname & "'" & strWHERE_BATCH
                ' In the return queries, the godown condition sits outside the IN sub-query. It
                ' therefore filters the return detail rows, not the purchase, transfer, sale or
                ' pack they point to.
                Purchasert = "select '2' as Type1, sum(quantity+quantityfree) as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strWHERE_BATCH
                tinreturn = "select '2' as Type1, sum(quantity+quantityfree) as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strWHERE_BATCH
                shortcash = "select '2' as Type1, sum(quantity+freequantity) as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                shortage = "select '2' as Type1, sum(quantity+freequantity) as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & " And godownname='" & Gname & "'" & strWHERE_BATCH
                repin = "select '1' as Type1,sum(quantity+quantityfree) as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")" & " And godownname='" & Gname & "'" & strWHERE_BATCH
                repout = "select '2' as Type1, sum(quantity+freequantity) as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where postinginaccount=true and invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                release = "select '1' as Type1, sum(quantity+freequantity) as temp from releasedetail inner join release on releasedetail.invno=release.invno where postinginaccount=true and invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                packing = "select '2' as Type1, sum(quantity+freequantity+repqty-convqty) as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                challan = "select '1' as Type1,sum((qtybilled+qtyfree)-convqty) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strWHERE_BATCH
                saletr = "select '1' as Type1, sum(quantity+quantityfree) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strWHERE_BATCH
                toutc = "select '1' as Type1, sum(quantity+quantityfree) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strWHERE_BATCH
                packtr = "select '1' as Type1, sum(quantity+quantityfree) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "#) and convert=false) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strWHERE_BATCH
                ' Here godownname is qualified with the detail table name, matching the qualified
                ' batch filter used by these two queries.
                outpto1 = "select '1' as Type1, sum(processingoutdetail.outpno1qty) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname" & " where Processing.dateofprocessing between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and processingoutdetail.outpno1 = " & RTrim(LTrim(Str(pno1))) & " And processingoutdetail.godownname='" & Gname & "'" & strWHERE_BATCH3
                inpto1 = "select '2' as Type1, sum(processingindetail.inpno1qty) as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname" & " where Processing.dateofprocessing between #" & Format(cdt, "MM") & "-" & Format(cdt, "dd") & "-" & Format(cdt, "yyyy") & "# and #" & Format(cdt_1, "MM") & "-" & Format(cdt_1, "dd") & "-" & Format(cdt_1, "yyyy") & "# and processingindetail.INpno1 = " & RTrim(LTrim(Str(pno1))) & " And processingindetail.godownname='" & Gname & "'" & strWHERE_BATCH2

            End If
     
            ' UNION ALL keeps duplicate rows. Two queries can return the same (Type1, temp) pair,
            ' such as two '1' rows that each sum to 5. A plain UNION would merge them and lose 5
            ' units from the total.
            If Ispprod_ok_pmsplus Then
                sqlstr1 = sqlstr & " Union ALL " & Credit & " Union ALL " & TransferIn & " Union ALL " & Hold _
                                & " Union ALL " & Surplus & " Union ALL " & Sale & " Union ALL " & Sample _
                                & " Union ALL " & TransferOut & " Union ALL " & Debitdn & " Union ALL " & Purchasert _
                                & " Union ALL " & tinreturn & " Union ALL " & shortcash & " Union ALL " & shortage _
                                & " Union ALL " & repin & " Union ALL " & repout & " Union ALL " & release _
                                & " Union ALL " & packing & " Union ALL " & challan & " Union ALL " & saletr _
                                & " Union ALL " & toutc & " Union ALL " & packtr & " Union ALL " & outpto1 & " Union ALL " & inpto1
            Else
                ' Same union without the two processing queries, for databases that have no
                ' PROCESSING table.
                sqlstr1 = sqlstr & " Union ALL " & Credit & " Union ALL " & TransferIn & " Union ALL " & Hold _
                & " Union ALL " & Surplus & " Union ALL " & Sale & " Union ALL " & Sample _
                & " Union ALL " & TransferOut & " Union ALL " & Debitdn & " Union ALL " & Purchasert _
                & " Union ALL " & tinreturn & " Union ALL " & shortcash & " Union ALL " & shortage _
                & " Union ALL " & repin & " Union ALL " & repout & " Union ALL " & release _
                & " Union ALL " & packing & " Union ALL " & challan & " Union ALL " & saletr _
                & " Union ALL " & toutc & " Union ALL " & packtr
            End If

            ' A static cursor is used so RecordCount reports the real number of rows. The union
            ' yields 21 rows, or 23 when the processing queries are included.
            Rs2.Open(sqlstr1, cn, ADODB.CursorTypeEnum.adOpenStatic)
            If Rs2.RecordCount > 0 Then
                Rs2.MoveFirst()
                While Not Rs2.EOF
                    ' A NULL sum means no rows for that movement type and is skipped. Type1 is
                    ' compared as text, so a row with any other tag is ignored. Example: opening
                    ' 100, purchases 50, sales 30 and sales returns 5 give 100 + 50 - 30 + 5 =
                    ' 125.
                    If Not IsDBNull(Rs2.Fields("temp").Value) Then
                        If Rs2.Fields("type1").Value = "1" Then
                            temp = temp + Rs2.Fields("temp").Value
                        ElseIf Rs2.Fields("type1").Value = "2" Then
                            temp = temp - Rs2.Fields("temp").Value
                        End If
                    End If
                    Rs2.MoveNext()
                End While
            End If


            ' Closes the connection opened at the start before returning the running total, as the
            ' early return above does.
            If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
            Return temp
      
        End If
    End Function

#End Region

#End Region

End Module
