' Builds an IMS export for one stockist. It covers customers, products, sales with their returns,
' sale detail and per-batch stock movement for a date period and a list of company codes. Each
' section is written to WArea as a fixed-width, pipe-delimited .txt file and a .json file, and the
' five .txt files are then zipped. Settings come from ExportDetail_AI, the period is held in cdt1
' and cdt2, and the company list in str1. Access queries run through mpReturnDatatable on
' G_DtoleCon, and their rows are appended to StringBuilders that are flushed to disk section by
' section. CallingSource False means an interactive run; True means an unattended run.
Imports ADODB
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Text
Imports PmsPatch.clsMaster_Module
Imports DatenrV2
Imports System.Math
Imports System.Security.Cryptography
Imports System.Data.OleDb

Partial Module clsConvert
    Public Sub OpenTableIMS_DtOleDbAll()

        ' Every runtime error from here on jumps to Gagal. A failing query, file write or
        ' conversion anywhere below therefore aborts the whole export rather than skipping one
        ' record. Files already written before the failure are left on disk as they are.
        On Error GoTo Gagal

        ' Stays 0 unless the zip archive is found on disk after saving. It alone decides whether
        ' LastUploadDateTime is moved forward and which success or failure text is shown or logged
        ' at the end.
        Dim sumfleend As Integer
        ' Collects the company list, last upload date and period of a scheduled run for the daily
        ' history entry written at the end. An interactive run never fills it.
        Dim loStrMsg As String = ""

        Dim textstr As MsgBoxResult
        ' Only an interactive run asks first. DefaultButton2 makes No the default answer, and No
        ' returns before any data or file is touched. A scheduled run goes straight on.
        If CallingSource = False Then
            textstr = MsgBox("Do You Want To Create Data In Text And Json Format?", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
            If textstr = MsgBoxResult.No Then Exit Sub
        End If

        Dim str1 As String = ""
        Dim scustcode As String = ""
        Dim sfile1 As New DataTable

        ' Loads the export settings table. Only its first row is read below, for the stockist
        ' code, the company codes, the upload frequency and the last upload time.
        Using daforsetting As New OleDbDataAdapter("select * from ExportDetail_AI", G_DtoleCon)
            daforsetting.Fill(sfile1)
        End Using

        ' With no settings row there is nothing to export. An interactive run just returns, while
        ' a scheduled run closes both connections and stops the process with End, so no history
        ' entry is written for it.
        If sfile1.Rows.Count = 0 Then
            If CallingSource = False Then
                Exit Sub
            Else
                G_DtoleCon.Close()
                G_con.Close()
                End
            End If
        End If

        Dim sScsCode As String = ""

        sScsCode = sfile1.Rows(0).Item("stockistscode").ToString

        ' The stockist code names every output file and the zip archive, so an empty value blocks
        ' the export. The message tells the user where to set it, and a scheduled run ends
        ' silently instead.
        If sScsCode = "" Then
            If CallingSource = False Then
                MsgBox("Host Name Is Required! Please GoTo 'Upload File And Settings' Menu And Fill Host Name First!", MsgBoxStyle.Information, "IMS Conversion")
                Exit Sub
            Else
                G_DtoleCon.Close()
                G_con.Close()
                End
            End If
        End If

        scustcode = sfile1.Rows(0).Item("stockistscode").ToString
        If scustcode = "" Then Exit Sub

        ' Val plus the 0000# pattern pads the numeric code to at least five digits, so 123 becomes
        ' 00123. A non-numeric code makes Val return 0 and gives 00000, and a code longer than
        ' five digits keeps all its digits.
        scustcode = Format(Val(scustcode), "0000#")

        ' An interactive run starts from the accounting year in Mytable1000_, widened by one day
        ' at each end. A year 01/04/2023 to 31/03/2024 gives 31/03/2023 to 01/04/2024, and Dialog
        ' is then shown modally with cdt1 and cdt2 already set.
        If CallingSource = False Then
            cdt1 = Mytable1000_.Fields("yearfrom").Value
            cdt1 = cdt1.AddDays(-1)
            cdt2 = Mytable1000_.Fields("yearto").Value
            cdt2 = cdt2.AddDays(+1)

            Dialog.ShowDialog()

        Else
            ' A scheduled run uses the CompanyCodes setting exactly as stored. It is pasted
            ' unquoted into SQL IN (...) clauses later, so it has to be a comma-separated list of
            ' numeric codes such as 12, 45.
            str1 = sfile1.Rows(0).Item("CompanyCodes").ToString
            loStrMsg = str1 & vbNewLine

            Dim sAutoType As Integer = 0
            ' The frequency code picks the schedule, following the labels set below: 1 daily, 2
            ' weekly, 3 monthly, 4 quarterly, 5 half yearly and 6 fortnightly. An empty or
            ' non-numeric value makes Val return 0, which turns automatic upload off, and the
            ' procedure returns at once.
            sAutoType = Val(sfile1.Rows(0).Item("AutoUploadFrequency").ToString)
            If sAutoType = 0 Then Exit Sub

            Dim dtLAstDate As Date

            ' A scheduled run needs a previous upload date to derive its period. When there is
            ' none, the process ends. It also ends when the stored date lies after today; G_con is
            ' closed there only if it is open.
            If IsDBNull(sfile1.Rows(0).Item("LastUploadDateTime")) Then
                G_DtoleCon.Close()
                G_con.Close()
                End
            Else
                dtLAstDate = Convert.ToDateTime(sfile1.Rows(0).Item("LastUploadDateTime"))
                If dtLAstDate > Now.Date Then
                    G_DtoleCon.Close()
                    If G_con.State = ConnectionState.Open Then
                        G_con.Close()
                    End If
                    End
                End If
            End If

            ' dtLAstDate is read again here, because the first read happens only inside the
            ' non-null branch above.
            dtLAstDate = Convert.ToDateTime(sfile1.Rows(0).Item("LastUploadDateTime"))

            ' The comparison uses dd/MM/yy strings, so the time part of LastUploadDateTime is
            ' ignored. Any upload dated today, at whatever hour, stops a second run on the same
            ' day.
            If Format(dtLAstDate, "dd/MM/yy") = Format(Now.Date, "dd/MM/yy") Then
                G_DtoleCon.Close()
                G_con.Close()
                End
            End If

            ' The history entry records the last upload date before the period line is added.
            loStrMsg &= "Last Update Date: " & Format(dtLAstDate, "dd/MM/yy") & vbNewLine

            ' cdt1 ends up as the first day of the month of the last upload, because the format
            ' writes a literal 01 before the month and year. A last upload of 17/03/2024 gives
            ' 01/03/2024, so that whole month is exported again. The text is turned back into a
            ' Date under the current culture.
            cdt1 = dtLAstDate.AddDays(+1)
            cdt1 = dtLAstDate
            cdt1 = Format(cdt1, "01/MM/yyyy")

            ' The period ends today, unless quarterly or half-yearly sets it 3 or 6 months after
            ' the last upload date below.
            cdt2 = Now.Date

            ' sPerText is only a label for the history entry. A frequency code outside 1 to 6
            ' leaves it empty but still lets the export run with cdt2 at today.
            Dim sPerText As String = ""

            If sAutoType = 1 Then sPerText = "Daily"
            If sAutoType = 2 Then sPerText = "Weekly"
            If sAutoType = 3 Then sPerText = "Monthly"
            If sAutoType = 4 Then sPerText = "Quarterly"
            If sAutoType = 5 Then sPerText = "Half Yearly"
            If sAutoType = 6 Then sPerText = "Fortnightly"

            ' These are the gates for the fixed-interval schedules; each End stops the process
            ' without a history entry. Daily runs only when the last upload is before today.
            ' Weekly with today 20/03: a last upload of 14/03 is after 13/03 and ends, while 13/03
            ' passes. Monthly compares with the same day one month ago and fortnightly with 15
            ' days ago.
            If sAutoType = 1 Then
                If dtLAstDate < Today Then
                Else
                    End
                End If
            ElseIf sAutoType = 2 Then
                If dtLAstDate > Today.AddDays(-7) Then
                    End
                End If
            ElseIf sAutoType = 3 Then
                If dtLAstDate > Today.AddMonths(-1) Then
                    End
                End If
            ElseIf sAutoType = 6 Then
                If dtLAstDate > Today.AddDays(-15) Then
                    End
                End If
            ElseIf sAutoType = 4 Then
                ' Quarterly and half yearly have no gate; they move the period end instead of
                ' ending the run. A last upload of 31/01/2024 gives cdt2 30/04/2024, because
                ' AddMonths clamps to the month end, even when that date is still in the future.
                cdt2 = dtLAstDate.AddMonths(3)
            ElseIf sAutoType = 5 Then
                cdt2 = dtLAstDate.AddMonths(6)
            End If

            ' The period line, for example Weekly: 01/03/24 To 20/03/24, completes the history
            ' entry text.
            loStrMsg &= sPerText & ": " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy") & vbNewLine
        End If

        '**************************************** text file for log starts here ******************
        Dim spath As String = WArea & "/operation/ImsError_JSon.txt"
        ' Starts the run log in WArea/operation. The first call passes 0 and later calls pass 1,
        ' the same switch the error handler makes by checking whether the log file exists.
        mpWriteToTextFile(spath, "IMS JSON Started", 0)
        mpWriteToTextFile(spath, "Date: " & Now.ToString, 1)


        ' mytemp3 holds the customers, mytemp4 the products, mytemp7 the sale lines, mytemp5 the
        ' credit note lines and mytemp6 the product batches for the stock report. mytempop and
        ' mytempcls hold the stock tables at the period start and at the day after its end.
        Dim mytemp3 As New DataTable
        Dim mytemp4 As New DataTable
        Dim mytemp5 As New DataTable
        Dim mytemp6 As New DataTable
        Dim mytemp7 As New DataTable
        Dim mytempop As New DataTable
        Dim mytempcls As New DataTable
        Dim strsqlstring As String = String.Empty
        Dim strsqlstring1 As String = String.Empty
        Dim strsqlstring3 As String = String.Empty
        Dim strsqlstring4 As String = String.Empty
        Dim strsqlstring5 As String = String.Empty
        Dim strsqlstring51 As String = String.Empty


        Dim sqlstr = ""
        Dim caption = ""
        Dim colwidth = ""
        Dim strcode = ""

        If CallingSource = False Then

            ' An interactive run lets the user pick companies. Parties with accounttype 2 are
            ' passed to Sk_LoadCusparty by name and code, and the choice is read back afterwards
            ' from SK_FrmCusparty.
            sqlstr = "Select pname, pcode from party where accounttype=2 order by pname"
            caption = "1"
            colwidth = "4500, 800"
            strcode = "COMPANY NAME, NO "

            Sk_LoadCusparty(sqlstr, 0, strcode, colwidth, caption, 1, G_con, 1, "", "", Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, "IMSJSON", 1, 1, 0, 0, 0, 0, 0, False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", Nothing, Nothing, Nothing, Nothing, "Select The Range")

            ' An unchecked cbCheckReject ends the run without exporting anything. A grid that
            ' holds only its header row (Rows = 1) lists no company, and the run returns as well.
            If SK_FrmCusparty.cbCheckReject.CheckState = CheckState.Unchecked Then
                Exit Sub
            End If

            Dim cnt = 0
            Dim indexre = 0

            cnt = 0
            If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then
                Exit Sub
            End If

            Dim chkdsc1 = False
            cnt = 0
            If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then
                Exit Sub
            End If

            ' Collects column 3 of every row whose column 1 holds 1, joined with a comma and a
            ' space, for example 12, 45. cnt counts the picked rows so that the next step can tell
            ' whether anything was ticked.
            For indexre = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                If SK_FrmCusparty.MSHFlexGrid1.TextMatrix(indexre, 1) = 1 Then
                    If str1 = "" Then
                        str1 = SK_FrmCusparty.MSHFlexGrid1.TextMatrix(indexre, 3)
                    Else
                        str1 = str1 & ", " & SK_FrmCusparty.MSHFlexGrid1.TextMatrix(indexre, 3)
                    End If

                    chkdsc1 = chkdsc1 + 1
                    cnt = cnt + 1
                End If
            Next indexre

            ' When nothing is ticked, every listed company is taken. str1 is seeded with 0 on the
            ' first pass, so the list starts with 0 and then each code follows: rows 12 and 45
            ' give 0, 12, 45.
            If cnt = 0 Then
                For indexre = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                    If str1 = "" Then
                        str1 = 0
                    End If

                    If str1 = "" Then
                        str1 = SK_FrmCusparty.MSHFlexGrid1.TextMatrix(indexre, 3)
                    Else
                        str1 = str1 & ", " & SK_FrmCusparty.MSHFlexGrid1.TextMatrix(indexre, 3)
                    End If

                    chkdsc1 = chkdsc1 + 1
                Next

            End If

            ' The chosen list is saved to CompanyCodes on every row of ExportDetail_AI, since
            ' there is no WHERE clause. A later scheduled run reuses it as its str1.
            sqlstr = "Update ExportDetail_AI Set CompanyCodes=?"

            Using cmd As New OleDbCommand
                cmd.Connection = G_DtoleCon
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sqlstr
                cmd.Parameters.AddWithValue("@CompanyCodes", str1)
                cmd.ExecuteNonQuery()
            End Using
        End If

        ' Appends one Mytable307_ record holding the stockist code and the two period bounds as
        ' dd/MM/yyyy text. The recordset is moved to its last record first, but only when it has
        ' any records.
        If Mytable307_.RecordCount > 0 Then
            Mytable307_.MoveLast()
        End If

        Mytable307_.AddNew()
        Mytable307_.Fields("batchno").Value = scustcode
        Mytable307_.Fields("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_.Fields("expdate").Value = Format(cdt2, "dd/MM/yyyy")

        Mytable307_.Update()

        Dim sTodayIMSDate As String = "", sTodayIMSMonth As String = ""
        Dim sTodayIMSYear As String = ""

        ' The dd, MM and yy patterns always return two digits, so the length checks below leave
        ' the parts unchanged. These parts build every output file name.
        sTodayIMSDate = Format(cdt2, "dd")
        If sTodayIMSDate.Length < 2 Then sTodayIMSDate = "0" & sTodayIMSDate
        sTodayIMSMonth = Format(cdt2, "MM")
        If sTodayIMSMonth.Length < 2 Then sTodayIMSMonth = "0" & sTodayIMSMonth

        sTodayIMSYear = Format(cdt2, "yy")

        If sTodayIMSYear.Length < 2 Then sTodayIMSYear = "0" & sTodayIMSYear

        Dim sProdDbf As String = "p" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSMonth
        Dim sCustDbf As String = "s" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSMonth
        Dim sSaleDbf As String = "c" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSMonth
        Dim sStkDbf As String = "m" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSMonth

        ' Any .dbf files left in WArea under these names are deleted before the run starts.
        If System.IO.File.Exists(WArea & "\" & sProdDbf & ".dbf") Then System.IO.File.Delete(WArea & "\" & sProdDbf & ".dbf")
        If System.IO.File.Exists(WArea & "\" & sCustDbf & ".dbf") Then System.IO.File.Delete(WArea & "\" & sCustDbf & ".dbf")
        If System.IO.File.Exists(WArea & "\" & sSaleDbf & ".dbf") Then System.IO.File.Delete(WArea & "\" & sSaleDbf & ".dbf")
        If System.IO.File.Exists(WArea & "\" & sStkDbf & ".dbf") Then System.IO.File.Delete(WArea & "\" & sStkDbf & ".dbf")

        '************Text File Name***********************
        Dim sProdTxt As String = ""
        Dim sCustTxt As String = ""
        Dim sSaleTxt As String = ""
        Dim sStkTxt As String = ""
        Dim sSASTxt As String = True

        ' All output names follow the pattern: prefix, stockist code, then the end date as ddMMyy.
        ' Code 00123 ending on day 05 of month 03 with year 24 gives P00123050324.txt.
        sProdTxt = "P" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".txt" 'Product
        sSaleTxt = "S" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".txt" 'Sale
        sCustTxt = "C" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".txt" 'Customer
        sStkTxt = "M" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".txt" 'Stock
        sSASTxt = "Sas" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".txt" 'SAS
        ' Earlier outputs for the same stockist and end date are deleted first. A rerun therefore
        ' replaces them instead of mixing with them, and an export with a different end date is
        ' left alone.
        If System.IO.File.Exists(WArea & "\" & sProdTxt) Then System.IO.File.Delete(WArea & "\" & sProdTxt)
        If System.IO.File.Exists(WArea & "\" & sSaleTxt) Then System.IO.File.Delete(WArea & "\" & sSaleTxt)
        If System.IO.File.Exists(WArea & "\" & sCustTxt) Then System.IO.File.Delete(WArea & "\" & sCustTxt)
        If System.IO.File.Exists(WArea & "\" & sStkTxt) Then System.IO.File.Delete(WArea & "\" & sStkTxt)
        If System.IO.File.Exists(WArea & "\" & sSASTxt) Then System.IO.File.Delete(WArea & "\" & sSASTxt)


        '**************Json file name 
        Dim sProdJson As String = ""
        Dim sCustJson As String = ""
        Dim sSaleJson As String = ""
        Dim sStkJson As String = ""
        Dim sSASJson As String = True

        sProdJson = "P" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".json" 'Product
        sSaleJson = "S" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".json" 'Sale
        sCustJson = "C" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".json" 'Customer
        sStkJson = "M" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".json" 'Stock
        sSASJson = "Sas" & scustcode & sTodayIMSDate & sTodayIMSMonth & sTodayIMSYear & ".json"

        ' The same clean-up runs for the JSON outputs, whose names differ from the text ones only
        ' by extension.
        If System.IO.File.Exists(WArea & "\" & sProdJson) Then System.IO.File.Delete(WArea & "\" & sProdJson)
        If System.IO.File.Exists(WArea & "\" & sSaleJson) Then System.IO.File.Delete(WArea & "\" & sSaleJson)
        If System.IO.File.Exists(WArea & "\" & sCustJson) Then System.IO.File.Delete(WArea & "\" & sCustJson)
        If System.IO.File.Exists(WArea & "\" & sStkJson) Then System.IO.File.Delete(WArea & "\" & sStkJson)
        If System.IO.File.Exists(WArea & "\" & sSASJson) Then System.IO.File.Delete(WArea & "\" & sSASJson)

        ' imCount holds the index of the last row of whichever table is being walked. The record
        ' at that index closes its JSON array instead of being followed by a comma.
        Dim imCount As Integer
        imCount = 0

        ' There is one builder per JSON output. StrSelectstr holds the customers and
        ' StrSelectstrProd the products. StrSelectstrSale and StrCRTnSaleJson are the two halves
        ' of the sale file, StrCMStkJson is the M file and StrSasStkJson is the Sas file.
        Dim StrSelectstr = New StringBuilder()
        Dim StrSelectstrProd = New StringBuilder()
        Dim StrSelectstrSale = New StringBuilder()
        Dim StrCRTnSaleJson = New StringBuilder()
        Dim StrCMStkJson = New StringBuilder()
        Dim StrSasStkJson = New StringBuilder()

        Dim curdateIMS As String = ""
        Dim curdateIMS1 As String = ""
        ' The period bounds become Access date literals of the form #MM-dd-yyyy#, e.g.
        ' 05/03/2024 gives #03-05-2024#.
        curdateIMS = "#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#"
        curdateIMS1 = "#" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#"
        Dim strCurrentDateTime As String = Now.ToString & vbNewLine

        Dim tax1 As New DataTable

        ' Totals the percent of every taxplan row per taxname, so a name with rows of 9 and 9 gets
        ' TotTaxPer 18. Each loop below looks up a line's tax name here with Compute. A name that
        ' is not found gives DBNull, which becomes an empty string and then 0 in the JSON through
        ' Val.
        tax1 = mpReturnDatatable("Select taxname, sum(percent) as TotTaxPer from taxplan group by taxname", G_DtoleCon)

        '*************** Customer Fetch *****************************

        strsqlstring = "select distinct party.* from ((sale left join party on sale.pcode=party.pcode) left join saledetail on sale.invno=saledetail.invno) " & _
                        " left join product on saledetail.pno1=product.pno1 where invdate between " & curdateIMS & " And " & _
                        curdateIMS1 & " and product.company in(" & str1 & ") order by party.pname"

        ' Selects the distinct parties that bought at least one product of a selected company in
        ' the period; a party with many such invoices appears once. The left joins mean that a
        ' sale whose party row is missing still yields a row, with every party column null.
        mytemp3 = mpReturnDatatable(strsqlstring, G_DtoleCon)

        '****************** Product Fetch ***************************************

        strsqlstring1 = "select  product.pno1, product.pname,product.saletax,product.company,product.pack1, product.pack2, " & _
                        "product.prodpack, product.iuc as product_iuc, " & _
                        " last(stock.salerate) as pts, last(stock.traderate) as ptr,last(stock.mrp) as smrp, party.pcode, party.pname as CompanyName " & _
                        "   from (((sale left join saledetail on sale.invno=saledetail.invno) left join product on saledetail.pno1=product.pno1) left join stock on product.pno1=stock.pno1) left join party on product.company=party.pcode " & _
                        " where invdate between " & _
                        curdateIMS & " And " & curdateIMS1 & " And product.company in (" & str1 & ") " & _
                        " group by product.pno1, product.pname,product.saletax,product.company,product.pack1, product.pack2, product.prodpack, product.iuc, party.pcode, party.pname order by product.pname"
        ' Returns one row per product sold in the period for the selected companies, with its
        ' company name taken from party. Access's Last aggregate takes the rates of a single stock
        ' row per product, so PTS, PTR and MRP come from one batch even when that product's
        ' batches differ.
        mytemp4 = mpReturnDatatable(strsqlstring1, G_DtoleCon)

        '****************** Sale Transaction Fetch ***************************************

        strsqlstring3 = "select saledetail.*, stock.purchaserate, stock.expdate as expiryDate, sale.invdate, " & _
                        "sale.pcode, product.pname as PrdName, product.pack1, product.pack2, product.prodpack, party.pname as CompanyName,product.company as companyCode from" & _
                        " (((sale left join saledetail on sale.invno=saledetail.invno) " & _
                        "  left join stock on saledetail.pno1=stock.pno1 ) left join product on stock.pno1=product.pno1) " & _
                        " left join party on product.company=party.pcode " & _
                        " where (invdate >=" & curdateIMS & " And invdate <=" & curdateIMS1 & ") And " & _
                        "product.company In (" & str1 & ") " & _
                        " And saledetail.batchno=stock.batchno"

        ' Returns every sale line in the period for the selected companies, joined to its own
        ' batch in stock. The batchno match is in the WHERE clause, so a line with no stock row
        ' for its batch is dropped. This table feeds both the sale file and the M file.
        mytemp7 = mpReturnDatatable(strsqlstring3, G_DtoleCon)

        '****************** Credit Transaction Fetch ***************************************
        strsqlstring4 = "Select creditdetail.* from (credit inner join creditdetail On credit.creditno=creditdetail.creditno) " & _
                    " inner join product On creditdetail.pno1=product.pno1" & _
                    " where creditdate between " & curdateIMS & " And " & curdateIMS1 & " And product.company " & _
                    "In (" & str1 & ")"

        ' Selects credit note lines in the period for the selected companies; they become the SR
        ' records that follow the sales in the sale file.
        mytemp5 = mpReturnDatatable(strsqlstring4, G_DtoleCon)

        ''****************** Opening Stock Fetch ***************************************
        strsqlstring51 = "Select prodstockopening.* from ((sale left join saledetail On sale.invno=saledetail.invno) " & _
                    " Left join prodstockopening On saledetail.pno1=prodstockopening.pno1) " & _
                    " left join product On prodstockopening.pno1=product.pno1 " & _
                    " where sale.invdate between " & curdateIMS & " And " & curdateIMS1 & " And product.company In " & _
                    "(" & str1 & ")"

        Dim mysas As New DataTable
        Dim sql31 As String = ""
        Dim sql32 As String = ""
        Dim sql33 As String = ""
        Dim sql34 As String = ""
        Dim sql35 As String = ""

        sql32 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from ((((sale inner join saledetail On sale.invno=saledetail.invno) " & _
                " inner join stock As s On saledetail.pno1=s.pno1 And saledetail.batchno=s.batchno) " & _
                " inner join product On saledetail.pno1=product.pno1) " & _
                " left join party On product.company=party.pcode) where (sale.invdate between " & curdateIMS & " And " & curdateIMS1 & ") " & _
                 "And product.company In(" & str1 & ")"

        sql33 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from ((((purchase inner join purchasedetail On purchase.sno=purchasedetail.sno) " & _
                 " inner join stock As s On purchasedetail.pno1=s.pno1 And purchasedetail.batchno=s.batchno) " & _
                 " inner join product On purchasedetail.pno1=product.pno1) " & _
                 " left join party On product.company=party.pcode)" & _
                 " where (purchase.sdate between " & curdateIMS & " And " & curdateIMS1 & ") And product.company In(" & str1 & ")"

        sql34 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from ((((credit inner join creditdetail On credit.creditno=creditdetail.creditno) " & _
                " inner join stock As s On creditdetail.pno1=s.pno1 And creditdetail.batchno=s.batchno) " & _
                " inner join product On creditdetail.pno1=product.pno1) " & _
                " left join party On product.company=party.pcode)" & _
                " where (credit.creditdate between " & curdateIMS & " And " & curdateIMS1 & ") And creditdetail.status='F' and product.company in(" & str1 & ")"

        sql35 = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from ((((debit inner join debitdetail On debit.creditno=debitdetail.creditno) " & _
                " inner join stock as s On debitdetail.pno1=s.pno1 And debitdetail.batchno=s.batchno) " & _
                " inner join product On debitdetail.pno1=product.pno1) " & _
                " left join party On product.company=party.pcode)" & _
                " where (debit.creditdate between " & curdateIMS & " and " & curdateIMS1 & ") and debitdetail.status='F' and product.company in(" & str1 & ")"

        ' Combines product-batch rows moved in the period by sales, purchases, credit notes and
        ' debit notes; the last two count only lines with status F. Each part joins stock on both
        ' product and batch, so the rates and expiry belong to the exact batch that moved.
        sql31 = sql32 & " union all " & sql33 & " union all " & sql34 & " union all " & sql35

        ' The outer distinct keeps one row per product, batch, rate set, expiry and company. mysas
        ' is used only to find the expiry date of a returned batch in the sales-return loop.
        sql31 = " select distinct temptbl.pname,temptbl.pno1,temptbl.batchno,temptbl.pts,temptbl.ptr,temptbl.smrp,temptbl.expdate, temptbl.company , temptbl.companyname from (" & sql31 & ") as temptbl order by temptbl.pname"
        mysas = mpReturnDatatable(sql31, G_DtoleCon)

        If CallingSource = False Then
            Wait.Show()
            ' The progress bar counts rows of the table being walked and is reset in the same way
            ' for each later section.
            Wait.ProgressBar1.Maximum = mytemp3.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Parties..."
        End If

        ' DoEvents lets the Wait form repaint and handle input before the long loops start.
        Application.DoEvents()

        Dim I As Integer = 0
        Dim TmpTbl As New DataTable
        TmpTbl.Columns.Add("STK_CODE")
        TmpTbl.Columns.Add("CUST_CODE")
        TmpTbl.Columns.Add("CUST_NAME")
        TmpTbl.Columns.Add("CUST_ADD")
        TmpTbl.Columns.Add("cust_add1")
        TmpTbl.Columns.Add("cust_add2")
        TmpTbl.Columns.Add("city")
        TmpTbl.Columns.Add("state")
        TmpTbl.Columns.Add("zip")
        TmpTbl.Columns.Add("tel")
        TmpTbl.Columns.Add("DL_Number")
        TmpTbl.Columns.Add("GSTIN")

        Dim dr2 As DataRow

        Dim StrSelectstrParty As String = ""
        Dim StrSelectstrPartyTxt As String = ""
        Dim StrCustStkTxt = New StringBuilder()
        StrCustStkTxt.Clear()

        ' Header line of the C file. Each data line below has the same fields, separated by | and
        ' padded to fixed widths.
        StrSelectstrParty = "STK_CODE|CUST_CODE|CUST_NAME|CUST_ADD|CUST_ADD1|CUST_ADD2|CITY|STATE|ZIP|TEL|DL_NUMBER|GSTIN"

        StrCustStkTxt.AppendLine(StrSelectstrParty)

        Dim STK_CODE As String = ""
        Dim CUST_CODE As String = ""
        Dim CUST_NAME As String = ""
        Dim CUST_ADD As String = ""
        Dim cust_add1 As String = ""
        Dim cust_add2 As String = ""
        Dim city As String = ""
        Dim state As String = ""
        Dim zip As String = ""
        Dim tel As String = ""
        Dim DL_Number As String = ""
        Dim GSTIN As String = ""

        imCount = 0
        imCount = mytemp3.Rows.Count - 1
        mpWriteToTextFile(spath, "Party Row:" & mytemp3.Rows.Count.ToString, 1)

        While I < mytemp3.Rows.Count


            If CallingSource = False Then
                Wait.ProgressBar1.Value = I
            End If
            STK_CODE = scustcode

            ' LTrim removes the leading space that Str puts before a non-negative number, so a
            ' pcode of 57 is written as 57.
            CUST_CODE = LTrim(Str(mytemp3.Rows(I).Item("pcode").ToString))
            ' The name is cut to 30 characters and later padded to 50. The three address lines are
            ' each cut to 50, and a null in any of these columns becomes an empty string.
            CUST_NAME = Mid(mytemp3.Rows(I).Item("pname").ToString, 1, 30)
            CUST_ADD = IIf(IsDBNull(mytemp3.Rows(I).Item("address1")), "", mytemp3.Rows(I).Item("address1").ToString)
            If CUST_ADD.Length > 50 Then CUST_ADD = CUST_ADD.Substring(0, 50)
            cust_add1 = IIf(IsDBNull(mytemp3.Rows(I).Item("address2")), "", mytemp3.Rows(I).Item("address2").ToString)
            If cust_add1.Length > 50 Then cust_add1 = cust_add1.Substring(0, 50)
            cust_add2 = IIf(IsDBNull(mytemp3.Rows(I).Item("address3")), "", mytemp3.Rows(I).Item("address3").ToString)
            If cust_add2.Length > 50 Then cust_add2 = cust_add2.Substring(0, 50)
            city = IIf(IsDBNull(mytemp3.Rows(I).Item("city")), "", mytemp3.Rows(I).Item("city").ToString)
            state = IIf(IsDBNull(mytemp3.Rows(I).Item("state")), "", mytemp3.Rows(I).Item("state").ToString)

            zip = IIf(IsDBNull(mytemp3.Rows(I).Item("pincode")), "", mytemp3.Rows(I).Item("pincode").ToString)
            tel = IIf(IsDBNull(mytemp3.Rows(I).Item("phone1")), "", mytemp3.Rows(I).Item("phone1").ToString)
            ' dlno and bstno are read with ToString, which also turns DBNull into an empty string,
            ' so no IsDBNull check is needed here.
            DL_Number = mytemp3.Rows(I).Item("dlno").ToString
            GSTIN = mytemp3.Rows(I).Item("bstno").ToString

            ' PadRight only widens a value and never cuts it. A city longer than 30 characters is
            ' kept whole and pushes the later columns of that line to the right.
            StrSelectstrPartyTxt = scustcode.PadRight(5) & "|" & CUST_CODE.PadRight(20) & "|" & CUST_NAME.PadRight(50) & "|" & _
            CUST_ADD.PadRight(50) & "|" & cust_add1.PadRight(50) & "|" & cust_add2.PadRight(50) & "|" & city.PadRight(30) & "|" & _
            state.PadRight(30) & "|" & zip.PadRight(10) & "|" & tel.PadRight(15) & "|" & DL_Number.PadRight(25) & "|" & GSTIN.PadRight(18)

            StrCustStkTxt.AppendLine(StrSelectstrPartyTxt)

            dr2 = TmpTbl.NewRow
            dr2("STK_CODE") = scustcode
            dr2("CUST_CODE") = LTrim(Str(mytemp3.Rows(I).Item("pcode").ToString))
            dr2("CUST_NAME") = Mid(mytemp3.Rows(I).Item("pname").ToString, 1, 30)
            dr2("CUST_ADD") = cust_add2
            dr2("cust_add1") = cust_add2
            dr2("city") = city
            dr2("state") = state
            dr2("zip") = zip
            dr2("tel") = tel
            dr2("DL_Number") = DL_Number
            dr2("GSTIN") = GSTIN

            TmpTbl.Rows.Add(dr2)

            ' The customer array opens with the first record and closes after the record at
            ' imCount. With no customers the builder stays empty, so the .json file is written
            ' empty rather than as [].
            If I = 0 Then StrSelectstr.Append("[")
            StrSelectstr.Append("{")

            StrSelectstr.Append("""STK_CODE"":""" & scustcode & """,")
            StrSelectstr.Append("""CUST_CODE"":""" & CUST_CODE & """,")
            StrSelectstr.Append("""CUST_NAME"":""" & JsonText(CUST_NAME) & """,")
            StrSelectstr.Append("""CUST_ADD"":""" & JsonText(CUST_ADD) & """,")
            StrSelectstr.Append("""CUST_ADD1"":""" & JsonText(cust_add1) & """,")
            StrSelectstr.Append("""CUST_ADD2"":""" & JsonText(cust_add2) & """,")
            StrSelectstr.Append("""CITY"":""" & JsonText(city) & """,")
            StrSelectstr.Append("""STATE"":""" & JsonText(state) & """,")
            ' ZIP is written as a bare number through Val, which skips spaces and stops at the
            ' first character that is not a digit. A pin of 560 001 gives 560001, and an empty pin
            ' gives 0.
            StrSelectstr.Append("""ZIP"":" & Val(zip) & ",")
            StrSelectstr.Append("""TEL"":""" & JsonText(tel) & """,")
            StrSelectstr.Append("""DL_Number"":""" & JsonText(DL_Number) & """,")
            StrSelectstr.Append("""GSTIN"":""" & JsonText(GSTIN) & """")
            If I = imCount Then
                StrSelectstr.Append("}")
                StrSelectstr.Append("]")
            Else
                StrSelectstr.Append("},")
            End If
            I = I + 1
        End While


        ' Both customer files are written with overwrite, so they hold this run's rows only.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sCustTxt, StrCustStkTxt.ToString, False)
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sCustJson, StrSelectstr.ToString, False)


        '****************** Product Fetch ***************************************

        Dim strprodstock As String = ""

        strprodstock = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno," & _
                      "s.expdate from  (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in " & _
                      " (select saledetail.pno1 from saledetail where invno in " & _
                      " (select sale.invno from sale where invdate between " & curdateIMS & " and " & curdateIMS1 & "))" & _
                      " where product.company in (" & str1 & ")"

        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = mytemp4.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Products..."
        End If

        Application.DoEvents()


        I = 0

        Dim TmpTbl1 As New DataTable
        TmpTbl1.Columns.Add("STK_CODE")
        TmpTbl1.Columns.Add("COMP_CODE")
        TmpTbl1.Columns.Add("COMP_NAME")
        TmpTbl1.Columns.Add("PROD_CODE")
        TmpTbl1.Columns.Add("PROD_NAME")
        TmpTbl1.Columns.Add("PACK_NAME")
        TmpTbl1.Columns.Add("PTS")
        TmpTbl1.Columns.Add("PTR")
        TmpTbl1.Columns.Add("MRP")
        TmpTbl1.Columns.Add("HSNCODE")
        TmpTbl1.Columns.Add("GST")
        TmpTbl1.Columns.Add("PRODUCT_IUC")

        Dim dr1 As DataRow

        Dim StrSelectstrProd1 As String = ""
        Dim StrSelectstrProd1Txt As String = ""

        Dim StrProdStkTxt = New StringBuilder()

        StrProdStkTxt.Clear()
        StrSelectstrProd1 = "STK_CODE|COMP_CODE|COMP_NAME|PROD_CODE|PROD_NAME|PACK_NAME|PTS|PTR|MRP|HSNCODE|GST|PRODUCT_IUC"
        StrProdStkTxt.AppendLine(StrSelectstrProd1)


        Dim PSTK_CODE As String = ""
        Dim COMP_CODE As String = ""
        Dim COMP_NAME As String = ""
        Dim PROD_CODE As String = ""
        Dim PROD_NAME As String = ""
        Dim PACK_NAME As String = ""
        Dim PTS As String = ""
        Dim PTR As String = ""
        Dim MRP As String = ""
        Dim HSNCODE As String = ""
        Dim strgst As String = ""
        Dim proiuc As String = ""

        imCount = 0
        imCount = mytemp4.Rows.Count - 1
        mpWriteToTextFile(spath, "Product Row:" & mytemp4.Rows.Count.ToString, 1)

        While I < mytemp4.Rows.Count

            strgst = 0
            ' GST is the summed percent for the product's saletax name, kept as text. An unknown
            ' tax name leaves it empty, so the text line shows blanks there and the JSON shows 0.
            strgst = tax1.Compute("sum(TotTaxPer)", "taxname='" & mytemp4.Rows(I).Item("saletax").ToString & "'").ToString
            PSTK_CODE = scustcode

            Mytable3_.MoveFirst()
            COMP_CODE = mytemp4.Rows(I).Item("pcode").ToString
            COMP_NAME = mytemp4.Rows(I).Item("CompanyName").ToString
            PROD_CODE = mytemp4.Rows(I).Item("PNO1").ToString
            PROD_NAME = mytemp4.Rows(I).Item("pname").ToString
            ' The pack text is pack1, a lower-case x and pack2, for example 10x15. LTrim again
            ' strips the sign space that Str adds.
            PACK_NAME = LTrim(Str(mytemp4.Rows(I).Item("pack1").ToString)) & "x" & LTrim(Str(mytemp4.Rows(I).Item("pack2").ToString))
            PTS = LTrim(Str(mytemp4.Rows(I).Item("pts").ToString))
            PTR = mytemp4.Rows(I).Item("ptr").ToString
            MRP = LTrim(Str(mytemp4.Rows(I).Item("smrp").ToString))
            ' HSNCODE is taken from the product's ProdPack column.
            HSNCODE = mytemp4.Rows(I).Item("ProdPack").ToString

            proiuc = mytemp4.Rows(I).Item("product_iuc").ToString

            If CallingSource = False Then
                Wait.ProgressBar1.Value = I
            End If

            ' The product line follows the header order. Rates are padded to 8 and GST to 3, and
            ' longer values widen their column instead of being cut.
            StrSelectstrProd1Txt = PSTK_CODE.PadRight(5) & "|" & COMP_CODE.PadRight(20) & "|" & COMP_NAME.PadRight(50) & "|" & _
            PROD_CODE.PadRight(20) & "|" & PROD_NAME.PadRight(50) & "|" & PACK_NAME.PadRight(50) & "|" & PTS.PadRight(8) & "|" & _
           PTR.PadRight(8) & "|" & MRP.PadRight(8) & "|" & HSNCODE.PadRight(10) & "|" & _
                strgst.ToString.PadRight(3) & "|" & proiuc.PadRight(9)

            StrProdStkTxt.AppendLine(StrSelectstrProd1Txt)


            dr1 = TmpTbl1.NewRow

            dr1("STK_CODE") = scustcode
            dr1("COMP_CODE") = LTrim(Str(mytemp4.Rows(I).Item("company").ToString))
            dr1("COMP_NAME") = mytemp4.Rows(I).Item("CompanyName").ToString
            dr1("PROD_CODE") = LTrim(Str(mytemp4.Rows(I).Item("pno1").ToString))
            dr1("PROD_NAME") = mytemp4.Rows(I).Item("pname").ToString
            dr1("PACK_NAME") = LTrim(Str(mytemp4.Rows(I).Item("pack1").ToString)) & "x" & LTrim(Str(mytemp4.Rows(I).Item("pack2").ToString))
            dr1("PTS") = PTS
            dr1("PTR") = PTR
            dr1("MRP") = MRP
            dr1("HSNCODE") = HSNCODE
            dr1("GST") = strgst
            dr1("PRODUCT_IUC") = proiuc

            TmpTbl1.Rows.Add(dr1)

            ' PTS, PTR, MRP, HSNCODE and GST are written as bare numbers through Val. An HSN code
            ' with a leading zero loses it, so 0401 becomes 401, and empty values become 0.
            If I = 0 Then StrSelectstrProd.Append("[")
            StrSelectstrProd.Append("{")

            StrSelectstrProd.Append("""STK_CODE"":""" & PSTK_CODE & """,")
            StrSelectstrProd.Append("""COMP_CODE"":""" & COMP_CODE & """,")
            StrSelectstrProd.Append("""COMP_NAME"":""" & JsonText(COMP_NAME) & """,")
            StrSelectstrProd.Append("""PROD_CODE"":""" & PROD_CODE & """,")
            StrSelectstrProd.Append("""PROD_NAME"":""" & JsonText(PROD_NAME) & """,")
            StrSelectstrProd.Append("""PACK_NAME"":""" & PACK_NAME & """,")
            StrSelectstrProd.Append("""PTS"":" & Val(PTS) & ",")
            StrSelectstrProd.Append("""PTR"":" & Val(PTR) & ",")
            StrSelectstrProd.Append("""MRP"":" & Val(MRP) & ",")
            StrSelectstrProd.Append("""HSNCODE"":" & Val(HSNCODE) & ",")
            StrSelectstrProd.Append("""GST"":" & Val(strgst) & ",")
            StrSelectstrProd.Append("""PRODUCT_IUC"":""" & proiuc & """")
            If I = imCount Then
                StrSelectstrProd.Append("}")
                StrSelectstrProd.Append("]")
            Else
                StrSelectstrProd.Append("},")
            End If
            I = I + 1
        End While

        ' The product files are written with overwrite once every product row has been appended.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sProdTxt, StrProdStkTxt.ToString, False)
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sProdJson, StrSelectstrProd.ToString, False)

        '*************** Start Sale Transaction *****************************

        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = mytemp7.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales..."
        End If

        Application.DoEvents()

        '******************************************* Ims Sale ***************************************

        I = 0

        Dim StrSelectSaletxt As String = ""
        Dim StrIMSSaleTxt As String = ""

        Dim TmpTbl3 As New DataTable
        TmpTbl3.Columns.Add("STK_CODE")
        TmpTbl3.Columns.Add("CUST_CODE")
        TmpTbl3.Columns.Add("PROD_CODE")
        TmpTbl3.Columns.Add("TRAN_DATE")
        TmpTbl3.Columns.Add("INV_NUM")
        TmpTbl3.Columns.Add("BATCH_NUM")
        TmpTbl3.Columns.Add("EXP_DATE")
        TmpTbl3.Columns.Add("QTY")
        TmpTbl3.Columns.Add("FREE_UNITS")
        TmpTbl3.Columns.Add("DISCOUNTS")
        TmpTbl3.Columns.Add("SALE_PRICE")
        TmpTbl3.Columns.Add("GST")
        TmpTbl3.Columns.Add("TRAN_TYPE")

        Dim dr3 As DataRow

        Dim columns As String = ""
        Dim StrSelectProd3txt As String = ""

        Dim StrCSaleTxt = New StringBuilder()
        StrCSaleTxt.Clear()

        columns = "STK_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"
        StrCSaleTxt.Append(columns)
        StrCSaleTxt.Append(vbCrLf)

        Dim STK_CODE1 As String = ""
        Dim CUST_CODE1 As String = ""
        Dim PROD_CODE1 As String = ""
        Dim TRAN_DATE As String = ""
        Dim INV_NUM As String = ""
        Dim BATCH_NUM As String = ""
        Dim EXP_DATE As String = ""
        Dim QTY As String = ""
        Dim FREE_UNITS As String = ""
        Dim DISCOUNTS As String = ""
        Dim SALE_PRICE As String = ""
        Dim GST1 As String = ""
        Dim TRAN_TYPE As String = ""

        imCount = 0
        imCount = mytemp7.Rows.Count - 1
        mpWriteToTextFile(spath, "Sale Row:" & mytemp7.Rows.Count.ToString, 1)
        While I < mytemp7.Rows.Count

            If CallingSource = False Then
                Wait.ProgressBar1.Value = I
            End If

            STK_CODE1 = scustcode

            CUST_CODE1 = LTrim(Str(mytemp7.Rows(I).Item("pcode").ToString))
            PROD_CODE1 = LTrim(Str(mytemp7.Rows(I).Item("pNO1").ToString))
            ' The invoice date is written as dd/MM/yy, for example 27/03/18, and a null date gives
            ' an empty field. The expiry below uses MM/yyyy.
            TRAN_DATE = If(IsDBNull(mytemp7.Rows(I).Item("invdate")), "", Format(mytemp7.Rows(I).Item("invdate"), "dd/MM/yy")) '27/03/18
            INV_NUM = mytemp7.Rows(I).Item("invno").ToString
            BATCH_NUM = mytemp7.Rows(I).Item("batchno").ToString
            If Not IsDBNull(mytemp7.Rows(I).Item("expiryDate")) Then
                EXP_DATE = Format(mytemp7.Rows(I).Item("expiryDate"), "MM/yyyy")
            Else
                EXP_DATE = ""
            End If

            GST1 = 0

            ' The tax is looked up by the line's taxper value, which is matched against taxname in
            ' tax1.
            GST1 = tax1.Compute("sum(TotTaxPer)", "taxname='" & mytemp7.Rows(I).Item("taxper").ToString & "'").ToString
            QTY = mytemp7.Rows(I).Item("quantity").ToString
            FREE_UNITS = mytemp7.Rows(I).Item("freequantity").ToString
            DISCOUNTS = mytemp7.Rows(I).Item("discountper").ToString
            SALE_PRICE = mytemp7.Rows(I).Item("rate").ToString
            ' SO marks a sale line. The returns below use SR in the same column of the same file.
            TRAN_TYPE = "SO"

            StrSelectProd3txt = STK_CODE1.PadRight(5) & "|" & CUST_CODE1.PadRight(20) & "|" & PROD_CODE1.PadRight(20) & "|" & _
            TRAN_DATE.PadRight(8) & "|" & INV_NUM.PadRight(20) & "|" & BATCH_NUM.PadRight(20) & "|" & EXP_DATE.PadRight(8) & "|" & _
            QTY.PadRight(10) & "|" & FREE_UNITS.PadRight(10) & "|" & DISCOUNTS.PadRight(6) & "|" & SALE_PRICE.PadRight(8) & "|" & _
            GST1.PadRight(5) & "|" & TRAN_TYPE.PadRight(2)

            StrCSaleTxt.AppendLine(StrSelectProd3txt)
            dr3 = TmpTbl3.NewRow

            dr3("STK_CODE") = scustcode

            dr3("STK_CODE") = CUST_CODE1
            dr3("PROD_CODE") = PROD_CODE1
            dr3("TRAN_DATE") = TRAN_DATE
            dr3("INV_NUM") = INV_NUM
            dr3("BATCH_NUM") = BATCH_NUM
            dr3("EXP_DATE") = EXP_DATE
            dr3("QTY") = QTY
            dr3("FREE_UNITS") = FREE_UNITS
            dr3("DISCOUNTS") = DISCOUNTS
            dr3("SALE_PRICE") = SALE_PRICE
            dr3("GST") = GST1
            dr3("TRAN_TYPE") = TRAN_TYPE
            TmpTbl3.Rows.Add(dr3)

            ' The sale array opens with the first line, but no closing ] is written, not even
            ' after the last record, because the returns continue the same array. The bracket is
            ' added once both parts are known.
            If I = 0 Then StrSelectstrSale.Append("[")

            StrSelectstrSale.Append("{")

            StrSelectstrSale.Append("""STK_CODE"":""" & STK_CODE1 & """,")
            StrSelectstrSale.Append("""CUST_CODE"":""" & CUST_CODE1 & """,")
            StrSelectstrSale.Append("""PROD_CODE"":""" & PROD_CODE1 & """,")
            StrSelectstrSale.Append("""TRAN_DATE"":""" & TRAN_DATE & """,")
            StrSelectstrSale.Append("""INV_NUM"":""" & INV_NUM & """,")
            StrSelectstrSale.Append("""BATCH_NUM"":""" & BATCH_NUM & """,")
            StrSelectstrSale.Append("""EXP_DATE"":""" & EXP_DATE & """,")
            StrSelectstrSale.Append("""QTY"":" & Val(QTY) & ",")
            StrSelectstrSale.Append("""FREE_UNITS"":" & Val(FREE_UNITS) & ",")
            StrSelectstrSale.Append("""DISCOUNTS"":" & Val(DISCOUNTS) & ",")
            StrSelectstrSale.Append("""SALE_PRICE"":" & Val(SALE_PRICE) & ",")
            StrSelectstrSale.Append("""GST"":" & Val(GST1) & ",")
            StrSelectstrSale.Append("""TRAN_TYPE"":""" & TRAN_TYPE & """")
            If I = imCount Then
                StrSelectstrSale.Append("}")
            Else
                StrSelectstrSale.Append("},")
            End If
            I = I + 1
        End While

        ' The sale text file is written fresh with its header and the SO lines. The return loop
        ' later appends its SR lines to it without a second header.
        If System.IO.File.Exists(WArea & "\" & sSaleTxt) Then System.IO.File.Delete(WArea & "\" & sSaleTxt)

        My.Computer.FileSystem.WriteAllText(WArea & "\" & sSaleTxt, StrCSaleTxt.ToString, False)

        Application.DoEvents()

        '*************************** Start Sales Return ****************

        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = mytemp5.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Return..."
        End If

        Application.DoEvents()

        I = 0

        Dim strsetrtn As String = ""
        Dim StrCSaleRtnTxt As String = ""
        Dim StrCRTnSaleTxt = New StringBuilder()
        StrCRTnSaleTxt.Clear()

        Dim STK_CODE2 As String = ""
        Dim CUST_CODE2 As String = ""
        Dim PROD_CODE2 As String = ""
        Dim TRAN_DATE2 As String = ""
        Dim INV_NUM2 As String = ""
        Dim BATCH_NUM2 As String = ""
        Dim EXP_DATE2 As String = ""
        Dim QTY2 As String = ""
        Dim FREE_UNITS2 As String = ""
        Dim DISCOUNTS2 As String = ""
        Dim SALE_PRICE2 As String = ""
        Dim GST12 As String = ""
        Dim TRAN_TYPE2 As String = ""

        imCount = 0
        imCount = mytemp5.Rows.Count - 1
        mpWriteToTextFile(spath, "Sales Return Row: " & mytemp5.Rows.Count.ToString, 1)
        While I < mytemp5.Rows.Count

            If CallingSource = False Then
                Wait.ProgressBar1.Value = I
            End If

            Mytable8_.MoveFirst()
            Mytable8_.Find("pno1=" & Val(mytemp5.Rows(I).Item("pNO1").ToString), 0, SearchDirectionEnum.adSearchForward)

            STK_CODE2 = scustcode
            ' Customer and date come from the sale invoice named by RetInvno, less a "SALE-"
            ' prefix. A return with no RetInvno, or one whose invoice is not in the sale table,
            ' gets them empty.
            Dim sRetInvno As String = Replace(mytemp5.Rows(I).Item("RetInvno").ToString.ToUpper, "SALE-", "")
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & sRetInvno.Replace("'", "''") & "'")
            If sRetInvno <> "" And Not Mytable5_.EOF Then
                CUST_CODE2 = LTrim(Str(Mytable5_.Fields("pcode").Value))
            Else
                CUST_CODE2 = ""
            End If

            ' PROD_CODE2 also serves as the numeric pno1 in the mysas filter, so it has to be a
            ' plain number.
            PROD_CODE2 = LTrim(Str(mytemp5.Rows(I).Item("pNO1").ToString))

            TRAN_DATE2 = If(Mytable5_.EOF, "", Format(Mytable5_.Fields("invdate").Value, "dd/MM/yy"))
            INV_NUM2 = mytemp5.Rows(I).Item("creditno").ToString
            BATCH_NUM2 = mytemp5.Rows(I).Item("batchno").ToString

            EXP_DATE2 = ""
            Dim PTRRows53() As DataRow
            ' The return's expiry is looked up in mysas by product and batch, and only the first
            ' match is used. A batch that did not move in the period leaves EXP_DATE2 empty.
            ' Quotes in the batch number are doubled for the filter syntax.
            PTRRows53 = mysas.Select("pno1=" & PROD_CODE2.ToString & " and batchno='" & BATCH_NUM2.Replace("'", "''") & "'")

            If PTRRows53.Length > 0 Then
                If IsDBNull(PTRRows53(0).Item("expdate")) Then
                    EXP_DATE2 = ""
                Else
                    Dim Tmpmonth As Date
                    Dim rsAD331_2 As Date
                    rsAD331_2 = PTRRows53(0).Item("expdate")
                    ' Moving the date to the last day of its month leaves the MM/yyyy text the
                    ' same, so a stored 10/02/2025 prints as 02/2025.
                    Tmpmonth = New Date(rsAD331_2.Year, rsAD331_2.Month, DateTime.DaysInMonth(rsAD331_2.Year, rsAD331_2.Month))
                    EXP_DATE2 = Format(Tmpmonth, "MM/yyyy")

                End If
            End If

            ' Return quantities come from quantity and quantityfree, and the price comes from
            ' rate1 rather than rate.
            QTY2 = mytemp5.Rows(I).Item("quantity").ToString
            FREE_UNITS2 = mytemp5.Rows(I).Item("quantityfree").ToString
            DISCOUNTS2 = mytemp5.Rows(I).Item("discountper").ToString
            SALE_PRICE2 = mytemp5.Rows(I).Item("rate1").ToString

            GST12 = 0

            ' For returns, the tax name is read from the taxtype column.
            GST12 = tax1.Compute("sum(TotTaxPer)", "taxname='" & mytemp5.Rows(I).Item("taxtype").ToString & "'").ToString
            TRAN_TYPE2 = "SR"

            Dim strCRTnJson As String = ""

            StrCSaleRtnTxt = STK_CODE2.PadRight(5) & "|" & CUST_CODE2.PadRight(20) & "|" & PROD_CODE2.PadRight(20) & "|" & _
                            TRAN_DATE2.PadRight(8) & "|" & INV_NUM2.PadRight(20) & "|" & BATCH_NUM2.PadRight(20) & "|" & EXP_DATE2.PadRight(8) & "|" & _
                            QTY2.PadRight(10) & "|" & FREE_UNITS2.PadRight(10) & "|" & DISCOUNTS2.PadRight(6) & "|" & SALE_PRICE2.PadRight(8) & "|" & _
                            GST12.PadRight(5) & "|" & TRAN_TYPE2.PadRight(2)

            StrCRTnSaleTxt.AppendLine(StrCSaleRtnTxt)

            ' The first return continues the sale array. It adds a comma when at least one sale
            ' record was written, and otherwise opens the array itself.
            If I = 0 Then
                If StrSelectstrSale.Length > 0 Then
                    StrCRTnSaleJson.Append(",")
                Else
                    StrCRTnSaleJson.Append("[")
                End If
            End If

            StrCRTnSaleJson.Append("{")

            StrCRTnSaleJson.Append("""STK_CODE"":""" & STK_CODE2 & """,")
            StrCRTnSaleJson.Append("""CUST_CODE"":""" & CUST_CODE2 & """,")
            StrCRTnSaleJson.Append("""PROD_CODE"":""" & PROD_CODE2 & """,")
            StrCRTnSaleJson.Append("""TRAN_DATE"":""" & TRAN_DATE2 & """,")
            StrCRTnSaleJson.Append("""INV_NUM"":""" & INV_NUM2 & """,")
            StrCRTnSaleJson.Append("""BATCH_NUM"":""" & BATCH_NUM2 & """,")
            StrCRTnSaleJson.Append("""EXP_DATE"":""" & EXP_DATE2 & """,")
            StrCRTnSaleJson.Append("""QTY"":" & Val(QTY2) & ",")
            StrCRTnSaleJson.Append("""FREE_UNITS"":" & Val(FREE_UNITS2) & ",")
            StrCRTnSaleJson.Append("""DISCOUNTS"":" & Val(DISCOUNTS2) & ",")
            StrCRTnSaleJson.Append("""SALE_PRICE"":" & Val(SALE_PRICE2) & ",")
            StrCRTnSaleJson.Append("""GST"":" & Val(GST12) & ",")
            StrCRTnSaleJson.Append("""TRAN_TYPE"":""" & TRAN_TYPE2 & """")

            If I = imCount Then
                StrCRTnSaleJson.Append("}")
            Else
                StrCRTnSaleJson.Append("},")
            End If
            I = I + 1
        End While

        ' The SR lines are appended to the sale text file right after the SO lines.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sSaleTxt, StrCRTnSaleTxt.ToString, True)

        ' With returns, the sale part is written first and the return part is appended, and the
        ' single ] ends the array. Without returns, ] is added to the sales, with [ first when
        ' there were none, so an empty period gives []. Two sales and one return give
        ' [{sale},{sale},{return}].
        If StrCRTnSaleJson.Length > 0 Then
            StrCRTnSaleJson.Append("]")
            My.Computer.FileSystem.WriteAllText(WArea & "\" & sSaleJson, StrSelectstrSale.ToString, False)
            My.Computer.FileSystem.WriteAllText(WArea & "\" & sSaleJson, StrCRTnSaleJson.ToString, True)
        Else
            If StrSelectstrSale.Length = 0 Then StrSelectstrSale.Append("[")
            StrSelectstrSale.Append("]")
            My.Computer.FileSystem.WriteAllText(WArea & "\" & sSaleJson, StrSelectstrSale.ToString, False)
        End If
        '************************************************* IMS Stock Part *****************************************

        If CallingSource = False Then
            ' The M section walks mytemp7 again, so it has one record per sale line, just like the
            ' SO records.
            Wait.ProgressBar1.Maximum = mytemp7.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting M Sales..."
        End If

        Application.DoEvents()

        I = 0

        Dim MSTK_CODE As String = ""
        Dim Minv_date As String = ""
        Dim mprod_CODE As String = ""
        Dim mprod_name As String = ""
        Dim mpack_size As String = ""
        Dim mcomp_name As String = ""
        Dim mcomp_code As String = ""
        Dim mBatchNum As String = ""
        Dim mexp_date As String = ""
        Dim mpts As String = ""
        Dim mptr As String = ""
        Dim mmrp As String = ""
        Dim mHSNCODE As String = ""
        Dim gstm As String = ""

        Dim TmpTbl4 As New DataTable
        TmpTbl4.Columns.Add("STK_CODE")
        TmpTbl4.Columns.Add("inv_date")
        TmpTbl4.Columns.Add("prod_CODE")
        TmpTbl4.Columns.Add("prod_name")
        TmpTbl4.Columns.Add("pack_size")
        TmpTbl4.Columns.Add("comp_name")
        TmpTbl4.Columns.Add("comp_code")
        TmpTbl4.Columns.Add("BatchNum")
        TmpTbl4.Columns.Add("exp_date")
        TmpTbl4.Columns.Add("pts")
        TmpTbl4.Columns.Add("ptr")
        TmpTbl4.Columns.Add("mrp")
        TmpTbl4.Columns.Add("HSNCODE")
        TmpTbl4.Columns.Add("GST")

        Dim dr4 As DataRow

        Dim StrCStkTxt01 As String = ""
        Dim StrCStkTxt As String = ""
        Dim StrCMStkTxt = New StringBuilder()

        StrCMStkTxt.Clear()

        StrCStkTxt01 = "STK_CODE|inv_date|prod_CODE|prod_name|pack_size|comp_name|comp_code|BatchNum|EXP_DATE|pts|PTR|MRP|HSNCODE|GST"
        StrCMStkTxt.AppendLine(StrCStkTxt01)

        imCount = 0
        imCount = mytemp7.Rows.Count - 1
        mpWriteToTextFile(spath, "M Sales Row:" & mytemp7.Rows.Count.ToString, 1)

        While I < mytemp7.Rows.Count

            If CallingSource = False Then
                Wait.ProgressBar1.Value = I
            End If

            MSTK_CODE = scustcode
            ' The invoice date is dd/MM/yyyy, which is ten characters. PadRight(8) therefore adds
            ' nothing, and this column is wider than its nominal 8.
            Minv_date = Format(mytemp7.Rows(I).Item("invdate"), "dd/MM/yyyy")

            mprod_CODE = LTrim(Str(mytemp7.Rows(I).Item("pNO1").ToString))
            mprod_name = mytemp7.Rows(I).Item("PrdName").ToString

            ' The pack here uses an upper-case X, unlike the lower-case x in the product file.
            mpack_size = LTrim(Str(mytemp7.Rows(I).Item("pack1").ToString)) & "X" & LTrim(Str(mytemp7.Rows(I).Item("pack2").ToString))
            mcomp_name = mytemp7.Rows(I).Item("companyname").ToString

            mcomp_code = mytemp7.Rows(I).Item("companycode").ToString
            mBatchNum = mytemp7.Rows(I).Item("batchno").ToString

            If Not IsDBNull(mytemp7.Rows(I).Item("expiryDate")) Then
                mexp_date = Format(mytemp7.Rows(I).Item("expiryDate"), "MM/yyyy")
            Else
                mexp_date = ""
            End If
            ' In this file, pts carries the batch purchase rate from stock, PTR carries the sale
            ' line's own rate and MRP carries the line's mrp column. None of them is the product's
            ' stored rate.
            mpts = mytemp7.Rows(I).Item("purchaserate").ToString
            mptr = mytemp7.Rows(I).Item("rate").ToString

            mmrp = mytemp7.Rows(I).Item("mrp").ToString

            gstm = 0
            ' GST follows the same taxper lookup as the sale record built from the same row.
            gstm = tax1.Compute("sum(TotTaxPer)", "taxname='" & mytemp7.Rows(I).Item("taxper").ToString & "'").ToString
            mHSNCODE = mytemp7.Rows(I).Item("prodpack").ToString

            StrCStkTxt = MSTK_CODE.PadRight(5) & "|" & Minv_date.PadRight(8) & "|" & mprod_CODE.PadRight(10) & "|" & mprod_name.PadRight(50) & "|" & mpack_size.PadRight(50) & "|" & mcomp_name.PadRight(50) & "|" & mcomp_code.PadRight(10) & "|" & _
            mBatchNum.PadRight(20) & "|" & mexp_date.PadRight(8) & "|" & mpts.PadRight(8) & "|" & mptr.PadRight(8) & "|" & mmrp.PadRight(8) & "|" & mHSNCODE.PadRight(10) & "|" & gstm.PadRight(3)

            StrCMStkTxt.AppendLine(StrCStkTxt)

            dr4 = TmpTbl4.NewRow
            dr4("STK_CODE") = MSTK_CODE
            dr4("inv_date") = Minv_date
            dr4("prod_CODE") = mprod_CODE
            dr4("prod_name") = mprod_name
            dr4("pack_size") = mpack_size
            dr4("comp_name") = mcomp_name
            dr4("comp_code") = mcomp_code
            dr4("BatchNum") = mBatchNum
            dr4("exp_date") = mexp_date
            dr4("pts") = mpts
            dr4("PTR") = mptr
            dr4("MRP") = mmrp
            dr4("HSNCODE") = mHSNCODE
            dr4("GST") = gstm

            TmpTbl4.Rows.Add(dr4)

            ' The array opens with the first record and closes at imCount. With no sale lines the
            ' M JSON file is written empty.
            If I = 0 Then StrCMStkJson.Append("[")

            StrCMStkJson.Append("{")

            StrCMStkJson.Append("""STK_CODE"":""" & MSTK_CODE & """,")
            StrCMStkJson.Append("""inv_date"":""" & Minv_date & """,")
            StrCMStkJson.Append("""prod_CODE"":""" & mprod_CODE & """,")
            StrCMStkJson.Append("""prod_name"":""" & JsonText(mprod_name) & """,")
            StrCMStkJson.Append("""pack_size"":""" & mpack_size & """,")
            StrCMStkJson.Append("""comp_name"":""" & JsonText(mcomp_name) & """,")
            StrCMStkJson.Append("""comp_code"":""" & mcomp_code & """,")
            StrCMStkJson.Append("""BatchNum"":""" & mBatchNum & """,")
            StrCMStkJson.Append("""EXP_DATE"":""" & mexp_date & """,")
            StrCMStkJson.Append("""pts"":" & Val(mpts) & ",")
            StrCMStkJson.Append("""PTR"":" & Val(mptr) & ",")
            StrCMStkJson.Append("""MRP"":" & Val(mmrp) & ",")
            StrCMStkJson.Append("""HSNCODE"":" & Val(mHSNCODE) & ",")
            StrCMStkJson.Append("""GST"":" & Val(gstm))
            If I = imCount Then
                StrCMStkJson.Append("}")
                StrCMStkJson.Append("]")
            Else
                StrCMStkJson.Append("},")
            End If
            I = I + 1
        End While

        My.Computer.FileSystem.WriteAllText(WArea & "\" & sStkTxt, StrCMStkTxt.ToString, False)
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sStkJson, StrCMStkJson.ToString, False)

        Dim sTmpAll As String = ""
        Dim sTmp3 As String = ""
        Dim sTmp4 As String = ""
        Dim sTmp6 As String = ""
        Dim sTmp7 As String = ""
        Dim sTmp10 As String

        Dim strmys As New StringBuilder
        Dim mjsontmp As String

        ' Every union member below returns the same 14 columns in the same order, as an Access
        ' union needs. This member covers batches that have an opening stock entry.
        mjsontmp = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=prodstockopening.batchno and party.pcode in (" & str1 & ")"
        ' Each of the other members lists product batches found in one movement table with a
        ' non-zero quantity and a matching stock batch. The tables are sales, purchases, credits,
        ' debits, transfers, surplus, samples, shortage, breakage, hold, challans, the return
        ' tables, release, replacements and packs. None of them filters by date, so a batch moved
        ' at any time gets a line, not only one moved in the period.
        sTmp3 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((saledetail left join sale on sale.invno=saledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALEDETAIL.PNO1) LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=SALEDETAIL.batchno and SALEDETAIL.quantity<>0 and party.pcode in (" & str1 & ") "
        sTmp4 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((purchasedetail left join purchase on purchase.sno=purchasedetail.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=PURCHASEDETAIL.batchno and PURCHASEDETAIL.qtybilled<>0 and party.pcode in (" & str1 & ") "
        sTmp6 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=creditdetail.batchno and  creditdetail.status='F' and creditdetail.quantity<>0 and party.pcode in (" & str1 & ") "
        sTmp7 = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=DEBitdetail.batchno and debitdetail.status='F' and DEBitdetail.quantity<>0 and party.pcode in (" & str1 & ") "
        sTmp10 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where  STOCK.batchno=TRANSFERINDETAIL.batchno and TRANSFERINDETAIL.qtybilled<>0 and party.pcode in (" & str1 & ")  "
        Dim xx3 As String
        Dim xx4 As String
        Dim xx6 As String
        Dim xx7 As String

        xx3 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=SURPLUSDETAIL.batchno and SURPLUSDETAIL.quantity<>0 and party.pcode in (" & str1 & ") "
        xx4 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=TRANSFEROUTDETAIL.batchno and TRANSFEROUTDETAIL.quantity<>0 and party.pcode in (" & str1 & ") "
        xx6 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((sampledetail left join sample on sample.invno=sampledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=SAMPLEDETAIL.batchno and SAMPLEDETAIL.quantity<>0 and party.pcode in (" & str1 & ") "
        xx7 = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=SHORTAGEDETAIL.batchno and SHORTAGEDETAIL.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx8 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=breakagedetail.batchno and breakagedetail.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx9 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((holddetail left join hold on hold.invno=holddetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=holddetail.batchno and holddetail.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx10 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((challandetail left join challan on challandetail.sno=challan.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=CHALLANDETAIL.batchno and CHALLANDETAIL.qtybilled<>0 and party.pcode in (" & str1 & ") "
        Dim xx11 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where SALESRETURNDETAIL.status='F' and STOCK.batchno=SALESRETURNDETAIL.batchno and SALESRETURNDETAIL.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx12 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where TOUTRETURNDETAIL.status='F' and STOCK.batchno=TOUTRETURNDETAIL.batchno and TOUTRETURNDETAIL.quantity<>0  and party.pcode in (" & str1 & ") "
        Dim xx13 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((releasedetail left join release on release.invno=releasedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=RELEASEDETAIL.batchno and RELEASEDETAIL.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx14 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where REPLACEINDETAIL.status='F' and STOCK.batchno=REPLACEINDETAIL.batchno and REPLACEINDETAIL.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx15 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate  from (((packdetail left join pack on packdetail.invno=pack.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where convert=false and STOCK.batchno=packdetail.batchno and packdetail.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx16 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=replaceoutdetail.batchno and replaceoutdetail.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx17 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where TinReturnDetail.status='F' and STOCK.batchno=TinReturnDetail.batchno  and TinReturnDetail.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx18 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate  from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where PurReturnDetail.status='F' and STOCK.batchno=PurReturnDetail.batchno and PurReturnDetail.quantity<>0 and party.pcode in (" & str1 & ") "
        Dim xx19 As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where packreturndetail.status='F' and convert=false and STOCK.batchno=packreturndetail.batchno and packreturndetail.quantity<>0 and party.pcode in (" & str1 & ") "

        ' A plain union drops duplicate rows, so a batch moved in several tables yields one row.
        ' Two stock rows for the same product and batch that differ in rates or expiry still stay
        ' as separate rows.
        sTmpAll = sTmp3 & " union " & sTmp4 & " union " & sTmp6 & " union " & sTmp7 & " union " & sTmp10 & " union " & xx4 &
            " union " & xx3 & " union " & xx8 & " union " & xx7 & " union " & xx6 & " union " & xx9 & " union " & xx10 & " union " & xx11 & " union " &
            xx12 & " union " & xx13 & " union " & xx14 & " union " & _
             xx15 & " union " & xx16 & " union " & xx17 & " union " & xx18 & " union " & xx19 & " union " & mjsontmp

        mytemp6 = mpReturnDatatable(sTmpAll, G_DtoleCon)

        ' strmys collects timing marks for the stock section, which are written to
        ' IMSTIMECHECK.TXT at the end.
        strmys.Append("mytemp6 COMPLETED" & vbCrLf)
        If CallingSource = False Then
            Wait.Command1.Text = "Inserting Sales And Stock..."
            Wait.Command1.Text = "Inserting Sales And Stock Header..."
        End If

        Application.DoEvents()

        I = 0

        Dim columns1 As String = ""
        Dim StrCStkTxt0 As String = ""
        Dim v1 As String = ""
        Dim StrCMStkJson0 As String = ""
        Dim StrCMStkJson1 As String = ""

        Dim StrCMStkHdrTxt = New StringBuilder()

        StrCMStkHdrTxt.Clear()

        columns1 = "RECORD_TYPE|DOCUMENT_VERSION|SUPPLIEER_CODE|SS_GEN_DATE|PERIOD_START_DATE|PERIOD_END_DATE|SOURCE_ID|CREATED_DATE|CREATED_TIME"

        Dim RecordType5 As String = ""
        Dim DocVersion6 As String = ""
        Dim Suppliercode7 As String = ""
        Dim ssgetdate8 As String = ""
        Dim Periodstartdate9 As String = ""
        Dim periodedate10 As String = ""
        Dim pochassid11 As String = ""
        Dim createddate12 As String = ""
        Dim createdtime13 As String = ""

        RecordType5 = "H"
        DocVersion6 = "1.1"
        Suppliercode7 = scustcode
        ' The generation and creation dates use ddMMyyyy without separators, and the time uses
        ' 24-hour HHmmss.
        ssgetdate8 = Format(Now, "ddMMyyyy")
        Dim stredate As String = ""

        ' The period start is forced to the first of cdt1's month, so cdt1 of 01/03/2024 gives
        ' 01032024. CDate reads the built dd/MM/yyyy text under the current culture.
        stredate = "01/" & Format(cdt1, "MM/yyyy")
        Periodstartdate9 = Format(CDate(stredate), "ddMMyyyy")
        periodedate10 = Format(cdt2, "ddMMyyyy")
        ' The source id is the fixed text 0020 in both the text header and the JSON header.
        pochassid11 = "0020"
        createddate12 = Format(Now, "ddMMyyyy")
        createdtime13 = Format(Now, "HHmmss")

        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = mytemp6.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.ProgressBar1.Value = mytemp6.Rows.Count + 1
        End If

        ' The header line is written with overwrite, and the T lines are appended to the same file
        ' after the loop.
        StrCStkTxt0 = "H|1.1|" & Suppliercode7.PadRight(5) & "|" & ssgetdate8.PadRight(8) & "|" & Periodstartdate9.PadRight(8) & "|" & periodedate10.PadRight(8) & "|" & pochassid11.PadRight(5) & "|" & createddate12.PadRight(8) & "|" & createdtime13.PadRight(8)
        StrCMStkHdrTxt.AppendLine(StrCStkTxt0)

        My.Computer.FileSystem.WriteAllText(WArea & "\" & sSASTxt, StrCMStkHdrTxt.ToString, False)

        ' The Sas JSON is a single object: a header array with one element, then a transaction
        ' array added with the first T record. With no T records, the file holds only the header
        ' object.
        StrSasStkJson.Append("{")
        StrSasStkJson.Append("""header""" & ":")
        StrSasStkJson.Append("[{")
        StrSasStkJson.Append("""RECORD_TYPE"":""H"",")
        StrSasStkJson.Append("""DOCUMENT_VERSION"":""1.1"",")
        StrSasStkJson.Append("""SUPPLIEER_CODE"":""" & Suppliercode7 & """,")
        StrSasStkJson.Append("""SS_GEN_DATE"":""" & ssgetdate8 & """,")
        StrSasStkJson.Append("""PERIOD_START_DATE"":""" & Periodstartdate9 & """,")
        StrSasStkJson.Append("""PERIOD_END_DATE"":""" & periodedate10 & """,")
        StrSasStkJson.Append("""SOURCE_ID"":""" & pochassid11 & """,")
        StrSasStkJson.Append("""CREATED_DATE"":""" & createddate12 & """,")
        StrSasStkJson.Append("""CREATED_TIME"":""" & createdtime13 & """")
        StrSasStkJson.Append("}]")

        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = mytemp6.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Stock & sales Transaction..."
        End If

        Application.DoEvents()

        Dim StrSasStkTxt = New StringBuilder()
        StrSasStkTxt.Clear()

        v1 = "RECORD_TYPE|Prod_Code|PRODUCT_IUC|IMS_COMPANY_CODE|PRODUCT_NAME|BATCH_NUMBER|EXPIRY_DATE|OPENING_STOCK|GOODS_RECEIVED|GOODS_RECEIVED_FREE|PURCHASE_RETURN|PURCHASE_RETURN_FREE|SECONDARY_SALES|SECONDARY_SALES_FREE|SALES_RETURN|SALES_RETURN_FREE |ADJUSTMENTS|CLOSING_STOCK"

        Dim rec_key As String = ""
        Dim prodcutcode As String = ""
        Dim productiuc As String = ""
        Dim imscode As String = ""
        Dim pname As String = ""
        Dim bacthno As String = ""
        Dim expirydate As String = ""
        Dim open_qty As String = ""
        Dim purqty As String = ""
        Dim purfreeqty As String = ""
        Dim purreturnqty As String = ""
        Dim purreturnfreeqty As String = ""
        Dim sscqty As String = ""
        Dim sscfreeqty As String = ""
        Dim salereturnqty As String = ""
        Dim salereturnfreeqty As String = ""
        Dim adjustmentqty As String = ""
        Dim closinstockqty As String = ""

        I = 0
        ' The same call supplies the opening table at cdt1 and the closing table at the day after
        ' cdt2. Only the Qty, pno1, batchno and company columns of each result are read below,
        ' summed per product, batch and company name.
        mytempop = MR_ReturnOpeningStock_04092019(cdt1, G_DtoleCon, True, "", "")
        strmys.Append("mytempop COMPLETED" & vbCrLf)

        mytempcls = MR_ReturnOpeningStock_04092019(cdt2.AddDays(1), G_DtoleCon, True, "", "")
        strmys.Append("mytempcls COMPLETED" & vbCrLf)

        Dim mypur As New DataTable
        Dim sqlpur As String = String.Empty
        ' Each query below totals quantities per company, product and batch in the period, one
        ' table per kind of movement. Every T record looks itself up in them by pno1, batchno and
        ' company, where company is party.pname under an alias.
        sqlpur = "Select sum(qtybilled) As qt1,sum(qtyfree) as qtyfree1,party.pcode,party.pname as company,Purchasedetail.pno1,Purchasedetail.batchno from ((purchase left join purchasedetail on purchase.sno=purchasedetail.sno)left join product on purchasedetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & str1 & ") and purchase.sdate between " & curdateIMS & " and " & curdateIMS1 & " group by party.pname,Purchasedetail.pno1,Purchasedetail.batchno,party.pcode "
        mypur = mpReturnDatatable(sqlpur, G_DtoleCon)

        Dim mytrfin As New DataTable
        Dim sqltin As String = String.Empty
        ' Transfers in count only when postinginaccount is true, and they are added to purchases
        ' as goods received.
        sqltin = "Select sum(qtybilled) As qt1,sum(qtyfree) As freeqty,party.pcode,party.pname as company,transferindetail.pno1,transferindetail.batchno from ((transferin left join transferindetail On transferin.sno=transferindetail.sno)left join product on transferindetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & str1 & ") and transferin.sdate  between " & curdateIMS & " and " & curdateIMS1 & " and postinginaccount=true group by party.pname,transferindetail.pno1,transferindetail.batchno,party.pcode "
        mytrfin = mpReturnDatatable(sqltin, G_DtoleCon)

        Dim mycdn As New DataTable
        Dim sqlcdn As String = String.Empty
        ' Debit note lines with status F give the purchase-return quantities.
        sqlcdn = "Select sum(quantity) As qt1,sum(quantityfree) as freeqty,party.pcode,party.pname as company,debitdetail.pno1,debitdetail.batchno from ((debit left join debitdetail on debit.creditno=debitdetail.creditno )left join product on debitdetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & str1 & ") and debit.creditdate between" & curdateIMS & " and " & curdateIMS1 & "  and debitdetail.status='F' group by party.pname,debitdetail.pno1,debitdetail.batchno,party.pcode "
        mycdn = mpReturnDatatable(sqlcdn, G_DtoleCon)

        Dim mycredit As DataTable
        Dim sqlcredit As String
        ' Credit note lines with status F give the sales-return quantities.
        sqlcredit = "Select sum(quantity) As qt1,sum(quantityfree) as freeqty,party.pcode,party.pname as company,creditdetail.pno1,creditdetail.batchno from ((credit left join creditdetail on credit.creditno=creditdetail.creditno )left join product on creditdetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & str1 & ") and credit.creditdate between" & curdateIMS & " and " & curdateIMS1 & "  and creditdetail.status='F' group by party.pname,creditdetail.pno1,creditdetail.batchno,party.pcode "
        mycredit = mpReturnDatatable(sqlcredit, G_DtoleCon)

        Dim mysale As New DataTable
        Dim sqlsale As String = String.Empty
        ' Sales in the period give the secondary-sales base, to which transfers out are added.
        sqlsale = "Select sum(quantity) As qt1,sum(freequantity) As freeqty,party.pcode,party.pname as company,saledetail.pno1,saledetail.batchno from  ((sale left join saledetail On sale.invno = saledetail.invno)left join product on saledetail.pno1=product.pno1)left join party On product.company=party.pcode  where party.pcode in (" & str1 & ") and sale.invdate  between " & curdateIMS & " and " & curdateIMS1 & " group by party.pname,saledetail.pno1,saledetail.batchno,party.pcode "
        mysale = mpReturnDatatable(sqlsale, G_DtoleCon)

        Dim mytrfout As New DataTable
        Dim sqltrfout As String = String.Empty
        sqltrfout = "Select sum(quantity) As qt1,sum(freequantity) As freeqty,party.pcode,party.pname as company,transferoutdetail.pno1,transferoutdetail.batchno from ((transferout left join transferoutdetail On transferout.invno = transferoutdetail.invno)left join product on transferoutdetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & str1 & ") and transferout.invdate  between " & curdateIMS & " and " & curdateIMS1 & " and postinginaccount=true group by party.pname,transferoutdetail.pno1,transferoutdetail.batchno,party.pcode "
        mytrfout = mpReturnDatatable(sqltrfout, G_DtoleCon)

        Dim myadj As New DataTable
        Dim sqladj As String = String.Empty

        ' Adjustments in come from surplus, replace-in, posted release, sales-return details dated
        ' by the sale invoice they point to, and transfer-out returns. Each member adds free
        ' quantity to billed quantity, and iif(isnull(...)) turns an empty sum into 0. Union all
        ' keeps one row per source, so one batch can match several rows.
        sqladj = sqladj & "Select iif(isnull(sum(surplusdetail.quantity+surplusdetail.freequantity)),0,sum(surplusdetail.quantity+surplusdetail.freequantity)) As qt1,party.pcode,party.pname as company ,surplusdetail.pno1,surplusdetail.batchno from  ((surplus left join surplusdetail  On  surplus.invno=surplusdetail.invno)left join product on surplusdetail.pno1=product.pno1)left join party On product.company=party.pcode  where party.pcode in (" & str1 & ") and surplus.invdate  between " & curdateIMS & " and " & curdateIMS1 & " group by party.pname,surplusdetail.pno1,surplusdetail.batchno,party.pcode "
        sqladj = sqladj & " union all "
        sqladj = sqladj & "Select  iif(isnull(sum(replaceindetail.quantity+replaceindetail.quantityfree)),0,sum(replaceindetail.quantity+replaceindetail.quantityfree)) As qt1,party.pcode,party.pname as company ,replaceindetail.pno1,replaceindetail.batchno from  ((replacein left join replaceindetail  On replacein.creditno=replaceindetail.creditno)left join product on replaceindetail.pno1=product.pno1)left join party On product.company=party.pcode  where party.pcode in (" & str1 & ") and replacein.creditdate  between " & curdateIMS & " and " & curdateIMS1 & " group by party.pname,replaceindetail.pno1,replaceindetail.batchno,party.pcode "
        sqladj = sqladj & " union all "
        sqladj = sqladj & "Select  iif(isnull(sum(releasedetail.quantity+releasedetail.freequantity)),0,sum(releasedetail.quantity+releasedetail.freequantity)) As qt1,party.pcode,party.pname as company ,releasedetail.pno1,releasedetail.batchno from ((release left join releasedetail  On release.invno=releasedetail.invno)left join product on releasedetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & str1 & ") and release.invdate  between " & curdateIMS & " and " & curdateIMS1 & " and postinginaccount=true group by party.pname,releasedetail.pno1,releasedetail.batchno,party.pcode "
        sqladj = sqladj & " union all "
        sqladj = sqladj & "Select  iif(isnull(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)),0,sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) As qt1,party.pcode,party.pname as company ,salesreturndetail.pno1,salesreturndetail.batchno from ((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)left join product on salesreturndetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & str1 & ") and sale.invdate  between " & curdateIMS & " and " & curdateIMS1 & " group by party.pname,salesreturndetail.pno1,salesreturndetail.batchno,party.pcode "
        sqladj = sqladj & " union all "
        sqladj = sqladj & "Select  iif(isnull(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)),0,sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) As qt1,party.pcode,party.pname as company ,toutreturndetail.pno1,toutreturndetail.batchno from ((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)left join product on toutreturndetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & str1 & ") and transferout.invdate  between " & curdateIMS & " and " & curdateIMS1 & " group by party.pname,toutreturndetail.pno1,toutreturndetail.batchno,party.pcode "
        myadj = mpReturnDatatable(sqladj, G_DtoleCon)

        imCount = 0
        imCount = mytemp6.Rows.Count - 1
        mpWriteToTextFile(spath, "Stock & sales Transaction Row:" & mytemp6.Rows.Count.ToString, 1)
        'For main row 
        While I < mytemp6.Rows.Count

            ' Adds one timestamp per stock row to the timing log, numbered from 1.
            strmys.Append(((I + 1).ToString.PadLeft(8) & ". " & Now.ToString & vbCrLf))
            If CallingSource = False Then
                Wait.ProgressBar1.Value = I
            End If

            Dim PTRRows() As DataRow

            rec_key = "T"

            Dim str5 As String

            ' LTrim strips the sign space from the product and company codes. str5 keeps the
            ' product code for the numeric pno1 filters below.
            prodcutcode = LTrim(Str(mytemp6.Rows(I).Item("pno1").ToString))
            str5 = prodcutcode
            bacthno = ""
            imscode = LTrim(Str(mytemp6.Rows(I).Item("company").ToString))
            pname = mytemp6.Rows(I).Item("pname").ToString.Trim
            bacthno = mytemp6.Rows(I).Item("batchno").ToString
            expirydate = ""


            If Not IsDBNull(mytemp6.Rows(I).Item("expdate")) Then
                expirydate = Format(mytemp6.Rows(I).Item("expdate"), "MM/yyyy")
            End If

            Dim dblQty As Double
            ' Opening stock is the summed Qty of the matching rows. When nothing matches, Compute
            ' gives DBNull and Val of its empty text is 0. Quotes in the batch and the company
            ' name are doubled for the filter syntax.
            dblQty = Val(mytempop.Compute("sum(Qty)", "pno1=" & Val(str5) & " And batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'").ToString)
            open_qty = 0
            open_qty = dblQty.ToString
            purqty = "0"

            ' Only the first matching purchase row is read. Its billed and free totals default to
            ' 0 when they are null or when no row matches.
            PTRRows = mypur.Select("pno1=" & Val(str5) & " and batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'")

            If PTRRows.Length > 0 Then
                If Not IsDBNull(PTRRows(0).Item("qt1")) Then
                    purqty = PTRRows(0).Item("qt1").ToString
                Else
                    purqty = "0"
                End If

                If Not IsDBNull(PTRRows(0).Item("qtyfree1")) Then
                    purfreeqty = PTRRows(0).Item("qtyfree1").ToString
                Else
                    purfreeqty = "0"
                End If
            Else
                purqty = "0"
                purfreeqty = "0"
            End If

            Dim tinqty As String = "0"
            Dim tinfreeqty As String = "0"
            PTRRows = mytrfin.Select("pno1=" & Val(str5) & " and batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'")

            If PTRRows.Length > 0 Then
                If Not IsDBNull(PTRRows(0).Item("qt1")) Then
                    tinqty = PTRRows(0).Item("qt1").ToString
                Else
                    tinqty = "0"
                End If

                If Not IsDBNull(PTRRows(0).Item("freeqty")) Then
                    tinfreeqty = PTRRows(0).Item("freeqty").ToString
                Else
                    tinfreeqty = "0"
                End If
            Else
                tinqty = "0"
                tinfreeqty = "0"
            End If

            ' Goods received adds transfers in to purchases, billed and free kept apart. A
            ' purchase of 100 with 10 free plus a transfer in of 20 gives 120 and 10.
            purqty = Val(purqty) + Val(tinqty)
            purfreeqty = Val(purfreeqty) + Val(tinfreeqty)


            purreturnqty = "0"
            purreturnfreeqty = "0"

            PTRRows = mycdn.Select("pno1=" & Val(str5) & " and batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'")

            If PTRRows.Length > 0 Then
                If Not IsDBNull(PTRRows(0).Item("qt1")) Then
                    purreturnqty = PTRRows(0).Item("qt1").ToString
                Else
                    purreturnqty = "0"
                End If

                If Not IsDBNull(PTRRows(0).Item("freeqty")) Then
                    purreturnfreeqty = PTRRows(0).Item("freeqty").ToString
                Else
                    purreturnfreeqty = "0"
                End If
            Else
                purreturnqty = "0"
                purreturnfreeqty = "0"
            End If

            salereturnqty = "0"
            salereturnfreeqty = "0"
            ' Sales returns take the first matching credit row. Starting from 0 and adding means a
            ' single row's totals pass through unchanged.
            PTRRows = mycredit.Select("pno1=" & Val(str5) & " and batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'")

            If PTRRows.Length > 0 Then
                If Not IsDBNull(PTRRows(0).Item("qt1")) Then
                    salereturnqty = (Val(salereturnqty) + Val(PTRRows(0).Item("qt1").ToString)).ToString
                Else
                    salereturnqty = "0"
                End If

                If Not IsDBNull(PTRRows(0).Item("freeqty")) Then
                    salereturnfreeqty = (Val(salereturnfreeqty) + CDbl(PTRRows(0).Item("freeqty").ToString)).ToString
                Else
                    salereturnfreeqty = "0"
                End If
            Else
                salereturnqty = "0"
                salereturnfreeqty = "0"
            End If

            PTRRows = mysale.Select("pno1=" & Val(str5) & " and batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'")

            If PTRRows.Length > 0 Then
                If Not IsDBNull(PTRRows(0).Item("qt1")) Then
                    sscqty = PTRRows(0).Item("qt1").ToString
                Else
                    sscqty = "0"
                End If

                If Not IsDBNull(PTRRows(0).Item("freeqty")) Then
                    sscfreeqty = PTRRows(0).Item("freeqty").ToString
                Else
                    sscfreeqty = "0"
                End If
            Else
                sscqty = "0"
                sscfreeqty = "0"
            End If

            Dim trfoutqty As String = "0"
            Dim trfoutfreeqty As String = "0"
            PTRRows = mytrfout.Select("pno1=" & Val(str5) & " and batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'")

            If PTRRows.Length > 0 Then
                If Not IsDBNull(PTRRows(0).Item("qt1")) Then
                    trfoutqty = PTRRows(0).Item("qt1").ToString
                Else
                    trfoutqty = "0"
                End If

                If Not IsDBNull(PTRRows(0).Item("freeqty")) Then
                    trfoutfreeqty = PTRRows(0).Item("freeqty").ToString
                Else
                    trfoutfreeqty = "0"
                End If
            Else
                trfoutqty = "0"
                trfoutfreeqty = "0"
            End If

            ' Secondary sales include transfers out, so 50 sold plus 5 transferred out gives 55.
            ' Free units are added the same way.
            sscqty = Val(sscqty) + Val(trfoutqty)
            sscfreeqty = Val(sscfreeqty) + Val(trfoutfreeqty)

            Dim trfoutadjqty As String = "0"
            ' The transfer-out billed quantity is read once more here because it is subtracted
            ' from the adjustment total below.
            PTRRows = mytrfout.Select("pno1=" & Val(str5) & " and batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'")

            If PTRRows.Length > 0 Then
                If Not IsDBNull(PTRRows(0).Item("qt1")) Then
                    trfoutadjqty = PTRRows(0).Item("qt1").ToString
                Else
                    trfoutadjqty = "0"
                End If
            Else
                trfoutadjqty = "0"
            End If

            Dim adjinqty As String = "0"
            PTRRows = myadj.Select("pno1=" & Val(str5) & " and batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'")

            ' Every matching adjustment row is summed, not just the first, because myadj holds one
            ' row per source table. The null check on the first row decides the branch; qt1 is
            ' never null after the iif in the query.
            If PTRRows.Length > 0 Then
                If Not IsDBNull(PTRRows(0).Item("qt1")) Then
                    Dim dAdjQty As Double = 0
                    For Each rAdj As DataRow In PTRRows
                        If Not IsDBNull(rAdj.Item("qt1")) Then dAdjQty += CDbl(rAdj.Item("qt1"))
                    Next
                    adjinqty = dAdjQty.ToString
                Else
                    adjinqty = "0"
                End If
            Else
                adjinqty = "0"
            End If

            ' The adjustment is adjustments in minus transfers out. A surplus of 3 and a
            ' replace-in of 2 against a transfer out of 5 gives 0.
            adjustmentqty = CStr(CDbl(adjinqty) - CDbl(trfoutadjqty))

            dblQty = 0.0
            ' Closing stock is summed from the table taken at the day after the period end, using
            ' the same product, batch and company filter as the opening stock.
            dblQty = Convert.ToDouble(mytempcls.Compute("sum(Qty)", "pno1=" & Val(prodcutcode) & " And batchno='" & bacthno.Replace("'", "''") & "' And company='" & mytemp6.Rows(I).Item("CompanyName").ToString.Replace("'", "''") & "'").ToString)

            closinstockqty = 0
            closinstockqty = dblQty.ToString

            ' The T line follows the transaction column order, with quantities padded to 7,
            ' batches to 30 and names to 50.
            StrCMStkJson0 = "T|" & prodcutcode.PadRight(10) & "|" & productiuc.PadRight(9) & "|" & imscode.PadRight(5) & "|" & pname.PadRight(50) & "|" & bacthno.PadRight(30) & "|" & expirydate.PadRight(8) & "|" & open_qty.PadRight(7) & "|" & purqty.PadRight(7) & "|" & purfreeqty.PadRight(7) & "|" & purreturnqty.PadRight(7) & "|" & purreturnfreeqty.PadRight(7) & "|" & sscqty.PadRight(7) & "|" & sscfreeqty.PadRight(7) & "|" & salereturnqty.PadRight(7) & "|" & salereturnfreeqty.PadRight(7) & "|" & adjustmentqty.PadRight(7) & "|" & closinstockqty.PadRight(7)

            StrSasStkTxt.AppendLine(StrCMStkJson0)
            If I = 0 Then
                StrSasStkJson.Append(",")
                StrSasStkJson.Append("""transaction""" & ":")
                StrSasStkJson.Append("[")
            End If

            StrSasStkJson.Append("{")

            StrSasStkJson.Append("""RECORD_TYPE"":""T"",")
            StrSasStkJson.Append("""Prod_Code"":""" & prodcutcode & """,")
            StrSasStkJson.Append("""PRODUCT_IUC"":""" & productiuc & """,")
            StrSasStkJson.Append("""IMS_COMPANY_CODE"":""" & imscode & """,")
            StrSasStkJson.Append("""PRODUCT_NAME"":""" & JsonText(pname) & """,")
            StrSasStkJson.Append("""BATCH_NUMBER"":""" & bacthno & """,")
            StrSasStkJson.Append("""EXPIRY_DATE"":""" & expirydate & """,")
            StrSasStkJson.Append("""OPENING_STOCK"":" & Val(open_qty) & ",")
            StrSasStkJson.Append("""GOODS_RECEIVED"":" & Val(purqty) & ",")
            StrSasStkJson.Append("""GOODS_RECEIVED_FREE"":" & Val(purfreeqty) & ",")
            StrSasStkJson.Append("""PURCHASE_RETURN"":" & Val(purreturnqty) & ",")
            StrSasStkJson.Append("""PURCHASE_RETURN_FREE"":" & Val(purreturnfreeqty) & ",")
            ' SECONDARY_SALES is written inside quotes as a JSON string, while every other
            ' quantity in the record is a bare number.
            StrSasStkJson.Append("""SECONDARY_SALES"":""" & Val(sscqty) & """,")
            StrSasStkJson.Append("""SECONDARY_SALES_FREE"":" & Val(sscfreeqty) & ",")
            StrSasStkJson.Append("""SALES_RETURN"":" & Val(salereturnqty) & ",")
            StrSasStkJson.Append("""SALES_RETURN_FREE"":" & Val(salereturnfreeqty) & ",")
            StrSasStkJson.Append("""ADJUSTMENTS"":" & Val(adjustmentqty) & ",")
            StrSasStkJson.Append("""CLOSING_STOCK"":" & Val(closinstockqty))

            ' The transaction array closes after the record at imCount. The outer object is closed
            ' once, after the loop.
            If I = imCount Then
                StrSasStkJson.Append("}")
                StrSasStkJson.Append("]")
            Else
                StrSasStkJson.Append("},")
            End If
            I = I + 1
        End While

        ' The timing log is deleted and then written with append, so it holds only this run's
        ' entries.
        If System.IO.File.Exists(WArea & "\OPERATION\IMSTIMECHECK.TXT") Then System.IO.File.Delete(WArea & "\OPERATION\IMSTIMECHECK.TXT")
        My.Computer.FileSystem.WriteAllText(WArea & "\OPERATION\IMSTIMECHECK.TXT", strmys.ToString, True)
        ' The T lines are appended under the header line that was written before the loop.
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sSASTxt, StrSasStkTxt.ToString, True)


        ' Closes the object that holds the header and transaction arrays before the whole Sas JSON
        ' file is written.
        StrSasStkJson.Append("}")
        My.Computer.FileSystem.WriteAllText(WArea & "\" & sSASJson, StrSasStkJson.ToString, False)

        If CallingSource = False Then
            Wait.ProgressBar1.Value = mytemp6.Rows.Count + 1
            Wait.Hide()
        End If

        strCurrentDateTime &= vbCrLf & Now.ToString

        Dim sdtabackup As String

        If CallingSource = False Then
            Dim sfolderxy As String
            ' The copy location is optional. An empty answer, or a folder that does not exist,
            ' falls back to WArea.
            sfolderxy = InputBox("Enter Full Path To Copy/Backup Files [Optional].")
            If sfolderxy = "" Then
                sdtabackup = WArea
            Else
                sdtabackup = sfolderxy
                If System.IO.Directory.Exists(sfolderxy) = False Then
                    MsgBox("The Location You Have Enter Is Not Exists. Now Using " & WArea, MsgBoxStyle.OkOnly)
                    sdtabackup = WArea
                End If
            End If

        Else
            sdtabackup = WArea

        End If

        Dim ZipFiles As New Ionic.Zip.ZipFile
        Dim zipfilenm As String
        Dim sDattpath As String

        ' The archive name joins the stockist code, the start day, the end day, and the start
        ' month and year. Code 00123 with a period from 01/03/2024 to 20/03/2024 gives
        ' IMS_00123_01200324.
        zipfilenm = "IMS_" & scustcode & "_" & Format(cdt1, "dd") & Format(cdt2, "dd") & Format(cdt1, "MM") & Format(cdt1, "yy")

        sDattpath = sdtabackup & "\" & zipfilenm

        Dim filestr() As String

        ' Only the five .txt files written above are zipped, and they are placed at the archive
        ' root. The JSON files stay only in WArea.
        filestr = {WArea & "\" & sCustTxt, WArea & "\" & sProdTxt, WArea & "\" & sSaleTxt, WArea & "\" & sStkTxt, WArea & "\" & sSASTxt}

        For Each sFl As String In filestr
            ZipFiles.AddFile(sFl, "")
        Next

        ' .zip is appended unless the full path already contains .ZIP, in any letter case.
        If sDattpath.ToUpper.Contains(".ZIP") = False Then
            sDattpath = sDattpath & ".zip"
        End If

        ' Save writes the archive and Dispose releases it. An archive with the same name is
        ' replaced by this run's archive.
        ZipFiles.Save(sDattpath)
        ZipFiles.Dispose()


        ' Success is judged only by whether the archive file exists after Save.
        If System.IO.File.Exists(sDattpath) = True Then
            sumfleend = 1
        End If


        ' The period end is stored only when the archive exists, so a failed run leaves the next
        ' scheduled period unchanged.
        If sumfleend <> 0 Then
            Using cd As New OleDbCommand
                cd.Connection = G_DtoleCon
                ' LastUploadDateTime becomes the period end cdt2, written as an Access
                ' date literal. The scheduled gates above compare against this value.
                cd.CommandText = "update ExportDetail_AI set LastUploadDateTime=#" & Format(cdt2, "MM/dd/yyyy") & "#"
                cd.CommandType = CommandType.Text
                cd.ExecuteNonQuery()
            End Using
        End If

        If CallingSource = False Then
            If sumfleend > 0 Then
                MsgBox("Text And Json Files Generated Successfully At: " & sDattpath, MsgBoxStyle.Information, "PMS IMS")
            Else
                MsgBox("Text And Json Files Generated Failed!", MsgBoxStyle.Critical, "PMS IMS")
            End If
            Wait.Close()
        Else
            ' A scheduled run appends its entry to one history file per day under the program's
            ' OPERATION\PatchAutoUploadHistory folder, creating the folders when they are missing.
            ' Several runs on the same day share one file, and each entry starts with a separator
            ' line.
            Dim spth As String = System.Windows.Forms.Application.StartupPath & "\OPERATION"
            If System.IO.Directory.Exists(spth) = False Then
                System.IO.Directory.CreateDirectory(spth)
            End If
            spth = System.Windows.Forms.Application.StartupPath & "\OPERATION\PatchAutoUploadHistory"
            If System.IO.Directory.Exists(spth) = False Then
                System.IO.Directory.CreateDirectory(spth)
            End If

            spth = System.Windows.Forms.Application.StartupPath & "\OPERATION\PatchAutoUploadHistory\IMS_History_" & Format(Now.Date, "ddMMyy") & ".txt"
            Dim stra As String = vbCrLf & "=========================================" & vbCrLf

            ' The entry holds the collected company list, last upload date and period, followed by
            ' the result with a 12-hour timestamp.
            stra = stra & loStrMsg & vbCrLf
            If sumfleend > 0 Then
                stra &= Format(Now, "dd/MM/yy hh:mm:ss tt") & ":     Text And Json Files Generated Successfully At: " & sDattpath
            Else
                stra &= Format(Now, "dd/MM/yy hh:mm:ss tt") & ":     Text And Json Files Generated Failed!"
            End If
            My.Computer.FileSystem.WriteAllText(spth, stra, True)
        End If

        ' A scheduled run closes the OleDb connection, and G_con when it is open, and then calls
        ' Application.Exit. An interactive run just returns to its caller.
        If CallingSource = True Then
            G_DtoleCon.Close()
            If G_con.State = ConnectionState.Open Then
                G_con.Close()
            End If

            Application.Exit()

        End If

        Exit Sub

Gagal:
        ' Any runtime error in this procedure lands here. The message and number go to the
        ' ImsError_JSon log, and the last argument differs by whether the file already exists.
        ' The export then stops. An interactive run hides the Wait form, reports the failure and
        ' returns, and a scheduled run closes both connections and ends.
        If System.IO.File.Exists(spath) = True Then
            mpWriteToTextFile(spath, Err.Description & " " & Err.Number, 1)
        Else
            mpWriteToTextFile(spath, Err.Description & " " & Err.Number, 0)
        End If
        If CallingSource = False Then
            Wait.Hide()
            MsgBox("Text And Json Files Generated Failed!", MsgBoxStyle.Critical, "PMS IMS")
            Exit Sub
        Else
            G_DtoleCon.Close()
            If G_con.State = ConnectionState.Open Then
                G_con.Close()
            End If
            End
        End If

    End Sub

    ''' <summary>
    ''' Escapes the backslash before the double quote, so the backslashes added for quotes are not
    ''' doubled: A"B\C becomes A\"B\\C. Every other character, control characters included, passes
    ''' through unchanged.
    ''' </summary>
    Private Function JsonText(ByVal s As String) As String
        Return s.Replace("\", "\\").Replace("""", "\""")
    End Function


End Module
