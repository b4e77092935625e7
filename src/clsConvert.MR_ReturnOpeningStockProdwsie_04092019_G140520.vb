' Computes each product's opening stock for a given date and returns it as an open ADO recordset.
' The opening quantity is the product's stock-opening entry plus every stock movement dated from
' the yearfrom of the company row read up to the day before the given date. Inward documents are
' summed as positive and outward ones are multiplied by -1. One grouped query is built per
' document type, all of them are stacked with UNION ALL, and an outer query adds the signed sums
' per product. Optional flags add a company column and per-godown grouping, and processing
' movements are included only when a PROCESSING table exists.
Imports System.Data.OleDb
Imports System.Math
Imports DAO
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Data.Odbc
Imports ADODB


Partial Module clsConvert


#Region " MR_ReturnOpeningStockProdwsie_04092019_G140520 "
    ''' <summary>
    ''' Fills the ByRef mytemp200 with one row per product whose qty column is the net opening
    ''' stock. cdtt is the date whose opening is wanted, and movements dated on cdtt itself fall
    ''' outside the window. compwise adds a company column taken from party.pname. A non-empty Gname
    ''' makes every query group by Godownname as well; only whether Gname is empty matters, because
    ''' its text is not put into any query. The recordset is opened on a connection created here
    ''' from constring.
    ''' </summary>
    Public Sub MR_ReturnOpeningStockProdwsie_04092019_G140520(ByVal cdtt As Date, ByVal constring As String, ByRef mytemp200 As ADODB.Recordset, Optional ByVal compwise As Boolean = False, Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "")
        ' While this is in effect, a failing statement is skipped and execution goes on with the
        ' next one, so a failed query or field read does not reach the caller. If the final Open
        ' fails, mytemp200 is left as the new, unopened recordset created just before it.
        On Error Resume Next
        Dim st As String
        Dim ds As String
        Dim comps As String
        Dim comps1, comps2 As String
        Dim compb2 As String
        Dim mycon As New ADODB.Connection
        If mycon.State = 1 Then
            mycon.Close()
        End If
        ' This connection serves the schema check, the company query and the final query. It is
        ' still open when the method returns, and mytemp200 is opened on it.
        mycon.Open(constring)

        ' One SQL string per document type. Each yields rows of the same shape, [Godownname,]
        ' pno1, [company,] temp, so they can be stacked with UNION ALL. temp is already signed:
        ' positive for stock coming in and negative for stock going out.
        Dim strdtopening, strdtpurchase, strdtcredit, strdttinreturn, strdttransferin, strdtreplacein, strdthold, strdtrelease, strdtsurplus, strdtchallan, strdtsaleteturn, strdtsale, strdtsample, strdtdebit, strdtpurreturn, strdtbreakage, strdtshortage, strdtreplaceout, strdtpack, strdtpackreturn, strdttransferout, strdttoutreturn As String
        Dim strdtProcessinginsql, strdtProcessingonsql As String

        Dim prve As String
        Dim t As String
        Dim mytemp1 As New ADODB.Recordset
        ' Lists the database tables so the two processing queries are added only when a PROCESSING
        ' table exists. Without this check, the combined query would reference a missing table and
        ' fail.
        mytemp1 = mycon.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
        Dim processingtable As Boolean = False
        While Not mytemp1.EOF
            ' The name is upper-cased, so the comparison ignores case. The loop only advances when
            ' the name does not match, so Exit While is what ends it on the first hit.
            If mytemp1.Fields("TABLE_NAME").Value.ToString.ToUpper = "PROCESSING" Then
                processingtable = True
                Exit While
            Else
                mytemp1.MoveNext()
            End If
        End While
        ' The schema recordset is needed only for this check and is closed before the data queries
        ' are built.
        mytemp1.Close()


        ' t is the last day counted: the day before cdtt, written as dd-MM-yyyy with the invariant
        ' culture so the Mid positions used below always find day, month and year in the same
        ' places. For a cdtt of 1 March 2020, t becomes 29-02-2020, so movements dated 1 March are
        ' not part of that day's opening.
        t = cdtt.AddDays(-1).ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim mytemp As New ADODB.Recordset

        ' The window starts at the financial year's first day, taken from the company table. Only
        ' the current (first) row of this static recordset is read, so that row's yearfrom sets
        ' the start date for every query.
        prve = "Select yearfrom, yearto,prefix From company"
        mytemp = Nothing
        mytemp = New ADODB.Recordset
        mytemp.Open(prve, mycon, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
        ' ds holds the start date in the same dd-MM-yyyy layout as t, so the shared Mid pattern
        ' can rebuild both. A yearfrom of 1 April 2019 gives ds = 01-04-2019.
        ds = CDate(mytemp.Fields("yearfrom").Value).ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' When compwise is False these four strings stay Nothing, and VB's & operator treats
        ' Nothing as an empty string, so the queries get no company column and no extra grouping.
        ' When True, comps adds party.pname as company to each branch and comps1 adds it to each
        ' inner GROUP BY. comps2 and compb2 carry the same column through the outer select and
        ' grouping.
        If compwise = True Then
            comps = ",party.pname as company"
            comps1 = "party.pname,"
            comps2 = ",company"
            compb2 = "company,"
        End If

        ' An empty Gname gives one total per product (and company). Any other value builds the
        ' same queries with Godownname as the first column and as an extra grouping key, giving
        ' one total per godown and product.
        If Gname = "" Then
            ' The opening-stock table has no date filter: all of its rows count, and the movements
            ' below are added on top for the window ds to t. The join to STOCK on pno1, with the
            ' WHERE on batchno, keeps only rows whose batch equals a STOCK batch of that product.
            ' The left joins to product and party supply the company name when compwise is on.
            strdtopening = "select prodstockopening.pno1" & comps & ",sum(prodstockopening.quantity+prodstockopening.quantityfree)as temp  from  ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE  STOCK.batchno=prodstockopening.batchno GROUP BY " & comps1 & "prodstockopening.pno1"
            ' The date text is built with Mid from ds and t, which hold the dates as dd-MM-yyyy
            ' text. Positions 1-2, 4-5 and 7-10 are read as day, month and year, then written
            ' month-first between # marks. For example, 01-04-2019 becomes #04-01-2019#. This
            ' does not depend on the system short date format. The same
            ' pattern repeats in every query below.
            strdtpurchase = "select purchasedetail.pno1" & comps & ", sum(purchasedetail.qtybilled+purchasedetail.qtyfree+qtyrepl) as temp from (((purchasedetail left join purchase on purchase.sno=purchasedetail.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE  STOCK.batchno=purchasedetail.batchno and purchase.sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "purchasedetail.pno1 "

            ' Credit notes add stock. Only lines with status 'F' count, and the date is the credit
            ' header's creditdate, reached through the left join on creditno.
            strdtcredit = "select creditdetail.pno1" & comps & ", sum(creditdetail.quantity+creditdetail.quantityfree) as temp from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=creditdetail.batchno and credit.creditdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and creditdetail.status='F' group by " & comps1 & "creditdetail.pno1 "

            ' Transfers in count only when postinginaccount is true. Lines whose flag is not true
            ' are left out of the opening.
            strdttransferin = "select transferindetail.pno1" & comps & ", sum(transferindetail.qtybilled+transferindetail.qtyfree+qtyrepl) as temp from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=transferindetail.batchno and postinginaccount=true and transferin.sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "#  group by " & comps1 & "transferindetail.pno1 "

            ' Held quantities are subtracted: quantity plus freequantity is multiplied by -1, so a
            ' hold of 10 with 2 free contributes -12. As with transfers, only holds with
            ' postinginaccount true count.
            strdthold = "select holddetail.pno1" & comps & ", sum(holddetail.quantity+holddetail.freequantity)*(-1) as temp from (((holddetail left join hold on hold.invno=holddetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=holddetail.batchno and postinginaccount=true and  invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "holddetail.pno1 "

            ' Surplus entries add stock, dated by invdate, with no status or posting condition.
            strdtsurplus = "select surplusdetail.pno1" & comps & ", sum(surplusdetail.quantity+surplusdetail.freequantity) as temp from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=surplusdetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "surplusdetail.pno1 "

            ' Sales subtract quantity, freequantity and repqty, dated by the sale header's
            ' invdate. A line of 20 sold, 2 free and 1 replaced contributes -23.
            strdtsale = "select saledetail.pno1" & comps & ",sum(saledetail.quantity+saledetail.freequantity+repqty)*(-1) as temp from (((saledetail left join sale on sale.invno=saledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALEDETAIL.PNO1) LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=saledetail.batchno and sale.invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "saledetail.pno1 "

            ' Samples are treated as outward movement in the same way as sales, with repqty
            ' included.
            strdtsample = "select sampledetail.pno1" & comps & ", sum(sampledetail.quantity+sampledetail.freequantity+repqty)*(-1) as temp from (((sampledetail left join sample on sample.invno=sampledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=sampledetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "#  group by " & comps1 & "sampledetail.pno1 "
            ' Transfers out are subtracted, but only those with postinginaccount true, matching
            ' the condition on transfers in.
            strdttransferout = "select transferoutdetail.pno1" & comps & ", sum(transferoutdetail.quantity+transferoutdetail.freequantity+repqty)*(-1) as temp from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=transferoutdetail.batchno and postinginaccount=true and  invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "#  group by " & comps1 & "transferoutdetail.pno1 "

            ' Debit notes subtract stock. As with credit notes, only status 'F' lines count, and
            ' the header is joined on creditno.
            strdtdebit = "select debitdetail.pno1" & comps & ", sum(debitdetail.quantity+debitdetail.quantityfree)*(-1) as temp from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=debitdetail.batchno and creditdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and debitdetail.status='F' group by " & comps1 & "debitdetail.pno1 "

            ' Purchase returns are subtracted and are dated by the purchase they are linked to
            ' (creditno matched to purchase.sno), not by a date of their own. A return therefore
            ' counts in the window when that purchase's sdate lies between ds and t.
            strdtpurreturn = "select purreturndetail.pno1" & comps & ", sum(purreturndetail.quantity+purreturndetail.quantityfree)*(-1) as temp from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=PurReturnDetail.batchno and purchase.sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and purreturndetail.status='F' group by " & comps1 & "purreturndetail.pno1 "

            ' Returns against transfers in are subtracted and, like purchase returns, take their
            ' date from the linked transferin record's sdate.
            strdttinreturn = "select tinreturndetail.pno1" & comps & ", sum(tinreturndetail.quantity+tinreturndetail.quantityfree)*(-1) as temp from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=TinReturnDetail.batchno and transferin.sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and tinreturndetail.status='F' group by " & comps1 & "tinreturndetail.pno1 "

            ' Breakage reduces stock, dated by invdate, with no status filter.
            strdtbreakage = "select breakagedetail.pno1" & comps & ", sum(breakagedetail.quantity+breakagedetail.freequantity)*(-1) as temp from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=breakagedetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "breakagedetail.pno1 "

            ' Shortage is handled the same way as breakage and is subtracted.
            strdtshortage = "select shortagedetail.pno1" & comps & ", sum(shortagedetail.quantity+shortagedetail.freequantity)*(-1) as temp from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=shortagedetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "shortagedetail.pno1 "

            ' Replacements received add stock. Only status 'F' lines count, dated by creditdate.
            strdtreplacein = "select replaceindetail.pno1" & comps & ",sum(replaceindetail.quantity+replaceindetail.quantityfree) as temp from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=replaceindetail.batchno and creditdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and replaceindetail.status='F' group by " & comps1 & "replaceindetail.pno1 "

            ' Replacements sent out are subtracted and, like the other outward transfers, need
            ' postinginaccount true.
            strdtreplaceout = "select replaceoutdetail.pno1" & comps & ", sum(replaceoutdetail.quantity+replaceoutdetail.freequantity)*(-1) as temp from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=replaceoutdetail.batchno and postinginaccount=true and  invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "replaceoutdetail.pno1"

            ' Released quantities add stock back, with the opposite sign to the hold query, and
            ' also only when postinginaccount is true. A hold of 12 followed by a release of 12 in
            ' the window nets to 0.
            strdtrelease = "select releasedetail.pno1" & comps & ", sum(releasedetail.quantity+releasedetail.freequantity) as temp from (((releasedetail left join release on release.invno=releasedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=releasedetail.batchno and postinginaccount=true and   invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "releasedetail.pno1 "

            ' Packing subtracts quantity, freequantity and repqty but takes convqty off inside the
            ' sum before the sign flip. With 10, 1, 0 and a convqty of 4, the line contributes
            ' -(10+1+0-4) = -7.
            strdtpack = "select packdetail.pno1" & comps & ", sum(packdetail.quantity+packdetail.freequantity+repqty-convqty)*(-1) as temp from (((packdetail left join pack on packdetail.invno=pack.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=packdetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "packdetail.pno1 "

            ' Challans add qtybilled plus qtyfree less convqty, dated by sdate. For 10 billed, 2
            ' free and 3 converted, the line adds 9.
            strdtchallan = "select challandetail.pno1" & comps & ",sum((challandetail.qtybilled+challandetail.qtyfree)-convqty) as temp from (((challandetail left join challan on challandetail.sno=challan.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1) LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=challandetail.batchno and sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "challandetail.pno1 "

            ' Sales returns add stock back and take their date from the sale they are linked to
            ' (creditno matched to sale.invno). Only status 'F' lines count.
            strdtsaleteturn = "select salesreturndetail.pno1" & comps & ", sum(salesreturndetail.quantity+quantityfree) as temp from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=salesreturndetail.batchno and sale.invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and salesreturndetail.status='F' group by " & comps1 & "salesreturndetail.pno1 "
            ' Returns against transfers out add stock, dated by the linked transferout invdate,
            ' and only for status 'F' lines.
            strdttoutreturn = "select toutreturndetail.pno1" & comps & ", sum(toutreturndetail.quantity+toutreturndetail.quantityfree) as temp from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=toutreturndetail.batchno and transferout.invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and toutreturndetail.status='F' group by " & comps1 & "toutreturndetail.pno1 "
            ' Pack returns add stock, dated by the linked pack's invdate, and only where convert
            ' is false and status is 'F'.
            strdtpackreturn = "select packreturndetail.pno1" & comps & ", sum(packreturndetail.quantity+packreturndetail.quantityfree) as temp from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=packreturndetail.batchno and pack.invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and convert=false and packreturndetail.status='F' group by " & comps1 & "packreturndetail.pno1 "

            ' Processing output is stock produced, so it is added. outpno1 is renamed pno1 and its
            ' quantity is outpno1qty. The date comes from the PROCESSING row with the same
            ' processingname.
            strdtProcessingonsql = "select processingoutdetail.outpno1 as pno1" & comps & ", sum(processingoutdetail.outpno1qty) as temp from (((processingoutdetail LEFT join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGOUTDETAIL.outpno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=processingoutdetail.batchno and Processing.dateofprocessing between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "processingoutdetail.outpno1  "
            ' Processing input is stock consumed, so inpno1qty is multiplied by -1. inpno1 is
            ' renamed pno1 so this branch lines up with the others.
            strdtProcessinginsql = "select processingindetail.inpno1 as pno1" & comps & ", sum(processingindetail.inpno1qty)*(-1) as temp from (((processingINdetail LEFT join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGINDETAIL.INpno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=processingindetail.batchno and Processing.dateofprocessing between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "processingindetail.inpno1  "


        Else
            ' In the godown branch every query puts Godownname first, then pno1, and groups by
            ' both, so a product held in two godowns gives two rows per document type. The column
            ' order has to be the same in every branch, because UNION ALL matches columns by
            ' position.
            strdtopening = "select prodstockopening.Godownname,prodstockopening.pno1" & comps & ",sum(prodstockopening.quantity+prodstockopening.quantityfree)as temp  from  ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=prodstockopening.batchno and STOCK.batchno=prodstockopening.batchno GROUP BY " & comps1 & "prodstockopening.Godownname,prodstockopening.pno1 "
            ' Same purchase sum as the per-product form, split by the godown stored on the
            ' purchase line.
            strdtpurchase = "select purchasedetail.Godownname,purchasedetail.pno1" & comps & ", sum(purchasedetail.qtybilled+purchasedetail.qtyfree+qtyrepl) as temp from (((purchasedetail left join purchase on purchasedetail.sno = purchase.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=purchasedetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=PRODUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=purchasedetail.batchno and purchase.sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "purchasedetail.Godownname,purchasedetail.pno1 "

            strdtcredit = "select creditdetail.Godownname,creditdetail.pno1" & comps & ", sum(creditdetail.quantity+creditdetail.quantityfree) as temp from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=creditdetail.batchno and credit.creditdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and creditdetail.status='F' group by " & comps1 & "creditdetail.Godownname,creditdetail.pno1 "

            strdttransferin = "select transferindetail.Godownname,transferindetail.pno1" & comps & ", sum(transferindetail.qtybilled+transferindetail.qtyfree+qtyrepl) as temp from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=transferindetail.batchno and postinginaccount=true and sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "#  group by " & comps1 & "transferindetail.Godownname,transferindetail.pno1 "

            ' The hold and release pair keeps its opposite signs per godown, so a hold and its
            ' release in the same godown cancel out.
            strdthold = "select holddetail.Godownname,holddetail.pno1" & comps & ", sum(holddetail.quantity+holddetail.freequantity)*(-1) as temp from (((holddetail left join hold on hold.invno=holddetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=holddetail.batchno and postinginaccount=true and  invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "holddetail.Godownname,holddetail.pno1 "

            strdtsurplus = "select surplusdetail.Godownname,surplusdetail.pno1" & comps & ", sum(surplusdetail.quantity+surplusdetail.freequantity) as temp from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=surplusdetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "surplusdetail.Godownname,surplusdetail.pno1 "

            ' Sales and the other outward queries keep the same signs as in the per-product
            ' branch; only the grouping changes.
            strdtsale = "select saledetail.Godownname,saledetail.pno1" & comps & ",sum(saledetail.quantity+saledetail.freequantity+repqty)*(-1) as temp from (((saledetail left join sale on sale.invno=saledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALEDETAIL.PNO1) LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=saledetail.batchno and sale.invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "saledetail.Godownname,saledetail.pno1 "

            strdtsample = "select sampledetail.Godownname,sampledetail.pno1" & comps & ", sum(sampledetail.quantity+sampledetail.freequantity+repqty)*(-1) as temp from (((sampledetail left join sample on sample.invno=sampledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=sampledetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "#  group by " & comps1 & "sampledetail.Godownname,sampledetail.pno1 "
            strdttransferout = "select transferoutdetail.Godownname,transferoutdetail.pno1" & comps & ", sum(transferoutdetail.quantity+transferoutdetail.freequantity+repqty)*(-1) as temp from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=transferoutdetail.batchno and postinginaccount=true and  invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "#  group by " & comps1 & "transferoutdetail.Godownname,transferoutdetail.pno1 "

            strdtdebit = "select debitdetail.Godownname,debitdetail.pno1" & comps & ", sum(debitdetail.quantity+debitdetail.quantityfree)*(-1) as temp from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=debitdetail.batchno and creditdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and debitdetail.status='F' group by " & comps1 & "debitdetail.Godownname,debitdetail.pno1 "

            ' Purchase returns are still dated by the linked purchase's sdate but are grouped by
            ' the godown stored on the return line.
            strdtpurreturn = "select purreturndetail.Godownname,purreturndetail.pno1" & comps & ", sum(purreturndetail.quantity+purreturndetail.quantityfree)*(-1) as temp from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=PurReturnDetail.batchno and purchase.sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and purreturndetail.status='F' group by " & comps1 & "purreturndetail.Godownname,purreturndetail.pno1 "

            strdttinreturn = "select tinreturndetail.Godownname,tinreturndetail.pno1" & comps & ", sum(tinreturndetail.quantity+tinreturndetail.quantityfree)*(-1) as temp from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=TinReturnDetail.batchno and transferin.sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and tinreturndetail.status='F' group by " & comps1 & "tinreturndetail.Godownname,tinreturndetail.pno1 "

            strdtbreakage = "select breakagedetail.Godownname,breakagedetail.pno1" & comps & ", sum(breakagedetail.quantity+breakagedetail.freequantity)*(-1) as temp from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=breakagedetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "breakagedetail.Godownname,breakagedetail.pno1 "

            strdtshortage = "select shortagedetail.Godownname,shortagedetail.pno1" & comps & ", sum(shortagedetail.quantity+shortagedetail.freequantity)*(-1) as temp from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=shortagedetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "shortagedetail.Godownname,shortagedetail.pno1 "

            strdtreplacein = "select replaceindetail.Godownname,replaceindetail.pno1" & comps & ",sum(replaceindetail.quantity+replaceindetail.quantityfree) as temp from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=replaceindetail.batchno and creditdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and replaceindetail.status='F' group by " & comps1 & "replaceindetail.Godownname,replaceindetail.pno1 "

            strdtreplaceout = "select replaceoutdetail.Godownname,replaceoutdetail.pno1" & comps & ", sum(replaceoutdetail.quantity+replaceoutdetail.freequantity)*(-1) as temp from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=replaceoutdetail.batchno and postinginaccount=true and  invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "replaceoutdetail.Godownname,replaceoutdetail.pno1"

            strdtrelease = "select releasedetail.Godownname,releasedetail.pno1" & comps & ", sum(releasedetail.quantity+releasedetail.freequantity) as temp from (((releasedetail left join release on release.invno=releasedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=releasedetail.batchno and postinginaccount=true and   invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "releasedetail.Godownname,releasedetail.pno1 "
            ' The convqty adjustment for packing is the same as in the per-product branch, now
            ' totalled per godown.
            strdtpack = "select packdetail.Godownname,packdetail.pno1" & comps & ", sum(packdetail.quantity+packdetail.freequantity+repqty-convqty)*(-1) as temp from (((packdetail left join pack on packdetail.invno=pack.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=packdetail.batchno and invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "packdetail.Godownname,packdetail.pno1 "

            strdtchallan = "select challandetail.Godownname,challandetail.pno1" & comps & ",sum((challandetail.qtybilled+challandetail.qtyfree)-convqty) as temp from (((challandetail left join challan on challandetail.sno=challan.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1) LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=challandetail.batchno and sdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "challandetail.Godownname,challandetail.pno1 "

            ' Sales returns are dated through the linked sale and grouped by the godown on the
            ' return line.
            strdtsaleteturn = "select salesreturndetail.Godownname,salesreturndetail.pno1" & comps & ", sum(salesreturndetail.quantity+salesreturndetail.quantityfree) as temp from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=salesreturndetail.batchno and sale.invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and salesreturndetail.status='F' group by " & comps1 & "salesreturndetail.Godownname,salesreturndetail.pno1 "
            strdttoutreturn = "select toutreturndetail.Godownname,toutreturndetail.pno1" & comps & ", sum(toutreturndetail.quantity+toutreturndetail.quantityfree) as temp from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=toutreturndetail.batchno and transferout.invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and toutreturndetail.status='F' group by " & comps1 & "toutreturndetail.Godownname,toutreturndetail.pno1 "
            strdtpackreturn = "select packreturndetail.Godownname,packreturndetail.pno1" & comps & ", sum(packreturndetail.quantity+packreturndetail.quantityfree) as temp from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=packreturndetail.batchno and pack.invdate between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# and convert=false and packreturndetail.status='F' group by " & comps1 & "packreturndetail.Godownname,packreturndetail.pno1 "

            ' Processing output per godown uses the godown stored on the output line.
            strdtProcessingonsql = "select processingoutdetail.Godownname,processingoutdetail.outpno1 as pno1" & comps & ", sum(processingoutdetail.outpno1qty) as temp from (((processingoutdetail LEFT join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGOUTDETAIL.outpno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=processingoutdetail.batchno and Processing.dateofprocessing between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "processingoutdetail.Godownname,processingoutdetail.outpno1  "
            ' Processing input per godown uses the godown stored on the input line. A processing
            ' run that takes from one godown and yields into another therefore lowers the first
            ' godown's total and raises the second's.
            strdtProcessinginsql = "select processingindetail.Godownname,processingindetail.inpno1 as pno1" & comps & ", sum(processingindetail.inpno1qty)*(-1) as temp from (((processingINdetail LEFT join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGINDETAIL.INpno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=processingindetail.batchno and Processing.dateofprocessing between #" & Mid(ds, 4, 2) & "-" & Mid(ds, 1, 2) & "-" & Mid(ds, 7, 4) & "# and #" & Mid(t, 4, 2) & "-" & Mid(t, 1, 2) & "-" & Mid(t, 7, 4) & "# group by " & comps1 & "processingindetail.Godownname,processingindetail.inpno1  "

        End If


        ' The two stacks differ only by the two processing queries at the end: 24 queries when the
        ' table exists, 22 without it.
        If processingtable = True Then
            ' UNION ALL keeps duplicate rows, which the outer sum needs. A plain UNION would merge
            ' two branches giving the same product and amount, for example a purchase of 5 and a
            ' credit note of 5, and one of them would be lost.
            st = strdtopening & " Union ALL " & strdtpurchase & " Union ALL " & strdtcredit & " Union ALL " & strdttransferin & " Union ALL " & strdthold & " Union ALL " & strdtsurplus & " Union ALL " & strdtsale & " Union ALL " & strdtsample & " Union ALL " & strdttransferout & " Union ALL " & strdtdebit & " Union ALL " & strdtpurreturn & " Union ALL " & strdttinreturn & " Union ALL " & strdtbreakage & " Union ALL " & strdtshortage & " Union ALL " & strdtreplacein & " Union ALL " & strdtreplaceout & " Union ALL " & strdtrelease & " Union ALL " & strdtpack & " Union ALL " & strdtchallan & " Union ALL " & strdtsaleteturn & " Union ALL " & strdttoutreturn & " Union ALL " & strdtpackreturn & " Union ALL " & strdtProcessingonsql & " Union ALL " & strdtProcessinginsql
        Else
            st = strdtopening & " Union ALL " & strdtpurchase & " Union ALL " & strdtcredit & " Union ALL " & strdttransferin & " Union ALL " & strdthold & " Union ALL " & strdtsurplus & " Union ALL " & strdtsale & " Union ALL " & strdtsample & " Union ALL " & strdttransferout & " Union ALL " & strdtdebit & " Union ALL " & strdtpurreturn & " Union ALL " & strdttinreturn & " Union ALL " & strdtbreakage & " Union ALL " & strdtshortage & " Union ALL " & strdtreplacein & " Union ALL " & strdtreplaceout & " Union ALL " & strdtrelease & " Union ALL " & strdtpack & " Union ALL " & strdtchallan & " Union ALL " & strdtsaleteturn & " Union ALL " & strdttoutreturn & " Union ALL " & strdtpackreturn
        End If
        Dim stmnt As String = ""
        If Gname = "" Then
            ' The outer query sums the signed temp values per product, and per company when comps2
            ' and compb2 are set. With an opening of 100, purchases of 50 and sales giving -30 for
            ' one product, the three rows total qty 120. A product with no rows in any branch does
            ' not appear in the result.
            stmnt = "Select pno1" & comps2 & ",sum(temp) as qty from (" & st & ") group by " & compb2 & "pno1"
        Else
            ' Per-godown form of the same sum. Godownname comes first, matching the column order
            ' of the godown branch.
            stmnt = "Select Godownname,pno1" & comps2 & ",sum(temp) as qty from (" & st & ") group by " & compb2 & "Godownname,pno1"
        End If
        ' mytemp200 is ByRef, so the caller receives the new recordset. Whatever it referenced
        ' before is replaced here, not closed.
        mytemp200 = Nothing
        mytemp200 = New ADODB.Recordset
        ' A static cursor lets the caller move back and forth through the rows and read
        ' RecordCount. The recordset reads through mycon.
        mytemp200.Open(stmnt, mycon, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
    End Sub
#End Region

End Module
