Imports System.IO
Imports System.Text
Imports Ionic.Zip

Partial Module clsConvert

	''' <summary>
	''' Exports the chosen manufacturers' data for the financial year into WArea. It writes
	''' customers (C), products (P), sales and sales returns (S), sale lines with batch detail (M)
	''' and a per-batch stock statement (Sas), each as pipe-separated text and as JSON, and then
	''' zips the text files. Every output shares the suffix stockist code + ddMMyy of cdt2.
	''' </summary>
	Sub OpenTableIMS_DtOleDbAll_G071020()
        ' Any runtime error jumps to ERR1, is logged to ImsError_JSon.txt, and execution resumes
        ' at the statement after the failing one. A failed step therefore does not stop the
        ' export: later files are still written from whatever values were set before the failure.
        On Error GoTo ERR1

        ' The log file sits in the operation folder under WArea. Row counts for each section and
        ' any runtime error are appended to it by the same helper, so it shows how far a run got.
        Dim mStr1 As String = WArea & "/operation/ImsError_JSon.txt"
        ' The log entry is written before the Yes/No prompt, so a run the user cancels still
        ' leaves "IMS JSON Started" and a timestamp in the log. The first call passes mode 0 and
        ' every later call passes mode 1.
        mpWriteToTextFile(mStr1, "IMS JSON Started", 0)
        mpWriteToTextFile(mStr1, "Date: " & Now.ToString, 1)
        ' AnsBox holds only the answer to the opening Yes/No prompt and is not read again after
        ' the check below.
        Dim AnsBox As MsgBoxResult

        ' Each New table is replaced by a query result further down. The empty instances created
        ' here matter only when a query step fails and the handler skips its assignment. The
        ' section loop then finds zero rows and writes a file with only its header line.
        Dim dtParty As New DataTable()
        Dim dtProduct As New DataTable()
        Dim dtSale As New DataTable()
        Dim dtSaleRet As New DataTable()
        Dim dtTrans As New DataTable()
        Dim dtOpening As New DataTable()
        Dim dtClosing As New DataTable()

        ' drCol is reused by every per-batch lookup in the stock statement loop. Each Select
        ' overwrites it, so a lookup's values must be read before the next Select runs.
        Dim drCol As DataRow()
        ' The first five strings are filled twice. First they hold the party, product, sale and
        ' credit queries. Then they are cleared and reused for the four branches of the
        ' stock-batch union and the union itself.
        Dim strSql As String = String.Empty
        Dim strSql2 As String = String.Empty
        Dim strSql3 As String = String.Empty
        Dim strSql4 As String = String.Empty
        Dim strSql5 As String = String.Empty
        Dim strSql6 As String = String.Empty
        ' DefaultButton2 makes No the default, so pressing Enter cancels.
        AnsBox = MsgBox("Do You Want To Create Data In Text And Json Format?", MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2)
        ' Choosing No leaves before the year dates are read, before the picker opens and before
        ' any file or table is touched.
        If AnsBox = MsgBoxResult.No Then
            Exit Sub
        End If

        ' The window is widened by one day at each end, and every BETWEEN built from SDate/EDate
        ' is inclusive. For a year of 1 April to 31 March, the queries therefore cover 31 March
        ' before through 1 April after.
        cdt1 = Mytable1000_.Fields("yearfrom").Value
        ' cdt1 and cdt2 are shared with the rest of the module. They are set here from the current
        ' year record in Mytable1000_ and are then read by every date literal, file name, stock
        ' call and header field below. These assignments must therefore come before all of them.
        cdt1 = cdt1.AddDays(-1)
        cdt2 = Mytable1000_.Fields("yearto").Value
        cdt2 = cdt2.AddDays(1)

        ' Dialog is shown modally and its result is not read, so the export continues whatever is
        ' chosen in it.
        Dialog.ShowDialog()

        Dim sqlstr As String = ""
        Dim alName As String = ""
        Dim stwidth As String = ""
        Dim clcolumnn As String = ""
        Dim mCom As String = ""

        ' The picker lists parties with accounttype 2, sorted by name. The codes ticked in it are
        ' later matched against product.company and party.pcode in every query, so they select
        ' products by the party recorded as their company.
        sqlstr = "Select pname, pcode from party where accounttype=2 order by pname"
        alName = "1"
        stwidth = "4500, 800"
        clcolumnn = "COMPANY NAME, NO "
        ' The code after this call reads SK_FrmCusparty.MSHFlexGrid1 and cbCheckReject directly.
        ' It therefore relies on this call having filled and shown that form with the query above,
        ' and on the user having finished choosing.
        SK_LoadCusparty(sqlstr, 0, clcolumnn, stwidth, alName, 1, G_Con, 1, "", "", Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing,
                        Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, "IMSJSON", 1, 1, 0, 0, 0, 0, 0, False,
                        0, "1:N", False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", Nothing, Nothing, Nothing, Nothing, "Select The Range")
        ' An unchecked cbCheckReject means the picker was cancelled.
        If SK_FrmCusparty.cbCheckReject.CheckState = CheckState.Unchecked Then Exit Sub

        ' mrowCountCk counts ticked rows, and zero switches to the take-all branch below.
        ' mloopCount walks the grid from row 1 because row 0 is the header.
        Dim mrowCountCk As Integer = 0
        Dim mloopCount As Integer = 0
        mrowCountCk = 0

        ' A grid of one row has only its header, so there is nothing to choose.
        If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then Exit Sub

        Dim mIsCheck As Boolean = False
        mrowCountCk = 0

        If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then Exit Sub

        ' Rows - 1 is the last data row. With a header and two data rows, Rows is 3 and the loop
        ' visits rows 1 and 2.
        For mloopCount = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
            ' Column 1 holding 1 marks a ticked row, and column 3 holds the code. Val makes it
            ' numeric for the IN (...) list, so ticking 12 and 45 gives "12, 45".
            If SK_FrmCusparty.MSHFlexGrid1.TextMatrix(mloopCount, 1) = 1 Then
                ' The first ticked code starts the list without a separator. Each later code is
                ' prefixed with ", ", which builds the comma list that every query places inside
                ' IN (...).
                If mCom = "" Then
                    ' Val returns 0 for an empty or non-numeric cell. Such a row adds 0 to the
                    ' list instead of text that would break the SQL.
                    mCom = Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(mloopCount, 3))
                Else
                    mCom += ", " & Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(mloopCount, 3))
                End If

                mIsCheck = -mIsCheck + 1

                mrowCountCk = mrowCountCk + 1
            End If
        Next mloopCount

        ' When no row was ticked, every listed manufacturer is taken. mCom is first set to 0, so
        ' the branch at 92 is never taken and the codes follow it: codes 12 and 45 give "0, 12,
        ' 45".
        If mrowCountCk = 0 Then
            For mloopCount = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                If mCom = "" Then
                    mCom = 0
                End If
                If mCom = "" Then
                    mCom = Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(mloopCount, 3))
                Else
                    mCom += ", " & Val(SK_FrmCusparty.MSHFlexGrid1.TextMatrix(mloopCount, 3))
                End If

                mIsCheck = -mIsCheck + 1
            Next mloopCount
        End If

        ' BatchNo carries the stockist code, not a stock batch. The batchno column of Mytable307_
        ' is where that code is kept between runs, which is why it is read from and written back
        ' to that column.
        Dim BatchNo As String

        BatchNo = ""
        ' The default code offered is read from the first row of Mytable307_, not the one appended
        ' most recently.
        If Mytable307_.RecordCount > 0 Then
            ' MoveFirst is needed because the recordset may be positioned on any record. Reading
            ' Fields without it would take whichever row is current.
            Mytable307_.MoveFirst()
            ' A Null batchno cannot be assigned to a String. The error is logged, the assignment
            ' is skipped, and BatchNo stays empty, so the prompt below then offers no default.
            BatchNo = Mytable307_.Fields("batchno").Value
        End If

        ' The stored code is offered as the default text, so pressing OK without typing reuses it.
        BatchNo = InputBox("Enter Stockist Code", , BatchNo)
        ' An empty reply or Cancel returns "" and stops before any file is deleted or written.
        If BatchNo = "" Then
            MessageBox.Show("Stockist Code Can Not Be Blank.")
            Exit Sub
        End If

        ' Format pads to at least five digits: "42" becomes "00042". Text that Val reads as 0
        ' becomes "00000". Codes longer than five digits are kept whole, and this value is used in
        ' every file name and record.
        BatchNo = Format(Val(BatchNo), "0000#")

        ' A new row is appended to Mytable307_ on every run, holding the stockist code in batchno
        ' and the widened period in mfgdate/expdate.
        If Mytable307_.RecordCount > 0 Then Mytable307_.MoveLast()
        ' AddNew begins a new record, and the field values reach the table only when Update runs.
        ' The assignments must therefore sit between AddNew and Update.
        Mytable307_.AddNew()

        Mytable307_.Fields("batchno").Value = BatchNo
        ' Format returns day-first text, so mfgdate and expdate receive strings such as 31/03/yyyy
        ' for the widened start date. Any code that reads them back has to parse them as
        ' dd/MM/yyyy.
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        ' The stockist record is saved before any export step runs. The code entered here is
        ' therefore kept, and offered next time, even if later steps fail.
        Mytable307_.Update()

        ' fdate, fMonth and fyear are taken from cdt2, the day after yearto. A year ending 31
        ' March therefore names its files with day 01 and month 04.
        Dim fdate As String
        Dim fMonth As String
        Dim fyear As String

        fdate = ""
        fMonth = ""
        fyear = ""

        fdate = Format(cdt2, "dd")
        ' The day, month and year parts are each kept to two characters, so every generated name
        ' has the same length for a given stockist code.
        If fdate.Length < 2 Then
            fdate = "0" & fdate
        End If

        fMonth = Format(cdt2, "MM")
        If fMonth.Length < 2 Then
            fMonth = "0" & fMonth
        End If

        fyear = Format(cdt2, "yy")
        If fyear.Length < 2 Then
            fyear = "0" & fyear
        End If

        ' These four lowercase names are used only to delete any matching .dbf left in WArea. The
        ' routine writes nothing under them.
        Dim mPartyFile As String = "p" & BatchNo & fdate & fMonth & fMonth
        Dim mProdFile As String = "s" & BatchNo & fdate & fMonth & fMonth
        Dim mSaleFile As String = "c" & BatchNo & fdate & fMonth & fMonth
        Dim mMSale As String = "m" & BatchNo & fdate & fMonth & fMonth

        ' If a file is open in another program, Delete raises an error. The handler logs it and
        ' moves on, so the old file stays in place until it is overwritten or the write also
        ' fails.
        If System.IO.File.Exists(WArea & "\" & mPartyFile & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & mPartyFile & ".dbf")
        End If

        If System.IO.File.Exists(WArea & "\" & mProdFile & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & mProdFile & ".dbf")
        End If

        If System.IO.File.Exists(WArea & "\" & mSaleFile & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & mSaleFile & ".dbf")
        End If

        If System.IO.File.Exists(WArea & "\" & mMSale & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & mMSale & ".dbf")
        End If

        Dim mTextPartyFile As String = ""
        Dim mTextProduct As String = ""
        Dim mTextSale As String = ""
        Dim mTextMSale As String = ""
        Dim mTextSas As String = "True"

        ' Stockist 00042 with cdt2 on day 01 of month 04 gives C000420104yy.txt, where yy is the
        ' two-digit year.
        mTextPartyFile = "C" & BatchNo & fdate & fMonth & fyear & ".txt"
        ' The C, P, S, M and Sas names differ only in their prefix. A rerun for the same stockist
        ' code and year therefore reuses the same five names and replaces the earlier files.
        mTextProduct = "P" & BatchNo & fdate & fMonth & fyear & ".txt"
        mTextSale = "S" & BatchNo & fdate & fMonth & fyear & ".txt"
        mTextMSale = "M" & BatchNo & fdate & fMonth & fyear & ".txt"
        mTextSas = "Sas" & BatchNo & fdate & fMonth & fyear & ".txt"

        ' Old text files are removed before any data is read. A section that fails therefore
        ' cannot leave an earlier run's file under the current name, where the zip step would pick
        ' it up.
        If System.IO.File.Exists(WArea & "\" & mTextPartyFile) Then
            System.IO.File.Delete(WArea & "\" & mTextPartyFile)
        End If

        If System.IO.File.Exists(WArea & "\" & mTextProduct) Then
            System.IO.File.Delete(WArea & "\" & mTextProduct)
        End If

        If System.IO.File.Exists(WArea & "\" & mTextSale) Then
            System.IO.File.Delete(WArea & "\" & mTextSale)
        End If

        If System.IO.File.Exists(WArea & "\" & mTextMSale) Then
            System.IO.File.Delete(WArea & "\" & mTextMSale)
        End If

        If System.IO.File.Exists(WArea & "\" & mTextSas) Then
            System.IO.File.Delete(WArea & "\" & mTextSas)
        End If

        Dim mJSOnPartyFile As String = ""
        Dim mJSONProduct As String = ""
        Dim mJSONSale As String = ""
        Dim mJSONMSale As String = ""
        Dim mJSONSas As String = "True"

        ' Each JSON name matches its text name except for the extension, so every text output in
        ' WArea has a JSON twin.
        mJSOnPartyFile = "C" & BatchNo & fdate & fMonth & fyear & ".json"
        mJSONProduct = "P" & BatchNo & fdate & fMonth & fyear & ".json"
        mJSONSale = "S" & BatchNo & fdate & fMonth & fyear & ".json"
        mJSONMSale = "M" & BatchNo & fdate & fMonth & fyear & ".json"
        mJSONSas = "Sas" & BatchNo & fdate & fMonth & fyear & ".json"

        If System.IO.File.Exists(WArea & "\" & mJSOnPartyFile) Then
            System.IO.File.Delete(WArea & "\" & mJSOnPartyFile)
        End If

        If System.IO.File.Exists(WArea & "\" & mJSONProduct) Then
            System.IO.File.Delete(WArea & "\" & mJSONProduct)
        End If

        If System.IO.File.Exists(WArea & "\" & mJSONSale) Then
            System.IO.File.Delete(WArea & "\" & mJSONSale)
        End If

        If System.IO.File.Exists(WArea & "\" & mJSONMSale) Then
            System.IO.File.Delete(WArea & "\" & mJSONMSale)
        End If

        If System.IO.File.Exists(WArea & "\" & mJSONSas) Then
            System.IO.File.Delete(WArea & "\" & mJSONSas)
        End If

        ' Step 1 Insert Party Record 
        '****************************
        Dim Mycount As Integer
        ' countNew is reset for each section to that section's last row index. The JSON code
        ' compares Mycount with it to decide whether to close the array.
        Dim countNew As Integer = 0
        ' Each section builds its JSON in its own StringBuilder and writes it once, after its
        ' loop. JsonSaleReturn continues the array opened in JsonSale, and jsonSas wraps a header
        ' array and a transaction array in one object.
        Dim JsonParty As New StringBuilder
        Dim JsonProduct As New StringBuilder
        Dim JsonSale As New StringBuilder
        Dim JsonSaleReturn As New StringBuilder
        Dim jsonMSale As New StringBuilder
        Dim jsonSas As New StringBuilder

        ' SDate and EDate are spliced into every query as Access date literals, just as mCom's
        ' code list is spliced into the IN clauses. Nothing is passed as a parameter.
        Dim SDate As String
        Dim EDate As String
        Dim smydata As String
        SDate = ""
        EDate = ""

        ' cdt1 is written as the month-first #MM-dd-yyyy# literal used in the SQL below, so day
        ' 31, month 03 becomes #03-31-yyyy#.
        SDate = "#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#"
        EDate = "#" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#"

        smydata = Now.ToString & vbCrLf

        Dim dtBckUpAdd As New DataTable()

        ' This gives one row per tax name with its percentages summed; two taxplan rows of 6 under
        ' one name give TotTaxPer 12. The GST lookups at 529, 678, 813 and 950 read from it.
        dtBckUpAdd = mpReturnDatatable("Select taxname, sum(percent) as TotTaxPer from taxplan group by taxname", G_DtoleCon)

        ' DISTINCT is needed because the joins give one row per sale line. A customer with ten
        ' qualifying lines would otherwise appear ten times. The filter on product.company also
        ' drops sales whose lines have no matching product, even though the joins are outer joins.
        strSql = "select distinct party.* from ((sale left join party on sale.pcode=party.pcode) " &
                 "left join saledetail on sale.invno=saledetail.invno) " &
                 " left join product on saledetail.pno1=product.pno1" &
                 " where invdate between " & SDate & " And " & EDate & " and product.company in(" & mCom & ")" &
                 " order by party.pname"

        ' dtParty rows carry every party column, and the C loop reads pcode, pname, the three
        ' address lines, city, state, pincode, phone1, dlno and bstno from them.
        dtParty = mpReturnDatatable(strSql, G_DtoleCon)

        ' LAST in Access SQL takes the value from the last row of each group as read. When a
        ' product has several stock batches, PTS, PTR and MRP come from one of them rather than a
        ' chosen batch.
        strSql2 = "select  product.pno1, product.pname,product.saletax,product.company,product.pack1, product.pack2, product.prodpack, product.iuc as product_iuc, " &
                  " last(stock.salerate) as pts, last(stock.traderate) as ptr,last(stock.mrp) as smrp, party.pcode," &
                  " party.pname as CompanyName    " &
                  "from (((sale left join saledetail on sale.invno=saledetail.invno)" &
                  " left join product on saledetail.pno1=product.pno1) left join stock on product.pno1=stock.pno1)" &
                  " left join party on product.company=party.pcode  where invdate between " & SDate & " And " & EDate &
                  " And product.company in (" & mCom & ") " &
                  " group by product.pno1, product.pname,product.saletax,product.company,product.pack1, product.pack2, product.prodpack, product.iuc, party.pcode, party.pname" &
                  " order by product.pname"

        ' dtProduct has one row per product sold in the window for the chosen companies. Its
        ' company column holds the code and CompanyName holds the party name, while pcode repeats
        ' the company code through the party join.
        dtProduct = mpReturnDatatable(strSql2, G_DtoleCon)

        ' Sale lines are joined to stock on both pno1 and batchno. A line whose batch has no stock
        ' row is dropped, and a batch with several stock rows yields several lines.
        strSql3 = "select saledetail.*, stock.purchaserate, stock.expdate as expiryDate, sale.invdate, sale.pcode, product.pname as PrdName, product.pack1, product.pack2, " &
                  "product.prodpack, party.pname as CompanyName,product.company as companyCode from (((sale left join saledetail on sale.invno=saledetail.invno)  " &
                  " left join stock on saledetail.pno1=stock.pno1 ) " &
                  "left join product on stock.pno1=product.pno1)  left join party on product.company=party.pcode " &
                  " where (invdate >=" & SDate & " And invdate <=" & EDate & ") And product.company In (" & mCom & ")  And saledetail.batchno=stock.batchno"

        ' dtSale holds one row per sale line joined to its stock batch. Each row carries the
        ' line's own quantity, rate and taxper, the batch's purchaserate and expiry, and the
        ' product's pack and prodpack columns. The same table feeds both the S and the M sections.
        dtSale = mpReturnDatatable(strSql3, G_DtoleCon)

        ' All credit lines in the window are taken, without the status = 'F' filter used at 1227.
        strSql4 = "Select creditdetail.* from (credit inner join creditdetail On credit.creditno=creditdetail.creditno)  " &
                  "inner join product On creditdetail.pno1=product.pno1 " &
                  "where creditdate between " & SDate & " And " & EDate & " And product.company In (" & mCom & ")"

        ' dtSaleRet holds only credit-note line columns. The customer and date for each return are
        ' not in it and are looked up row by row through Mytable5_. The inner join to product
        ' drops lines whose product is missing.
        dtSaleRet = mpReturnDatatable(strSql4, G_DtoleCon)

        strSql6 = "Select prodstockopening.* from ((sale left join saledetail On sale.invno=saledetail.invno)  " &
                  "Left join prodstockopening On saledetail.pno1=prodstockopening.pno1)  " &
                  "left join product On prodstockopening.pno1=product.pno1  " &
                  "where sale.invdate between " & SDate & " And " & EDate & " And product.company In (" & mCom & ")"

        Dim dtStockBatch As New DataTable()
        ' The query strings are emptied before reuse, so each of the four union branches below is
        ' built from scratch rather than appended to an earlier query.
        strSql5 = ""
        strSql = ""
        strSql2 = ""
        strSql3 = ""
        strSql4 = ""

        'Group of sale even if the batch missmatch
        strSql = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from ((((sale inner join saledetail On sale.invno=saledetail.invno)  " &
                 " inner join stock As s On saledetail.pno1=s.pno1 And saledetail.batchno=s.batchno)  " &
                 " inner join product On saledetail.pno1=product.pno1)  " &
                 " left join party On product.company=party.pcode)" &
                 " where (sale.invdate between " & SDate & " And " & EDate & ") And product.company In(" & mCom & ")"

        'Group of Purchase even if the batch missmatch
        strSql2 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from ((((purchase inner join purchasedetail On purchase.sno=purchasedetail.sno)  " &
                 " inner join stock As s On purchasedetail.pno1=s.pno1 And purchasedetail.batchno=s.batchno)  " &
                 " inner join product On purchasedetail.pno1=product.pno1)  " &
                 " left join party On product.company=party.pcode)" &
                 " where (purchase.sdate between " & SDate & " And " & EDate & ") And product.company In(" & mCom & ")"

        'Credit 
        strSql3 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from ((((credit inner join creditdetail On credit.creditno=creditdetail.creditno)  " &
                " inner join stock As s On creditdetail.pno1=s.pno1 And creditdetail.batchno=s.batchno)  " &
                " inner join product On creditdetail.pno1=product.pno1)  " &
                " left join party On product.company=party.pcode)" &
                " where (credit.creditdate between " & SDate & " And " & EDate & ") And creditdetail.status='F' and product.company in(" & mCom & ")"

        'debit 
        strSql4 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from ((((debit inner join debitdetail On debit.creditno=debitdetail.creditno)  " &
                " inner join stock as s On debitdetail.pno1=s.pno1 And debitdetail.batchno=s.batchno)  " &
                " inner join product On debitdetail.pno1=product.pno1)  " &
                " left join party On product.company=party.pcode)" &
                " where (debit.creditdate between " & SDate & " and " & EDate & ") and debitdetail.status='F' and product.company in(" & mCom & ")"
        ' The four selects must keep identical column lists for UNION ALL. Their rows are made
        ' distinct at 335.
        strSql5 = strSql + " union all " + strSql2 + " union all " + strSql3 + " union all " + strSql4

        ' Each branch selects s.batchno twice. The outer select names each column once, so the
        ' result has a single batchno column for the expiry lookup to filter on. It is ordered by
        ' product name.
        strSql5 = " select distinct temptbl.pname,temptbl.pno1,temptbl.batchno,temptbl.pts,temptbl.ptr,temptbl.smrp,temptbl.expdate, temptbl.company , temptbl.companyname" &
                  " from (" & strSql5 & ") as temptbl order by temptbl.pname"

        ' dtStockBatch is used only for the sales return expiry lookup at 794.
        dtStockBatch = mpReturnDatatable(strSql5, G_DtoleCon)

        ' Wait is shown modelessly so the loops can move its bar. Application.DoEvents runs only
        ' when a section starts, not inside the row loops, so the window may not repaint during a
        ' long section.
        Wait.Show()
        ' The +1 keeps the maximum above every index the loop assigns, and keeps it at least 1
        ' when there are no rows.
        Wait.ProgressBar1.Maximum = dtParty.Rows.Count + 1
        ' Minimum is set to 0 so that Mycount, which starts at 0, is always a valid Value.
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Parties..."
        Application.DoEvents()

        Mycount = 0

        ' The file outputs of this section come only from str1 and JsonParty. DtCus1 receives a
        ' DataRow per customer but is not written to disk here.
        Dim DtCus1 As New DataTable()
        DtCus1.Columns.Add("STK_CODE")
        DtCus1.Columns.Add("CUST_CODE")
        DtCus1.Columns.Add("CUST_NAME")
        DtCus1.Columns.Add("CUST_ADD")
        DtCus1.Columns.Add("cust_add1")
        DtCus1.Columns.Add("cust_add2")
        DtCus1.Columns.Add("city")
        DtCus1.Columns.Add("state")
        DtCus1.Columns.Add("zip")
        DtCus1.Columns.Add("tel")
        DtCus1.Columns.Add("DL_Number")
        DtCus1.Columns.Add("GSTIN")
        Dim dr1 As DataRow

        Dim strheader1 As String = ""
        Dim strnew As String = ""

        ' AppendLine ends each line with the platform newline, so the header and every customer
        ' line sit on separate lines in the text file.
        Dim str1 As New StringBuilder
        str1.Clear()
        ' The header has twelve names in the same order as the twelve fields of each customer line
        ' below. A field added to one must be added to the other in the same position.
        strheader1 = "STK_CODE|CUST_CODE|CUST_NAME|CUST_ADD|CUST_ADD1|CUST_ADD2|CITY|STATE|ZIP|TEL|DL_NUMBER|GSTIN"
        str1.AppendLine(strheader1)

        Dim MCustomer_StkCode As String = ""
        Dim MCustomer_Code As String = ""
        Dim MCustomer_Name As String = ""
        Dim MCustomer_Add As String = ""
        Dim MCustomer_Add1 As String = ""
        Dim MCustomer_Add2 As String = ""
        Dim mCustomer_City As String = ""
        Dim Mcustomer_State As String = ""
        Dim mCustomer_Pincode As String = ""
        Dim mCustomer_Mob As String = ""
        Dim mCustomer_licNo1 As String = ""
        Dim mCustomer_licNo2 As String = ""

        countNew = 0
        ' countNew is the index of the last row, which triggers the closing brackets. With zero
        ' rows it is -1 and never matches.
        countNew = dtParty.Rows.Count - 1

        ' The row count is logged before the loop. The log therefore shows how many customers were
        ' expected even if the loop fails partway through.
        mpWriteToTextFile(mStr1, "Party Row:" & dtParty.Rows.Count.ToString, 1)

        While (Mycount < dtParty.Rows.Count)
            ' Mycount runs from 0 to Rows.Count - 1, which always stays below the Maximum of
            ' Rows.Count + 1 set above.
            Wait.ProgressBar1.Value = Mycount

            '2 - Details of Customer Code and Customer
            '*******************************************
            MCustomer_StkCode = BatchNo
            ' LTrim(Str(...)) removes the sign space Str adds to the numeric code.
            MCustomer_Code = LTrim(Str(dtParty.Rows(Mycount)("pcode").ToString))
            ' Mid keeps characters 1 to 30. A 40-character name loses its last 10, and a shorter
            ' name passes through unchanged.
            MCustomer_Name = Mid(dtParty.Rows(Mycount)("pname").ToString, 1, 30)
            ' IsDBNull turns a Null address into empty text, so the padding and JSON steps always
            ' get a string.
            MCustomer_Add = CStr(IIf(IsDBNull(dtParty.Rows(Mycount)("address1")), "", dtParty.Rows(Mycount)("address1").ToString()))
            If MCustomer_Add.Length > 50 Then
                MCustomer_Add = MCustomer_Add.Substring(0, 50)
            End If

            MCustomer_Add1 = CStr(IIf(IsDBNull(dtParty.Rows(Mycount)("address2")), "", dtParty.Rows(Mycount)("address2").ToString()))
            If MCustomer_Add1.Length > 50 Then
                MCustomer_Add1 = MCustomer_Add1.Substring(0, 50)
            End If

            MCustomer_Add2 = CStr(IIf(IsDBNull(dtParty.Rows(Mycount)("address3")), "", dtParty.Rows(Mycount)("address3").ToString()))
            If MCustomer_Add2.Length > 50 Then
                MCustomer_Add2 = MCustomer_Add2.Substring(0, 50)
            End If

            ' City, state, pincode and phone are not shortened. Their padded widths of 30, 30, 10
            ' and 15 are only minimum lengths in the text line.
            mCustomer_City = CStr(IIf(IsDBNull(dtParty.Rows(Mycount)("city")), "", dtParty.Rows(Mycount)("city").ToString()))
            Mcustomer_State = CStr(IIf(IsDBNull(dtParty.Rows(Mycount)("state")), "", dtParty.Rows(Mycount)("state").ToString()))
            mCustomer_Pincode = CStr(IIf(IsDBNull(dtParty.Rows(Mycount)("pincode")), "", dtParty.Rows(Mycount)("pincode").ToString()))
            mCustomer_Mob = CStr(IIf(IsDBNull(dtParty.Rows(Mycount)("phone1")), "", dtParty.Rows(Mycount)("phone1").ToString()))

            ' dlno and bstno are read without the IsDBNull test. A Null still gives empty text
            ' through ToString, so the result matches the tested fields.
            mCustomer_licNo1 = dtParty.Rows(Mycount)("dlno").ToString()
            ' bstno is the value written under the GSTIN heading in both the text line and the
            ' JSON object.
            mCustomer_licNo2 = dtParty.Rows(Mycount)("bstno").ToString()

            ' PadRight only pads. A value longer than its width is written in full and pushes the
            ' later fields right, so the pipe separators are the only reliable field delimiters.
            ' Name is cut to 30 characters and addresses to 50 before padding.
            strnew = BatchNo.PadRight(5) & "|" & MCustomer_Code.PadRight(20) & "|" & MCustomer_Name.PadRight(50) & "|" &
                        MCustomer_Add.PadRight(50) & "|" & MCustomer_Add1.PadRight(50) & "|" & MCustomer_Add2.PadRight(50) & "|" &
                        mCustomer_City.PadRight(30) & "|" & Mcustomer_State.PadRight(30) & "|" & mCustomer_Pincode.PadRight(10) & "|" &
                        mCustomer_Mob.PadRight(15) & "|" & mCustomer_licNo1.PadRight(25) & "|" & mCustomer_licNo2.PadRight(18)
            ' Customer lines are added in dtParty order, which the query sorts by party name.
            str1.AppendLine(strnew)

            dr1 = DtCus1.NewRow
            dr1("STK_CODE") = BatchNo
            dr1("CUST_CODE") = LTrim(Str(dtParty.Rows(Mycount)("pcode").ToString))
            dr1("CUST_NAME") = Mid(dtParty.Rows(Mycount)("pname").ToString, 1, 30)
            dr1("CUST_ADD") = MCustomer_Add2
            dr1("cust_add1") = MCustomer_Add2
            dr1("city") = mCustomer_City
            dr1("state") = Mcustomer_State
            dr1("zip") = mCustomer_Pincode
            dr1("tel") = mCustomer_Mob
            dr1("DL_Number") = mCustomer_licNo1
            dr1("GSTIN") = mCustomer_licNo2
            DtCus1.Rows.Add(dr1)

            ' Each JSON array is opened on the first row and closed with "]" only on the row where
            ' Mycount equals countNew. With no rows, nothing is written, and the file is empty
            ' rather than "[]".
            If Mycount = 0 Then JsonParty.Append("[")
            ' Each object is built by hand. Free-text fields pass through JsonText, while STK_CODE
            ' and CUST_CODE are inserted between quotes as they are.
            JsonParty.Append("{")
            JsonParty.Append("""STK_CODE"":""" & BatchNo & """,")
            JsonParty.Append("""CUST_CODE"":""" & MCustomer_Code & """,")
            JsonParty.Append("""CUST_NAME"":""" & JsonText(MCustomer_Name) & """,")
            JsonParty.Append("""CUST_ADD"":""" & JsonText(MCustomer_Add) & """,")
            JsonParty.Append("""CUST_ADD1"":""" & JsonText(MCustomer_Add1) & """,")
            JsonParty.Append("""CUST_ADD2"":""" & JsonText(MCustomer_Add2) & """,")
            JsonParty.Append("""CITY"":""" & JsonText(mCustomer_City) & """,")
            JsonParty.Append("""STATE"":""" & JsonText(Mcustomer_State) & """,")
            ' ZIP is written as a bare number through Val. "400 001" becomes 400001 because Val
            ' skips spaces, "012345" becomes 12345, and an empty pincode becomes 0.
            JsonParty.Append("""ZIP"":" & Val(mCustomer_Pincode) & ",")
            JsonParty.Append("""TEL"":""" & JsonText(mCustomer_Mob) & """,")
            JsonParty.Append("""DL_Number"":""" & JsonText(mCustomer_licNo1) & """,")
            JsonParty.Append("""GSTIN"":""" & JsonText(mCustomer_licNo2) & """")

            ' Only the row whose index equals countNew closes the array. Every other row ends with
            ' "},", so the objects are comma-separated with no trailing comma.
            If Mycount = countNew Then
                JsonParty.Append("}")
                JsonParty.Append("]")
            Else
                JsonParty.Append("},")
            End If

            Mycount = Mycount + 1

        End While

        ' WriteAllText with append False replaces the file. The header line is written even when
        ' there are no customers.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mTextPartyFile), str1.ToString, False)
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mJSOnPartyFile), JsonParty.ToString, False)

        '*********Product information

        strSql = ""

        strSql = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from " &
                 " (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in " &
                 " (select saledetail.pno1 from saledetail where invno in " &
                 " (select sale.invno from sale where invdate between " & SDate & " and " & EDate & "))" &
                 " where product.company in (" & mCom & ")"

        ' The bar is reset for the product section, with a Maximum one above the last index, as in
        ' the customer section.
        Wait.ProgressBar1.Maximum = dtProduct.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Products..."
        Application.DoEvents()
        Mycount = 0

        ' As with customers, DtProd1 is filled row by row, but only str2 and JsonProduct are
        ' written to the P files.
        Dim DtProd1 As New DataTable()
        DtProd1.Columns.Add("STK_CODE")
        DtProd1.Columns.Add("COMP_CODE")
        DtProd1.Columns.Add("COMP_NAME")
        DtProd1.Columns.Add("PROD_CODE")
        DtProd1.Columns.Add("PROD_NAME")
        DtProd1.Columns.Add("PACK_NAME")
        DtProd1.Columns.Add("PTS")
        DtProd1.Columns.Add("PTR")
        DtProd1.Columns.Add("MRP")
        DtProd1.Columns.Add("HSNCODE")
        DtProd1.Columns.Add("GST")
        DtProd1.Columns.Add("PRODUCT_IUC")
        Dim dr2 As DataRow
        Dim strheader2 As String = ""
        Dim strnew2 As String = ""

        Dim str2 As New StringBuilder
        str2.Clear()
        strheader2 = "STK_CODE|COMP_CODE|COMP_NAME|PROD_CODE|PROD_NAME|PACK_NAME|PTS|PTR|MRP|HSNCODE|GST|PRODUCT_IUC"
        ' The twelve header names follow the same order as the fields of strnew2 below.
        str2.AppendLine(strheader2)

        Dim MItem_Code As String = ""
        Dim MCompany_Code As String = ""
        Dim MCompany_Name As String = ""
        Dim MProduct_Code As String = ""
        Dim MProduct_Name As String = ""
        Dim MPack As String = ""
        Dim MPTS As String = ""
        Dim MPTR As String = ""
        Dim MMRP As String = ""
        Dim MHSNCode As String = ""
        Dim MGst As String = ""
        Dim MProductIUC As String = ""

        countNew = 0
        countNew = dtProduct.Rows.Count - 1

        mpWriteToTextFile(mStr1, "Product Row:" & dtProduct.Rows.Count.ToString, 1)

        While (Mycount < dtProduct.Rows.Count)

            ' MGst is a String, so this stores "0". The next statement replaces it with the tax
            ' lookup, so "0" survives only if that lookup raises an error and is skipped.
            MGst = 0

            ' A tax name with no taxplan rows makes Compute return DBNull, leaving GST as empty
            ' text, which Val turns into 0 in the JSON.
            MGst = dtBckUpAdd.Compute("sum(TotTaxPer)", "taxname='" & dtProduct.Rows(Mycount)("saletax").ToString & "'").ToString

            ' MItem_Code is the stockist code, written as STK_CODE on each product record.
            MItem_Code = BatchNo
            Mytable3_.MoveFirst()

            ' COMP_CODE in the P text and JSON comes from party.pcode, found through
            ' product.company. The DataRow copy takes product.company directly.
            MCompany_Code = dtProduct.Rows(Mycount)("pcode").ToString
            MCompany_Name = dtProduct.Rows(Mycount)("CompanyName").ToString

            ' PROD_CODE is the product's pno1 as text, the same key the S and M records use for
            ' their product code.
            MProduct_Code = dtProduct.Rows(Mycount)("PNO1").ToString
            MProduct_Name = dtProduct.Rows(Mycount)("pname").ToString

            ' Str puts a leading space before non-negative numbers, which LTrim removes. Pack
            ' sizes 10 and 15 give "10x15".
            MPack = LTrim(Str(dtProduct.Rows(Mycount)("pack1").ToString)) & "x" & LTrim(Str(dtProduct.Rows(Mycount)("pack2").ToString))

            ' PTS and MMRP go through LTrim(Str(...)), which writes the number with a period as
            ' the decimal separator and no leading space. PTR is used exactly as ToString returns
            ' it.
            MPTS = LTrim(Str(dtProduct.Rows(Mycount)("pts").ToString))

            MPTR = dtProduct.Rows(Mycount)("ptr").ToString
            MMRP = LTrim(Str(dtProduct.Rows(Mycount)("smrp").ToString))
            ' The value written as HSNCODE is the product's prodpack column. The M section reads
            ' the same column for its HSNCODE.
            MHSNCode = dtProduct.Rows(Mycount)("ProdPack").ToString

            ' product_iuc is the alias the product query gives product.iuc, so it must match that
            ' alias.
            MProductIUC = dtProduct.Rows(Mycount)("product_iuc").ToString

            ' The bar is moved after the field reads. A row whose reads fail still advances the
            ' bar.
            Wait.ProgressBar1.Value = Mycount

            ' GST is padded to 3 characters, so "12" is written as "12 ". PTS, PTR and MRP are
            ' padded to 8.
            strnew2 = MItem_Code.PadRight(5) & "|" & MCompany_Code.PadRight(20) & "|" & MCompany_Name.PadRight(50) & "|" &
                         MProduct_Code.PadRight(20) & "|" & MProduct_Name.PadRight(50) & "|" &
                         MPack.PadRight(50) & "|" & MPTS.PadRight(8) & "|" & MPTR.PadRight(8) & "|" & MMRP.PadRight(8) & "|" &
                         MHSNCode.PadRight(10) & "|" & MGst.ToString().PadRight(3) & "|" & MProductIUC.PadRight(9)

            str2.AppendLine(strnew2)

            dr2 = DtProd1.NewRow

            dr2("STK_CODE") = BatchNo
            dr2("COMP_CODE") = LTrim(Str(dtProduct.Rows(Mycount)("company").ToString))
            dr2("COMP_NAME") = dtProduct.Rows(Mycount)("CompanyName").ToString
            dr2("PROD_CODE") = LTrim(Str(dtProduct.Rows(Mycount)("pno1").ToString))

            dr2("PROD_NAME") = dtProduct.Rows(Mycount)("pname").ToString
            dr2("PACK_NAME") = LTrim(Str(dtProduct.Rows(Mycount)("pack1").ToString)) & "x" & LTrim(Str(dtProduct.Rows(Mycount)("pack2").ToString))
            dr2("PTS") = MPTS
            dr2("PTR") = MPTR
            dr2("MRP") = MMRP
            dr2("HSNCODE") = MHSNCode
            dr2("GST") = MGst
            dr2("PRODUCT_IUC") = MProductIUC
            DtProd1.Rows.Add(dr2)

            ' The P JSON follows the same open, separate and close rules as the C JSON, so it is
            ' empty when there are no products.
            If Mycount = 0 Then JsonProduct.Append("[")
            JsonProduct.Append("{")
            JsonProduct.Append("""STK_CODE"":""" & MItem_Code & """,")
            JsonProduct.Append("""COMP_CODE"":""" & MCompany_Code & """,")
            JsonProduct.Append("""COMP_NAME"":""" & JsonText(MCompany_Name) & """,")
            JsonProduct.Append("""PROD_CODE"":""" & MProduct_Code & """,")
            JsonProduct.Append("""PROD_NAME"":""" & JsonText(MProduct_Name) & """,")
            JsonProduct.Append("""PACK_NAME"":""" & MPack & """,")
            ' PTS, PTR, MRP, HSNCODE and GST become bare JSON numbers through Val. An HSN of
            ' "0401" becomes 401, and empty text becomes 0.
            JsonProduct.Append("""PTS"":" & Val(MPTS) & ",")
            JsonProduct.Append("""PTR"":" & Val(MPTR) & ",")
            JsonProduct.Append("""MRP"":" & Val(MMRP) & ",")
            JsonProduct.Append("""HSNCODE"":" & Val(MHSNCode) & ",")
            JsonProduct.Append("""GST"":" & Val(MGst) & ",")
            ' PRODUCT_IUC is quoted and kept as text, so any leading zeros in it survive in the
            ' JSON.
            JsonProduct.Append("""PRODUCT_IUC"":""" & MProductIUC & """")

            If Mycount = countNew Then
                JsonProduct.Append("}")
                JsonProduct.Append("]")
            Else
                JsonProduct.Append("},")
            End If
            Mycount = Mycount + 1

        End While

        ' Both P files replace any earlier copies.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mTextProduct), str2.ToString, False)
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mJSONProduct), JsonProduct.ToString, False)
        '*****************************************************************************************

        Wait.ProgressBar1.Maximum = dtSale.Rows.Count + 1
        ' The bar is reset for sales, with a Maximum one above the last index of dtSale.
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales..."
        Application.DoEvents()
        Mycount = 0

        Dim Party_Code As String = ""
        Dim Batch_Num As String = ""

        ' DtSale1 receives a row per sale line, but the S outputs come only from str3 and
        ' JsonSale.
        Dim DtSale1 As New DataTable()
        DtSale1.Columns.Add("STK_CODE")
        DtSale1.Columns.Add("CUST_CODE")
        DtSale1.Columns.Add("PROD_CODE")
        DtSale1.Columns.Add("TRAN_DATE")
        DtSale1.Columns.Add("INV_NUM")
        DtSale1.Columns.Add("BATCH_NUM")
        DtSale1.Columns.Add("EXP_DATE")
        DtSale1.Columns.Add("QTY")
        DtSale1.Columns.Add("FREE_UNITS")
        DtSale1.Columns.Add("DISCOUNTS")
        DtSale1.Columns.Add("SALE_PRICE")
        DtSale1.Columns.Add("GST")
        DtSale1.Columns.Add("TRAN_TYPE")
        Dim dr3 As DataRow

        Dim stheader3 As String = ""
        Dim snew3 As String = ""

        Dim str3 As New StringBuilder
        str3.Clear()
        stheader3 = "STK_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"
        ' The header is ended with an explicit vbCrLf, and each row is ended by AppendLine, so
        ' every record sits on its own line.
        str3.Append(stheader3)
        str3.Append(vbCrLf)

        Dim Stockist_Code As String = ""
        Dim Product_Item_Code As String
        Dim TranDate As String = ""
        Dim Inv_No As String = ""
        Dim EXP_DATE As String = ""
        Dim Qty As String = ""
        Dim free_QTY As String = ""
        Dim discounts As String = ""
        Dim Sale_Price As String = ""
        Dim GST As String = ""
        Dim Tran_Type As String
        Party_Code = ""
        Product_Item_Code = ""
        Batch_Num = ""
        Tran_Type = ""

        countNew = 0
        ' countNew is the last sale index. It decides where the sales part of the S JSON stops,
        ' not where the array closes.
        countNew = dtSale.Rows.Count - 1

        ' The sale row count is logged before the loop, in the same way as the other sections.
        mpWriteToTextFile(mStr1, "Sale Row:" & dtSale.Rows.Count.ToString, 1)

        While (Mycount < dtSale.Rows.Count)
            Wait.ProgressBar1.Value = Mycount
            '2 - Details of sale Data
            '*************************
            Stockist_Code = BatchNo
            ' CUST_CODE is sale.pcode without its sign space, the same value written as CUST_CODE
            ' in the C file, so the two files can be matched on it.
            Party_Code = LTrim(Str(dtSale.Rows(Mycount)("pcode").ToString))
            ' PROD_CODE is pno1 without its sign space, matching PROD_CODE in the P file.
            Product_Item_Code = LTrim(Str(dtSale.Rows(Mycount)("pNO1").ToString))
            ' Sale dates are dd/MM/yy, eight characters, filling their PadRight(8) field. Return
            ' dates at 790 and the M file dates at 931 use dd/MM/yyyy, which is ten characters.
            TranDate = If(IsDBNull(dtSale.Rows(Mycount)("invdate")), "", Format(dtSale.Rows(Mycount)("invdate"), "dd/MM/yy"))
            ' INV_NUM is the sale invoice number as stored, with no trimming or padding beyond the
            ' text field width.
            Inv_No = dtSale.Rows(Mycount)("invno").ToString
            ' Because the query requires saledetail.batchno to equal stock.batchno, this batch
            ' number is also the stock batch whose expiry is read below.
            Batch_Num = dtSale.Rows(Mycount)("batchno").ToString

            If Not IsDBNull(dtSale.Rows(Mycount)("expiryDate")) Then
                ' Expiry is written as MM/yyyy, seven characters, and left empty when the batch
                ' has no expiry.
                EXP_DATE = Format(dtSale.Rows(Mycount)("expiryDate"), "MM/yyyy")
            Else
                EXP_DATE = ""
            End If

            ' GST starts as "0" and is replaced by the summed percentage of the tax name stored in
            ' the line's taxper column. A line whose tax name groups rows of 6 and 6 gets "12".
            GST = 0
            GST = dtBckUpAdd.Compute("sum(TotTaxPer)", "taxname='" & dtSale.Rows(Mycount)("taxper").ToString & "'").ToString

            ' Quantities, discount and rate are kept as text for the pipe file and turned into
            ' numbers with Val only for the JSON, where empty text becomes 0.
            Qty = dtSale.Rows(Mycount)("quantity").ToString

            free_QTY = dtSale.Rows(Mycount)("freequantity").ToString
            discounts = dtSale.Rows(Mycount)("discountper").ToString
            Sale_Price = dtSale.Rows(Mycount)("rate").ToString
            ' SO marks sale records. Return records carry SR, and both kinds share the S text and
            ' JSON outputs.
            Tran_Type = "SO"

            ' The S line has thirteen fields matching the header. Codes, invoice and batch are
            ' padded to 20, quantities to 10, discount to 6, rate to 8, GST to 5 and type to 2.
            snew3 = Stockist_Code.PadRight(5) & "|" & Party_Code.PadRight(20) & "|" & Product_Item_Code.PadRight(20) & "|" & TranDate.PadRight(8) & "|" & Inv_No.PadRight(20) & "|" & Batch_Num.PadRight(20) & "|" _
                       & EXP_DATE.PadRight(8) & "|" & Qty.PadRight(10) & "|" & free_QTY.PadRight(10) & "|" & discounts.PadRight(6) & "|" & Sale_Price.PadRight(8) & "|" & GST.PadRight(5) & "|" & Tran_Type.PadRight(2)
            str3.AppendLine(snew3)

            dr3 = DtSale1.NewRow

            dr3("STK_CODE") = BatchNo
            dr3("STK_CODE") = Party_Code
            dr3("PROD_CODE") = Product_Item_Code
            dr3("TRAN_DATE") = TranDate
            dr3("INV_NUM") = Inv_No
            dr3("BATCH_NUM") = Batch_Num
            dr3("EXP_DATE") = EXP_DATE
            dr3("QTY") = Qty
            dr3("FREE_UNITS") = free_QTY

            dr3("DISCOUNTS") = discounts
            dr3("SALE_PRICE") = Sale_Price
            dr3("GST") = GST
            dr3("TRAN_TYPE") = Tran_Type
            DtSale1.Rows.Add(dr3)

            ' The sales array is left open here and not closed after its last record. The returns
            ' loop and the block at 861 complete it, so both kinds of record end up in one S JSON
            ' array.
            If Mycount = 0 Then JsonSale.Append("[")
            ' Each sale object follows the header's field order, with the codes, date, invoice,
            ' batch and expiry quoted and the quantities and rates bare.
            JsonSale.Append("{")
            JsonSale.Append("""STK_CODE"":""" & Stockist_Code & """,")
            JsonSale.Append("""CUST_CODE"":""" & Party_Code & """,")
            JsonSale.Append("""PROD_CODE"":""" & Product_Item_Code & """,")
            JsonSale.Append("""TRAN_DATE"":""" & TranDate & """,")
            JsonSale.Append("""INV_NUM"":""" & Inv_No & """,")
            JsonSale.Append("""BATCH_NUM"":""" & Batch_Num & """,")
            JsonSale.Append("""EXP_DATE"":""" & EXP_DATE & """,")
            ' QTY, FREE_UNITS, DISCOUNTS, SALE_PRICE and GST are bare numbers through Val, so "10"
            ' becomes 10 and empty text becomes 0.
            JsonSale.Append("""QTY"":" & Val(Qty) & ",")
            JsonSale.Append("""FREE_UNITS"":" & Val(free_QTY) & ",")
            JsonSale.Append("""DISCOUNTS"":" & Val(discounts) & ",")
            JsonSale.Append("""SALE_PRICE"":" & Val(Sale_Price) & ",")
            JsonSale.Append("""GST"":" & Val(GST) & ",")
            JsonSale.Append("""TRAN_TYPE"":""" & Tran_Type & """")

            ' The last sale object ends with "}" and no comma. The separator before any return
            ' records is added by the returns loop.
            If Mycount = countNew Then
                JsonSale.Append("}")
            Else
                JsonSale.Append("},")
            End If

            Mycount = Mycount + 1
        End While
        ' The S text file is cleared again just before the sales lines are written, so it holds
        ' only this run's header and sales when the returns are appended.
        If System.IO.File.Exists(WArea & "\" & mTextSale) Then
            System.IO.File.Delete(WArea & "\" & mTextSale)
        End If
        ' Append False makes this the write that creates the S text file. It must stay ahead of
        ' the append that adds returns.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mTextSale), _
                                            str3.ToString, False)
        Application.DoEvents()

        ' The bar is reset for returns, with a Maximum one above the last index of dtSaleRet.
        Wait.ProgressBar1.Maximum = dtSaleRet.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting Sales Return..."
        Application.DoEvents()
        Mycount = 0

        ' snwdata holds one formatted line at a time. It is reused here for return lines and later
        ' for the stock statement T lines.
        Dim snwdata As String = ""
        ' str3SR holds return lines only, with no header, because they are appended beneath the
        ' header already in the S text file.
        Dim str3SR As New StringBuilder
        str3SR.Clear()

        Dim stStockist_Code_SR As String = ""
        Dim stPart_Code_SR As String = ""
        Dim stProduct_Code_SR As String = ""
        Dim stTran_Date_SR As String = ""
        Dim stINV_Num_SR As String = ""
        Dim stBatch_Num_SR As String = ""
        Dim stExp_Date_SR As String = ""
        Dim stQuantity_Sale_SR As String = ""
        Dim stQuantity_Free_Sale_SR As String = ""
        Dim stDiscounts_SR As String = ""
        Dim stSale_price_SR As String = ""
        Dim stGst_SR As String = ""
        Dim stTran_Type_SR As String = ""

        countNew = 0
        ' countNew is the last return index, so the final return object ends without a comma.
        countNew = dtSaleRet.Rows.Count - 1
        mpWriteToTextFile(mStr1, "Sales Return Row: " & dtSaleRet.Rows.Count.ToString, 1)

        ' ProdtQty holds the sale invoice number taken from the return's RetInvno, not a quantity.
        Dim ProdtQty As String
        Dim findExpiry() As DataRow
        Dim MStkID As String
        Dim FindExpiryD1 As Date
        Dim FindExpiryD2 As Date

        While (Mycount < dtSaleRet.Rows.Count)
            Wait.ProgressBar1.Value = Mycount
            ' An ADO Find searches from the current record, so MoveFirst must come first for the
            ' forward search to cover the whole recordset. When nothing matches, the recordset is
            ' left at EOF.
            Mytable8_.MoveFirst()
            ' Val makes the criterion numeric, so a pno1 stored as "0012" is searched as 12.
            Mytable8_.Find("pno1=" & Val(dtSaleRet.Rows(Mycount)("pNO1").ToString), 0, ADODB.SearchDirectionEnum.adSearchForward)

            ' Return records carry the same stockist code as sales in their STK_CODE field.
            stStockist_Code_SR = BatchNo

            ' The value is upper-cased first because Replace matches case exactly. "sale-123" and
            ' "SALE-123" both become "123", while a value without the prefix passes through
            ' unchanged.
            ProdtQty = Replace(dtSaleRet.Rows(Mycount)("RetInvno").ToString.ToUpper, "SALE-", "")

            ' Customer and date come from the sale invoice named by RetInvno, less a "SALE-"
            ' prefix; empty when there is none or it is not in the sale table.
            Mytable5_.MoveFirst()
            ' Single quotes are doubled so an invoice number containing one still forms a valid
            ' Find criterion. MoveFirst above makes the search start at the first sale.
            Mytable5_.Find("invno='" & ProdtQty.Replace("'", "''") & "'")
            ' Both tests are required. An empty invoice number gives an empty customer code even
            ' if Find stopped on a record, and EOF means no sale matched.
            If ProdtQty <> "" And Not Mytable5_.EOF Then
                stPart_Code_SR = LTrim(Str(Mytable5_.Fields("pcode").Value))
            Else
                stPart_Code_SR = ""
            End If

            ' This product code is also used unquoted in the expiry filter below, so it has to be
            ' numeric text.
            stProduct_Code_SR = LTrim(Str(dtSaleRet.Rows(Mycount)("pNO1").ToString))
            ' The return's date is the original sale's invoice date in dd/MM/yy form, not the
            ' credit note's date. It is empty when the search reached EOF.
            stTran_Date_SR = If(Mytable5_.EOF, "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
            ' INV_NUM on a return is the credit note number, so returns are identified by creditno
            ' while dated by the sale they refer to.
            stINV_Num_SR = dtSaleRet.Rows(Mycount)("creditno").ToString
            stBatch_Num_SR = dtSaleRet.Rows(Mycount)("batchno").ToString
            stExp_Date_SR = ""
            ' Expiry is looked up in dtStockBatch by product and batch. When several rows match
            ' with different rates, only the first is used. With no match the expiry stays empty.
            findExpiry = dtStockBatch.Select("pno1=" & stProduct_Code_SR.ToString & " and batchno='" & stBatch_Num_SR.Replace("'", "''") & "'")
            ' Expiry is filled only when dtStockBatch has a matching product and batch. A Null
            ' expdate on the first match also leaves it empty.
            If findExpiry.Length > 0 Then
                If IsDBNull(findExpiry(0)("expdate")) Then
                    stExp_Date_SR = ""
                Else
                    ' Both dates are cleared before each use, so the values from an earlier row
                    ' cannot carry over into this calculation.
                    FindExpiryD1 = Nothing
                    FindExpiryD2 = Nothing

                    FindExpiryD2 = findExpiry(0)("expdate")
                    ' The expiry is moved to the last day of its month, but only month and year
                    ' reach the output, so the day has no effect on the text or JSON.
                    FindExpiryD1 = New DateTime(FindExpiryD2.Year, FindExpiryD2.Month, DateTime.DaysInMonth(FindExpiryD2.Year, FindExpiryD2.Month))
                    stExp_Date_SR = Format(FindExpiryD1, "MM/yyyy")
                End If
            End If

            ' The credit line's column names differ from the sale line's: free quantity is
            ' quantityfree and rate is rate1.
            stQuantity_Sale_SR = dtSaleRet.Rows(Mycount)("quantity").ToString
            stQuantity_Free_Sale_SR = dtSaleRet.Rows(Mycount)("quantityfree").ToString
            stDiscounts_SR = dtSaleRet.Rows(Mycount)("discountper").ToString
            stSale_price_SR = dtSaleRet.Rows(Mycount)("rate1").ToString
            ' stGst_SR starts as "0" and is replaced by the summed percentage of the line's
            ' taxtype, matched by tax name in the same way as sales.
            stGst_SR = 0
            stGst_SR = dtBckUpAdd.Compute("sum(TotTaxPer)", "taxname='" & dtSaleRet.Rows(Mycount)("taxtype").ToString & "'").ToString

            ' SR marks return records in both the text file and the JSON.
            stTran_Type_SR = "SR"
            MStkID = ""
            ' The return line uses the same thirteen fields and widths as a sale line, so sales
            ' and returns share one layout under one header.
            snwdata = stStockist_Code_SR.PadRight(5) & "|" & stPart_Code_SR.PadRight(20) & "|" &
                                                        stProduct_Code_SR.PadRight(20) & "|" & stTran_Date_SR.PadRight(8) & "|" &
                                                        stINV_Num_SR.PadRight(20) & "|" & stBatch_Num_SR.PadRight(20) & "|" &
                                                        stExp_Date_SR.PadRight(8) & "|" &
                                                         stQuantity_Sale_SR.PadRight(10) & "|" & stQuantity_Free_Sale_SR.PadRight(10) & "|" &
                                                        stDiscounts_SR.PadRight(6) & "|" & stSale_price_SR.PadRight(8) & "|" & stGst_SR.PadRight(5) & "|" & stTran_Type_SR.PadRight(2)

            str3SR.AppendLine(snwdata)

            ' If sales records exist, the returns continue the same array after a comma. Otherwise
            ' the returns open the array themselves.
            If Mycount = 0 Then
                ' JsonSale is non-empty whenever at least one sale was written, because the first
                ' sale appends "[". That is why its length decides between a separating comma and
                ' a fresh opening bracket.
                If JsonSale.Length > 0 Then
                    JsonSaleReturn.Append(",")
                Else
                    JsonSaleReturn.Append("[")
                End If

            End If
            ' Return objects use the same keys and the same quoting as sale objects, so one reader
            ' can parse the whole combined array.
            JsonSaleReturn.Append("{")
            JsonSaleReturn.Append("""STK_CODE"":""" & stStockist_Code_SR & """,")
            JsonSaleReturn.Append("""CUST_CODE"":""" & stPart_Code_SR & """,")
            JsonSaleReturn.Append("""PROD_CODE"":""" & stProduct_Code_SR & """,")
            JsonSaleReturn.Append("""TRAN_DATE"":""" & stTran_Date_SR & """,")
            JsonSaleReturn.Append("""INV_NUM"":""" & stINV_Num_SR & """,")
            JsonSaleReturn.Append("""BATCH_NUM"":""" & stBatch_Num_SR & """,")
            JsonSaleReturn.Append("""EXP_DATE"":""" & stExp_Date_SR & """,")
            JsonSaleReturn.Append("""QTY"":" & Val(stQuantity_Sale_SR) & ",")
            JsonSaleReturn.Append("""FREE_UNITS"":" & Val(stQuantity_Free_Sale_SR) & ",")
            JsonSaleReturn.Append("""DISCOUNTS"":" & Val(stDiscounts_SR) & ",")
            JsonSaleReturn.Append("""SALE_PRICE"":" & Val(stSale_price_SR) & ",")
            JsonSaleReturn.Append("""GST"":" & Val(stGst_SR) & ",")
            JsonSaleReturn.Append("""TRAN_TYPE"":""" & stTran_Type_SR & """")

            ' The last return ends with "}" only. The closing "]" is added after the loop, once it
            ' is known that returns exist.
            If Mycount = countNew Then
                JsonSaleReturn.Append("}")
            Else
                JsonSaleReturn.Append("},")
            End If

            Mycount = Mycount + 1
        End While

        ' Returns are appended to the S text file written at 736, under its single header line.
        ' The sales write must therefore come first.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mTextSale), _
                                           str3SR.ToString, True)

        ' The sales part is written first and the returns part appended, producing one array:
        ' sales records, then return records, then "]".
        If JsonSaleReturn.Length > 0 Then
            ' The closing bracket is added to the returns part. Writing the sales part with False
            ' and then the returns with True then yields one complete array in the file.
            JsonSaleReturn.Append("]")
            My.Computer.FileSystem.WriteAllText((WArea & "\" & mJSONSale), _
                                                   JsonSale.ToString, False)
            My.Computer.FileSystem.WriteAllText((WArea & "\" & mJSONSale), _
                                                    JsonSaleReturn.ToString, True)
        Else
            ' With neither sales nor returns, the S JSON becomes "[]". The C, P and M JSON files
            ' are instead left empty when they have no rows.
            If JsonSale.Length = 0 Then JsonSale.Append("[")
            JsonSale.Append("]")
            My.Computer.FileSystem.WriteAllText((WArea & "\" & mJSONSale), _
                                                   JsonSale.ToString, False)

        End If

        ' The M section walks dtSale again, so it has exactly one M record for each sale record in
        ' the S file, and none for returns.
        Wait.ProgressBar1.Maximum = dtSale.Rows.Count + 1
        Wait.ProgressBar1.Minimum = 0
        Wait.Command1.Text = "Inserting M Sales..."
        Application.DoEvents()
        Mycount = 0

        Dim MStockist_Code As String = ""
        Dim mINV_Date As String = ""
        Dim msProduct_Code As String = ""
        Dim msProduct_Name As String = ""
        Dim mPackine As String = ""
        Dim msCompany_Name As String = ""
        Dim msCompany_Code As String = ""
        Dim MBatch_Num As String = ""
        Dim MEXP_DATE As String = ""
        Dim msPTS As String = ""
        Dim msPTR As String = ""
        Dim msMRP As String = ""
        Dim MHSCODE As String = ""
        Dim msGst As String = ""

        ' SaleDtCC receives a row per M record, but the M outputs come only from str4 and
        ' jsonMSale.
        Dim SaleDtCC As New DataTable()
        SaleDtCC.Columns.Add("STK_CODE")
        SaleDtCC.Columns.Add("inv_date")
        SaleDtCC.Columns.Add("prod_CODE")
        SaleDtCC.Columns.Add("prod_name")
        SaleDtCC.Columns.Add("pack_size")
        SaleDtCC.Columns.Add("comp_name")
        SaleDtCC.Columns.Add("comp_code")
        SaleDtCC.Columns.Add("BatchNum")
        SaleDtCC.Columns.Add("exp_date")
        SaleDtCC.Columns.Add("pts")
        SaleDtCC.Columns.Add("ptr")
        SaleDtCC.Columns.Add("mrp")
        SaleDtCC.Columns.Add("HSNCODE")
        SaleDtCC.Columns.Add("GST")
        Dim dr4 As DataRow

        Dim stheader4 As String = ""
        Dim snew4 As String = ""
        Dim str4 As New StringBuilder
        str4.Clear()
        ' The fourteen header names follow the field order of snew4 below.
        stheader4 = "STK_CODE|inv_date|prod_CODE|prod_name|pack_size|comp_name|comp_code|BatchNum|EXP_DATE|pts|PTR|MRP|HSNCODE|GST"
        str4.AppendLine(stheader4)

        countNew = 0
        ' countNew is the last index of dtSale, the same table walked here.
        countNew = dtSale.Rows.Count - 1

        mpWriteToTextFile(mStr1, "M Sales Row:" & dtSale.Rows.Count.ToString, 1)

        While (Mycount < dtSale.Rows.Count)

            Wait.ProgressBar1.Value = Mycount

            '2 - Details of Item Data
            '*************************
            MStockist_Code = BatchNo
            ' The M file writes the invoice date as dd/MM/yyyy, while the S file writes it as
            ' dd/MM/yy.
            mINV_Date = Format(dtSale.Rows(Mycount)("invdate"), "dd/MM/yyyy")
            ' prod_CODE is pno1 without its sign space, the same code the P and S files use.
            msProduct_Code = LTrim(Str(dtSale.Rows(Mycount)("pNO1").ToString))
            msProduct_Name = dtSale.Rows(Mycount)("PrdName").ToString

            ' The M file joins pack sizes with an upper-case X, while the P file uses a lower-case
            ' x.
            mPackine = LTrim(Str(dtSale.Rows(Mycount)("pack1").ToString)) & "X" & LTrim(Str(dtSale.Rows(Mycount)("pack2").ToString))
            ' DataRow column lookups ignore case, so "companyname" and "companycode" find the
            ' CompanyName and companyCode aliases of the sale query.
            msCompany_Name = dtSale.Rows(Mycount)("companyname").ToString
            msCompany_Code = dtSale.Rows(Mycount)("companycode").ToString
            ' The batch is the sale line's batchno, which the query has already matched to the
            ' stock batch.
            MBatch_Num = dtSale.Rows(Mycount)("batchno").ToString

            If Not IsDBNull(dtSale.Rows(Mycount)("expiryDate")) Then
                MEXP_DATE = Format(dtSale.Rows(Mycount)("expiryDate"), "MM/yyyy")
            Else
                MEXP_DATE = ""
            End If

            ' In the M file, pts is the batch's purchase rate and PTR the invoice line rate. In
            ' the P file the same names come from stock.salerate and stock.traderate.
            msPTS = dtSale.Rows(Mycount)("purchaserate").ToString()
            msPTR = dtSale.Rows(Mycount)("rate").ToString()
            ' The sale query takes only purchaserate and expdate from stock, so mrp here is read
            ' from the sale line's own columns.
            msMRP = dtSale.Rows(Mycount)("mrp").ToString()

            msGst = 0
            ' msGst is filled the same way as the sale GST: "0" first, then the summed percentage
            ' for the line's taxper tax name.
            msGst = dtBckUpAdd.Compute("sum(TotTaxPer)", "taxname='" & dtSale.Rows(Mycount)("taxper").ToString & "'").ToString

            ' HSNCODE is product.prodpack, the same column the P file uses.
            MHSCODE = dtSale.Rows(Mycount)("prodpack").ToString()
            ' The M line pads the product and company codes to 10, against 20 in the P and S
            ' files. Dates, batch and rates are padded to 8, 20 and 8.
            snew4 = MStockist_Code.PadRight(5) & "|" & mINV_Date.PadRight(8) & "|" & msProduct_Code.PadRight(10) &
                        "|" & msProduct_Name.PadRight(50) & "|" & mPackine.PadRight(50) &
                        "|" & msCompany_Name.PadRight(50) & "|" & msCompany_Code.PadRight(10) & "|" & MBatch_Num.PadRight(20) & "|" & MEXP_DATE.PadRight(8) _
                        & "|" & msPTS.PadRight(8) & "|" & msPTR.PadRight(8) & "|" & msMRP.PadRight(8) _
                        & "|" & MHSCODE.PadRight(10) & "|" & msGst.PadRight(3)
            str4.AppendLine(snew4)

            dr4 = SaleDtCC.NewRow
            dr4("STK_CODE") = MStockist_Code
            dr4("inv_date") = mINV_Date
            dr4("prod_CODE") = msProduct_Code
            dr4("prod_name") = msProduct_Name
            dr4("pack_size") = mPackine
            dr4("comp_name") = msCompany_Name
            dr4("comp_code") = msCompany_Code
            dr4("BatchNum") = MBatch_Num
            dr4("exp_date") = MEXP_DATE
            dr4("pts") = msPTS
            dr4("PTR") = msPTR
            dr4("MRP") = msMRP
            dr4("HSNCODE") = MHSCODE
            dr4("GST") = msGst
            SaleDtCC.Rows.Add(dr4)
            ' The M JSON follows the same open, separate and close rules as the C and P JSON, so
            ' it is empty when there are no sales.
            If Mycount = 0 Then jsonMSale.Append("[")
            jsonMSale.Append("{")
            jsonMSale.Append("""STK_CODE"":""" & MStockist_Code & """,")
            jsonMSale.Append("""inv_date"":""" & mINV_Date & """,")
            jsonMSale.Append("""prod_CODE"":""" & msProduct_Code & """,")
            jsonMSale.Append("""prod_name"":""" & JsonText(msProduct_Name) & """,")
            jsonMSale.Append("""pack_size"":""" & mPackine & """,")
            jsonMSale.Append("""comp_name"":""" & JsonText(msCompany_Name) & """,")
            jsonMSale.Append("""comp_code"":""" & msCompany_Code & """,")
            jsonMSale.Append("""BatchNum"":""" & MBatch_Num & """,")
            jsonMSale.Append("""EXP_DATE"":""" & MEXP_DATE & """,")
            ' Rates, HSNCODE and GST become bare numbers through Val, so text such as "0401" loses
            ' its leading zero.
            jsonMSale.Append("""pts"":" & Val(msPTS) & ",")
            jsonMSale.Append("""PTR"":" & Val(msPTR) & ",")
            jsonMSale.Append("""MRP"":" & Val(msMRP) & ",")
            jsonMSale.Append("""HSNCODE"":" & Val(MHSCODE) & ",")
            jsonMSale.Append("""GST"":" & Val(msGst))
            If Mycount = countNew Then
                jsonMSale.Append("}")
                jsonMSale.Append("]")
            Else
                jsonMSale.Append("},")
            End If
            Mycount = Mycount + 1
        End While
        ' Both M files replace any earlier copies.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & mTextMSale, _
                                    str4.ToString, False)
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mJSONMSale), _
                                   jsonMSale.ToString, False)

        Dim strQSas As String = ""
        Dim strQSale As String = ""
        Dim strQPurchase As String = ""
        Dim strQCredit As String = ""
        Dim strQDebit As String = ""
        ' sas2 gathers progress markers and one timestamp per T row for the timing log. None of it
        ' goes into the Sas outputs.
        Dim sas2 As New StringBuilder

        ' The opening branch has no movement table. It lists every batch in prodstockopening for
        ' the chosen manufacturers.
        Dim strQOpening As String = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "WHERE STOCK.batchno=prodstockopening.batchno and party.pcode in (" & mCom & ")"
        ' Each movement branch right-joins product and then requires the detail line's batch to
        ' equal a stock batch of that product. The result is one row for each moved product and
        ' batch, carrying that stock row's rates and expiry.
        strQSale = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((saledetail left join sale on sale.invno=saledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALEDETAIL.PNO1) LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  " &
                  "where STOCK.batchno=SALEDETAIL.batchno and SALEDETAIL.quantity<>0 and party.pcode in (" & mCom & ") "
        ' Purchase, transfer-in and challan branches test qtybilled for a non-zero amount, while
        ' the other movement branches test quantity.
        strQPurchase = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((purchasedetail left join purchase on purchase.sno=purchasedetail.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "WHERE STOCK.batchno=PURCHASEDETAIL.batchno and PURCHASEDETAIL.qtybilled<>0 and party.pcode in (" & mCom & ") "
        ' The credit, debit and return-type branches also require status 'F'. This is the same
        ' status that the debit and credit quantity lookups further down require.
        strQCredit = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where STOCK.batchno=creditdetail.batchno and  creditdetail.status='F' and creditdetail.quantity<>0 and party.pcode in (" & mCom & ") "
        strQDebit = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where STOCK.batchno=DEBitdetail.batchno and debitdetail.status='F' and DEBitdetail.quantity<>0 and party.pcode in (" & mCom & ") "
        ' Every branch ends with party.pcode in (...). A manufacturer code without a party row
        ' therefore yields no batches here, even though product.company holds it.
        Dim strQTransIn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where  STOCK.batchno=TRANSFERINDETAIL.batchno and TRANSFERINDETAIL.qtybilled<>0 and party.pcode in (" & mCom & ")  "
        Dim strQSurplus As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where STOCK.batchno=SURPLUSDETAIL.batchno and SURPLUSDETAIL.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQTransOut As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where STOCK.batchno=TRANSFEROUTDETAIL.batchno and TRANSFEROUTDETAIL.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQSample As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((sampledetail left join sample on sample.invno=sampledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where STOCK.batchno=SAMPLEDETAIL.batchno and SAMPLEDETAIL.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQShortage As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  " &
                  "where STOCK.batchno=SHORTAGEDETAIL.batchno and SHORTAGEDETAIL.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQBreakage As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  " &
                  "where STOCK.batchno=breakagedetail.batchno and breakagedetail.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQHold As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((holddetail left join hold on hold.invno=holddetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  " &
                  "where STOCK.batchno=holddetail.batchno and holddetail.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQChallan As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((challandetail left join challan on challandetail.sno=challan.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  " &
                  "where STOCK.batchno=CHALLANDETAIL.batchno and CHALLANDETAIL.qtybilled<>0 and party.pcode in (" & mCom & ") "
        Dim strQSaleRet As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where SALESRETURNDETAIL.status='F' and STOCK.batchno=SALESRETURNDETAIL.batchno and SALESRETURNDETAIL.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQTOutRet As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where TOUTRETURNDETAIL.status='F' and STOCK.batchno=TOUTRETURNDETAIL.batchno and TOUTRETURNDETAIL.quantity<>0  and party.pcode in (" & mCom & ") "
        Dim strQRelease As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((releasedetail left join release on release.invno=releasedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where STOCK.batchno=RELEASEDETAIL.batchno and RELEASEDETAIL.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQReplaceIn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where REPLACEINDETAIL.status='F' and STOCK.batchno=REPLACEINDETAIL.batchno and REPLACEINDETAIL.quantity<>0 and party.pcode in (" & mCom & ") "
        ' Pack and pack-return lines count only where convert is false. Every other branch has no
        ' such condition.
        Dim strQPack As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate  " &
                  "from (((packdetail left join pack on packdetail.invno=pack.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  " &
                  "where convert=false and STOCK.batchno=packdetail.batchno and packdetail.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQReplaceOut As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where STOCK.batchno=replaceoutdetail.batchno and replaceoutdetail.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQTinRet As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where TinReturnDetail.status='F' and STOCK.batchno=TinReturnDetail.batchno  and TinReturnDetail.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQPurRet As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate  " &
                  "from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where PurReturnDetail.status='F' and STOCK.batchno=PurReturnDetail.batchno and PurReturnDetail.quantity<>0 and party.pcode in (" & mCom & ") "
        Dim strQPackRet As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate " &
                  "from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode " &
                  "where packreturndetail.status='F' and convert=false and STOCK.batchno=packreturndetail.batchno and packreturndetail.quantity<>0 and party.pcode in (" & mCom & ") "

        ' UNION (not UNION ALL) collapses identical rows, so each product/batch/rate combination
        ' gets one T line however many movement types touch it. Every branch must keep the same
        ' column list in the same order for the union to run. None of the branches filters by
        ' date, so a batch with any recorded movement for the chosen manufacturers gets a line,
        ' even when all its figures for the period are zero.
        strQSas = strQSale & " union " & strQPurchase & " union " & strQCredit & " union " & strQDebit & " union " & strQTransIn &
                  " union " & strQTransOut & " union " & strQSurplus & " union " & strQBreakage & " union " & strQShortage &
                  " union " & strQSample & " union " & strQHold & " union " & strQChallan & " union " & strQSaleRet &
                  " union " & strQTOutRet & " union " & strQRelease & " union " & strQReplaceIn & " union " & strQPack &
                  " union " & strQReplaceOut & " union " & strQTinRet & " union " & strQPurRet & " union " & strQPackRet &
                  " union " & strQOpening

        ' dtTrans drives the stock statement: the loop below writes one T line and one transaction
        ' object per row.
        dtTrans = mpReturnDatatable(strQSas, G_DtoleCon)

        ' The markers in sas2 show in the timing log which stage was reached before the per-row
        ' timestamps begin.
        sas2.Append("mytemp6 COMPLETED" & vbCrLf)

        Wait.Command1.Text = "Inserting Sales And Stock..."

        Wait.Command1.Text = "Inserting Sales And Stock Header..."
        ' DoEvents lets the Wait window show the header label before the stock queries run.
        Application.DoEvents()
        Mycount = 0

        '*************************************HEADER******************************************************
        Dim pRecord_Type As String
        Dim pDocument_Version_Num As String
        Dim pStockist_Code As String
        Dim pSS_Gen_Date As String
        Dim pPeriod_Start_Date As String
        Dim pPeriod_End_Date As String
        Dim pSource_ID As String
        Dim pCreated_Date As String
        Dim pCreated_Time As String

        Dim sSalesandStock As New StringBuilder
        sSalesandStock.Clear()

        pRecord_Type = "RECORD_TYPE|DOCUMENT_VERSION|SUPPLIEER_CODE|SS_GEN_DATE|PERIOD_START_DATE|PERIOD_END_DATE|SOURCE_ID|CREATED_DATE|CREATED_TIME"
        pRecord_Type = ""
        pDocument_Version_Num = ""
        pStockist_Code = ""
        pSS_Gen_Date = ""
        pPeriod_Start_Date = ""
        pPeriod_End_Date = ""
        pSource_ID = ""
        pCreated_Date = ""
        pCreated_Time = ""

        ' The header record is "H", followed by the fixed document version "1.1" and the stockist
        ' code.
        pRecord_Type = "H"
        pDocument_Version_Num = "1.1"
        pStockist_Code = BatchNo
        ' SS_GEN_DATE and CREATED_DATE both come from the current clock as eight-digit ddMMyyyy.
        pSS_Gen_Date = Format(Now(), "ddMMyyyy")
        Dim StrTdate As String
        StrTdate = ""
        ' The period start is the first day of cdt1's month. Because cdt1 is the day before
        ' yearfrom, a year starting 1 April gives 01/03 of the same calendar year, formatted as
        ' 0103yyyy. CDate reads StrTdate day-first only when the system date format is day-first.
        StrTdate = "01" + "/" + Format(cdt1, "MM/yyyy")
        pPeriod_Start_Date = Format(CDate(StrTdate), "ddMMyyyy")
        ' The period end is cdt2 itself, the day after yearto, so a year ending 31 March gives
        ' 0104yyyy.
        pPeriod_End_Date = Format(cdt2, "ddMMyyyy")

        ' SOURCE_ID is a fixed value written in the same form in the text header and the JSON
        ' header.
        pSource_ID = "0020"
        pCreated_Date = Format(Now(), "ddMMyyyy")
        ' CREATED_TIME is the 24-hour clock as six digits, padded to 8 in the text line.
        pCreated_Time = Format(Now(), "HHmmss")

        Wait.ProgressBar1.Maximum = (dtTrans.Rows.Count) + 1
        Wait.ProgressBar1.Minimum = 0
        ' Setting Value to Maximum shows a full bar while the header is prepared.
        Wait.ProgressBar1.Value = (dtTrans.Rows.Count) + 1

        ' pDocument_Version_Num is reused to hold the whole H line. Nine fields are joined by
        ' pipes, with the stockist code padded to 5 and each date padded to 8.
        pDocument_Version_Num = pRecord_Type & "|" & pDocument_Version_Num & "|" & pStockist_Code.PadRight(5) & "|" & pSS_Gen_Date.PadRight(8) & _
                        "|" & pPeriod_Start_Date.PadRight(8) & "|" & pPeriod_End_Date.PadRight(8) & "|" & pSource_ID.PadRight(5) & "|" & pCreated_Date.PadRight(8) & "|" & _
                        pCreated_Time.PadRight(8)

        sSalesandStock.AppendLine(pDocument_Version_Num)

        ' The header (H) line overwrites the Sas text file. The T lines are appended at 1527, so
        ' this write must come first.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mTextSas), sSalesandStock.ToString, False)

        ' jsonSas opens one object whose "header" array holds a single H object. The "transaction"
        ' key is added only inside the loop, once a T row exists.
        jsonSas.Append("{")
        jsonSas.Append("""header"":")

        jsonSas.Append("[{")
        jsonSas.Append("""RECORD_TYPE"":""H"",")
        jsonSas.Append("""DOCUMENT_VERSION"":""1.1"",")
        ' The JSON key is spelled exactly as in the text header list, so both outputs use the same
        ' field name.
        jsonSas.Append("""SUPPLIEER_CODE"":""" & pStockist_Code & """,")
        jsonSas.Append("""SS_GEN_DATE"":""" & pSS_Gen_Date & """,")
        jsonSas.Append("""PERIOD_START_DATE"":""" & pPeriod_Start_Date & """,")
        jsonSas.Append("""PERIOD_END_DATE"":""" & pPeriod_End_Date & """,")
        jsonSas.Append("""SOURCE_ID"":""" & pSource_ID & """,")
        jsonSas.Append("""CREATED_DATE"":""" & pCreated_Date & """,")
        jsonSas.Append("""CREATED_TIME"":""" & pCreated_Time & """")
        jsonSas.Append("}]")

        Wait.ProgressBar1.Maximum = (dtTrans.Rows.Count) + 1
        Wait.ProgressBar1.Minimum = 0
        ' DoEvents lets the label change show before the stock figures are read.
        Wait.Command1.Text = "Inserting Stock & sales Transaction..."
        Application.DoEvents()

        '*************************************************************************************************
        Dim sw7 As New StringBuilder
        ' sw7 collects the T lines, which are appended below the H line already written to the Sas
        ' text file.
        sw7.Clear()

        Dim frow As String = "RECORD_TYPE|Prod_Code|PRODUCT_IUC|IMS_COMPANY_CODE|PRODUCT_NAME|BATCH_NUMBER|EXPIRY_DATE|OPENING_STOCK|GOODS_RECEIVED|GOODS_RECEIVED_FREE|PURCHASE_RETURN|PURCHASE_RETURN_FREE|SECONDARY_SALES|SECONDARY_SALES_FREE|SALES_RETURN|SALES_RETURN_FREE |ADJUSTMENTS|CLOSING_STOCK"
        Dim mRecord_Type As String = ""
        Dim mProd_Code As String = ""
        Dim mPRODUCT_IUC As String = ""
        Dim mIMS_Company_Code As String = ""
        Dim mPROD_NAME As String = ""
        Dim mBATCH_NUMBER As String = ""
        Dim mEXPIRY_DATE As String = ""
        Dim mOPENING_STOCK As String = ""
        Dim mGOODS_RECEIVED As String = ""
        Dim mGOODS_RECEIVED_FREE As String = ""
        Dim mPURCHASE_RETURN As String = ""
        Dim mPURCHASE_RETURN_FREE As String = ""
        Dim mSECONDARY_SALES As String = ""
        Dim mSECONDARY_SALES_FREE As String = ""
        Dim mSALES_RETURN As String = ""
        Dim mSALES_RETURN_FREE As String = ""
        Dim mADJUSTMENTS As String = ""
        Dim mCLOSING_STOCK As String = ""

        ' Mycount is reset so the transaction loop starts at the first dtTrans row and opens the
        ' JSON array on it.
        Mycount = 0

        ' The opening quantities are taken as of cdt1, one day before yearfrom.
        dtOpening = MR_ReturnOpeningStock_04092019(cdt1, G_DtoleCon, True, "", "")

        ' The marker is added after the opening stock call returns, so the timing log shows how
        ' long that call took.
        sas2.Append("mytempop COMPLETED" & vbCrLf)

        ' Closing is requested as of cdt2 plus one day, which is two days after yearto.
        dtClosing = MR_ReturnOpeningStock_04092019(cdt2.AddDays(1), G_DtoleCon, True, "", "")

        sas2.Append("mytempcls COMPLETED" & vbCrLf)

        ' Each lookup table below has one row per party name, product and batch. The loop finds a
        ' batch's figures by filtering on pno1, batchno and that name.
        Dim dtPurchase As New DataTable
        Dim strquery As String = String.Empty
        ' dtPurchase has one row per manufacturer name, product and batch. Its company column
        ' holds the name, which is what the lookup at 1301 compares.
        strquery = "Select sum(qtybilled) As qt1,sum(qtyfree) as qtyfree1,party.pcode,party.pname as company,Purchasedetail.pno1,Purchasedetail.batchno " &
                           "from ((purchase left join purchasedetail on purchase.sno=purchasedetail.sno)left join product on purchasedetail.pno1=product.pno1)left join party On product.company=party.pcode " &
                           "where party.pcode in (" & mCom & ") and purchase.sdate between " & SDate & " and " & EDate & " group by party.pname,Purchasedetail.pno1,Purchasedetail.batchno,party.pcode "
        ' Purchases are dated by purchase.sdate and limited to the chosen party codes and the
        ' widened window.
        dtPurchase = mpReturnDatatable(strquery, G_DtoleCon)

        Dim dtTrsIn As New DataTable
        Dim strquery2 As String = String.Empty
        ' Only transfers-in with postinginaccount = true count toward goods received.
        strquery2 = "Select sum(qtybilled) As qt1,sum(qtyfree) As freeqty,party.pcode,party.pname as company,transferindetail.pno1,transferindetail.batchno " &
                    "from ((transferin left join transferindetail On transferin.sno=transferindetail.sno)left join product on transferindetail.pno1=product.pno1)left join party On product.company=party.pcode " &
                    "where party.pcode in (" & mCom & ") and transferin.sdate  between " & SDate & " and " & EDate & " and postinginaccount=true group by party.pname,transferindetail.pno1,transferindetail.batchno,party.pcode "
        ' dtTrsIn supplies the transfer-in part of goods received for each batch.
        dtTrsIn = mpReturnDatatable(strquery2, G_DtoleCon)

        Dim dtDC3 As New DataTable
        Dim strquery3 As String = String.Empty
        strquery3 = "Select sum(quantity) As qt1,sum(quantityfree) as freeqty,party.pcode,party.pname as company,debitdetail.pno1,debitdetail.batchno " &
                    "from ((debit left join debitdetail on debit.creditno=debitdetail.creditno )left join product on debitdetail.pno1=product.pno1)left join party On product.company=party.pcode " &
                    "where party.pcode in (" & mCom & ") and debit.creditdate between" & SDate & " and " & EDate & "  and debitdetail.status='F' group by party.pname,debitdetail.pno1,debitdetail.batchno,party.pcode "
        ' dtDC3 supplies purchase returns from status 'F' debit note lines in the window.
        dtDC3 = mpReturnDatatable(strquery3, G_DtoleCon)

        Dim dtCN3 As DataTable
        Dim strquery35 As String
        strquery35 = "Select sum(quantity) As qt1,sum(quantityfree) as freeqty,party.pcode,party.pname as company,creditdetail.pno1,creditdetail.batchno " &
                     "from ((credit left join creditdetail on credit.creditno=creditdetail.creditno )left join product on creditdetail.pno1=product.pno1)left join party On product.company=party.pcode " &
                     "where party.pcode in (" & mCom & ") and credit.creditdate between" & SDate & " and " & EDate & "  and creditdetail.status='F' group by party.pname,creditdetail.pno1,creditdetail.batchno,party.pcode "
        ' dtCN3 supplies sales returns from status 'F' credit note lines in the window.
        dtCN3 = mpReturnDatatable(strquery35, G_DtoleCon)

        Dim dtSale3 As New DataTable
        Dim strquery4 As String = String.Empty
        strquery4 = "Select sum(quantity) As qt1,sum(freequantity) As freeqty,party.pcode,party.pname as company,saledetail.pno1,saledetail.batchno " &
                 "from  ((sale left join saledetail On sale.invno = saledetail.invno)left join product on saledetail.pno1=product.pno1)left join party On product.company=party.pcode  " &
                 "where party.pcode in (" & mCom & ") and sale.invdate  between " & SDate & " and " & EDate & " group by party.pname,saledetail.pno1,saledetail.batchno,party.pcode "
        ' dtSale3 supplies the sales part of secondary sales for each batch.
        dtSale3 = mpReturnDatatable(strquery4, G_DtoleCon)

        Dim dtNe3 As New DataTable
        Dim strquery5 As String = String.Empty
        strquery5 = "Select sum(quantity) As qt1,sum(freequantity) As freeqty,party.pcode,party.pname as company,transferoutdetail.pno1,transferoutdetail.batchno " &
                    "from ((transferout left join transferoutdetail On transferout.invno = transferoutdetail.invno)left join product on transferoutdetail.pno1=product.pno1)left join party On product.company=party.pcode " &
                    "where party.pcode in (" & mCom & ") and transferout.invdate  between " & SDate & " and " & EDate & " and postinginaccount=true group by party.pname,transferoutdetail.pno1,transferoutdetail.batchno,party.pcode "
        ' Only transfers-out with postinginaccount true are summed into dtNe3, which feeds both
        ' secondary sales and the adjustment figure.
        dtNe3 = mpReturnDatatable(strquery5, G_DtoleCon)

        Dim dtSH As New DataTable
        Dim strquery6 As String = String.Empty
        ' IIF/ISNULL turns a group whose summed quantity is null into 0 rather than a null qt1.
        strquery6 = strquery6 & "Select iif(isnull(sum(surplusdetail.quantity+surplusdetail.freequantity)),0,sum(surplusdetail.quantity+surplusdetail.freequantity)) As qt1,party.pcode,party.pname as company ,surplusdetail.pno1,surplusdetail.batchno " &
                    "from  ((surplus left join surplusdetail  On  surplus.invno=surplusdetail.invno)left join product on surplusdetail.pno1=product.pno1)left join party On product.company=party.pcode  " &
                    "where party.pcode in (" & mCom & ") and surplus.invdate  between " & SDate & " and " & EDate & " group by party.pname,surplusdetail.pno1,surplusdetail.batchno,party.pcode "
        ' UNION ALL keeps every row from each adjustment source, so one batch can appear once per
        ' source that moved it.
        strquery6 += " union all "
        strquery6 = strquery6 & "Select  iif(isnull(sum(replaceindetail.quantity+replaceindetail.quantityfree)),0,sum(replaceindetail.quantity+replaceindetail.quantityfree)) As qt1,party.pcode,party.pname as company ,replaceindetail.pno1,replaceindetail.batchno " &
                    "from  ((replacein left join replaceindetail  On replacein.creditno=replaceindetail.creditno)left join product on replaceindetail.pno1=product.pno1)left join party On product.company=party.pcode  " &
                    "where party.pcode in (" & mCom & ") and replacein.creditdate  between " & SDate & " and " & EDate & " group by party.pname,replaceindetail.pno1,replaceindetail.batchno,party.pcode "
        strquery6 += " union all "
        ' Of the five adjustment sources, only release lines also require postinginaccount true.
        strquery6 = strquery6 & "Select  iif(isnull(sum(releasedetail.quantity+releasedetail.freequantity)),0,sum(releasedetail.quantity+releasedetail.freequantity)) As qt1,party.pcode,party.pname as company ,releasedetail.pno1,releasedetail.batchno " &
                    "from ((release left join releasedetail  On release.invno=releasedetail.invno)left join product on releasedetail.pno1=product.pno1)left join party On product.company=party.pcode " &
                    "where party.pcode in (" & mCom & ") and release.invdate  between " & SDate & " and " & EDate & " and postinginaccount=true group by party.pname,releasedetail.pno1,releasedetail.batchno,party.pcode "
        strquery6 += " union all "
        ' Sales return lines are dated through the sale whose invno equals their creditno. A line
        ' with no such sale in the window is left out.
        strquery6 = strquery6 & "Select  iif(isnull(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)),0,sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) As qt1,party.pcode,party.pname as company ,salesreturndetail.pno1,salesreturndetail.batchno " &
                    "from ((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)left join product on salesreturndetail.pno1=product.pno1)left join party On product.company=party.pcode " &
                    "where party.pcode in (" & mCom & ") and sale.invdate  between " & SDate & " and " & EDate & " group by party.pname,salesreturndetail.pno1,salesreturndetail.batchno,party.pcode "
        strquery6 += " union all "
        ' Transfer-out return lines are dated through the transfer-out whose invno equals their
        ' creditno, in the same way as sales returns are dated through the sale.
        strquery6 = strquery6 & "Select  iif(isnull(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)),0,sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) As qt1,party.pcode,party.pname as company ,toutreturndetail.pno1,toutreturndetail.batchno " &
                    "from ((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)left join product on toutreturndetail.pno1=product.pno1)left join party On product.company=party.pcode " &
                    "where party.pcode in (" & mCom & ") and transferout.invdate  between " & SDate & " and " & EDate & " group by party.pname,toutreturndetail.pno1,toutreturndetail.batchno,party.pcode "
        ' dtSH rows each carry qt1 as quantity plus free quantity, so adjustments count free goods
        ' together with billed ones.
        dtSH = mpReturnDatatable(strquery6, G_DtoleCon)

        countNew = 0
        ' countNew is the last dtTrans index, which closes both the transaction array and the
        ' outer JSON structure's last object.
        countNew = dtTrans.Rows.Count - 1
        mpWriteToTextFile(mStr1, "Stock & sales Transaction Row:" & dtTrans.Rows.Count.ToString, 1)

        ' mClose holds the looked-up opening figure first and then the closing figure for the same
        ' batch.
        Dim mClose As Double

        While (Mycount < dtTrans.Rows.Count)

            ' One timestamped line per T row records how long each batch takes.
            sas2.Append((Mycount + 1).ToString().PadLeft(8) + ". " + Now.ToString + vbCrLf)

            Wait.ProgressBar1.Value = Mycount

            mRecord_Type = "T"
            ' Prod_Code is pno1 without its sign space, matching the product codes in the other
            ' files.
            mProd_Code = LTrim(Str(dtTrans.Rows(Mycount)("pno1").ToString))

            ' lPnoA keeps the product code for the Select filters, where Val turns it back into a
            ' bare number.
            Dim lPnoA As String = mProd_Code

            ' PRODUCT_IUC is written empty on every T line, unlike the P file, which fills it from
            ' product.iuc.
            mPRODUCT_IUC = ""
            ' IMS_COMPANY_CODE is the numeric company code. The lookups below match on
            ' CompanyName, the party name, because the lookup tables' company column holds
            ' party.pname.
            mIMS_Company_Code = LTrim(Str(dtTrans.Rows(Mycount)("company").ToString))

            ' Trim strips surrounding spaces from the product name before it is padded to 50.
            mPROD_NAME = dtTrans.Rows(Mycount)("pname").ToString.Trim
            mBATCH_NUMBER = dtTrans.Rows(Mycount)("batchno").ToString

            mEXPIRY_DATE = ""
            If Not IsDBNull(dtTrans.Rows(Mycount)("expdate")) Then
                mEXPIRY_DATE = Format(dtTrans.Rows(Mycount)("expdate"), "MM/yyyy")
            End If

            ' Opening
            mClose = Val(dtOpening.Compute("sum(Qty)", "pno1=" & Val(lPnoA) & " And batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'").ToString)
            ' Compute returns DBNull when no opening row matches, which ToString turns into empty
            ' text and Val into 0. When several rows match, their Qty values are summed, so rows
            ' of 30 and 20 give 50.
            mOPENING_STOCK = 0
            mOPENING_STOCK = mClose.ToString

            ' Each quantity starts as "0", so a batch absent from a lookup table reports zero for
            ' that figure.
            mGOODS_RECEIVED = "0"

            ' Product is matched as a number, while batch and name are quoted with single quotes
            ' doubled. The grouping gives one row per name, product and batch, so the first match
            ' carries the batch total.
            drCol = dtPurchase.Select("pno1=" & Val(lPnoA) & " and batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'")

            If drCol.Length > 0 Then
                ' A Null sum becomes "0", so every text field and JSON number gets a value.
                If Not IsDBNull(drCol(0)("qt1")) Then
                    mGOODS_RECEIVED = drCol(0)("qt1").ToString
                Else
                    mGOODS_RECEIVED = "0"
                End If

                If Not IsDBNull(drCol(0)("qtyfree1")) Then
                    mGOODS_RECEIVED_FREE = drCol(0)("qtyfree1").ToString
                Else
                    mGOODS_RECEIVED_FREE = "0"
                End If

            Else
                mGOODS_RECEIVED = "0"
                mGOODS_RECEIVED_FREE = "0"
            End If

            'Goods Received
            Dim TinQty As String = "0"
            ' TinQty and TinFree hold the transfer-in figures until they are added to the purchase
            ' figures.
            Dim TinFree As String = "0"

            drCol = dtTrsIn.Select("pno1=" & Val(lPnoA) & " and batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'")
            If drCol.Length > 0 Then
                If Not IsDBNull(drCol(0)("qt1")) Then
                    TinQty = drCol(0)("qt1").ToString
                Else
                    TinQty = "0"
                End If

                If Not IsDBNull(drCol(0)("freeqty")) Then
                    TinFree = drCol(0)("freeqty").ToString
                Else
                    TinFree = "0"
                End If

            Else
                TinQty = "0"
                TinFree = "0"
            End If

            ' Goods received are purchases plus transfers-in: 100 bought and 20 transferred in
            ' give 120. Free quantities are added the same way.
            mGOODS_RECEIVED = Val(mGOODS_RECEIVED) + Val(TinQty)
            ' The sum is a Double that is stored as text, so 100 plus 20 is written as "120"
            ' without decimals.
            mGOODS_RECEIVED_FREE = Val(mGOODS_RECEIVED_FREE) + Val(TinFree)

            'Purchase Return
            mPURCHASE_RETURN = "0"
            ' Purchase return figures start at "0" and are replaced only when a debit note row
            ' matches.
            mPURCHASE_RETURN_FREE = "0"

            ' Debit notes (status F) supply the purchase return figures.
            drCol = dtDC3.Select("pno1=" & Val(lPnoA) & " and batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'")

            If drCol.Length > 0 Then
                If Not IsDBNull(drCol(0)("qt1")) Then
                    mPURCHASE_RETURN = drCol(0)("qt1").ToString
                Else
                    mPURCHASE_RETURN = "0"
                End If

                If Not IsDBNull(drCol(0)("freeqty")) Then
                    mPURCHASE_RETURN_FREE = drCol(0)("freeqty").ToString
                Else
                    mPURCHASE_RETURN_FREE = "0"
                End If

            Else
                mPURCHASE_RETURN = "0"
                mPURCHASE_RETURN_FREE = "0"
            End If

            'Sales Return
            mSALES_RETURN = "0"
            mSALES_RETURN_FREE = "0"

            ' Credit notes (status F) supply the sales return figures.
            drCol = dtCN3.Select("pno1=" & Val(lPnoA) & " and batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'")

            ' The sales return starts at "0", and the matched credit total is added to it, so 0
            ' plus 7 gives "7".
            If drCol.Length > 0 Then
                If Not IsDBNull(drCol(0)("qt1")) Then
                    mSALES_RETURN = (Val(mSALES_RETURN) + Val(drCol(0)("qt1").ToString)).ToString
                Else
                    mSALES_RETURN = "0"
                End If

                If Not IsDBNull(drCol(0)("freeqty")) Then
                    mSALES_RETURN_FREE = (Val(mSALES_RETURN_FREE) + CDbl(drCol(0)("freeqty").ToString)).ToString
                Else
                    mSALES_RETURN_FREE = "0"
                End If

            Else
                mSALES_RETURN = "0"
                mSALES_RETURN_FREE = "0"
            End If

            ' Sales are matched by product, batch and name in the same way as the other lookups.
            drCol = dtSale3.Select("pno1=" & Val(lPnoA) & " and batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'")

            If drCol.Length > 0 Then
                If Not IsDBNull(drCol(0)("qt1")) Then
                    mSECONDARY_SALES = drCol(0)("qt1").ToString
                Else
                    mSECONDARY_SALES = "0"
                End If

                If Not IsDBNull(drCol(0)("freeqty")) Then
                    mSECONDARY_SALES_FREE = drCol(0)("freeqty").ToString
                Else
                    mSECONDARY_SALES_FREE = "0"
                End If

            Else
                mSECONDARY_SALES = "0"
                mSECONDARY_SALES_FREE = "0"

            End If

            ' TinRQty and TinRFree hold the transfer-out figures until they are added to the sales
            ' figures.
            Dim TinRQty As String = "0"
            Dim TinRFree As String = "0"
            drCol = dtNe3.Select("pno1=" & Val(lPnoA) & " and batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'")

            If drCol.Length > 0 Then
                If Not IsDBNull(drCol(0)("qt1")) Then
                    TinRQty = drCol(0)("qt1").ToString
                Else
                    TinRQty = "0"
                End If

                If Not IsDBNull(drCol(0)("freeqty")) Then
                    TinRFree = drCol(0)("freeqty").ToString
                Else
                    TinRFree = "0"
                End If

            Else
                TinRQty = "0"
                TinRFree = "0"

            End If

            ' Secondary sales are sales plus transfers-out: 50 sold and 10 transferred out give
            ' 60.
            mSECONDARY_SALES = Val(mSECONDARY_SALES) + Val(TinRQty)
            mSECONDARY_SALES_FREE = Val(mSECONDARY_SALES_FREE) + Val(TinRFree)

            Dim sqourcerever As String = "0"

            drCol = dtNe3.Select("pno1=" & Val(lPnoA) & " and batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'")

            If drCol.Length > 0 Then
                If Not IsDBNull(drCol(0)("qt1")) Then
                    sqourcerever = drCol(0)("qt1").ToString
                Else
                    sqourcerever = "0"
                End If

            Else
                sqourcerever = "0"
            End If

            ' mADJ starts at "0" and stays there when no adjustment source moved the batch.
            Dim mADJ As String = "0"

            ' dtSH is a UNION ALL of five sources, so several rows can match one batch. Every
            ' matching row is added here.
            drCol = dtSH.Select("pno1=" & Val(lPnoA) & " and batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'")

            If drCol.Length > 0 Then
                Dim mAdjSum As Double = 0
                For Each drSH As DataRow In drCol
                    ' A Null qt1 is skipped, so it adds nothing to the total instead of raising an
                    ' error.
                    If Not IsDBNull(drSH("qt1")) Then mAdjSum += CDbl(drSH("qt1"))
                Next
                ' The total is kept as text for the subtraction below and for the pipe line.
                mADJ = mAdjSum.ToString

            Else
                mADJ = "0"
            End If

            ' mADJUSTMENTS is the matching dtSH rows' summed combined quantity (qty + free) minus
            ' sqourcerever, which is read from dtNe3, the same table as TinRQty. For example, 5
            ' from dtSH and 3 from dtNe3 give 2.
            mADJUSTMENTS = CDbl(mADJ) - CDbl(sqourcerever)

            ' mClose is reset before the closing lookup so that a lookup that fails and is skipped
            ' by the error handler leaves 0 rather than the opening figure.
            mClose = 0

            mClose = Convert.ToDouble(dtClosing.Compute("sum(Qty)", "pno1=" & Val(mProd_Code) & " And batchno='" & mBATCH_NUMBER.Replace("'", "''") & "' And company='" & dtTrans.Rows(Mycount)("CompanyName").ToString.Replace("'", "''") & "'").ToString)

            mCLOSING_STOCK = "0"
            ' CLOSING_STOCK is taken from the closing call as it stands. It is not derived from
            ' the opening figure and the movements on this line.
            mCLOSING_STOCK = mClose.ToString

            ' The T line has eighteen fields. The record type is unpadded, the product code is
            ' padded to 10, the name to 50, the batch to 30 and each quantity to 7.
            snwdata = mRecord_Type & "|" & mProd_Code.PadRight(10) & "|" & mPRODUCT_IUC.PadRight(9) & _
                            "|" & mIMS_Company_Code.PadRight(5) & "|" & mPROD_NAME.PadRight(50) & "|" & mBATCH_NUMBER.PadRight(30) & "|" & mEXPIRY_DATE.PadRight(8) & _
                            "|" & mOPENING_STOCK.PadRight(7) & "|" & mGOODS_RECEIVED.PadRight(7) & "|" & mGOODS_RECEIVED_FREE.PadRight(7) & "|" & mPURCHASE_RETURN.PadRight(7) & "|" & mPURCHASE_RETURN_FREE.PadRight(7) & _
                            "|" & mSECONDARY_SALES.PadRight(7) & "|" & mSECONDARY_SALES_FREE.PadRight(7) & "|" & mSALES_RETURN.PadRight(7) & "|" & mSALES_RETURN_FREE.PadRight(7) & "|" & mADJUSTMENTS.PadRight(7) & "|" & mCLOSING_STOCK.PadRight(7)

            ' T lines follow dtTrans order, which the union query does not sort.
            sw7.AppendLine(snwdata)

            ' The transaction array is opened only when at least one T row exists. With none, the
            ' JSON holds only the header.
            If Mycount = 0 Then
                ' The comma separates the header array from the transaction array inside the one
                ' outer object.
                jsonSas.Append(",")
                jsonSas.Append("""transaction"":")
                jsonSas.Append("[")
            End If
            ' Each transaction object uses the same field names as the T column list, in the same
            ' order.
            jsonSas.Append("{")
            jsonSas.Append("""RECORD_TYPE"":""T"",")
            jsonSas.Append("""Prod_Code"":""" & mProd_Code & """,")
            jsonSas.Append("""PRODUCT_IUC"":""" & mPRODUCT_IUC & """,")
            jsonSas.Append("""IMS_COMPANY_CODE"":""" & mIMS_Company_Code & """,")
            jsonSas.Append("""PRODUCT_NAME"":""" & JsonText(mPROD_NAME) & """,")
            jsonSas.Append("""BATCH_NUMBER"":""" & mBATCH_NUMBER & """,")
            jsonSas.Append("""EXPIRY_DATE"":""" & mEXPIRY_DATE & """,")
            jsonSas.Append("""OPENING_STOCK"":" & Val(mOPENING_STOCK) & ",")
            jsonSas.Append("""GOODS_RECEIVED"":" & Val(mGOODS_RECEIVED) & ",")
            jsonSas.Append("""GOODS_RECEIVED_FREE"":" & Val(mGOODS_RECEIVED_FREE) & ",")
            jsonSas.Append("""PURCHASE_RETURN"":" & Val(mPURCHASE_RETURN) & ",")
            jsonSas.Append("""PURCHASE_RETURN_FREE"":" & Val(mPURCHASE_RETURN_FREE) & ",")
            ' SECONDARY_SALES is written inside quotes, so it reaches the JSON as a string such as
            ' "60", while the other quantities are bare numbers.
            jsonSas.Append("""SECONDARY_SALES"":""" & Val(mSECONDARY_SALES) & """,")
            jsonSas.Append("""SECONDARY_SALES_FREE"":" & Val(mSECONDARY_SALES_FREE) & ",")
            jsonSas.Append("""SALES_RETURN"":" & Val(mSALES_RETURN) & ",")
            jsonSas.Append("""SALES_RETURN_FREE"":" & Val(mSALES_RETURN_FREE) & ",")
            jsonSas.Append("""ADJUSTMENTS"":" & Val(mADJUSTMENTS) & ",")
            jsonSas.Append("""CLOSING_STOCK"":" & Val(mCLOSING_STOCK))

            ' The last transaction closes both its object and the transaction array. The outer
            ' object is closed after the loop.
            If Mycount = countNew Then
                jsonSas.Append("}")
                jsonSas.Append("]")
            Else
                jsonSas.Append("},")
            End If

            Mycount = Mycount + 1

        End While
        ' The timing log is deleted first, so each run leaves only its own timings.
        If System.IO.File.Exists(WArea & "\OPERATION\IMSTIMECHECK.TXT") Then
            System.IO.File.Delete(WArea & "\OPERATION\IMSTIMECHECK.TXT")
        End If
        ' After the deletion, appending creates a new file that holds only this run's markers and
        ' timestamps.
        My.Computer.FileSystem.WriteAllText((WArea & "\OPERATION\IMSTIMECHECK.TXT"), sas2.ToString, True)
        ' The T lines are appended beneath the H line written earlier, so the Sas text file is a
        ' header followed by the transactions.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mTextSas), sw7.ToString, True)

        ' This closes the object opened at 1147 and must stay after the transaction loop.
        jsonSas.Append("}")

        ' The Sas JSON is written once, after the outer object is closed, and replaces any earlier
        ' file.
        My.Computer.FileSystem.WriteAllText((WArea & "\" & mJSONSas), jsonSas.ToString, False)

        ' The bar is set to its Maximum to show the stock statement as complete before the window
        ' is hidden.
        Wait.ProgressBar1.Value = dtTrans.Rows.Count + 1

        ' Wait is hidden before the folder prompt so that it does not cover the input box.
        Wait.Hide()

        smydata = smydata & vbCrLf & Now.ToString

        Dim mMsg As String
        Dim mCopyLoc As String
        ' An empty reply, or a folder that does not exist, falls back to WArea for the zip.
        mMsg = InputBox("Enter Full Path To Copy/Backup Files [Optional].")
        If mMsg = "" Then
            mCopyLoc = WArea
        Else
            mCopyLoc = mMsg
            ' A non-empty path that is not an existing folder is reported, and WArea is used
            ' instead, so the zip always goes to a folder that exists.
            If Not Directory.Exists(mMsg) Then
                MsgBox("The Location You Have Enter Is Not Exists. Now Using " & WArea)
                mCopyLoc = WArea
            End If
        End If

        ' DateActive starts at 0 and becomes 1 only when the zip file is found after saving.
        Dim DateActive As Integer

        ' ZipFile comes from Ionic.Zip, imported at the top of the file. It gathers the files in
        ' memory until Save writes the archive.
        Dim zip As New ZipFile
        Dim mTemp As String
        Dim mTempFolderName As String
        ' The name combines cdt1's day, cdt2's day, cdt1's month and cdt1's two-digit year.
        ' Stockist 00042 with cdt1 on day 31 of month 03 and cdt2 on day 01 gives
        ' IMS_00042_310103yy.
        mTempFolderName = "IMS_" & BatchNo & "_" &
                          Format(cdt1, "dd") & Format(cdt2, "dd") &
                          Format(cdt1, "MM") &
                          Format(cdt1, "yy")

        ' The zip is written to mCopyLoc, but the files placed in it are always read from WArea.
        mTemp = mCopyLoc & "\" & mTempFolderName
        Dim mFiles As String()
        ' Only the C, P, S, M and Sas text files named above are zipped. JSON files are not
        ' zipped. This must run after the last text write.
        mFiles = {WArea & "\" & mTextPartyFile, WArea & "\" & mTextProduct, WArea & "\" & mTextSale, WArea & "\" & mTextMSale, WArea & "\" & mTextSas}
        ' Each file is added at the root of the archive, without its folder path.
        For Each fileName As String In mFiles
            zip.AddFile(fileName, "")
        Next
        ' The test is a case-insensitive search for ".ZIP" anywhere in the path. If the chosen
        ' folder's name already contains ".zip", no extension is added.
        If Not mTemp.ToUpper.Contains(".ZIP") Then
            ' Without ".zip" anywhere in the path, the extension is appended, so
            ' IMS_00042_310103yy becomes IMS_00042_310103yy.zip.
            mTemp = mTemp & ".zip"
        End If
        ' Save writes the archive to mTemp, and Dispose then releases the ZipFile. Both must
        ' follow the AddFile loop.
        zip.Save(mTemp)
        zip.Dispose()

        ' Success is judged only by the zip existing after Save. DateActive stays 0 otherwise.
        If System.IO.File.Exists(mTemp) Then
            ' Only the presence of the zip is checked. The text and JSON files are not checked
            ' here.
            DateActive = 1
        End If

        ' The success message reports the zip's full path, which is mCopyLoc or WArea followed by
        ' the generated name.
        If DateActive <> 0 Then
            MsgBox("Text And Json Files Generated Successfully At: " & mTemp, MsgBoxStyle.Information, "PMS IMS")
        Else
            MsgBox("Text And Json Files Generated Failed!", MsgBoxStyle.Critical, "PMS IMS")
        End If

        ' Close disposes the Wait window after the earlier Hide, so it is not left open after the
        ' export ends.
        Wait.Close()
        ' Exit Sub keeps the normal path from falling into the error handler below.
        Exit Sub

ERR1:
        ' The error's description and number are logged, and mode 0 is used only when the log file
        ' is missing.
        If System.IO.File.Exists(mStr1) Then
            ' The log line holds the error text followed by its number, so a failure can be traced
            ' to its kind even without the failing statement.
            Call mpWriteToTextFile(mStr1, Err.Description & " " & Err.Number, 1)
        Else
            Call mpWriteToTextFile(mStr1, Err.Description & " " & Err.Number, 0)
        End If
        ' Resume Next returns to the statement after the failing one, inside whatever loop it was
        ' in. A failure on one row therefore affects only the values that statement would have
        ' set, and the loop carries on.
        Resume Next
    End Sub

End Module
