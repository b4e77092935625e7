Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports ADODB
Imports Ionic.Zip
Imports System.Data.OleDb
Imports DG = PmsGuidSource.PmsGuidSourceNet4v2.GuidRoutine
Partial Module clsConvert

    ''' <summary>
    ''' Builds the data that pmsGetClosingQty reads. Table 0 holds opening stock per
    ''' product-and-batch key. When cdtt falls after the financial year start, table 1 holds every
    ''' stock movement from the year start through the day before cdtt, each tagged Type1 '1' for
    ''' stock coming in or '2' for stock going out. prdBatch is pasted verbatim into each SQL IN
    ''' list, so it must already be a comma-separated list of quoted keys in the
    ''' trimmed-number-plus-batch form, such as '123A','45B'.
    ''' </summary>
    Public Function ReturnOpeningStock_Oledb_new_G(ByVal prdBatch As String, ByVal cdtt As Date, constring As String) As DataSet


        ' This ADODB connection is only used for the table-schema scan and the company year
        ' lookup. The stock queries run through mpReturnDatatable on G_DtoleCon instead.
        Dim DbC As ADODB.Connection = New ADODB.Connection
        If (DbC.State = 1) Then
            DbC.Close()
        End If
        DbC.Open(constring)

        Dim SSQL, ssql_opening, ssql_purchase, ssql_purReturn, ssql_transferIn, ssql_holdDetail, SSQL_surplus, ssql_saleDetail, ssql_transferSGTqtyOut, ssql_salesReturn, ssql_transferOut, ssql_challanDetail, ssql_sampleDetail, ssql_debitdetail, ssql_purreturndetail, ssql_tinreturndetail, ssql_breakagedetail, _
