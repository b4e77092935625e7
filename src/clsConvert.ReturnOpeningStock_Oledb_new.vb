' Computes the data for an item-batch's stock position on a given day: the year's opening
' quantities plus the movements from every stock document between the financial-year start and the
' day before that date. An ADODB connection opened from the supplied string is used only to check
' whether a PROCESSING table exists and to read the year start from the company table. The data
' queries go through mpReturnDatatable on G_DtoleCon. The returned DataSet holds the opening table
' first and the movement table second, or only the opening table when the range is empty.
Imports Microsoft.VisualBasic.FileIO
Imports System.Text.RegularExpressions
Imports System.Data.OleDb
Imports ADODB
Imports System.Net.NetworkInformation
Partial Module clsConvert

#Region "Functions"
    Function ReturnOpeningStock_Oledb_new(ByVal prdBatch As String, ByVal cdtt As Date, ByVal constring As String) As DataSet
        Dim con As New ADODB.Connection
        Dim tablename, qry As String
        Dim str, stock, str1, qry1, qrynew As String
        Dim qrySale, qrySample, qryTransferOut, qryDebit, qryPurReturn, qryTinReturn, qryBreakage, qryShortage, qryReplaceIn, qryReplaceOut, qryRelease, qryPack, qryChallan, qrySalesReturn, qryToutReturn, qryPackReturn, qryProcessingOut, qryProcessingIn As String
        Dim RsTemp As New ADODB.Recordset
        Dim FromDate, ToDate As Date
        If con.State = 1 Then con.Close()
        con.Open(constring)
        ' The table list from the provider's schema is scanned so the processing queries are added
        ' only when that table exists; the loop stops at the first match.
        RsTemp = con.OpenSchema(SchemaEnum.adSchemaTables)
        Dim flag As Boolean = False
        Do Until RsTemp.EOF = True
            ' The name is upper-cased before comparing, so a table named in any mix of cases
            ' counts.
            If RsTemp.Fields.Item("TABLE_NAME").Value.ToString.ToUpper = "PROCESSING" Then
                flag = True
                Exit Do
            End If
            RsTemp.MoveNext()
        Loop
        RsTemp.Close()
        Dim rswithoutdetail As New ADODB.Recordset
        ' Movements are counted up to the day before cdtt, both ends inclusive, so stock is as at
        ' the start of cdtt and that day's own documents are left out.
        ToDate = cdtt.AddDays(-1)
        Dim cn As New ADODB.Recordset
        tablename = "Select yearfrom, yearto,prefix From company"
        cn.Open(tablename, con, CursorTypeEnum.adOpenStatic)
        ' Only the first company row is read; its yearfrom becomes the lower bound of every
        ' movement query.
        FromDate = cn.Fields.Item("yearfrom").Value
        ' The ADODB connection is no longer needed here; every later query runs through
        ' mpReturnDatatable on G_DtoleCon.
        If con.State = 1 Then con.Close()

        Dim dt As New DataTable
        ' Each product-batch is keyed as the trimmed text of pno1 followed by batchno; ltrim is
        ' needed because Jet's str() puts a leading space before positive numbers. For example,
        ' pno1 12 with batch B7 gives the key 12B7. Every movement query builds the same key so
        ' its rows can be matched to these.
        tablename = "Select sum(quantity+quantityfree) As temp, ltrim(rtrim(str(pno1)))+batchno as fld from prodstockopening group by ltrim(rtrim(str(pno1)))+batchno"
        Dim ds As New DataSet
        dt = mpReturnDatatable(tablename, G_DtoleCon)
        ds.Tables.Add(dt)
        ' When cdtt falls on or before the year start, ToDate is earlier than FromDate and no
        ' movement range exists. For example, cdtt equal to yearfrom gives ToDate one day before
        ' it, so only the opening table is returned.
        If ToDate < FromDate = True Then
            Return ds
        End If
        ' Each date is cut from its string form by position: characters 4-5, then 1-2, then 7-10.
        ' While the queries are built the thread culture writes dates as dd/MM/yyyy, and the parts
        ' are rebuilt as the #MM-dd-yyyy# literal Jet SQL reads. Both ends of BETWEEN are inclusive.
        Dim savedCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB", False)
        ' Every query returns the same three columns (Type1, temp, fld) so they can be chained
        ' with UNION ALL; Type1 tags each row as group '1' or '2' for whoever reads the result.
        ' Purchases sum billed, free and replacement quantities by purchase date.
        str1 = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl)as temp,ltrim(rtrim(str(pno1))) +batchno as fld from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        ' Only credit documents with status 'F' count.
        stock = "select '1' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# and (status='F') group by ltrim(rtrim(str(pno1))) +batchno"
        ' Transfers in count only when postinginaccount is true; the same filter applies to hold,
        ' transfer-out, replace-out and release documents.
        qry1 = "select '1' as Type1, sum(qtybilled+qtyfree+qtyrepl) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from transferindetail inner join transferin on transferindetail.sno = transferin.sno where postinginaccount=true and (sdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# ) group by ltrim(rtrim(str(pno1))) +batchno"
        str = "select '2' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from holddetail inner join hold on holddetail.invno = hold.invno where postinginaccount=true and  invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        qrynew = "Select '1' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        ' Sales sum quantity, free quantity and replacement quantity by invoice date, tagged '2'.
        qrySale = "select '2' as Type1,sum(quantity+freequantity+repqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        qrySample = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# )  group by ltrim(rtrim(str(pno1))) +batchno"
        qryTransferOut = "select '2' as Type1, sum(quantity+freequantity+repqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where postinginaccount=true and  invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        qryDebit = "select '2' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# and (status='F')  group by ltrim(rtrim(str(pno1))) +batchno"
        ' Purchase returns have no date of their own in this query; a return is picked up when its
        ' creditno matches a purchase sno dated inside the range, and only if its status is 'F'.
        qryPurReturn = "select '2' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from purreturndetail where  (creditno in  (select purchase.sno from purchase where sdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# And #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# ) And (status='F')) group by ltrim(rtrim(str(pno1))) +batchno"
        ' Transfer-in returns are dated the same way, through the parent transferin sno.
        qryTinReturn = "select '2' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# And #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "#)  And (status='F')) group by ltrim(rtrim(str(pno1))) +batchno"
        qryBreakage = "select '2' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        qryShortage = "select '2' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where (invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "#)  group by ltrim(rtrim(str(pno1))) +batchno"
        qryReplaceIn = "select '1' as Type1,sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        qryReplaceOut = "select '2' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where postinginaccount=true and  invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        qryRelease = "select '1' as Type1, sum(quantity+freequantity) as temp,ltrim(rtrim(str(pno1))) +batchno as fld from releasedetail inner join release on releasedetail.invno=release.invno where postinginaccount=true and   invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(pno1))) +batchno"
        ' Pack rows subtract convqty from the summed quantities, so converted quantity is not
        ' counted in this total.
        qryPack = "select '2' as Type1, sum(quantity+freequantity+repqty-convqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "#  group by ltrim(rtrim(str(pno1))) +batchno"
        ' Challans likewise subtract convqty from billed plus free quantity, tagged '1'.
        qryChallan = "select '1' as Type1,sum((qtybilled+qtyfree)-convqty) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "#  group by ltrim(rtrim(str(pno1))) +batchno"
        ' Sales returns and transfer-out returns are matched to their parent invoice date through
        ' creditno, with status 'F'.
        qrySalesReturn = "select '1' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "#) and (status='F')) group by ltrim(rtrim(str(pno1))) +batchno"
        qryToutReturn = "select '1' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "#) and (status='F')) group by ltrim(rtrim(str(pno1))) +batchno"
        ' Pack returns count only when the parent pack is dated in range and has convert set to
        ' false.
        qryPackReturn = "select '1' as Type1, sum(quantity+quantityfree) as temp,ltrim(rtrim(str(pno1))) +batchno as fld  from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "#) and convert=false) and (status='F'))  group by ltrim(rtrim(str(pno1))) +batchno"
        ' Processing rows take their date from the processing header joined by processingname. The
        ' key is built from outpno1 here and from inpno1 in the next query, with Type1 '1' and '2'
        ' respectively.
        qryProcessingOut = "select '1' as Type1, sum(processingoutdetail.outpno1qty) as temp,ltrim(rtrim(str(processingoutdetail.outpno1))) +processingoutdetail.batchno as fld  from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "# group by ltrim(rtrim(str(processingoutdetail.outpno1))) +processingoutdetail.batchno"
        qryProcessingIn = "select '2' as Type1, sum(processingindetail.inpno1qty) as temp,ltrim(rtrim(str(processingindetail.inpno1))) +processingindetail.batchno as fld  from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(FromDate, 4, 2) & "-" & Mid(FromDate, 1, 2) & "-" & Mid(FromDate, 7, 4) & "# and #" & Mid(ToDate, 4, 2) & "-" & Mid(ToDate, 1, 2) & "-" & Mid(ToDate, 7, 4) & "#  group by ltrim(rtrim(str(processingindetail.inpno1))) +processingindetail.batchno"
        Threading.Thread.CurrentThread.CurrentCulture = savedCulture
        ' The processing queries are appended only when the PROCESSING table was found, since a
        ' query naming a missing table would fail as a whole.
        If flag Then
            ' UNION ALL keeps every row, so two sources that give the same key and the same total
            ' both stay; plain UNION would merge them into one row.
            qry = str1 & " Union ALL " & stock & " Union ALL " & qry1 & " Union ALL " & str & " Union ALL " & qrynew _
                     & " Union ALL " & qrySale & " Union ALL " & qrySample & " Union ALL " & qryTransferOut _
                     & " Union ALL " & qryDebit & " Union ALL " & qryPurReturn _
                     & " Union ALL " & qryTinReturn & " Union ALL " & qryBreakage _
                     & " Union ALL " & qryShortage & " Union ALL " & qryReplaceIn _
                     & " Union ALL " & qryReplaceOut & " Union ALL " & qryRelease _
                     & " Union ALL " & qryPack & " Union ALL " & qryChallan _
                     & " Union ALL " & qrySalesReturn & " Union ALL " & qryToutReturn _
                     & " Union ALL " & qryPackReturn _
                     & " Union ALL " & qryProcessingOut & " Union ALL " & qryProcessingIn
        Else
            qry = str1 & " Union ALL " & stock & " Union ALL " & qry1 & " Union ALL " & str & " Union ALL " & qrynew _
                    & " Union ALL " & qrySale & " Union ALL " & qrySample & " Union ALL " & qryTransferOut _
                    & " Union ALL " & qryDebit & " Union ALL " & qryPurReturn _
                    & " Union ALL " & qryTinReturn & " Union ALL " & qryBreakage _
                    & " Union ALL " & qryShortage & " Union ALL " & qryReplaceIn _
                    & " Union ALL " & qryReplaceOut & " Union ALL " & qryRelease _
                    & " Union ALL " & qryPack & " Union ALL " & qryChallan _
                    & " Union ALL " & qrySalesReturn & " Union ALL " & qryToutReturn _
                    & " Union ALL " & qryPackReturn
        End If
        ' The movement table can hold several rows for one key, one per source query. Combining
        ' them with the opening table is left to the caller.
        Dim dt1 As New DataTable
        dt1 = mpReturnDatatable(qry, G_DtoleCon)
        ds.Tables.Add(dt1)
        ' Table 0 holds the opening quantities and table 1 the movements; the early return above
        ' gives table 0 alone.
        Return ds
    End Function
#End Region
End Module
