' Computes a product's opening stock on a given date by taking its recorded opening quantity and
' adding the net movement from the start of the company's financial year up to the day before that
' date. ReturnOpeningStock_Oledb_12082019 opens an ADO connection, builds one aggregate SELECT per
' transaction table, joins them with UNION ALL and folds the rows into a running total, where rows
' tagged Type1 '1' add and rows tagged '2' subtract. An optional godown name narrows every query
' to one godown. An optional batch list is checked and turned into an IN (...) filter by
' BatchNoListLiterals before any query text is built. The two processing queries are added only
' when the database has a PROCESSING table.
Imports DatenrV2

Imports System

Imports System.Data.SqlClient


Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports PmsGuidSourceNet4v2.clspmGuid

Partial Module clsConvert
    ''' <summary>
    ''' Returns a Double boxed as Object: the opening quantity of product pno1, plus inward and
    ''' minus outward movements dated from the company's yearfrom through cdtt minus one day.
    ''' Movements on cdtt itself are left out. constring is passed straight to
    ''' ADODB.Connection.Open. An empty Gname covers all godowns, and an empty BATCH_NO covers all
    ''' batches. Errors from parsing, opening or querying propagate to the caller.
    ''' </summary>
    Public Function ReturnOpeningStock_Oledb_12082019(ByVal pno1 As Long, ByVal cdtt As Date, ByVal constring As String, Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "") As Object
        Dim conx12 As ADODB.Connection
        Dim dtenddate As Date
        Dim dtbegindate As Date
        ' tp is the running total: it starts from the prodstockopening sum and then takes each
        ' union row's signed amount; tp1 is declared but not read here.
        Dim tp, tp1 As Double
        Dim strb1 As String
        conx12 = New ADODB.Connection

        If conx12.State = 1 Then conx12.Close()
        ' The connection is opened before the Try, so the Finally below closes it on every exit
        ' path after this point, including the early Exit Function and any exception thrown inside
        ' the Try.
        conx12.Open(constring)
        Try
        ' Apostrophes are doubled so a godown name can be embedded inside a single-quoted SQL
        ' literal, e.g. Main's becomes Main''s. An empty name stays empty, so the later Gname = ""
        ' tests still pick the all-godown queries.
        Gname = Replace(Gname, "'", "''")
        '-----issue bug for challan query which is missing condition of godownname in quantityout calculation----15/02/2023
        Dim strblQry, strblQry1, strblQry2 As String
        ' Three forms of the same batch filter are kept: the unqualified one for the
        ' single-detail-table queries, and two forms qualified with processingindetail or
        ' processingoutdetail for the joins on the processing table.
        If BATCH_NO <> "" Then
            ' BatchNoListLiterals throws ArgumentException on a malformed list, including a list
            ' of only spaces, because any non-empty BATCH_NO takes this path; the Finally still
            ' closes the connection.
            Dim batchList As String = BatchNoListLiterals(BATCH_NO)
            strblQry = " And BATCHNO In (" & batchList & ") "
            strblQry1 = " And processingindetail.BATCHNO In (" & batchList & ") "
            strblQry2 = " And processingoutdetail.BATCHNO In (" & batchList & ") "
        Else
            ' Empty filters let every query below append strblQry unconditionally without changing
            ' its WHERE clause.
            strblQry = ""
            strblQry1 = ""
            strblQry2 = ""
        End If
        Dim ab, ab1, bc, bc1, cd, ce, f, f1, fg, ij, jk, jk1, jk2, kl, kl1, lm, xa, xb, xc, xd, xe, xf, xg, xh, xi, xj, xk, xl, xm, xn, xo, xp, xq, xr, xs, xt, xu, xv, xw, xx, xy As String
        Dim pk, bd, bg, fj, fk, gh, jm, mn, [of], ho, ki, no, jl As String
        Dim blTablegu As Boolean
        Dim rsgu211 As New ADODB.Recordset
        Dim srtql As String
        ' Lists the database's tables so the processing queries can be included only when that
        ' table exists; a query naming a missing table would make the whole UNION fail.
        rsgu211 = conx12.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
        blTablegu = False
        While Not rsgu211.EOF

            ' The name is upper-cased before comparing, so any casing of PROCESSING matches; the
            ' scan stops at the first match.
            If rsgu211.Fields("TABLE_NAME").Value.ToString.ToUpper = "PROCESSING" Then
                blTablegu = True
                Exit While
            End If
            rsgu211.MoveNext()
        End While
        rsgu211.Close()
        Dim strq1 As String
        Dim rs1 As New ADODB.Recordset
        Dim strq As String
        Dim rsgu21 As ADODB.Recordset
        ' The movement window ends the day before cdtt because BETWEEN includes both ends, so
        ' transactions dated cdtt do not count towards that day's opening stock.
        dtenddate = cdtt.AddDays(-1)
        rsgu21 = New ADODB.Recordset
        strq = "Select yearfrom, yearto,prefix From company"
        ' Cursor type 3 is a static cursor; the same open mode is used for every recordset here.
        rsgu21.Open(strq, conx12, 3, -1)
        ' Only the first company row is read, so the company table must hold at least one row or
        ' this field access raises an error.
        dtbegindate = rsgu21("yearfrom").Value

        ' Opening quantities include free quantity; with a godown name only that godown's opening
        ' rows are summed.
        If Gname = "" Then
            strq = "Select sum(quantity+quantityfree) As temp from prodstockopening where pno1 = " & LTrim(Str(pno1)) & strblQry
        Else
            strq = "Select sum(quantity+quantityfree) As temp from prodstockopening where pno1 = " & LTrim(Str(pno1)) & " And Godownname ='" & Gname & "'" & strblQry
        End If


        rs1.Open(strq, conx12, 3, -1)
        tp = 0
        ' SUM over no matching rows yields NULL rather than zero, so tp stays 0 in that case.
        If IsDBNull(rs1("Temp").Value) Then

        Else
            tp = tp + rs1("Temp").Value

        End If
        rs1.Close()

        ' When cdtt is the first day of the year, dtenddate falls one day before yearfrom, so no
        ' movement window exists and only the opening quantity is returned. For example, an
        ' opening sum of 100 gives 100.
        If dtenddate < dtbegindate Then
            ReturnOpeningStock_Oledb_12082019 = tp
            ' Leaving here still runs the Finally, which closes the connection; the company
            ' recordset is closed explicitly first.
            rsgu21.Close()
            Exit Function
        End If
        ' Every query returns one row holding a SUM and a constant Type1: '1' marks quantities
        ' added to stock (purchase, credit, transfer in, surplus, replace in, release, challan,
        ' sales return, transfer-out return, pack return, processing out) and '2' marks quantities
        ' removed (hold, sale, sample, transfer out, debit, purchase return, transfer-in return,
        ' breakage, shortage, replace out, pack, processing in).
        If Gname = "" Then
            ''''''''''''''''''--- changed in code on 07/09/2016-------''''''''''''''''''''
            pk = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and purchasedetail.pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            ' Each date is written as a #mm-dd-yyyy# literal. For example, 05/04/2019 becomes
            ' #04-05-2019#.
            xb = "select '1' as Type1, sum(quantity+quantityfree) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and (status='F' and creditdetail.pno1=" & RTrim(LTrim(Str(pno1))) & ")" & strblQry
            ' The transfer-in amount counts billed, free and replacement quantities, the same
            ' three columns as the purchase query above.
            bd = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where (sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# ) and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & strblQry
            bg = "select '2' as Type1, sum(quantity+freequantity) as temp from holddetail inner join hold on holddetail.invno = hold.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            fj = "select '1' as Type1, sum(quantity+freequantity) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            fk = "select '2' as Type1,sum(quantity+freequantity+repqty) as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and saledetail.pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            gh = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# ) and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & strblQry
            jm = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#  and (pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & strblQry
            ' Credit and debit lines count only when status is 'F', and the same status test
            ' appears in every return query below.
            mn = "select '2' as Type1, sum(quantity+quantityfree) as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")" & strblQry
            ' Purchase returns have no date of their own here; a return line is counted when its
            ' creditno matches a purchase whose sdate lies in the window, so the return follows
            ' the date of the purchase it refers to.
            [of] = "select '2' as Type1, sum(quantity+quantityfree) as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strblQry
            'add query for tin return--17/08/2022
            ho = "select '2' as Type1, sum(quantity+quantityfree) as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strblQry    'tin return
            ki = "select '2' as Type1, sum(quantity+freequantity) as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            no = "select '2' as Type1, sum(quantity+freequantity) as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and pno1 = " & RTrim(LTrim(Str(pno1))) & ")" & strblQry
            jl = "select '1' as Type1,sum(quantity+quantityfree) as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")" & strblQry
            kl = "select '2' as Type1, sum(quantity+freequantity) as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            lm = "select '1' as Type1, sum(quantity+freequantity) as temp from releasedetail inner join release on releasedetail.invno=release.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            ' Pack lines subtract quantity, free and replacement quantities less convqty.
            xa = "select '2' as Type1, sum(quantity+freequantity+repqty-convqty) as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            ' Challan lines add billed and free quantity less convqty, so converted quantity does
            ' not count as stock.
            xc = "select '1' as Type1,sum((qtybilled+qtyfree)-convqty) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & strblQry
            ' Sales returns are windowed by the invoice date of the sale they refer to, found
            ' through the creditno IN subquery.
            xd = "select '1' as Type1, sum(quantity+quantityfree) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strblQry
            xe = "select '1' as Type1, sum(quantity+quantityfree) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strblQry
            ' Pack returns count only against packs in the window whose convert flag is false.
            xf = "select '1' as Type1, sum(quantity+quantityfree) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and convert=false) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & "))" & strblQry
            ' Processing output of this product adds stock; the date comes from the processing
            ' header, joined on processingname.
            xh = "select '1' as Type1, sum(processingoutdetail.outpno1qty) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and processingoutdetail.outpno1 = " & RTrim(LTrim(Str(pno1))) & strblQry2
            ' Processing input of this product removes stock, using the INpno1 column, with the
            ' batch filter qualified for processingindetail.
            xi = "select '2' as Type1, sum(processingindetail.inpno1qty) as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and processingindetail.INpno1 = " & RTrim(LTrim(Str(pno1))) & strblQry1
        Else
            ' Same queries, signs and sources as the branch above, each with a godownname
            ' condition added so only the chosen godown's movements count.
            pk = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and purchasedetail.pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            xb = "select '1' as Type1, sum(quantity+quantityfree) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and (status='F' and creditdetail.pno1=" & RTrim(LTrim(Str(pno1))) & ") And godownname='" & Gname & "'" & strblQry
            'bd------modified on 07/09/2016 for adding condition And godownname='" & Gname & "'"
            bd = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where (sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# ) and (pno1 = " & RTrim(LTrim(Str(pno1))) & ") And godownname='" & Gname & "'" & strblQry
            bg = "select '2' as Type1, sum(quantity+freequantity) as temp from holddetail inner join hold on holddetail.invno = hold.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            fj = "select '1' as Type1, sum(quantity+freequantity) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            fk = "select '2' as Type1,sum(quantity+freequantity+repqty) as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and saledetail.pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            gh = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# ) and (pno1 = " & RTrim(LTrim(Str(pno1))) & ") And godownname='" & Gname & "'" & strblQry
            jm = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#  and (pno1 = " & RTrim(LTrim(Str(pno1))) & ") And godownname='" & Gname & "'" & strblQry
            mn = "select '2' as Type1, sum(quantity+quantityfree) as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ") And godownname='" & Gname & "'" & strblQry
            ' In the return queries the godown test sits outside the creditno subquery, so it
            ' applies to the return detail rows and not to the purchase or sale headers.
            [of] = "select '2' as Type1, sum(quantity+quantityfree) as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strblQry
            'add query for tin return--17/08/2022
            ho = "select '2' as Type1, sum(quantity+quantityfree) as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strblQry    'tin return
            ki = "select '2' as Type1, sum(quantity+freequantity) as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            no = "select '2' as Type1, sum(quantity+freequantity) as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and pno1 = " & RTrim(LTrim(Str(pno1))) & ") And godownname='" & Gname & "'" & strblQry
            jl = "select '1' as Type1,sum(quantity+quantityfree) as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ") And godownname='" & Gname & "'" & strblQry
            kl = "select '2' as Type1, sum(quantity+freequantity) as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            lm = "select '1' as Type1, sum(quantity+freequantity) as temp from releasedetail inner join release on releasedetail.invno=release.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            xa = "select '2' as Type1, sum(quantity+freequantity+repqty-convqty) as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            xc = "select '1' as Type1,sum((qtybilled+qtyfree)-convqty) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and pno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry
            xd = "select '1' as Type1, sum(quantity+quantityfree) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strblQry
            xe = "select '1' as Type1, sum(quantity+quantityfree) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strblQry
            xf = "select '1' as Type1, sum(quantity+quantityfree) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "#) and convert=false) and (status='F' and pno1=" & RTrim(LTrim(Str(pno1))) & ")) And godownname='" & Gname & "'" & strblQry
            ' The godown condition on the processing joins is unqualified, while the batch filter
            ' uses the qualified strblQry2.
            xh = "select '1' as Type1, sum(processingoutdetail.outpno1qty) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and processingoutdetail.outpno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry2
            xi = "select '2' as Type1, sum(processingindetail.inpno1qty) as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Format(dtbegindate, "MM") & "-" & Format(dtbegindate, "dd") & "-" & Format(dtbegindate, "yyyy") & "# and #" & Format(dtenddate, "MM") & "-" & Format(dtenddate, "dd") & "-" & Format(dtenddate, "yyyy") & "# and processingindetail.INpno1 = " & RTrim(LTrim(Str(pno1))) & " And godownname='" & Gname & "'" & strblQry1
        End If


        ' With the PROCESSING table present, 23 SELECTs are joined; without it the last two are
        ' dropped, leaving 21.
        If blTablegu = True Then
            ' UNION ALL keeps duplicate rows; plain UNION would merge two sources that happened to
            ' return the same Type1 and amount, and one of them would be lost.
            strq1 = pk & " Union ALL " & xb & " Union ALL " & bd & " Union ALL " & bg & " Union ALL " & fj & " Union ALL " & fk & " Union ALL " & gh & " Union ALL " & jm & " Union ALL " & mn & " Union ALL " & [of] & " Union ALL " & ho & " Union ALL " & ki & " Union ALL " & no & " Union ALL " & jl & " Union ALL " & kl & " Union ALL " & lm & " Union ALL " & xa & " Union ALL " & xc & " Union ALL " & xd & " Union ALL " & xe & " Union ALL " & xf & " Union ALL " & xh & " Union ALL " & xi
        Else
            strq1 = pk & " Union ALL " & xb & " Union ALL " & bd & " Union ALL " & bg & " Union ALL " & fj & " Union ALL " & fk & " Union ALL " & gh & " Union ALL " & jm & " Union ALL " & mn & " Union ALL " & [of] & " Union ALL " & ho & " Union ALL " & ki & " Union ALL " & no & " Union ALL " & jl & " Union ALL " & kl & " Union ALL " & lm & " Union ALL " & xa & " Union ALL " & xc & " Union ALL " & xd & " Union ALL " & xe & " Union ALL " & xf
        End If

        ' The static cursor gives RecordCount a real count, which the test below relies on.
        rs1.Open(strq1, conx12, 3, -1)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            While Not rs1.EOF
                ' A NULL sum means that source had no matching lines in the window, so it adds
                ' nothing.
                If IsDBNull(rs1.Fields("temp").Value) Then

                Else
                    ' Type1 is compared as text; a row whose value is neither '1' nor '2' would be
                    ' ignored. For example, opening 100, purchases 50, sales 30 and sales returns
                    ' 5 give 100 + 50 - 30 + 5 = 125.
                    If rs1.Fields("type1").Value = "1" Then
                        tp = tp + rs1.Fields("temp").Value
                    Else
                        If rs1.Fields("type1").Value = "2" Then

                            tp = tp - rs1.Fields("temp").Value
                        End If
                    End If

                End If
                rs1.MoveNext()
            End While
        End If

        ' The total may be negative if outward movements exceed opening stock plus inward
        ' movements; no clamping is done.
        ReturnOpeningStock_Oledb_12082019 = tp
        Finally
            ' State 1 is the open state; the test avoids calling Close on a connection that is
            ' already closed.
            If conx12.State = 1 Then conx12.Close()
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated batch list into SQL literals for an IN clause. Items may be quoted
    ''' with ' or ", where a doubled quote stands for one quote character, or bare numbers with an
    ''' optional sign and decimal point. For example 'A1', "B""2", 7 becomes 'A1','B"2',7. An empty
    ''' item, a trailing comma or any other text raises ArgumentException.
    ''' </summary>
    Private Function BatchNoListLiterals(ByVal list As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        Dim i As Integer = 0
        Do
            ' Skips leading whitespace before each item; reaching the end here means an empty list
            ' or a trailing comma, and both are rejected.
            While i < list.Length AndAlso Char.IsWhiteSpace(list(i))
                i += 1
            End While
            If i >= list.Length Then Throw New ArgumentException("Invalid batch number list.", "BATCH_NO")
            Dim q As Char = list(i)
            ' The opening quote character decides which character closes the item, so a ' may
            ' appear inside a "-quoted item and a " inside a '-quoted one without escaping.
            If q = "'"c OrElse q = """"c Then
                Dim sb As New System.Text.StringBuilder()
                i += 1
                Do
                    ' Running out of input before the closing quote means the quote was never
                    ' closed.
                    If i >= list.Length Then Throw New ArgumentException("Invalid batch number list.", "BATCH_NO")
                    ' A quote followed by the same quote is an escaped quote and adds one
                    ' character. A single quote ends the item, e.g. 'O''K' gives O'K.
                    If list(i) = q Then
                        If i + 1 < list.Length AndAlso list(i + 1) = q Then
                            sb.Append(q)
                            i += 2
                        Else
                            i += 1
                            Exit Do
                        End If
                    Else
                        sb.Append(list(i))
                        i += 1
                    End If
                Loop
                ' Every quoted item is written back in single quotes with inner apostrophes
                ' doubled, so O'K becomes 'O''K' whichever quote it used on input.
                items.Add("'" & sb.ToString().Replace("'", "''") & "'")
            Else
                Dim start As Integer = i
                ' A bare token ends at a comma or whitespace; a comma at the token's start gives
                ' an empty token, which fails parsing below.
                While i < list.Length AndAlso list(i) <> ","c AndAlso Not Char.IsWhiteSpace(list(i))
                    i += 1
                End While
                Dim token As String = list.Substring(start, i - start)
                Dim num As Decimal
                ' The invariant culture fixes '.' as the decimal point. Only a sign and a decimal
                ' point are allowed, so -3.5 passes, while 1,000 splits at the comma and 12a or
                ' 1e3 fail.
                If Not Decimal.TryParse(token, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, num) Then
                    Throw New ArgumentException("Invalid batch number list.", "BATCH_NO")
                End If
                ' The token is passed on exactly as typed, unquoted, so it is compared to BATCHNO
                ' as a number.
                items.Add(token)
            End If
            While i < list.Length AndAlso Char.IsWhiteSpace(list(i))
                i += 1
            End While
            ' After an item only the end of input or a comma may follow; text such as 1 2 is
            ' rejected.
            If i >= list.Length Then Exit Do
            If list(i) <> ","c Then Throw New ArgumentException("Invalid batch number list.", "BATCH_NO")
            i += 1
        Loop
        ' The items are joined with commas and no spaces, ready to be placed between the
        ' parentheses of IN (...).
        Return String.Join(",", items)
    End Function
End Module