ssql_shortagedetail, ssql_replace, ssql_replaceOut, ssql_releaseDetail, ssql_salesReturn_Pack, ssql_toutreturndetail, ssql_packreturndetail, ssql_outMfg, ssql_inMfg, SSQL_creditdetail, ssql_opening_Qty, SSQL_packdetail As String
        Dim AppPath As String
        Dim yers As Double
        Dim yert As Double
        Dim pcode As Long
        Dim YearFromC As Date
        Dim yearToC As Date
        Dim DtP As Date
        Dim DtL As Date
        Dim ind1, SDate, ldate As Date
        Dim Title As String
        Dim rdr As SqlDataReader
        Dim mbatBal, mbat, mProd, Lcmd As String
        Dim Mbatcnt As Long
        Dim lCon As String
        Dim Lpackstr As String
        Dim I As Long
        Dim SourcePath As String

        Dim lPcode1 As String
        Dim Ljoin As String
        Dim LStr As String
        Dim Particular As String
        Dim reccnt As Double
        Dim IsProcessing As Boolean = False
        Dim rs As New ADODB.Recordset
        ' Scans the table list for a table named PROCESSING, compared case-insensitively. Its
        ' presence decides whether the two processing queries, which join that table, are added to
        ' the movement union. Without the table they would reference a table the database lacks.
        rs = DbC.OpenSchema(SchemaEnum.adSchemaTables)
        While Not rs.EOF
            If rs.Fields("TABLE_NAME").Value.ToString.ToUpper = "PROCESSING" Then
                IsProcessing = True
                Exit While
            End If
            rs.MoveNext()
        End While
        rs.Close()

        Dim RsOpening As New ADODB.Recordset

        ' Movements are counted only up to the day before cdtt, so the result is the stock at the
        ' start of cdtt. Transactions dated cdtt itself are left out.
        DtL = cdtt.AddDays(-1)


        Dim RsCompany As New ADODB.Recordset

        ' Only the first company row is read. Its yearfrom is the start of the period over which
        ' every movement query sums; yearto and prefix are not used later.
        SSQL = "Select yearfrom, yearto,prefix From company"
        RsCompany.Open(SSQL, DbC, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
        YearFromC = RsCompany.Fields("yearfrom").Value
        ' After yearfrom is read the ADODB connection has no further use, since every later query
        ' goes through mpReturnDatatable.
        If (DbC.State = 1) Then
            DbC.Close()
        End If
        Dim DtLcalc As New DataTable

        ' The key is built as ltrim(rtrim(str(pno1)))+batchno. str pads the number with a leading
        ' space, so trimming is what makes product 12 with batch 3A give 123A. That matches the
        ' key pmsGetClosingQty builds with Pno1.ToString.Trim & BatchNo. Quantity and free
        ' quantity are summed per key.
        SSQL = "Select sum(quantity+quantityfree) As temp, ltrim(rtrim(str(pno1)))+batchno as fld from prodstockopening where ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1)))+batchno"
        Dim ds1 As New DataSet
        DtLcalc = mpReturnDatatable(SSQL, G_DtoleCon)
        ' The opening table is added first, so it is Tables(0) whichever branch follows.
        ' pmsGetClosingQty relies on that position.
        ds1.Tables.Add(DtLcalc)

        ' Example: a cdtt equal to the year start gives a DtL one day before it, so there is no
        ' movement period. The dataset then goes back holding the opening table alone, and
        ' pmsGetClosingQty returns just the opening quantity.
        If DtL < YearFromC Then

            Return ds1

        Else
            ' Every movement query uses the same inclusive BETWEEN range, written as Jet date
            ' literals in month-day-year order whatever the locale; day 5 of month 4 becomes
            ' #04-05-yyyy#. Inflows (Type1 '1') come from purchasedetail, creditdetail, transfers
            ' in, surplus, replace-in, release, challan, sales returns, transfer-out returns, pack
            ' returns and processing output. This query sums billed, free and replacement quantity
            ' from purchasedetail.
            SSQL_creditdetail = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl)as temp,ltrim(rtrim(str(pno1))) +batchno as fld from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(purchasedetail.pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ' Reads creditdetail joined to credit and counts only rows with status 'F' as an
            ' inflow. The same status filter applies to the debit, replace-in and all return
            ' queries.
            ssql_purReturn = "select '1' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and (status='F' and ltrim(rtrim(str(creditdetail.pno1))) +batchno in (" & prdBatch & ")) group by ltrim(rtrim(str(pno1))) +batchno"
            ' postinginaccount=true restricts transfers in, holds, transfers out, replace-outs and
            ' releases to documents posted in accounts.
            ssql_transferIn = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from transferindetail inner join transferin on transferindetail.sno = transferin.sno where postinginaccount=true and (sdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# ) and  ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"

            ' Hold quantities count against stock as Type1 '2'.
            ssql_holdDetail = "select '2' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from holddetail inner join hold on holddetail.invno = hold.invno where postinginaccount=true and  invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and  ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            SSQL_surplus = "Select '1' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"

            ' Outflows (Type1 '2') come from hold, sale, sample, transfer out, debit, purchase
            ' return, transfer-in return, breakage, shortage, replace-out, pack and processing
            ' input. Sale, sample and transfer-out rows include replacement quantity.
            ssql_saleDetail = "select '2' as Type1,sum(quantity+freequantity+repqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_sampleDetail = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# ) and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_transferOut = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where postinginaccount=true and  invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "#  and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_debitdetail = "select '2' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and (status='F') and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ' Return detail rows are not filtered on a date of their own. They are picked when
            ' their creditno matches a purchase, transferin, sale, transferout or pack dated
            ' within the range, so the parent document's date decides whether a return is counted.
            ssql_purreturndetail = "select '2' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from purreturndetail where  (creditno in  (select purchase.sno from purchase where sdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# And #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# ) And (status='F') and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ")) group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_tinreturndetail = "select '2' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# And #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "#)  And (status='F') and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ")) group by ltrim(rtrim(str(pno1))) +batchno"

            ssql_breakagedetail = "select '2' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_shortagedetail = "select '2' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where (invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "#) and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_replace = "select '1' as Type1,sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and (status='F') and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_replaceOut = "select '2' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where postinginaccount=true and  invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_releaseDetail = "select '1' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from releasedetail inner join release on releasedetail.invno=release.invno where postinginaccount=true and   invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ' Pack quantity nets out convqty before being subtracted from stock.
            SSQL_packdetail = "select '2' as Type1, sum(quantity+freequantity+repqty-convqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ' Challan inflow likewise subtracts convqty from billed plus free quantity.
            ssql_challanDetail = "select '1' as Type1,sum((qtybilled+qtyfree)-convqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ") group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_salesReturn = "select '1' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "#) and (status='F') and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ")) group by ltrim(rtrim(str(pno1))) +batchno"
            ssql_toutreturndetail = "select '1' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "#) and (status='F') and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ")) group by ltrim(rtrim(str(pno1))) +batchno"
            ' Only returns against packs with convert=false are counted.
            ssql_salesReturn_Pack = "select '1' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "#) and convert=false) and (status='F') and ltrim(rtrim(str(pno1))) +batchno in (" & prdBatch & ")) group by ltrim(rtrim(str(pno1))) +batchno"
            ' Processing output of outpno1 counts as inflow '1', and consumed input of inpno1 as
            ' outflow '2'. Both are dated by the processing header's dateofprocessing, not by the
            ' detail rows.
            ssql_outMfg = "select '1' as Type1, sum(processingoutdetail.outpno1qty) as temp,ltrim(rtrim(str(processingoutdetail.outpno1))) +processingoutdetail.batchno as fld  from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(OUTpno1))) +processingoutdetail.batchno in (" & prdBatch & ") group by ltrim(rtrim(str(processingoutdetail.outpno1))) +processingoutdetail.batchno"
            ssql_inMfg = "select '2' as Type1, sum(processingindetail.inpno1qty) as temp,ltrim(rtrim(str(processingindetail.inpno1))) +processingindetail.batchno as fld  from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Format(YearFromC, "MM") & "-" & Format(YearFromC, "dd") & "-" & Format(YearFromC, "yyyy") & "# and #" & Format(DtL, "MM") & "-" & Format(DtL, "dd") & "-" & Format(DtL, "yyyy") & "# and ltrim(rtrim(str(INpno1))) +processingindetail.batchno in (" & prdBatch & ") group by ltrim(rtrim(str(processingindetail.inpno1))) +processingindetail.batchno"
            ' Both branches build the same union in the same order. The true branch appends the
            ' two processing queries at the end.
            If IsProcessing = True Then
                ' UNION ALL is required here. A plain UNION would merge two sources that happen to
                ' return the same Type1, temp and key, undercounting stock. Each source gives at
                ' most one row per key, so the combined table can hold several rows per key and
                ' type. Sources with no matching rows add nothing, and a group whose summed
                ' quantities are all null yields a null temp, which pmsGetClosingQty filters out.
                ssql_opening = SSQL_creditdetail + " Union ALL " + ssql_purReturn + " Union ALL " + ssql_transferIn + " Union ALL " + ssql_holdDetail + " Union ALL " + SSQL_surplus + " Union ALL " + ssql_saleDetail + " Union ALL " + ssql_sampleDetail + " Union ALL " + ssql_transferOut + " Union ALL " + ssql_debitdetail + " Union ALL " + ssql_purreturndetail + " Union ALL " + ssql_tinreturndetail + " Union ALL " + ssql_breakagedetail + " Union ALL " + ssql_shortagedetail + " Union ALL " + ssql_replace + " Union ALL " + ssql_replaceOut + " Union ALL " + ssql_releaseDetail + " Union ALL " + SSQL_packdetail + " Union ALL " + ssql_challanDetail + " Union ALL " + ssql_salesReturn + " Union ALL " + ssql_toutreturndetail + " Union ALL " + ssql_salesReturn_Pack + " Union ALL " + ssql_outMfg + " Union ALL " + ssql_inMfg
            Else
                ssql_opening = SSQL_creditdetail + " Union ALL " + ssql_purReturn + " Union ALL " + ssql_transferIn + " Union ALL " + ssql_holdDetail + " Union ALL " + SSQL_surplus + " Union ALL " + ssql_saleDetail + " Union ALL " + ssql_sampleDetail + " Union ALL " + ssql_transferOut + " Union ALL " + ssql_debitdetail + " Union ALL " + ssql_purreturndetail + " Union ALL " + ssql_tinreturndetail + " Union ALL " + ssql_breakagedetail + " Union ALL " + ssql_shortagedetail + " Union ALL " + ssql_replace + " Union ALL " + ssql_replaceOut + " Union ALL " + ssql_releaseDetail + " Union ALL " + SSQL_packdetail + " Union ALL " + ssql_challanDetail + " Union ALL " + ssql_salesReturn + " Union ALL " + ssql_toutreturndetail + " Union ALL " + ssql_salesReturn_Pack

            End If

        End If

        Dim DtLopening As New Data.DataTable
        ' ssql_opening is reached only through the Else branch, because the other branch has
        ' already returned.
        DtLopening = mpReturnDatatable(ssql_opening, G_DtoleCon)

        ' Added second, this becomes Tables(1), the movement table whose Type1 '1' and '2' sums
        ' pmsGetClosingQty adds to and subtracts from the opening quantity.
        ds1.Tables.Add(DtLopening)

        Return ds1

    End Function
End Module
