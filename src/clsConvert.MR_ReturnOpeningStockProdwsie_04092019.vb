' Works out the stock on hand for each product and batch at the start of a given date, optionally
' split by godown and by company. It first reads the financial-year start from the company table.
' It then builds one grouped SELECT per kind of stock movement: opening balance, purchases, sales,
' returns, transfers, adjustments, packing and, when that table exists, processing. Each SELECT
' covers the span from year start to the day before the given date, with stock coming in summed as
' positive and stock going out as negative. The SELECTs are joined with Union ALL, split apart
' again and handed to ModuleGlobalMain.CreateDataTableForList, after which a LINQ grouping adds
' the signed quantities per key into the ByRef dtreturn table, whose quantity column ends up named
' qty.
Imports ADODB

Partial Module clsConvert
    ''' <summary>
    ''' cdtt is the date whose opening position is wanted, and constring is used only for the table
    ''' check and the year-start lookup. compwise adds a company column to every query and to the
    ''' result. Only the emptiness of Gname matters: any non-empty value switches to godown-wise
    ''' grouping, but its text is never placed in a filter. The totals are written into dtreturn,
    ''' which is replaced by a new table, so the caller receives them through that ByRef argument.
    ''' </summary>
    Function MR_ReturnOpeningStockProdwsie_04092019(ByVal cdtt As Date, ByVal constring As String, ByRef mytemp200 As Recordset, Optional ByVal compwise As Boolean = False, Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "", Optional ByRef dtreturn As DataTable = Nothing) As DataTable
        ' With Resume Next in force, a failed Open, a missing column or a rejected query does not
        ' raise; execution moves on to the next statement. For example, if the company lookup
        ' fails, yrfr keeps the default Date value, and every date range below then starts from
        ' that value.
        On Error Resume Next
        Dim con As New ADODB.Connection
        If con.State = 1 Then con.Close()
        ' This connection serves only the table scan and the company lookup below. It is closed
        ' before any stock query runs, and the stock queries go through G_DtoleCon instead.
        con.Open(constring)
        Dim myRecordSet As New Recordset
        ' OpenSchema with adSchemaTables returns one row per table in the database. The loop
        ' compares TABLE_NAME in upper case against PROCESSING, and the result later decides
        ' whether the two processing SELECTs join the union.
        myRecordSet = con.OpenSchema(SchemaEnum.adSchemaTables, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
        Dim proexists As Boolean = False
        While Not myRecordSet.EOF
            ' The ToUpper comparison makes the match independent of how the table name is cased in
            ' the database.
            If myRecordSet.Fields("TABLE_NAME").Value.ToString.ToUpper = "PROCESSING" Then
                proexists = True
                ' Stops at the first match. If no table matches, proexists stays False and the
                ' loop ends at EOF.
                Exit While
            End If
            myRecordSet.MoveNext()
        End While
        myRecordSet.Close()

        ' Movements are counted up to the day before cdtt, so transactions dated on cdtt itself
        ' are left out. The totals are therefore the position at the start of that day.
        Dim pto As Date = cdtt.AddDays(-1)
        Dim yrfr As Date
        Dim qr As String
        Dim myrecordset1 As New ADODB.Recordset
        ' Only the first row returned from company is read. If the table holds several rows, the
        ' year start comes from whichever row the provider returns first.
        qr = "Select yearfrom, yearto,prefix From company"
        myrecordset1 = Nothing
        myrecordset1 = New ADODB.Recordset
        myrecordset1.Open(qr, con, CursorTypeEnum.adOpenStatic)
        ' yrfr becomes the lower bound of every dated SELECT below. The opening-balance SELECT has
        ' no date filter, so prodstockopening rows always count in full.
        yrfr = myrecordset1.Fields("yearfrom").Value
        myrecordset1.Close()
        ' Nothing else in the function uses con after this point.
        con.Close()
        Dim sqlselcompp, sqlselcompg, joincomminus As String
        Dim joincom, joinselcom As String
        Dim comma As String

        ' When compwise is False these four strings stay Nothing, which VB concatenates as an
        ' empty string, so the same query text serves both modes. When compwise is True,
        ' party.pname is selected as company through the product.company = party.pcode join that
        ' every SELECT carries, and it is put at the front of the GROUP BY.
        If compwise = True Then
            joincom = ",party.pname as company"
            joinselcom = "party.pname,"
            comma = ",company"
            joincomminus = "company,"
        End If
        ' Each of these strings holds one SELECT, and their names do not follow the direction of
        ' the movement. The sign is set inside each query by multiplying the sum by -1 for stock
        ' going out; sums without that factor add stock.
        Dim issue, rece As String
        Dim sqrecstr As String
        Dim sqlsaleissstr, sqlotherissstr, sqlotherrecstr As String
        Dim f1 As String
        Dim selrec, selc1rec, selc2rec, selrecr, sel_other_rec, sel_other_issr As String
        Dim sqlpurstr, sqlcreditstr, sqltransinstr, sqlholdstr, sqlsurplusstr As String
        Dim sqlbreakstr, sqlshortstr, sqlpackretstr As String

        ' An empty Gname groups by product and batch only. Any other value takes the second
        ' branch, which adds the godown name as the first selected column and the first
        ' product-level group key in every SELECT.
        If Gname = "" Then

            ' Every SELECT in this branch returns pno1, the optional company, temp and batchno in
            ' that order. Union ALL needs the same order in every SELECT, and the dtnew layout
            ' below mirrors it. The opening balance sums quantity plus free quantity and has no
            ' WHERE clause.
            qr = "select prodstockopening.pno1" & joincom & ",sum(prodstockopening.quantity+prodstockopening.quantityfree)as temp,prodstockopening.batchno  from  ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodstockopening.PNO1 and STOCK.batchno=prodstockopening.batchno)left join party On product.company=party.pcode  GROUP BY " & joinselcom & "prodstockopening.pno1,prodstockopening.batchno"

            ' Mid$ on a Date first turns it into text in the current culture. With day-first text
            ' in dd/MM/yyyy form, characters 4–5, 1–2 and 7–10 give month, day and year, so the
            ' literal becomes MM-dd-yyyy between # signs, the month-first form Jet/Access SQL
            ' reads. Both bounds are inclusive under BETWEEN. Purchases add billed, free and
            ' replacement quantities, dated by the purchase header.
            sqlpurstr = "select purchasedetail.pno1" & joincom & ", sum(purchasedetail.qtybilled+purchasedetail.qtyfree+qtyrepl) as temp,PURCHASEDETAIL.batchno from (((purchasedetail left join purchase on purchase.sno=purchasedetail.sno) left JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=PURCHASEDETAIL.PNO1 and STOCK.batchno=PURCHASEDETAIL.batchno)left join party On product.company=party.pcode WHERE purchase.sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "purchasedetail.pno1,PURCHASEDETAIL.batchno "

            ' Credit notes add quantity plus free quantity. Only detail lines with status 'F'
            ' count, and the date comes from the credit header.
            sqlcreditstr = "select creditdetail.pno1" & joincom & ", sum(creditdetail.quantity+creditdetail.quantityfree) as temp,creditdetail.batchno from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=creditdetail.PNO1 and STOCK.batchno=creditdetail.batchno)left join party On product.company=party.pcode WHERE credit.creditdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and creditdetail.status='F' group by " & joinselcom & "creditdetail.pno1,creditdetail.batchno "

            ' Transfers in add billed, free and replacement quantities, but only when
            ' postinginaccount is true. The date comes from the transferin header.
            sqltransinstr = "select transferindetail.pno1" & joincom & ", sum(transferindetail.qtybilled+transferindetail.qtyfree+qtyrepl) as temp,TRANSFERINDETAIL.batchno from (((transferindetail left join transferin on transferindetail.sno=transferin.sno) left JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TRANSFERINDETAIL.PNO1 and STOCK.batchno=TRANSFERINDETAIL.batchno)left join party On product.company=party.pcode WHERE postinginaccount=true and transferin.sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "#  group by " & joinselcom & "transferindetail.pno1,TRANSFERINDETAIL.batchno "

            ' Hold entries subtract quantity plus free quantity, and only posted entries
            ' (postinginaccount = true) are included.
            sqlholdstr = "select holddetail.pno1" & joincom & ", sum(holddetail.quantity+holddetail.freequantity)*(-1) as temp,holddetail.batchno from (((holddetail left join hold on hold.invno=holddetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=holddetail.PNO1 and STOCK.batchno=holddetail.batchno)left join party On product.company=party.pcode WHERE  postinginaccount=true and  invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "holddetail.pno1,holddetail.batchno "

            ' Surplus entries add quantity plus free quantity with no posting or status condition.
            sqlsurplusstr = "select surplusdetail.pno1" & joincom & ", sum(surplusdetail.quantity+surplusdetail.freequantity) as temp,SURPLUSDETAIL.batchno from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)left JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=SURPLUSDETAIL.PNO1 and  STOCK.batchno=SURPLUSDETAIL.batchno)left join party On product.company=party.pcode WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "surplusdetail.pno1,SURPLUSDETAIL.batchno "

            ' Sales subtract quantity, free quantity and replacement quantity. Unlike the other
            ' SELECTs, this one starts from the sale header and left-joins its detail lines. The
            ' range is applied to sale.invdate.
            sqlsaleissstr = "select saledetail.pno1" & joincom & ",sum(saledetail.quantity+saledetail.freequantity+repqty)*(-1) as temp,SALEDETAIL.batchno from ((((sale left join saledetail On sale.invno=saledetail.invno) " & _
                " left join stock On stock.pno1=SALEDETAIL.pno1 And stock.batchno =SALEDETAIL.batchno  ) left join product On product.PNO1=saledetail.PNO1)left join party On product.company=party.pcode) where  sale.invdate between #" & _
                Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "saledetail.pno1,SALEDETAIL.batchno "

            ' Samples subtract quantity, free and replacement quantities with no posting or status
            ' condition.
            sel_other_issr = "select sampledetail.pno1" & joincom & ", sum(sampledetail.quantity+sampledetail.freequantity+repqty)*(-1) as temp,SAMPLEDETAIL.batchno from ((((sampledetail left join sample on sample.invno=sampledetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1 ) LEFT JOIN STOCK ON STOCK.PNO1=SAMPLEDETAIL.PNO1 and STOCK.batchno=SAMPLEDETAIL.batchno) left join party On product.company=party.pcode) WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "#  group by " & joinselcom & "sampledetail.pno1,SAMPLEDETAIL.batchno "

            ' Transfers out subtract quantity, free and replacement quantities, and only posted
            ' entries count.
            sqlotherissstr = "select transferoutdetail.pno1" & joincom & ", sum(transferoutdetail.quantity+transferoutdetail.freequantity+repqty)*(-1) as temp,TRANSFEROUTDETAIL.batchno from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TRANSFEROUTDETAIL.PNO1 and STOCK.batchno=TRANSFEROUTDETAIL.batchno)left join party On product.company=party.pcode WHERE postinginaccount=true and  invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "#  group by " & joinselcom & "transferoutdetail.pno1,TRANSFEROUTDETAIL.batchno "

            ' Debit notes subtract quantity plus free quantity. Only lines with status 'F' count,
            ' dated by creditdate.
            sqrecstr = "select debitdetail.pno1" & joincom & ", sum(debitdetail.quantity+debitdetail.quantityfree)*(-1) as temp,debitdetail.batchno from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=debitdetail.PNO1 and STOCK.batchno=debitdetail.batchno)left join party On product.company=party.pcode WHERE creditdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
              Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and debitdetail.status='F' group by " & joinselcom & "debitdetail.pno1,debitdetail.batchno "

            ' Purchase returns subtract quantity plus free quantity for status 'F' lines. The date
            ' filter uses purchase.sdate, reached through creditno = purchase.sno. A return is
            ' therefore counted by the date of the purchase record it joins to, not by a date of
            ' its own.
            selrecr = "select purreturndetail.pno1" & joincom & ", sum(purreturndetail.quantity+purreturndetail.quantityfree)*(-1) as temp,PurReturnDetail.batchno from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)LEFT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=PurReturnDetail.PNO1 AND STOCK.batchno=PurReturnDetail.batchno)left join party On product.company=party.pcode where purchase.sdate between #" & _
                Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
              Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and purreturndetail.status='F' group by " & joinselcom & "purreturndetail.pno1,PurReturnDetail.batchno "

            ' Returns against transfers in subtract, limited to status 'F'. They are dated by
            ' transferin.sdate through creditno = transferin.sno, the same pattern as purchase
            ' returns.
            sel_other_rec = "select tinreturndetail.pno1" & joincom & ", sum(tinreturndetail.quantity+tinreturndetail.quantityfree)*(-1) as temp,TinReturnDetail.batchno from  (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno) left JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TinReturnDetail.PNO1 and STOCK.batchno=TinReturnDetail.batchno)left join party On product.company=party.pcode where transferin.sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and tinreturndetail.status='F' group by " & joinselcom & "tinreturndetail.pno1,TinReturnDetail.batchno "

            ' Breakage subtracts quantity plus free quantity for every entry in range.
            sqlbreakstr = "select breakagedetail.pno1" & joincom & ", sum(breakagedetail.quantity+breakagedetail.freequantity)*(-1) as temp,breakagedetail.batchno from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)left JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=breakagedetail.PNO1 and STOCK.batchno=breakagedetail.batchno)left join party On product.company=party.pcode WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
             Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "breakagedetail.pno1,breakagedetail.batchno "

            ' Shortage subtracts quantity plus free quantity for every entry in range.
            sqlshortstr = "select shortagedetail.pno1" & joincom & ", sum(shortagedetail.quantity+shortagedetail.freequantity)*(-1) as temp,shortagedetail.batchno from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=shortagedetail.PNO1 and STOCK.batchno=shortagedetail.batchno)left join party On product.company=party.pcode WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "shortagedetail.pno1,shortagedetail.batchno "

            ' Replacements received add quantity plus free quantity, limited to lines with status
            ' 'F'.
            selc1rec = "select replaceindetail.pno1" & joincom & ",sum(replaceindetail.quantity+replaceindetail.quantityfree) as temp,REPLACEINDETAIL.batchno from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=REPLACEINDETAIL.PNO1 and STOCK.batchno=REPLACEINDETAIL.batchno)left join party On product.company=party.pcode where creditdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and replaceindetail.status='F' group by " & joinselcom & "replaceindetail.pno1,REPLACEINDETAIL.batchno "

            ' Replacements sent out subtract quantity plus free quantity, and only posted entries
            ' count.
            selc2rec = "select replaceoutdetail.pno1" & joincom & ",sum(replaceoutdetail.quantity+replaceoutdetail.freequantity)*(-1) as temp,replaceoutdetail.batchno from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=replaceoutdetail.PNO1 and STOCK.batchno=replaceoutdetail.batchno )left join party On product.company=party.pcode WHERE postinginaccount=true and  invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "replaceoutdetail.pno1,replaceoutdetail.batchno"

            ' Release entries add quantity plus free quantity, and only posted entries count.
            selrec = "select releasedetail.pno1" & joincom & ", sum(releasedetail.quantity+releasedetail.freequantity) as temp,RELEASEDETAIL.batchno from (((releasedetail left join release on release.invno=releasedetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=RELEASEDETAIL.PNO1 and  STOCK.batchno=RELEASEDETAIL.batchno)left join party On product.company=party.pcode WHERE postinginaccount=true and   invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
              Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "releasedetail.pno1,RELEASEDETAIL.batchno "

            ' Packing subtracts quantity, free and replacement quantity less convqty. For example,
            ' a line with 10 + 2 + 0 and convqty 4 gives 8, which enters the union as −8.
            f1 = "select packdetail.pno1" & joincom & ", sum(packdetail.quantity+packdetail.freequantity+repqty-convqty)*(-1) as temp,packdetail.batchno from (((packdetail left join pack on packdetail.invno=pack.invno)left JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=packdetail.PNO1 and STOCK.batchno=packdetail.batchno)left join party On product.company=party.pcode  where invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "packdetail.pno1,packdetail.batchno "

            ' Challan lines add billed plus free quantity less convqty, and the sum is positive
            ' despite the variable name. For example, 50 billed, 5 free and 5 converted gives +50.
            issue = "select challandetail.pno1" & joincom & ",sum((challandetail.qtybilled+challandetail.qtyfree)-convqty) as temp,CHALLANDETAIL.batchno from (((challandetail left join challan on challandetail.sno=challan.sno)left JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=CHALLANDETAIL.PNO1 and STOCK.batchno=CHALLANDETAIL.batchno)left join party On product.company=party.pcode WHERE sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "challandetail.pno1,CHALLANDETAIL.batchno "
            ' Sales returns add quantity plus free quantity for status 'F' lines. They are dated
            ' by the invdate of the sale joined through creditno = sale.invno.
            rece = "select salesreturndetail.pno1" & joincom & ", sum(salesreturndetail.quantity+quantityfree) as temp,SALESRETURNDETAIL.batchno from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=SALESRETURNDETAIL.PNO1 ANd STOCK.batchno=SALESRETURNDETAIL.batchno)left join party On product.company=party.pcode where sale.invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
              Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and salesreturndetail.status='F' group by " & joinselcom & "salesreturndetail.pno1,SALESRETURNDETAIL.batchno "

            ' Returns against transfers out add, limited to status 'F'. They are dated by the
            ' transferout invoice joined through creditno.
            sqlotherrecstr = "select toutreturndetail.pno1" & joincom & ", sum(toutreturndetail.quantity+toutreturndetail.quantityfree) as temp,TOUTRETURNDETAIL.batchno from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno) left JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TOUTRETURNDETAIL.PNO1 and STOCK.batchno=TOUTRETURNDETAIL.batchno)left join party On product.company=party.pcode where transferout.invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and toutreturndetail.status='F' group by " & joinselcom & "toutreturndetail.pno1,TOUTRETURNDETAIL.batchno "

            ' Pack returns add quantity plus free quantity. Only lines with status 'F' and convert
            ' = false count, and they are dated by the pack invoice joined through creditno =
            ' PACK.INVNO.
            sqlpackretstr = "select packreturndetail.pno1" & joincom & ", sum(packreturndetail.quantity+packreturndetail.quantityfree) as temp,packreturndetail.batchno from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)left JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=packreturndetail.PNO1 AND STOCK.batchno=packreturndetail.batchno )left join party On product.company=party.pcode where pack.invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and convert=false and packreturndetail.status='F' group by " & joinselcom & "packreturndetail.pno1,packreturndetail.batchno "

            ' Processing output adds outpno1qty under the output product. That product is aliased
            ' as pno1 so the column lines up with the other SELECTs. Although PRODUCT is
            ' right-joined, the WHERE on Processing.dateofprocessing keeps only rows with a
            ' matching processing record in range.
            sqlselcompp = "select processingoutdetail.outpno1 as pno1" & joincom & ", sum(processingoutdetail.outpno1qty) as temp,processingoutdetail.batchno from (((processingoutdetail LEFT join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGOUTDETAIL.outpno1)LEFT JOIN STOCK ON STOCK.PNO1=processingoutdetail.outpno1 and STOCK.batchno=processingoutdetail.batchno)left join party On product.company=party.pcode where  Processing.dateofprocessing between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                   Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "processingoutdetail.outpno1,processingoutdetail.batchno  "

            ' Processing input subtracts inpno1qty under the input product, aliased as pno1. It
            ' uses the same joins and date rule as the output SELECT above.
            sqlselcompg = "select processingindetail.inpno1 as pno1" & joincom & ", sum(processingindetail.inpno1qty)*(-1) as temp,processingindetail.batchno from (((processingINdetail LEFT join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGINDETAIL.INpno1)LEFT JOIN STOCK ON STOCK.PNO1=PROCESSINGINDETAIL.INpno1 And STOCK.batchno=processingindetail.batchno)left join party On product.company=party.pcode where Processing.dateofprocessing between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                 Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "processingindetail.inpno1,processingindetail.batchno  "

        Else

            ' This branch repeats every SELECT of the branch above with Godownname put first in
            ' the column list and in the product-level GROUP BY. Each output row is therefore
            ' Godownname, pno1, optional company, temp and batchno. Logic changed in one branch
            ' has to be changed in the other to keep both modes giving the same totals.
            qr = "select prodstockopening.Godownname,prodstockopening.pno1" & joincom & ",sum(prodstockopening.quantity+prodstockopening.quantityfree)as temp,prodstockopening.batchno  from  ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodstockopening.PNO1 and STOCK.batchno=prodstockopening.batchno)left join party On product.company=party.pcode GROUP BY " & joinselcom & "prodstockopening.Godownname,prodstockopening.pno1,prodstockopening.batchno "

            ' Godownname is taken from the detail line, so one purchase can spread its quantity
            ' across several godowns.
            sqlpurstr = "select purchasedetail.Godownname,purchasedetail.pno1" & joincom & ", sum(purchasedetail.qtybilled+purchasedetail.qtyfree+qtyrepl) as temp,purchasedetail.batchno from (((purchasedetail left join purchase on purchase.sno=purchasedetail.sno) left JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=PURCHASEDETAIL.PNO1 and STOCK.batchno=PURCHASEDETAIL.batchno)left join party On product.company=party.pcode WHERE purchase.sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "purchasedetail.Godownname,purchasedetail.pno1,purchasedetail.batchno "

            sqlcreditstr = "select creditdetail.Godownname,creditdetail.pno1" & joincom & ", sum(creditdetail.quantity+creditdetail.quantityfree) as temp,creditdetail.batchno from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=creditdetail.PNO1 and STOCK.batchno=creditdetail.batchno)left join party On product.company=party.pcode WHERE credit.creditdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and creditdetail.status='F' group by " & joinselcom & "creditdetail.Godownname,creditdetail.pno1,creditdetail.batchno "

            sqltransinstr = "select transferindetail.Godownname,transferindetail.pno1" & joincom & ", sum(transferindetail.qtybilled+transferindetail.qtyfree+qtyrepl) as temp,transferindetail.batchno from (((transferindetail left join transferin on transferindetail.sno=transferin.sno) left JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TRANSFERINDETAIL.PNO1 and STOCK.batchno=TRANSFERINDETAIL.batchno)left join party On product.company=party.pcode WHERE postinginaccount=true and sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "#  group by " & joinselcom & "transferindetail.Godownname,transferindetail.pno1,transferindetail.batchno "

            sqlholdstr = "select holddetail.Godownname,holddetail.pno1" & joincom & ", sum(holddetail.quantity+holddetail.freequantity)*(-1) as temp,holddetail.batchno from (((holddetail left join hold on hold.invno=holddetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=holddetail.PNO1 and STOCK.batchno=holddetail.batchno)left join party On product.company=party.pcode WHERE  postinginaccount=true and  invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "holddetail.Godownname,holddetail.pno1,holddetail.batchno "

            sqlsurplusstr = "select surplusdetail.Godownname,surplusdetail.pno1" & joincom & ", sum(surplusdetail.quantity+surplusdetail.freequantity) as temp,surplusdetail.batchno from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)left JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=SURPLUSDETAIL.PNO1 and  STOCK.batchno=SURPLUSDETAIL.batchno)left join party On product.company=party.pcode WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "surplusdetail.Godownname,surplusdetail.pno1,surplusdetail.batchno "

            ' As in the product-wise branch, sales start from the sale header, while the godown
            ' comes from each saledetail line.
            sqlsaleissstr = "select saledetail.Godownname,saledetail.pno1" & joincom & ",sum(saledetail.quantity+saledetail.freequantity+repqty)*(-1) as temp,saledetail.batchno from ((((sale left join saledetail On sale.invno=saledetail.invno) " & _
        " left join stock On stock.pno1=SALEDETAIL.pno1 And stock.batchno =SALEDETAIL.batchno  ) left join product On product.PNO1=saledetail.PNO1)left join party On product.company=party.pcode) where  sale.invdate between #" & _
        Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
        Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "saledetail.Godownname,saledetail.pno1,saledetail.batchno "


            sel_other_issr = "select sampledetail.Godownname,sampledetail.pno1" & joincom & ", sum(sampledetail.quantity+sampledetail.freequantity+repqty)*(-1) as temp,sampledetail.batchno from ((((sampledetail left join sample on sample.invno=sampledetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1 ) LEFT JOIN STOCK ON STOCK.PNO1=SAMPLEDETAIL.PNO1 and STOCK.batchno=SAMPLEDETAIL.batchno) left join party On product.company=party.pcode) WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "#  group by " & joinselcom & "sampledetail.Godownname,sampledetail.pno1,sampledetail.batchno "

            sqlotherissstr = "select transferoutdetail.Godownname,transferoutdetail.pno1" & joincom & ", sum(transferoutdetail.quantity+transferoutdetail.freequantity+repqty)*(-1) as temp,transferoutdetail.batchno from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TRANSFEROUTDETAIL.PNO1 and STOCK.batchno=TRANSFEROUTDETAIL.batchno)left join party On product.company=party.pcode WHERE postinginaccount=true and  invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "#  group by " & joinselcom & "transferoutdetail.Godownname,transferoutdetail.pno1,transferoutdetail.batchno "

            sqrecstr = "select debitdetail.Godownname,debitdetail.pno1" & joincom & ", sum(debitdetail.quantity+debitdetail.quantityfree)*(-1) as temp,debitdetail.batchno from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=debitdetail.PNO1 and STOCK.batchno=debitdetail.batchno)left join party On product.company=party.pcode WHERE creditdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and debitdetail.status='F' group by " & joinselcom & "debitdetail.Godownname,debitdetail.pno1,debitdetail.batchno "

            selrecr = "select purreturndetail.Godownname,purreturndetail.pno1" & joincom & ", sum(purreturndetail.quantity+purreturndetail.quantityfree)*(-1) as temp,PurReturnDetail.batchno from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)LEFT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=PurReturnDetail.PNO1 AND STOCK.batchno=PurReturnDetail.batchno)left join party On product.company=party.pcode where purchase.sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and purreturndetail.status='F' group by " & joinselcom & "purreturndetail.Godownname,purreturndetail.pno1,PurReturnDetail.batchno "

            sel_other_rec = "select tinreturndetail.Godownname,tinreturndetail.pno1" & joincom & ", sum(tinreturndetail.quantity+tinreturndetail.quantityfree)*(-1) as temp,TinReturnDetail.batchno from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno) left JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TinReturnDetail.PNO1 and STOCK.batchno=TinReturnDetail.batchno)left join party On product.company=party.pcode where transferin.sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                 Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and tinreturndetail.status='F' group by " & joinselcom & "tinreturndetail.Godownname,tinreturndetail.pno1,TinReturnDetail.batchno "

            sqlbreakstr = "select breakagedetail.Godownname,breakagedetail.pno1" & joincom & ", sum(breakagedetail.quantity+breakagedetail.freequantity)*(-1) as temp,breakagedetail.batchno from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)left JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=breakagedetail.PNO1 and STOCK.batchno=breakagedetail.batchno)left join party On product.company=party.pcode WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
             Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "breakagedetail.Godownname,breakagedetail.pno1,breakagedetail.batchno "

            sqlshortstr = "select shortagedetail.Godownname,shortagedetail.pno1" & joincom & ", sum(shortagedetail.quantity+shortagedetail.freequantity)*(-1) as temp,shortagedetail.batchno from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=shortagedetail.PNO1 and STOCK.batchno=shortagedetail.batchno)left join party On product.company=party.pcode WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "shortagedetail.Godownname,shortagedetail.pno1,shortagedetail.batchno "

            selc1rec = "select replaceindetail.Godownname,replaceindetail.pno1" & joincom & ",sum(replaceindetail.quantity+replaceindetail.quantityfree) as temp,REPLACEINDETAIL.batchno from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=REPLACEINDETAIL.PNO1 and STOCK.batchno=REPLACEINDETAIL.batchno)left join party On product.company=party.pcode where creditdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
              Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and replaceindetail.status='F' group by " & joinselcom & "replaceindetail.Godownname,replaceindetail.pno1,REPLACEINDETAIL.batchno "

            selc2rec = "select replaceoutdetail.Godownname,replaceoutdetail.pno1" & joincom & ", sum(replaceoutdetail.quantity+replaceoutdetail.freequantity)*(-1) as temp,replaceoutdetail.batchno from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=replaceoutdetail.PNO1 and STOCK.batchno=replaceoutdetail.batchno )left join party On product.company=party.pcode WHERE postinginaccount=true and  invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
              Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "replaceoutdetail.Godownname,replaceoutdetail.pno1,replaceoutdetail.batchno"

            selrec = "select releasedetail.Godownname,releasedetail.pno1" & joincom & ", sum(releasedetail.quantity+releasedetail.freequantity) as temp,releasedetail.batchno from (((releasedetail left join release on release.invno=releasedetail.invno)left JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=RELEASEDETAIL.PNO1 and  STOCK.batchno=RELEASEDETAIL.batchno)left join party On product.company=party.pcode WHERE postinginaccount=true and   invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "releasedetail.Godownname,releasedetail.pno1,releasedetail.batchno "

            ' Packing keeps the same arithmetic as before (quantity + free + replacement −
            ' convqty, negated), now grouped per godown.
            f1 = "select packdetail.Godownname,packdetail.pno1" & joincom & ", sum(packdetail.quantity+packdetail.freequantity+repqty-convqty)*(-1) as temp,packdetail.batchno from (((packdetail left join pack on packdetail.invno=pack.invno)left JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=packdetail.PNO1 and STOCK.batchno=packdetail.batchno)left join party On product.company=party.pcode WHERE invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "packdetail.Godownname,packdetail.pno1,packdetail.batchno "

            ' Challan lines stay positive here too: billed plus free less convqty, per godown.
            issue = "select challandetail.Godownname,challandetail.pno1" & joincom & ",sum((challandetail.qtybilled+challandetail.qtyfree)-convqty) as temp,challandetail.batchno from (((challandetail left join challan on challandetail.sno=challan.sno)left JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=CHALLANDETAIL.PNO1 and STOCK.batchno=CHALLANDETAIL.batchno)left join party On product.company=party.pcode WHERE sdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "challandetail.Godownname,challandetail.pno1,challandetail.batchno "

            rece = "select salesreturndetail.Godownname,salesreturndetail.pno1" & joincom & ", sum(salesreturndetail.quantity+salesreturndetail.quantityfree) as temp,salesreturndetail.batchno from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)left JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=SALESRETURNDETAIL.PNO1 ANd STOCK.batchno=SALESRETURNDETAIL.batchno)left join party On product.company=party.pcode where sale.invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and salesreturndetail.status='F' group by " & joinselcom & "salesreturndetail.Godownname,salesreturndetail.pno1,salesreturndetail.batchno "

            sqlotherrecstr = "select toutreturndetail.Godownname,toutreturndetail.pno1" & joincom & ", sum(toutreturndetail.quantity+toutreturndetail.quantityfree) as temp,toutreturndetail.batchno from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno) left JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=TOUTRETURNDETAIL.PNO1 and STOCK.batchno=TOUTRETURNDETAIL.batchno)left join party On product.company=party.pcode where transferout.invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and toutreturndetail.status='F' group by " & joinselcom & "toutreturndetail.Godownname,toutreturndetail.pno1,toutreturndetail.batchno "

            sqlpackretstr = "select packreturndetail.Godownname,packreturndetail.pno1" & joincom & ", sum(packreturndetail.quantity+packreturndetail.quantityfree) as temp,packreturndetail.batchno from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)left JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=packreturndetail.PNO1 AND STOCK.batchno=packreturndetail.batchno )left join party On product.company=party.pcode where pack.invdate between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
               Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# and convert=false and packreturndetail.status='F' group by " & joinselcom & "packreturndetail.Godownname,packreturndetail.pno1,packreturndetail.batchno"

            ' The processing SELECTs take Godownname from the detail tables, so output and input
            ' can land in different godowns.
            sqlselcompp = "select processingoutdetail.Godownname,processingoutdetail.outpno1 as pno1" & joincom & ", sum(processingoutdetail.outpno1qty) as temp,processingoutdetail.batchno from (((processingoutdetail LEFT join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGOUTDETAIL.outpno1)LEFT JOIN STOCK ON STOCK.PNO1=PROCESSINGOUTDETAIL.outpno1 And STOCK.batchno=processingoutdetail.batchno)left join party On product.company=party.pcode where  Processing.dateofprocessing between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                   Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "processingoutdetail.Godownname,processingoutdetail.outpno1,processingoutdetail.batchno  "

            sqlselcompg = "select processingindetail.Godownname,processingindetail.inpno1 as pno1" & joincom & ", sum(processingindetail.inpno1qty)*(-1) as temp,processingindetail.batchno from (((processingINdetail LEFT join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)RIGHT JOIN PRODUCT ON PRODUCT.PNO1= PROCESSINGINDETAIL.INpno1)LEFT JOIN STOCK ON STOCK.PNO1=PROCESSINGINDETAIL.INpno1 And STOCK.batchno=processingindetail.batchno)left join party On product.company=party.pcode where  Processing.dateofprocessing between #" & Mid$(yrfr, 4, 2) & "-" & Mid$(yrfr, 1, 2) & "-" & Mid$(yrfr, 7, 4) & "# and #" & _
                 Mid$(pto, 4, 2) & "-" & Mid$(pto, 1, 2) & "-" & Mid$(pto, 7, 4) & "# group by " & joinselcom & "processingindetail.Godownname,processingindetail.inpno1,processingindetail.batchno  "

        End If
        Dim mystrOpening As String
        ' The two processing SELECTs are added only when the scan found a PROCESSING table, so a
        ' database without it still gets a union that references no missing table. Otherwise both
        ' lists are the same and in the same order. The order does not change the totals, because
        ' everything is summed.
        If proexists = True Then
            mystrOpening = qr & " Union ALL " & sqlpurstr & " Union ALL " & sqlcreditstr & " Union ALL " & sqltransinstr & " Union ALL " & sqlholdstr & " Union ALL " & sqlsurplusstr & " Union ALL " & sqlsaleissstr & " Union ALL " & sel_other_issr & " Union ALL " & sqlotherissstr & " Union ALL " & sqrecstr & " Union ALL " & selrecr & " Union ALL " & sel_other_rec & " Union ALL " & sqlbreakstr & " Union ALL " & sqlshortstr & " Union ALL " & selc1rec & " Union ALL " & selc2rec & " Union ALL " & selrec & " Union ALL " & f1 & " Union ALL " & issue & " Union ALL " & rece & " Union ALL " & sqlotherrecstr & " Union ALL " & sqlpackretstr & " Union ALL " & sqlselcompp & " Union ALL " & sqlselcompg
        Else
            mystrOpening = qr & " Union ALL " & sqlpurstr & " Union ALL " & sqlcreditstr & " Union ALL " & sqltransinstr & " Union ALL " & sqlholdstr & " Union ALL " & sqlsurplusstr & " Union ALL " & sqlsaleissstr & " Union ALL " & sel_other_issr & " Union ALL " & sqlotherissstr & " Union ALL " & sqrecstr & " Union ALL " & selrecr & " Union ALL " & sel_other_rec & " Union ALL " & sqlbreakstr & " Union ALL " & sqlshortstr & " Union ALL " & selc1rec & " Union ALL " & selc2rec & " Union ALL " & selrec & " Union ALL " & f1 & " Union ALL " & issue & " Union ALL " & rece & " Union ALL " & sqlotherrecstr & " Union ALL " & sqlpackretstr
        End If


        Dim sqlsel As String = ""
        If Gname = "" Then
            sqlsel = "Select pno1" & comma & ",sum(temp) as qty,batchno from (" & mystrOpening & ") group by " & joincomminus & "pno1,batchno"
        Else
            sqlsel = "Select Godownname,pno1" & comma & ",sum(temp) as qty,batchno from (" & mystrOpening & ") group by " & joincomminus & "Godownname,pno1,batchno"
        End If
        ' dtnew fixes one column layout for two uses: the template passed to
        ' CreateDataTableForList and the schema of dtreturn. Its order is Godownname, pno1,
        ' company, temp and batchno, with the optional columns left out. That order matches the
        ' SELECT columns and the ItemArray order used below. pno1 is typed Double, so product
        ' numbers are numeric from here on.
        Dim dtnew As New DataTable
        If Gname <> "" Then dtnew.Columns.Add("Godownname", GetType(String))
        dtnew.Columns.Add("pno1", GetType(Double))
        If compwise = True Then dtnew.Columns.Add("company", GetType(String))
        dtnew.Columns.Add("temp", GetType(Double))
        dtnew.Columns.Add("batchno", GetType(String))

        ' dtreturn is replaced by an empty copy of dtnew, which discards anything the caller
        ' passed in. The result always has this schema, even when no rows qualify.
        dtreturn = New DataTable
        dtreturn = dtnew.Copy


        Dim dtrow As DataRow

        ' Splitting the union text on " Union ALL" gives back the individual SELECTs, each one
        ' after the first keeping a leading space. The text of a SELECT must not contain that
        ' phrase, or it would be cut in two. The pieces go with G_DtoleCon and the dtnew template
        ' to CreateDataTableForList, and the grouping below reads dt5 through dtnew's column
        ' names.
        Dim dt5 As DataTable = ModuleGlobalMain.CreateDataTableForList(Split(mystrOpening, " Union ALL"), G_DtoleCon, dtnew)
        ' One of four groupings follows, chosen by compwise and by whether Gname is empty. Each
        ' uses the same keys as the SQL, so rows for one key arriving from different movement
        ' SELECTs add up into a single total.
        If compwise = True Then
            If Gname = "" Then
                ' Grouping by company, product and batch. A null key becomes an empty string or 0,
                ' and a null temp counts as 0, so a missing value neither breaks the Field cast
                ' nor drops the row from the sum. For example, opening 100, a purchase of 20 and a
                ' sale of −30 for one product, batch and company give qty 90.
                Dim q = From row In dt5.AsEnumerable()
                        Group row By Key = New With {Key .company = If(row.IsNull("company"), "", row.Field(Of String)("company")), Key .pno1 = If(row.IsNull("pno1"), 0, row.Field(Of Double)("pno1")), Key .batchno = If(row.IsNull("batchno"), "", row.Field(Of String)("batchno"))} Into Group
                        Select pno1 = Key.pno1, company = Key.company, batchno = Key.batchno, qty = Group.Sum(Function(r) If(r.IsNull("temp"), 0, r.Field(Of Double)("temp")))

                For Each j As Object In q
                    ' Groups whose batchno or company key is empty are not copied, and that
                    ' includes rows where the column was null. Groups whose total is zero are
                    ' still added.
                    If Len(j.pno1) > 0 AndAlso Len(j.batchno) > 0 AndAlso Len(j.company) > 0 Then
                        dtrow = dtreturn.NewRow
                        ' The array order must match dtreturn's columns: pno1, company, temp and
                        ' batchno. The total goes into temp, which is renamed at the end.
                        dtrow.ItemArray = New Object() {j.pno1, j.company, j.qty, j.batchno}
                        dtreturn.Rows.Add(dtrow)
                    End If
                Next
            Else
                ' Godown-wise with company: the key adds Godownname to company, product and batch,
                ' with the same null handling as above.
                Dim q = From row In dt5.AsEnumerable()
                        Group row By Key = New With {Key .Godownname = If(row.IsNull("Godownname"), "", row.Field(Of String)("Godownname")), Key .pno1 = If(row.IsNull("pno1"), 0, row.Field(Of Double)("pno1")), Key .company = If(row.IsNull("company"), "", row.Field(Of String)("company")), Key .batchno = If(row.IsNull("batchno"), "", row.Field(Of String)("batchno"))} Into Group
                        Select Godownname = Key.Godownname, pno1 = Key.pno1, company = Key.company, batchno = Key.batchno, qty = Group.Sum(Function(r) If(r.IsNull("temp"), 0, r.Field(Of Double)("temp")))

                For Each j As Object In q
                    ' The same filter as the company-only case: empty batchno or company keys are
                    ' skipped, while zero totals are kept.
                    If Len(j.pno1) > 0 AndAlso Len(j.batchno) > 0 AndAlso Len(j.company) > 0 Then
                        dtrow = dtreturn.NewRow
                        ' The order here is Godownname, pno1, company, temp and batchno, matching
                        ' dtnew when both optional columns are present.
                        dtrow.ItemArray = New Object() {j.Godownname, j.pno1, j.company, j.qty, j.batchno}
                        dtreturn.Rows.Add(dtrow)
                    End If
                Next
            End If
        Else
            If Gname = "" Then
                ' Plain product-and-batch grouping. The company column does not exist in this
                ' layout, so it is neither a key nor checked.
                Dim q = From row In dt5.AsEnumerable()
                        Group row By Key = New With {Key .pno1 = If(row.IsNull("pno1"), 0, row.Field(Of Double)("pno1")), Key .batchno = If(row.IsNull("batchno"), "", row.Field(Of String)("batchno"))} Into Group
                        Select pno1 = Key.pno1, batchno = Key.batchno, qty = Group.Sum(Function(r) If(r.IsNull("temp"), 0, r.Field(Of Double)("temp")))

                For Each j As Object In q
                    ' Only the batchno test does any filtering here, so rows whose batch was null
                    ' or empty are left out of the result.
                    If Len(j.pno1) > 0 AndAlso Len(j.batchno) > 0 Then
                        dtrow = dtreturn.NewRow
                        ' Three values for the three columns pno1, temp and batchno.
                        dtrow.ItemArray = New Object() {j.pno1, j.qty, j.batchno}
                        dtreturn.Rows.Add(dtrow)
                    End If
                Next
            Else
                ' Godown-wise without company: the key is Godownname, product and batch. A null
                ' godown groups under an empty name instead of being dropped.
                Dim q = From row In dt5.AsEnumerable()
                        Group row By Key = New With {Key .Godownname = If(row.IsNull("Godownname"), "", row.Field(Of String)("Godownname")), Key .pno1 = If(row.IsNull("pno1"), 0, row.Field(Of Double)("pno1")), Key .batchno = If(row.IsNull("batchno"), "", row.Field(Of String)("batchno"))} Into Group
                        Select Godownname = Key.Godownname, pno1 = Key.pno1, batchno = Key.batchno, qty = Group.Sum(Function(r) If(r.IsNull("temp"), 0, r.Field(Of Double)("temp")))

                For Each j As Object In q
                    ' The godown key is not tested, so a group with an empty godown name is still
                    ' added when it has a batch.
                    If Len(j.pno1) > 0 AndAlso Len(j.batchno) > 0 Then
                        dtrow = dtreturn.NewRow
                        ' The order is Godownname, pno1, temp and batchno, matching dtnew without
                        ' the company column.
                        dtrow.ItemArray = New Object() {j.Godownname, j.pno1, j.qty, j.batchno}
                        dtreturn.Rows.Add(dtrow)
                    End If
                Next
            End If
        End If


        ' The summed value sits in the temp column while rows are added. Renaming it here means
        ' callers read the total as qty, the same name the SQL-level grouping uses.
        dtreturn.Columns("temp").ColumnName = "qty"

    End Function

End Module
