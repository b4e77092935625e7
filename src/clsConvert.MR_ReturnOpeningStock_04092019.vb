' Computes each item's stock balance at the end of the day before a given date, for use as an
' opening quantity. The function reads the financial-year start from the company table. It then
' builds one Access SQL aggregate for each document type that moves stock, covering the window
' from that start to the previous day, and joins them with UNION ALL. Opening stock, purchases,
' sales, transfers, returns, damages, packing and processing each get their own aggregate. Inward
' documents give positive sums and outward documents negated sums. The combined rows are regrouped
' in memory with LINQ, so each item and batch key carries one net quantity, optionally split
' further by company name and by godown.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports PmsGuid
Imports DatenRetrieverV2.clsVchTypes
Imports System.Security.Cryptography
Imports PmsGuidNet
Partial Module clsConvert

    ''' <summary>
    ''' cdtt is the cut-off date; movements are counted up to and including the day before it.
    ''' compwise adds the product's company (the party name) as an extra column and grouping key.
    ''' Only whether Gname is empty matters: any non-empty value adds a Godownname column and key,
    ''' and its text is never placed in the SQL. The returned table's columns run Godownname
    ''' (optional), pno1, batchno, company (optional), qty.
    ''' </summary>
    Public Function MR_ReturnOpeningStock_04092019(ByVal cdtt As DateTime, ByVal con As OleDb.OleDbConnection, Optional ByVal compwise As Boolean = False, Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "") As DataTable
        ' Any runtime error is skipped and execution carries on with the next statement. This
        ' covers opening the connection, filling a table and the LINQ steps. A failure therefore
        ' shows up as a missing or partial result rather than as an exception to the caller.
        On Error Resume Next
        ' dtfrm and cdt hold the two ends of the window as dd/MM/yyyy text; every query slices
        ' them with Mid to rebuild Access date literals.
        Dim dtfrm, cdt As String
        ' com, cm, get_com and cgm start as Nothing, which concatenates as empty text. Without
        ' compwise, the queries therefore carry no company column and no company grouping term.
        Dim strSqlProdStck As String, com As String = Nothing, get_com As String = Nothing, cm As String = Nothing, cgm As String = Nothing
        ' Each sqlN string holds the aggregate for one document type. The number is only a slot
        ' name; the union statement at the end decides the order in which the queries run
        ' together.
        Dim sql6, sql13, sql15, sql2, sql3, sql4, sql10, sql1 As String
        Dim sql9, sql14, sql11, sql12, sql17, sql18, sql19, sql16, sql21, sql22 As String
        Dim sql23, sql24, sql5 As String
        Dim sql25, sql26 As String
        Dim str As String
        ' dt is reused: first for the table listing from the schema, then for the company row.
        ' dtOpq is replaced later by an empty copy of the result schema.
        Dim dt, dtOpq As New DataTable
        ' drow is reused for every row added to dtOpq in the grouping loops.
        Dim drow As DataRow
        ' dr records whether the database has a PROCESSING table. Only then are the two processing
        ' queries, both of which join that table, added to the union.
        Dim dr As Boolean = False
        ' The connection must be open for GetOleDbSchemaTable and for the company fill. It is
        ' closed again before the union statements are handed on with a different connection.
        If con.State = ConnectionState.Closed Then con.Open()
        ' The restriction array sets only the fourth restriction, table type, to TABLE. Only
        ' ordinary user tables are listed, not views or system tables.
        dt = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        Dim found As DataRow()
        If (Not dt Is Nothing) Then
            If dt.Rows.Count > 0 Then
                ' DataTable.Select matches the table name with a filter expression; the returned
                ' array is empty when no table of that name exists.
                found = dt.Select("table_name='PROCESSING'", "")
            End If
        End If
        If found.Length > 0 Then
            dr = True
        End If
        ' The upper bound is the day before cdtt, so movements dated on cdtt itself are left out,
        ' giving the balance carried into that day. The backslash-escaped slashes force a literal
        ' '/' whatever the culture's date separator is. That keeps the fixed Mid positions used
        ' below valid: day at 1-2, month at 4-5, year at 7-10.
        cdt = cdtt.AddDays(-1).ToString("dd\/MM\/yyyy")
        ' A fresh table is needed so the company fill does not land in the schema listing's table
        ' and columns.
        dt = New DataTable
        ' Only yearfrom of the first company row is used; it sets the lower bound of the movement
        ' window for every dated query.
        strSqlProdStck = "Select yearfrom, yearto,prefix From company"
        Dim da12 As New OleDbDataAdapter()
        da12 = New OleDbDataAdapter(strSqlProdStck, con)
        ' If the company table has no rows, the Rows(0) read on the next line raises an error that
        ' Resume Next skips, leaving dtfrm without a value.
        da12.Fill(dt)
        ' CDate turns the stored value into a Date before formatting, so dtfrm has exactly the
        ' same dd/MM/yyyy shape and Mid positions as cdt.
        dtfrm = CDate(dt.Rows(0)("yearfrom")).ToString("dd\/MM\/yyyy")
        ' With compwise, com puts party.pname into each SELECT under the alias company. cm puts
        ' the same expression at the front of each GROUP BY, so the selected column is legal under
        ' aggregation.
        If compwise Then
            com = ",party.pname as company"
            ' cm ends with a comma because it is placed directly before the detail table's own
            ' grouping columns.
            cm = "party.pname,"
            get_com = ",company"
            cgm = "company,"
        End If
        ' Both branches build the same set of queries with the same filters and signs. The Else
        ' branch only adds Godownname as the first selected column and as a grouping term after
        ' the optional company term.
        If Gname = "" Then
            ' Opening stock has no date filter, so every prodstockopening row counts in full,
            ' quantity plus free quantity. The LEFT JOINs to product and party supply the company
            ' name. The STOCK join contributes no selected column.
            strSqlProdStck = "select prodstockopening.pno1,prodstockopening.batchno" & com & ",sum(prodstockopening.quantity+prodstockopening.quantityfree)as qty  " & _
            "from ((prodstockopening left join product on product.pno1=prodstockopening.pno1)" & _
            "LEFT JOIN STOCK ON STOCK.PNO1=prodstockopening.PNO1 and STOCK.batchno=prodstockopening.batchno)left join party On product.company=party.pcode " & _
            " GROUP BY " & cm & "prodstockopening.pno1,prodstockopening.batchno"

            ' Purchases add billed, free and replacement quantities. Each date literal is built as
            ' #MM-dd-yyyy#. For a string "04/09/YYYY", Mid(...,4,2) gives "09", Mid(...,1,2) gives
            ' "04" and Mid(...,7,4) gives the year, producing #09-04-YYYY#, the month-first form
            ' Access date literals use. BETWEEN includes both ends of the window.
            sql6 = "select purchasedetail.pno1,purchasedetail.batchno" & com & ", sum(purchasedetail.qtybilled+purchasedetail.qtyfree+qtyrepl) as qty from ((" & _
                   "(purchasedetail left join purchase on purchase.sno=purchasedetail.sno)" & _
                   " left JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)" & _
                   "LEFT JOIN STOCK ON STOCK.PNO1=PURCHASEDETAIL.PNO1 and STOCK.batchno=PURCHASEDETAIL.batchno)" & _
                   "left join party On product.company=party.pcode" & _
                   " WHERE purchase.sdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and " & _
                   "#" & Mid(CStr(cdt), 4, 2) & "-" & _
                   Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "purchasedetail.pno1,purchasedetail.batchno "


            ' Credit notes add stock, but only lines whose status is 'F' are counted; lines with
            ' any other status stay out of the balance.
            sql15 = "select creditdetail.pno1,creditdetail.batchno" & com & ", sum(creditdetail.quantity+creditdetail.quantityfree) as qty from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=creditdetail.PNO1 and STOCK.batchno=creditdetail.batchno)" & _
              "left join party On product.company=party.pcode" & _
                   " where credit.creditdate between #" & _
                 Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                 Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                 Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and creditdetail.status='F' group by " & cm & "creditdetail.pno1,creditdetail.batchno "

            ' Transfers in add billed, free and replacement quantities, and only when the header
            ' has postinginaccount set to true.
            sql5 = "select transferindetail.pno1,transferindetail.batchno" & com & ", sum(transferindetail.qtybilled+transferindetail.qtyfree+qtyrepl) as qty from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)" & _
                    " left JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TRANSFERINDETAIL.PNO1 and STOCK.batchno=TRANSFERINDETAIL.batchno)" & _
              "left join party On product.company=party.pcode WHERE postinginaccount=true and transferin.sdate between #" & _
                Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "#  group by " & cm & "transferindetail.pno1,transferindetail.batchno "


            ' Hold documents reduce stock: the sum of quantity and free quantity is multiplied by
            ' -1, and only headers flagged postinginaccount are counted.
            sql10 = "select holddetail.pno1,holddetail.batchno" & com & ", sum(holddetail.quantity+holddetail.freequantity)*(-1) as qty from (((holddetail left join hold on hold.invno=holddetail.invno)" & _
                    "left JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=holddetail.PNO1 and STOCK.batchno=holddetail.batchno)" & _
             "left join party On product.company=party.pcode WHERE postinginaccount=true and  invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & _
                Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                  Mid(CStr(cdt), 7, 4) & "# group by " & cm & "holddetail.pno1,holddetail.batchno "

            ' Surplus entries add quantity and free quantity, with no posting flag or status
            ' filter.
            sql1 = "select surplusdetail.pno1,surplusdetail.batchno" & com & ", sum(surplusdetail.quantity+surplusdetail.freequantity) as qty from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)" & _
                "left JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=SURPLUSDETAIL.PNO1 and  STOCK.batchno=SURPLUSDETAIL.batchno)" & _
               "left join party On product.company=party.pcode" & _
              " WHERE invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
              Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
              Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "surplusdetail.pno1,surplusdetail.batchno "

            ' Sales subtract quantity, free quantity and replacement quantity. This join starts
            ' from the sale header, unlike the others, which start from the detail table. A header
            ' with no lines therefore yields a group with null item and batch, which the in-memory
            ' grouping maps to 0 and empty text and the later Len checks drop.
            sql9 = "select saledetail.pno1,saledetail.batchno" & com & ",sum(saledetail.quantity+saledetail.freequantity+repqty)*(-1) as qty from ((((sale left join saledetail On sale.invno=saledetail.invno) " & _
                   " left join stock On stock.pno1=SALEDETAIL.pno1 And stock.batchno =SALEDETAIL.batchno  ) " & _
                   "left join product On product.PNO1=saledetail.PNO1)left join party On product.company=party.pcode) " & _
                   "where sale.invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and " & _
                   "#" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "saledetail.pno1,saledetail.batchno "



            ' Samples subtract quantity, free quantity and replacement quantity, negated the same
            ' way as sales.
            sql14 = "select sampledetail.pno1,sampledetail.batchno" & com & ", sum(sampledetail.quantity+sampledetail.freequantity+repqty)*(-1) as qty from ((((sampledetail left join sample on sample.invno=sampledetail.invno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1 ) LEFT JOIN STOCK ON STOCK.PNO1=SAMPLEDETAIL.PNO1 and STOCK.batchno=SAMPLEDETAIL.batchno)" & _
               " left join party On product.company=party.pcode)" & _
              " WHERE invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
              Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
              Mid(CStr(cdt), 7, 4) & "#  group by " & cm & "sampledetail.pno1,sampledetail.batchno "

            ' Transfers out subtract quantity, free quantity and replacement quantity. As with
            ' transfers in, only headers with postinginaccount true count.
            sql11 = "select transferoutdetail.pno1,transferoutdetail.batchno" & com & ", sum(transferoutdetail.quantity+transferoutdetail.freequantity+repqty)*(-1) as qty from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TRANSFEROUTDETAIL.PNO1 and STOCK.batchno=TRANSFEROUTDETAIL.batchno)" & _
               "left join party On product.company=party.pcode WHERE postinginaccount=true and  invdate between #" & _
              Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
              Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
              Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "#  group by " & cm & "transferoutdetail.pno1,transferoutdetail.batchno "


            ' Debit notes subtract stock for lines with status 'F'. The header is matched through
            ' its creditno column and dated by creditdate.
            sql12 = "select debitdetail.pno1,debitdetail.batchno" & com & ", sum(debitdetail.quantity+debitdetail.quantityfree)*(-1) as qty from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)" & _
                   "left JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=debitdetail.PNO1 and STOCK.batchno=debitdetail.batchno)" & _
                "left join party On product.company=party.pcode" & _
                   " WHERE creditdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                    Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                     Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and debitdetail.status='F' group by " & cm & "debitdetail.pno1,debitdetail.batchno "


            ' Purchase returns subtract stock and are dated by the original purchase. creditno on
            ' the return line is matched to purchase.sno, and the window is applied to
            ' purchase.sdate rather than to any date of the return itself.
            sql17 = "select purreturndetail.pno1,purreturndetail.batchno" & com & ", sum(purreturndetail.quantity+purreturndetail.quantityfree)*(-1) as qty from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)" & _
                  "LEFT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=PurReturnDetail.PNO1 AND STOCK.batchno=PurReturnDetail.batchno)" & _
               "left join party On product.company=party.pcode" & _
                   " where purchase.sdate between #" & _
                  Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                            Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                        Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and purreturndetail.status='F' group by " & cm & "purreturndetail.pno1,purreturndetail.batchno "

            ' Returns of transfers in subtract stock and are dated by the transfer-in header,
            ' matched through creditno. Status 'F' is required.
            sql18 = "select tinreturndetail.pno1,tinreturndetail.batchno" & com & ", sum(tinreturndetail.quantity+tinreturndetail.quantityfree)*(-1) as qty from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)" & _
                   " left JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TinReturnDetail.PNO1 and STOCK.batchno=TinReturnDetail.batchno)" & _
                 "left join party On product.company=party.pcode" & _
                 " where transferin.sdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                  Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and tinreturndetail.status='F' group by " & cm & "tinreturndetail.pno1,tinreturndetail.batchno "


            ' Breakage subtracts quantity and free quantity, with no posting flag or status
            ' filter.
            sql19 = "select breakagedetail.pno1,breakagedetail.batchno" & com & ", sum(breakagedetail.quantity+breakagedetail.freequantity)*(-1) as qty from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)" & _
                   "left JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=breakagedetail.PNO1 and STOCK.batchno=breakagedetail.batchno)" & _
                   "left join party On product.company=party.pcode" & _
                   " WHERE invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                    Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                    Mid(CStr(cdt), 7, 4) & "# group by " & cm & "breakagedetail.pno1,breakagedetail.batchno "

            ' Shortage subtracts stock, the counterpart of the surplus query, which adds it.
            sql16 = "select shortagedetail.pno1,shortagedetail.batchno" & com & ", sum(shortagedetail.quantity+shortagedetail.freequantity)*(-1) as qty from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=shortagedetail.PNO1 and STOCK.batchno=shortagedetail.batchno)" & _
                "left join party On product.company=party.pcode" & _
                   " WHERE invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                   Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                   Mid(CStr(cdt), 7, 4) & "# group by " & cm & "shortagedetail.pno1,shortagedetail.batchno "


            ' Replacements received add stock for status 'F' lines, dated by the replacein
            ' header's creditdate.
            sql22 = "select replaceindetail.pno1,replaceindetail.batchno" & com & ",sum(replaceindetail.quantity+replaceindetail.quantityfree) as qty from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=REPLACEINDETAIL.PNO1 and STOCK.batchno=REPLACEINDETAIL.batchno)" & _
               "left join party On product.company=party.pcode" & _
             " where creditdate between #" & _
             Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
             Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                     Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and replaceindetail.status='F' group by " & cm & "replaceindetail.pno1,replaceindetail.batchno "

            ' Replacements sent out subtract stock, only for headers with postinginaccount true.
            sql13 = "select replaceoutdetail.pno1,replaceoutdetail.batchno" & com & ", sum(replaceoutdetail.quantity+replaceoutdetail.freequantity)*(-1) as qty from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)" & _
                   "left JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=replaceoutdetail.PNO1 and STOCK.batchno=replaceoutdetail.batchno )" & _
                 "left join party On product.company=party.pcode" & _
                 " WHERE postinginaccount=true and  invdate between #" & _
              Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
              Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                        Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "replaceoutdetail.pno1,replaceoutdetail.batchno"


            ' Releases add quantity and free quantity, only for headers with postinginaccount
            ' true.
            sql21 = "select releasedetail.pno1,releasedetail.batchno" & com & ", sum(releasedetail.quantity+releasedetail.freequantity) as qty from (((releasedetail left join release on release.invno=releasedetail.invno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=RELEASEDETAIL.PNO1 and  STOCK.batchno=RELEASEDETAIL.batchno)" & _
                  "left join party On product.company=party.pcode" & _
                   " WHERE postinginaccount=true and   invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & _
                   Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                   Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "releasedetail.pno1,releasedetail.batchno "

            ' Packing subtracts quantity, free and replacement quantities less convqty, then
            ' negates the result. A line of 10, plus 2 free, plus 0 replacement, with convqty 4,
            ' gives (10+2+0-4)*(-1) = -8.
            sql23 = "select packdetail.pno1,packdetail.batchno" & com & ", sum(packdetail.quantity+packdetail.freequantity+repqty-convqty)*(-1) as qty from (((packdetail left join pack on packdetail.invno=pack.invno)" & _
                 "left JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=packdetail.PNO1 and STOCK.batchno=packdetail.batchno)" & _
                  "left join party On product.company=party.pcode " & _
                   " where invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                   Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "packdetail.pno1,packdetail.batchno "

            ' Challans add billed plus free quantity less convqty, and this sum is not negated. A
            ' line with 10 billed, 2 free and convqty 3 contributes 9.
            sql2 = "select challandetail.pno1,challandetail.batchno" & com & ",sum((challandetail.qtybilled+challandetail.qtyfree)-convqty) as qty from (((challandetail left join challan on challandetail.sno=challan.sno)" & _
                 "left JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=CHALLANDETAIL.PNO1 and STOCK.batchno=CHALLANDETAIL.batchno)" & _
                   "left join party On product.company=party.pcode" & _
                 " WHERE sdate between #" & _
                         Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                         Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                        Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "challandetail.pno1,challandetail.batchno "

            ' Sales returns add stock and are dated by the original sale: creditno is matched to
            ' sale.invno and the window is applied to sale.invdate. Only status 'F' lines count.
            sql24 = "select salesreturndetail.pno1,salesreturndetail.batchno" & com & ", sum(salesreturndetail.quantity+quantityfree) as qty from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)" & _
                   "left JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=SALESRETURNDETAIL.PNO1 ANd STOCK.batchno=SALESRETURNDETAIL.batchno)" & _
             "left join party On product.company=party.pcode" & _
                   " where sale.invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                 Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
         Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and salesreturndetail.status='F' group by " & cm & "salesreturndetail.pno1,salesreturndetail.batchno "

            ' Returns of transfers out add stock, dated by the transferout header matched through
            ' creditno, for status 'F' lines.
            sql25 = "select toutreturndetail.pno1,toutreturndetail.batchno" & com & ", sum(toutreturndetail.quantity+toutreturndetail.quantityfree) as qty from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)" & _
                 " left JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TOUTRETURNDETAIL.PNO1 and STOCK.batchno=TOUTRETURNDETAIL.batchno)" & _
               "left join party On product.company=party.pcode" & _
         " where transferout.invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
          Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
         Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and toutreturndetail.status='F' group by " & cm & "toutreturndetail.pno1,toutreturndetail.batchno "

            ' Pack returns add stock only when the line status is 'F' and convert is false. They
            ' are dated by the pack header's invdate.
            sql26 = "select packreturndetail.pno1,packreturndetail.batchno" & com & ", sum(packreturndetail.quantity+packreturndetail.quantityfree) as qty from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=packreturndetail.PNO1 AND STOCK.batchno=packreturndetail.batchno )" & _
               "left join party On product.company=party.pcode" & _
                   " where pack.invdate between #" & _
                   Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                   Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                   Mid(CStr(cdt), 7, 4) & "# and convert=false and packreturndetail.status='F' group by " & cm & "packreturndetail.pno1,packreturndetail.batchno "

            ' Processing output adds outpno1qty under the output item. The item is aliased as pno1
            ' so the column lines up with the other union members. The RIGHT JOIN to product also
            ' brings in products without processing lines, but the WHERE on
            ' Processing.dateofprocessing drops them, because their date is null.
            sql4 = "select processingoutdetail.outpno1 as pno1,processingoutdetail.batchno" & com & ", sum(processingoutdetail.outpno1qty) as qty from (((processingoutdetail LEFT join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)" & _
                 "RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGOUTDETAIL.outpno1)LEFT JOIN STOCK ON STOCK.PNO1=processingoutdetail.outpno1 AND STOCK.batchno=processingoutdetail.batchno)" & _
                  "left join party On product.company=party.pcode" & _
                   " where Processing.dateofprocessing between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                   Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "processingoutdetail.outpno1 ,processingoutdetail.batchno "

            ' Processing input subtracts inpno1qty under the consumed item, aliased as pno1. It is
            ' the other side of the same processing records used by the output query.
            sql3 = "select processingindetail.inpno1 as pno1,processingindetail.batchno" & com & ", sum(processingindetail.inpno1qty)*(-1) as qty from (((processingINdetail LEFT join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)" & _
                "RIGHT JOIN PRODUCT ON PRODUCT.PNO1= processingindetail.INpno1)LEFT JOIN STOCK ON STOCK.PNO1=processingindetail.INpno1 And STOCK.batchno=processingindetail.batchno)" & _
                "left join party On product.company=party.pcode" & _
                   " where Processing.dateofprocessing between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                   Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "processingindetail.inpno1 ,processingindetail.batchno "
        Else


            ' Godown variant of the opening query. The column order must be the same in every
            ' query of the union and in the result schema built below: Godownname, pno1, batchno,
            ' optional company, then qty.
            strSqlProdStck = "select prodstockopening.Godownname,prodstockopening.pno1,prodstockopening.batchno" & com & ",sum(prodstockopening.quantity+prodstockopening.quantityfree)as qty  " & _
                 "from  ((prodstockopening left join product on product.pno1=prodstockopening.pno1)" & _
                 "LEFT JOIN STOCK ON STOCK.PNO1=prodstockopening.PNO1 and STOCK.batchno=prodstockopening.batchno)left join party On product.company=party.pcode" & _
                 " GROUP BY " & cm & " prodstockopening.Godownname,prodstockopening.pno1,prodstockopening.batchno"
            ' From here on, each query mirrors its counterpart in the branch above, taking
            ' Godownname from that document type's detail table and grouping on it.
            sql6 = "select purchasedetail.Godownname,purchasedetail.pno1,purchasedetail.batchno" & com & ", sum(purchasedetail.qtybilled+purchasedetail.qtyfree+qtyrepl) as qty from ((" & _
                  "(purchasedetail left join purchase on purchase.sno=purchasedetail.sno)" & _
                  " left JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)" & _
                  "LEFT JOIN STOCK ON STOCK.PNO1=PURCHASEDETAIL.PNO1 and STOCK.batchno=PURCHASEDETAIL.batchno)" & _
                  "left join party On product.company=party.pcode" & _
                  " WHERE purchase.sdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and " & _
                  "#" & Mid(CStr(cdt), 4, 2) & "-" & _
                  Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "purchasedetail.Godownname,purchasedetail.pno1,purchasedetail.batchno "

            ' Same status 'F' rule as the credit query above, now split per godown.
            sql15 = "select creditdetail.Godownname,creditdetail.pno1,creditdetail.batchno" & com & ", sum(creditdetail.quantity+creditdetail.quantityfree) as qty from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=creditdetail.PNO1 and STOCK.batchno=creditdetail.batchno)" & _
              "left join party On product.company=party.pcode" & _
                  " where credit.creditdate between #" & _
                Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and creditdetail.status='F' group by " & cm & "creditdetail.Godownname,creditdetail.pno1,creditdetail.batchno "

            ' Transfers in per godown, still limited to headers with postinginaccount true.
            sql5 = "select transferindetail.Godownname,transferindetail.pno1,transferindetail.batchno" & com & ", sum(transferindetail.qtybilled+transferindetail.qtyfree+qtyrepl) as qty from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)" & _
                " left JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TRANSFERINDETAIL.PNO1 and STOCK.batchno=TRANSFERINDETAIL.batchno)" & _
              "left join party On product.company=party.pcode" & _
                  " WHERE postinginaccount=true and sdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and " & _
                    "#" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "#  group by " & cm & "transferindetail.Godownname,transferindetail.pno1,transferindetail.batchno "

            ' Holds per godown, negated and limited to postinginaccount true, as in the branch
            ' above.
            sql10 = "select holddetail.Godownname,holddetail.pno1,holddetail.batchno" & com & ", sum(holddetail.quantity+holddetail.freequantity)*(-1) as qty from (((holddetail left join hold on hold.invno=holddetail.invno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=holddetail.PNO1 and STOCK.batchno=holddetail.batchno)" & _
            "left join party On product.company=party.pcode" & _
                     " WHERE postinginaccount=true and  invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & _
                    Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                  Mid(CStr(cdt), 7, 4) & "# group by " & cm & "holddetail.Godownname,holddetail.pno1,holddetail.batchno "

            ' Surplus per godown, added with no filter beyond the date window.
            sql1 = "select surplusdetail.Godownname,surplusdetail.pno1,surplusdetail.batchno" & com & ", sum(surplusdetail.quantity+surplusdetail.freequantity) as qty from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)" & _
                   "left JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=SURPLUSDETAIL.PNO1 and  STOCK.batchno=SURPLUSDETAIL.batchno)" & _
                 "left join party On product.company=party.pcode" & _
                    " WHERE invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                    Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                    Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "surplusdetail.Godownname,surplusdetail.pno1,surplusdetail.batchno "

            ' Sales per godown, again starting from the sale header and negating quantity, free
            ' and replacement quantities.
            sql9 = "select saledetail.Godownname,saledetail.pno1,saledetail.batchno" & com & ",sum(saledetail.quantity+saledetail.freequantity+repqty)*(-1) as qty from ((((sale left join saledetail On sale.invno=saledetail.invno) " & _
                   " left join stock On stock.pno1=SALEDETAIL.pno1 And stock.batchno =SALEDETAIL.batchno  ) " & _
                   "left join product On product.PNO1=saledetail.PNO1)left join party On product.company=party.pcode) " & _
                   "where sale.invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and " & _
                   "#" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "saledetail.Godownname,saledetail.pno1,saledetail.batchno "

            ' Samples per godown, negated the same way as sales.
            sql14 = "select sampledetail.Godownname,sampledetail.pno1,sampledetail.batchno" & com & ", sum(sampledetail.quantity+sampledetail.freequantity+repqty)*(-1) as qty from ((((sampledetail left join sample on sample.invno=sampledetail.invno)" & _
                     "left JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1 ) LEFT JOIN STOCK ON STOCK.PNO1=SAMPLEDETAIL.PNO1 and STOCK.batchno=SAMPLEDETAIL.batchno)" & _
                     " left join party On product.company=party.pcode)" & _
                    " WHERE invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                    Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                   Mid(CStr(cdt), 7, 4) & "#  group by " & cm & "sampledetail.Godownname,sampledetail.pno1,sampledetail.batchno "

            ' Transfers out per godown, negated and limited to postinginaccount true.
            sql11 = "select transferoutdetail.Godownname,transferoutdetail.pno1,transferoutdetail.batchno" & com & ", sum(transferoutdetail.quantity+transferoutdetail.freequantity+repqty)*(-1) as qty from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)" & _
                     "left JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TRANSFEROUTDETAIL.PNO1 and STOCK.batchno=TRANSFEROUTDETAIL.batchno)" & _
                  "left join party On product.company=party.pcode" & _
                     " WHERE postinginaccount=true and  invdate between #" & _
                    Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                    Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                     Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "#  group by " & cm & "transferoutdetail.Godownname,transferoutdetail.pno1,transferoutdetail.batchno "

            ' Debit notes per godown, status 'F' lines only, negated.
            sql12 = "select debitdetail.Godownname,debitdetail.pno1,debitdetail.batchno" & com & ", sum(debitdetail.quantity+debitdetail.quantityfree)*(-1) as qty from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)" & _
                          "left JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=debitdetail.PNO1 and STOCK.batchno=debitdetail.batchno)" & _
                       "left join party On product.company=party.pcode" & _
                          " WHERE creditdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                        Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                         Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and debitdetail.status='F' group by " & cm & "debitdetail.Godownname,debitdetail.pno1,debitdetail.batchno "

            ' This purchase-return query RIGHT JOINs product and joins STOCK on the item alone,
            ' with the batch match tested in WHERE. A return line therefore counts only when STOCK
            ' has a row with the same item and batch. The window is still applied to the original
            ' purchase's sdate.
            sql17 = "select purreturndetail.Godownname,purreturndetail.pno1,purreturndetail.batchno" & com & ", sum(purreturndetail.quantity+purreturndetail.quantityfree)*(-1) as qty from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)" & _
                  "RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)" & _
                  "left join party On product.company=party.pcode" & _
                 " where STOCK.batchno=PurReturnDetail.batchno and purchase.sdate between #" & _
                  Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                  Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
              Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and purreturndetail.status='F' group by " & cm & "purreturndetail.Godownname,purreturndetail.pno1,purreturndetail.batchno "

            ' Returns of transfers in per godown, status 'F', dated by the transfer-in header.
            sql18 = "select tinreturndetail.Godownname,tinreturndetail.pno1,tinreturndetail.batchno" & com & ", sum(tinreturndetail.quantity+tinreturndetail.quantityfree)*(-1) as qty from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)" & _
                   " left JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TinReturnDetail.PNO1 and STOCK.batchno=TinReturnDetail.batchno)" & _
                  "left join party On product.company=party.pcode" & _
                 " where transferin.sdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & _
                  Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and tinreturndetail.status='F' group by " & cm & "tinreturndetail.Godownname,tinreturndetail.pno1,tinreturndetail.batchno "

            ' Breakage per godown, negated.
            sql19 = "select breakagedetail.Godownname,breakagedetail.pno1,breakagedetail.batchno" & com & ", sum(breakagedetail.quantity+breakagedetail.freequantity)*(-1) as qty from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)" & _
                    "left JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=breakagedetail.PNO1 and STOCK.batchno=breakagedetail.batchno)" & _
                   "left join party On product.company=party.pcode" & _
                     " WHERE invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                     Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                     Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "breakagedetail.Godownname,breakagedetail.pno1,breakagedetail.batchno "

            ' Shortage per godown, negated.
            sql16 = "select shortagedetail.Godownname,shortagedetail.pno1,shortagedetail.batchno" & com & ", sum(shortagedetail.quantity+shortagedetail.freequantity)*(-1) as qty from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)" & _
                 "left JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=shortagedetail.PNO1 and STOCK.batchno=shortagedetail.batchno)" & _
               "left join party On product.company=party.pcode" & _
                      " WHERE invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & _
                      Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                     Mid(CStr(cdt), 7, 4) & "# group by " & cm & "shortagedetail.Godownname,shortagedetail.pno1,shortagedetail.batchno "

            ' Replacements received per godown, status 'F' lines only.
            sql22 = "select replaceindetail.Godownname,replaceindetail.pno1,replaceindetail.batchno" & com & ",sum(replaceindetail.quantity+replaceindetail.quantityfree) as qty from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)" & _
                   "left JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=REPLACEINDETAIL.PNO1 and STOCK.batchno=REPLACEINDETAIL.batchno)" & _
                "left join party On product.company=party.pcode" & _
                      " where creditdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & _
                      Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and replaceindetail.status='F' group by " & cm & "replaceindetail.Godownname,replaceindetail.pno1,replaceindetail.batchno "

            ' Replacements sent out per godown, negated and limited to postinginaccount true.
            sql13 = "select replaceoutdetail.Godownname,replaceoutdetail.pno1,replaceoutdetail.batchno" & com & ", sum(replaceoutdetail.quantity+replaceoutdetail.freequantity)*(-1) as qty from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=replaceoutdetail.PNO1 and STOCK.batchno=replaceoutdetail.batchno )" & _
               "left join party On product.company=party.pcode" & _
               " WHERE postinginaccount=true and  invdate between #" & _
               Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                      Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "replaceoutdetail.Godownname,replaceoutdetail.pno1,replaceoutdetail.batchno"

            ' Releases per godown, added and limited to postinginaccount true.
            sql21 = "select releasedetail.Godownname,releasedetail.pno1,releasedetail.batchno" & com & ", sum(releasedetail.quantity+releasedetail.freequantity) as qty from (((releasedetail left join release on release.invno=releasedetail.invno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=RELEASEDETAIL.PNO1 and  STOCK.batchno=RELEASEDETAIL.batchno)" & _
                  "left join party On product.company=party.pcode" & _
                   " WHERE postinginaccount=true and   invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "releasedetail.Godownname,releasedetail.pno1,releasedetail.batchno "

            ' Packing per godown with the same formula: quantity plus free plus replacement, less
            ' convqty, negated.
            sql23 = "select packdetail.Godownname,packdetail.pno1,packdetail.batchno" & com & ", sum(packdetail.quantity+packdetail.freequantity+repqty-convqty)*(-1) as qty from (((packdetail left join pack on packdetail.invno=pack.invno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=packdetail.PNO1 and STOCK.batchno=packdetail.batchno)" & _
                   "left join party On product.company=party.pcode " & _
                   " where invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & _
                   Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                   Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "packdetail.Godownname,packdetail.pno1,packdetail.batchno "

            ' Challans per godown, billed plus free less convqty, not negated.
            sql2 = "select challandetail.Godownname,challandetail.pno1,challandetail.batchno" & com & ",sum((challandetail.qtybilled+challandetail.qtyfree)-convqty) as qty from (((challandetail left join challan on challandetail.sno=challan.sno)" & _
                "left JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=CHALLANDETAIL.PNO1 and STOCK.batchno=CHALLANDETAIL.batchno)" & _
               "left join party On product.company=party.pcode" & _
                   " WHERE sdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & _
                   Mid(CStr(cdt), 4, 2) & "-" & _
                   Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "challandetail.Godownname,challandetail.pno1,challandetail.batchno "

            ' Sales returns per godown, dated by the original sale, status 'F' only.
            sql24 = "select salesreturndetail.Godownname,salesreturndetail.pno1,salesreturndetail.batchno" & com & ", sum(salesreturndetail.quantity+salesreturndetail.quantityfree) as qty from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)" & _
                  "left JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=SALESRETURNDETAIL.PNO1 ANd STOCK.batchno=SALESRETURNDETAIL.batchno)" & _
               "left join party On product.company=party.pcode" & _
                  " where sale.invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
           Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and salesreturndetail.status='F' group by " & cm & "salesreturndetail.Godownname,salesreturndetail.pno1,salesreturndetail.batchno "

            ' Returns of transfers out per godown, dated by the transferout header.
            sql25 = "select toutreturndetail.Godownname,toutreturndetail.pno1,toutreturndetail.batchno" & com & ", sum(toutreturndetail.quantity+toutreturndetail.quantityfree) as qty from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)" & _
                " left JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TOUTRETURNDETAIL.PNO1 and STOCK.batchno=TOUTRETURNDETAIL.batchno)" & _
               "left join party On product.company=party.pcode" & _
                  " where transferout.invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & _
                  Mid(CStr(cdt), 4, 2) & "-" & _
           Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# and toutreturndetail.status='F' group by " & cm & "toutreturndetail.Godownname,toutreturndetail.pno1,toutreturndetail.batchno "

            ' Pack returns per godown, requiring status 'F' and convert false.
            sql26 = "select packreturndetail.Godownname,packreturndetail.pno1,packreturndetail.batchno" & com & ", sum(packreturndetail.quantity+packreturndetail.quantityfree) as qty from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)" & _
               "left JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=packreturndetail.PNO1 AND STOCK.batchno=packreturndetail.batchno )" & _
                "left join party On product.company=party.pcode" & _
                    " where pack.invdate between #" & Mid(CStr(dtfrm), 4, 2) & "-" & _
                    Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                 Mid(CStr(cdt), 7, 4) & "# and convert=false and packreturndetail.status='F' group by " & cm & "packreturndetail.Godownname,packreturndetail.pno1,packreturndetail.batchno "

            ' Processing output per godown, with the output item aliased as pno1.
            sql4 = "select processingoutdetail.Godownname,processingoutdetail.outpno1 as pno1,processingoutdetail.batchno" & com & ", sum(processingoutdetail.outpno1qty) as qty from (((processingoutdetail LEFT join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)" & _
                "RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGOUTDETAIL.outpno1)LEFT JOIN STOCK ON STOCK.PNO1=PROCESSINGOUTDETAIL.outpno1 And STOCK.batchno=processingoutdetail.batchno)" & _
               "left join party On product.company=party.pcode" & _
                     " where  Processing.dateofprocessing between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & Mid(CStr(cdt), 1, 2) & "-" & _
                     Mid(CStr(cdt), 7, 4) & "# group by " & cm & "processingoutdetail.Godownname,processingoutdetail.outpno1 ,processingoutdetail.batchno "

            ' Processing input per godown, negated, with the input item aliased as pno1.
            sql3 = "select processingindetail.Godownname,processingindetail.inpno1 as pno1,processingindetail.batchno" & com & ", sum(processingindetail.inpno1qty)*(-1) as qty from (((processingINdetail LEFT join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)" & _
                "RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGINDETAIL.INpno1)LEFT JOIN STOCK ON STOCK.PNO1=PROCESSINGINDETAIL.INpno1 and STOCK.batchno=processingindetail.batchno)" & _
                  "left join party On product.company=party.pcode" & _
                     " where  Processing.dateofprocessing between #" & Mid(CStr(dtfrm), 4, 2) & "-" & Mid(CStr(dtfrm), 1, 2) & "-" & Mid(CStr(dtfrm), 7, 4) & "# and #" & Mid(CStr(cdt), 4, 2) & "-" & _
                     Mid(CStr(cdt), 1, 2) & "-" & Mid(CStr(cdt), 7, 4) & "# group by " & cm & "processingindetail.Godownname,processingindetail.inpno1 ,processingindetail.batchno "
        End If
        ' The processing queries go last and only when the PROCESSING table exists, since both
        ' join it. Opening stock comes first either way. Every member must have the same number
        ' and order of columns for UNION ALL to line up.
        If dr = True Then
            str = strSqlProdStck & " Union ALL " & sql6 & " Union ALL " & sql15 & " Union ALL " & sql5 & " Union ALL " & sql10 & " Union ALL " & sql1 & " Union ALL " & sql9 & " Union ALL " & sql14 & " Union ALL " & sql11 & " Union ALL " & sql12 & " Union ALL " & sql17 & " Union ALL " & sql18 & " Union ALL " & sql19 & " Union ALL " & sql16 & " Union ALL " & sql22 & " Union ALL " & sql13 & " Union ALL " & sql21 & " Union ALL " & sql23 & " Union ALL " & sql2 & " Union ALL " & sql24 & " Union ALL " & sql25 & " Union ALL " & sql26 & " Union ALL " & sql4 & " Union ALL " & sql3
        Else
            ' Without a PROCESSING table the union ends at the pack-return query, and processing
            ' movements add nothing to the balance.
            str = strSqlProdStck & " Union ALL " & sql6 & " Union ALL " & sql15 & " Union ALL " & sql5 & " Union ALL " & sql10 & " Union ALL " & sql1 & " Union ALL " & sql9 & " Union ALL " & sql14 & " Union ALL " & sql11 & " Union ALL " & sql12 & " Union ALL " & sql17 & " Union ALL " & sql18 & " Union ALL " & sql19 & " Union ALL " & sql16 & " Union ALL " & sql22 & " Union ALL " & sql13 & " Union ALL " & sql21 & " Union ALL " & sql23 & " Union ALL " & sql2 & " Union ALL " & sql24 & " Union ALL " & sql25 & " Union ALL " & sql26
        End If

        ' con is closed here because the statements are handed on below with G_DtoleCon rather
        ' than con.
        If con.State = ConnectionState.Open Then con.Close()

        ' dtStockOpening describes the result columns. Its column order has to match both the
        ' SELECT order of the queries and the ItemArray order used when rows are added.
        Dim dtStockOpening As New DataTable
        If Gname <> "" Then dtStockOpening.Columns.Add("Godownname", GetType(String))
        ' pno1 is typed Double, so the grouping reads it with Field(Of Double) and maps a null to
        ' 0.
        dtStockOpening.Columns.Add("pno1", GetType(Double))
        dtStockOpening.Columns.Add("batchno", GetType(String))
        ' company sits after batchno, matching where com inserts it in each SELECT list.
        If compwise Then dtStockOpening.Columns.Add("company", GetType(String))
        dtStockOpening.Columns.Add("qty", GetType(Double))

        ' dtOpq gets a copy of the still-empty schema, so rows added to it do not touch
        ' dtStockOpening, which is passed on as the template.
        dtOpq = New DataTable : dtOpq = dtStockOpening.Copy()
        ' The union text is cut back into single SELECT statements on " Union ALL"; each piece
        ' after the first keeps the separator's trailing space at its start. These pieces,
        ' G_DtoleCon and the template table go to CreateDataTableForList, and the table it returns
        ' is what the grouping below sums.
        Dim dtTbl As DataTable = CreateDataTableForList(Split(str, " Union ALL"), G_DtoleCon, dtStockOpening)

        ' One key can appear once per source document type, for example an opening row and a sale
        ' row for the same item and batch. The LINQ grouping merges these into one net quantity
        ' per key.
        If compwise Then
            If Gname = "" Then
                ' Null key fields become "" or 0, and a null qty counts as 0. A key with opening
                ' 50, purchase 20 and sale -30 therefore sums to 40.
                Dim stockGrouped = From row In dtTbl.AsEnumerable()
                                   Group row By company = (If(row.IsNull("company"), "", row.Field(Of String)("company"))), pno1 = (If(row.IsNull("pno1"), 0D, row.Field(Of Double)("pno1"))),
                       batchno = (If(row.IsNull("batchno"), "", row.Field(Of String)("batchno")))
                                   Into Group
                                   Select pno1, company, batchno, qty = (Group.Sum(Function(r) If(r.IsNull("qty"), 0D, r.Field(Of Double)("qty"))))

                ' i is typed Object, so i.pno1 and the other members are late-bound reads of the
                ' anonymous group type.
                For Each i As Object In stockGrouped
                    ' Groups whose batch or company came back null were keyed with "", and Len("")
                    ' is 0, so those groups are not copied into the result.
                    If (Len(i.pno1) > 0 And Len(i.batchno) > 0 And Len(i.company) > 0) Then
                        drow = dtOpq.NewRow
                        ' ItemArray order follows the result schema: pno1, batchno, company, qty.
                        drow.ItemArray = New Object() {i.pno1, i.batchno, i.company, i.qty}
                        dtOpq.Rows.Add(drow)
                    End If
                Next
            Else
                ' With both company and godown requested, the group key covers all four fields:
                ' godown, item, company and batch.
                Dim stockGrouped = From row In dtTbl.AsEnumerable()
                             Group row By Godownname = (If(row.IsNull("Godownname"), "", row.Field(Of String)("Godownname"))), pno1 = (If(row.IsNull("pno1"), 0D, row.Field(Of Double)("pno1"))),
                 company = (If(row.IsNull("company"), "", row.Field(Of String)("company"))),
                 batchno = (If(row.IsNull("batchno"), "", row.Field(Of String)("batchno")))
                             Into Group
                             Select Godownname, pno1, company, batchno, qty = (Group.Sum(Function(r) If(r.IsNull("qty"), 0D, r.Field(Of Double)("qty"))))

                For Each i As Object In stockGrouped
                    ' This branch checks item, batch and company but not the godown name. A group
                    ' whose godown was null, and so keyed as "", is still kept.
                    If (Len(i.pno1) > 0 And Len(i.batchno) > 0 And Len(i.company) > 0) Then
                        drow = dtOpq.NewRow
                        ' The order is Godownname, pno1, batchno, company, qty, matching the
                        ' schema even though the Select lists company before batchno.
                        drow.ItemArray = New Object() {i.Godownname, i.pno1, i.batchno, i.company, i.qty}
                        dtOpq.Rows.Add(drow)
                    End If
                Next
            End If
        Else
            ' Plain item and batch grouping, used when neither company nor godown is requested.
            If Gname = "" Then
                Dim stockGrouped = From row In dtTbl.AsEnumerable()
                                   Group row By pno1 = (If(row.IsNull("pno1"), 0D, row.Field(Of Double)("pno1"))),
                       batchno = (If(row.IsNull("batchno"), "", row.Field(Of String)("batchno")))
                                   Into Group
                                   Select pno1, batchno, qty = (Group.Sum(Function(r) If(r.IsNull("qty"), 0D, r.Field(Of Double)("qty"))))

                For Each i As Object In stockGrouped
                    ' Only item and batch are checked here, since this result has no company or
                    ' godown column.
                    If (Len(i.pno1) > 0 And Len(i.batchno) > 0) Then
                        drow = dtOpq.NewRow
                        drow.ItemArray = New Object() {i.pno1, i.batchno, i.qty}
                        dtOpq.Rows.Add(drow)
                    End If
                Next
            Else
                ' Godown, item and batch grouping without company, for a non-empty Gname with
                ' compwise off.
                Dim stockGrouped = From row In dtTbl.AsEnumerable()
                            Group row By Godownname = (If(row.IsNull("Godownname"), "", row.Field(Of String)("Godownname"))), pno1 = (If(row.IsNull("pno1"), 0D, row.Field(Of Double)("pno1"))),
                batchno = (If(row.IsNull("batchno"), "", row.Field(Of String)("batchno")))
                            Into Group
                            Select Godownname, pno1, batchno, qty = (Group.Sum(Function(r) If(r.IsNull("qty"), 0D, r.Field(Of Double)("qty"))))

                For Each i As Object In stockGrouped
                    ' Here the godown name is checked too, so groups with a null or empty godown
                    ' are left out of the result.
                    If (Len(i.pno1) > 0 And Len(i.batchno) > 0 And Len(i.Godownname) > 0) Then
                        drow = dtOpq.NewRow
                        drow.ItemArray = New Object() {i.Godownname, i.pno1, i.batchno, i.qty}
                        dtOpq.Rows.Add(drow)
                    End If
                Next
            End If
        End If
        ' dtOpq holds one row per kept key. A zero or negative net qty is returned as it stands,
        ' since no step filters on quantity.
        Return dtOpq
    End Function


End Module
