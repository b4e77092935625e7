' Builds pipe-delimited text files and matching JSON files for one date window, then zips the text
' files. The files cover parties, products, sales with sales returns, a second sales listing, and
' a per-batch stock movement report. One routine serves two modes, chosen by the shared
' CallingSource flag. In the interactive mode the user confirms, picks companies and watches the
' Wait form. In the unattended mode the window is derived from the first ExportDetail_AI row's
' upload frequency and last upload date, and the application exits afterwards. The window lives in
' the shared cdt1 and cdt2, every query filters on the comma-separated companyCodes list, and a
' run that logs no error and produces the zip advances LastUploadDateTime.
Imports System.IO
Imports Ionic.Zip

Partial Module clsConvert
    ''' <summary>
    ''' Work runs in a fixed order: settings, window, company list, bulk queries, then one section
    ''' per output file. The S and Sas text files are first written fresh and later appended to, so
    ''' their sections must stay in this order. The JSON sales array is opened in the sales section
    ''' and only closed after the sales-return section.
    ''' </summary>
    Public Sub OpenTableIMS_DtOleDbAll_G040121()
        ' Any runtime error jumps to Err_Handler, which logs it, sets hadError and resumes at the
        ' statement after the failing one. A failed query assignment leaves its variable as it
        ' was, usually the empty table it was declared with, so later sections still run and write
        ' files with fewer rows.
        On Error GoTo Err_Handler
        ' Collects plain-text lines (company codes, last update, chosen window) that the
        ' unattended path appends to the daily history file at the end.
        Dim e As String = ""
        ' Set only by the error handler. It forces isSaveFlag to 0, so any logged error keeps
        ' LastUploadDateTime unchanged and reports failure.
        Dim hadError As Boolean = False
        ' CallingSource False is the interactive path. Every MsgBox, form and progress-bar update
        ' below is guarded by this same test, so the True path runs with no user input.
        If CallingSource = False Then
            Dim Msg As MsgBoxResult
            ' DefaultButton2 makes No the default, so pressing Enter leaves without touching any
            ' file or table.
            Msg = MsgBox("Do You Want To Create Data In Text And Json Format?", MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton2)
            If Msg = vbNo Then
                Exit Sub
            End If
        End If
        Dim companyCodes As String = ""
        Dim stockistCodes As String = ""
        Dim DtIms As New DataTable

        ' Only the first row of ExportDetail_AI is read. It supplies stockistscode, CompanyCodes,
        ' AutoUploadFrequency and LastUploadDateTime.
        Using da As New OleDb.OleDbDataAdapter("select * from ExportDetail_AI", G_DtoleCon)
            da.Fill(DtIms)
        End Using
        ' With no settings row, the unattended path closes both shared connections and ends the
        ' application, because this routine is the last thing that path does; the interactive path
        ' just returns.
        If DtIms.Rows.Count = 0 Then
            If CallingSource = True Then
                G_DtoleCon.Close()
                G_con.Close()
                Call Application.Exit()
                Exit Sub
            Else
                Exit Sub
            End If
        End If

        Dim qno As String = ""
        ' qno starts as the raw stockistscode text and is reformatted below; it becomes the
        ' STK_CODE of every row and part of every file name.
        qno = DtIms.Rows(0)("stockistscode").ToString

        ' A blank stockist code stops the run before any output is written; only the interactive
        ' path explains why.
        If qno = "" Then
            If CallingSource = False Then
                MsgBox("Host Name Is Required! Please GoTo 'Upload File And Settings' Menu And Fill Host Name First!",
                       MsgBoxStyle.Information, "IMS Conversion")
            End If
            Exit Sub
        End If
        stockistCodes = DtIms.Rows(0)("stockistscode").ToString
        If stockistCodes = "" Then
            Exit Sub
        End If
        ' Val turns the text into a number and "0000#" pads it to at least five digits. For
        ' example, "12" becomes "00012", "123456" stays "123456", and non-numeric text gives
        ' "00000".
        qno = Format(Val(qno), "0000#")

        If CallingSource = False Then
            ' In the interactive mode the window is preset to one day before yearfrom and one day
            ' after yearto, then Dialog is shown. Whatever cdt1 and cdt2 hold once it returns
            ' drives every query and file name below.
            cdt1 = Mytable1000_("yearfrom").Value
            cdt1 = DateAdd("d", -1, cdt1)
            cdt2 = Mytable1000_("yearto").Value
            cdt2 = DateAdd("d", 1, cdt2)
            Dialog.ShowDialog()
        Else
            ' The unattended path reuses the company list that an interactive run saved into
            ' ExportDetail_AI.CompanyCodes.
            companyCodes = DtIms.Rows(0)("CompanyCodes").ToString
            e = companyCodes & vbCrLf
            Dim isDaily As Integer = 0
            Dim dt As Date
            ' Val of blank or non-numeric text is 0, which ends the run here. Unlike the other
            ' unattended exits, this one leaves the connections open and does not exit the
            ' application.
            isDaily = Val(DtIms.Rows(0)("AutoUploadFrequency").ToString)
            If isDaily = 0 Then
                Exit Sub
            End If
            ' Without a last upload date there is no start for the window, so the unattended run
            ' ends the application.
            If IsDBNull(DtIms.Rows(0)("LastUploadDateTime")) Then
                G_DtoleCon.Close()
                G_con.Close()
                Call Application.Exit()
                Exit Sub
            Else
                ' A last upload later than today means the window is already ahead of the
                ' calendar, so nothing is produced.
                dt = Convert.ToDateTime(DtIms.Rows(0)("LastUploadDateTime"))
                If dt > Now.Date Then
                    G_DtoleCon.Close()
                    If G_con.State = 1 Then
                        G_con.Close()
                    End If
                    Call Application.Exit()
                    Exit Sub
                End If

            End If
            dt = Convert.ToDateTime(DtIms.Rows(0)("LastUploadDateTime"))
            ' Comparing the dd/MM/yy texts ignores the time part. Together with the check above,
            ' the unattended run continues only when the last upload falls on a day before today.
            If Format(dt, "dd/MM/yy") = Format(Now.Date, "dd/MM/yy") Then
                G_DtoleCon.Close()
                G_con.Close()
                Call Application.Exit()
                Exit Sub
            End If
            e = e & "Last Update Date: " & Format(dt, "dd/MM/yy") & vbCrLf
            ' The new window always starts the day after the last upload. For last upload day D,
            ' the window is D+1 to D+1 when AutoUploadFrequency is 1, D+1 to D+7 when it is 2, and
            ' D+1 to D plus one, three or six months when it is 3, 4 or 5.
            cdt1 = dt.AddDays(1)
            ' For the daily setting both ends are the same day, so every "between" query covers
            ' that single day.
            If isDaily = 1 Then
                cdt2 = dt.AddDays(1)
                e = e & "Daily: " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy") & vbCrLf
            ElseIf isDaily = 2 Then
                cdt2 = dt.AddDays(7)
                e = e & "Weekly: " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy") & vbCrLf
            ElseIf isDaily = 3 Then
                ' AddMonths clamps to the end of a shorter month. A last upload on day 31 followed
                ' by a 30-day month gives a window ending on day 30.
                cdt2 = dt.AddMonths(1)
                e = e & "Monthly: " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy") & vbCrLf
            ElseIf isDaily = 4 Then
                cdt2 = dt.AddMonths(3)
                e = e & "Quarterly: " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy") & vbCrLf
            ElseIf isDaily = 5 Then
                cdt2 = dt.AddMonths(6)
                e = e & "Half Yearly: " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy") & vbCrLf
            End If
        End If

        ' Progress and error log for this run. The first write passes 0 and later writes pass 1;
        ' the error handler uses 0 only when the file does not yet exist.
        Dim f As String = WArea & "/operation/ImsError_JSon.txt"
        mpWriteToTextFile(f, "IMS JSON Started", 0)
        mpWriteToTextFile(f, "Date: " & Date.Now.ToString, 1)
        Dim dtcredit As New DataTable
        Dim dtsal As New DataTable
        Dim dtproduct As New DataTable
        Dim dtdetail As New DataTable
        Dim dtStockTran As New DataTable
        Dim dtopen As New DataTable
        Dim dtcls As New DataTable
        Dim LPQUALIFIER As String = String.Empty
        Dim LPPRODUCT_IUC As String = String.Empty
        Dim LPDOCUMENT_NUMBER As String = String.Empty
        Dim LPTAX_CATEGORY As String = String.Empty
        Dim LPPARTY_TYPE As String = String.Empty
        Dim LPTRADE_ID As String = String.Empty
        Dim e1 As String = ""
        Dim e2 As String = ""
        Dim e3 As String = ""
        Dim e4 As String = ""
        Dim cnt As Integer
        Dim abcc As Integer
        Dim abc As Boolean
        ' Only the interactive path asks for companies; the unattended path already took them from
        ' the settings row.
        If CallingSource = False Then
            e1 = "Select pname, pcode from party where accounttype=2 order by pname"
            e2 = "1"
            e3 = "4500, 800"
            e4 = "COMPANY NAME, NO "
            ' Loads the pname and pcode of parties with accounttype 2 into SK_FrmCusparty. The
            ' form's grid and check box are read back straight after this call returns.
            SK_LoadCusparty(e1, 0, e4, e3, e2, 1, G_con, 1, "", "", Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, "IMSJSON", 1, 1, 0, 0, 0, 0, 0, False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", Nothing, Nothing, Nothing, Nothing, "Select The Range")
            ' If cbCheckReject ends up unchecked, the routine returns before any file or table is
            ' touched.
            If SK_FrmCusparty.cbCheckReject.CheckState = CheckState.Unchecked Then Exit Sub
            cnt = 0
            abcc = 0
            cnt = 0
            ' The data loop below starts at grid row 1, so a grid with a single row offers nothing
            ' to choose and the run stops.
            If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then Exit Sub
            abc = False
            cnt = 0
            If SK_FrmCusparty.MSHFlexGrid1.Rows = 1 Then Exit Sub
            ' A row whose column 1 reads 1 is ticked, and its column 3 code is added to the list.
            ' Ticking codes 12 and 40 gives "12, 40", which every query later splices into IN (12,
            ' 40).
            For abcc = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                If SK_FrmCusparty.MSHFlexGrid1.TextMatrix(abcc, 1) = 1 Then
                    If companyCodes = "" Then
                        companyCodes = SK_FrmCusparty.MSHFlexGrid1.TextMatrix(abcc, 3)
                    Else
                        companyCodes = companyCodes & ", " & SK_FrmCusparty.MSHFlexGrid1.TextMatrix(abcc, 3)
                    End If
                    abc = abc + 1
                    cnt = cnt + 1
                End If
            Next
            ' When nothing is ticked, the codes of all grid rows are used instead.
            If cnt = 0 Then
                For abcc = 1 To SK_FrmCusparty.MSHFlexGrid1.Rows - 1
                    If companyCodes = "" Then
                        companyCodes = 0
                    End If
                    If companyCodes = "" Then
                        companyCodes = SK_FrmCusparty.MSHFlexGrid1.TextMatrix(abcc, 3)
                    Else
                        companyCodes = companyCodes & ", " & SK_FrmCusparty.MSHFlexGrid1.TextMatrix(abcc, 3)
                    End If
                    abc = abc + 1
                Next
            End If
            ' The update has no WHERE clause, so every ExportDetail_AI row gets the list. The
            ' unattended path later reads it back from the first row.
            e1 = "Update ExportDetail_AI Set CompanyCodes=?"
            Using cmd As New OleDb.OleDbCommand
                cmd.Connection = G_DtoleCon
                cmd.CommandType = CommandType.Text
                cmd.CommandText = e1
                cmd.Parameters.AddWithValue("@CompanyCodes", companyCodes)
                cmd.ExecuteNonQuery()
            End Using
        End If
        ' Each run appends one Mytable307_ row holding the stockist code and both window ends as
        ' dd/MM/yyyy text.
        If Mytable307_.RecordCount > 0 Then Mytable307_.MoveLast()
        Mytable307_.AddNew()
        Mytable307_("batchno").Value = qno
        Mytable307_("mfgdate").Value = Format(cdt1, "dd/MM/yyyy")
        Mytable307_("expdate").Value = Format(cdt2, "dd/MM/yyyy")
        Mytable307_.Update()

        Dim dd1 As String = ""
        Dim mm1 As String = ""
        Dim yy1 As String = ""

        ' The day, month and two-digit year of cdt2 form part of every output file name.
        dd1 = Format(cdt2, "dd")
        If dd1.Length < 2 Then dd1 = "0" & dd1

        mm1 = Format(cdt2, "MM")
        If mm1.Length < 2 Then mm1 = "0" & mm1

        yy1 = Format(cdt2, "yy")
        If yy1.Length < 2 Then yy1 = "0" & yy1

        Dim strP As String = "p" & qno & dd1 & mm1 & mm1
        Dim strS As String = "s" & qno & dd1 & mm1 & mm1
        Dim strC As String = "c" & qno & dd1 & mm1 & mm1
        Dim strM As String = "m" & qno & dd1 & mm1 & mm1
        ' Leftover .dbf files with these names are deleted from WArea before anything is
        ' generated.
        If System.IO.File.Exists(WArea & "\" & strP & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & strP & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & strS & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & strS & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & strC & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & strC & ".dbf")
        End If
        If System.IO.File.Exists(WArea & "\" & strM & ".dbf") Then
            System.IO.File.Delete(WArea & "\" & strM & ".dbf")
        End If

        Dim key As String = ""
        Dim keys As String = ""
        Dim keyc As String = ""
        Dim keym As String = ""
        Dim keyfill As String = True

        ' Text file names are a prefix plus qno plus cdt2's dd, MM and yy. For qno "00012" this
        ' gives "P00012" followed by those six digits and ".txt". The C file holds parties, P
        ' products, S sales followed by sales returns, M the second sales listing, and Sas the
        ' stock header and transactions.
        key = "P" & qno & dd1 & mm1 & yy1 & ".txt"
        keys = "S" & qno & dd1 & mm1 & yy1 & ".txt"
        keyc = "C" & qno & dd1 & mm1 & yy1 & ".txt"
        keym = "M" & qno & dd1 & mm1 & yy1 & ".txt"
        keyfill = "Sas" & qno & dd1 & mm1 & yy1 & ".txt"

        ' Files from an earlier run over the same window are removed up front. A section whose
        ' write fails then leaves no stale file to be zipped in its place.
        If System.IO.File.Exists(WArea & "\" & key) Then
            System.IO.File.Delete(WArea & "\" & key)
        End If
        If System.IO.File.Exists(WArea & "\" & keys) Then
            System.IO.File.Delete(WArea & "\" & keys)
        End If
        If System.IO.File.Exists(WArea & "\" & keyc) Then
            System.IO.File.Delete(WArea & "\" & keyc)
        End If
        If System.IO.File.Exists(WArea & "\" & keym) Then
            System.IO.File.Delete(WArea & "\" & keym)
        End If
        If System.IO.File.Exists(WArea & "\" & keyfill) Then
            System.IO.File.Delete(WArea & "\" & keyfill)
        End If

        Dim jkeyP As String = ""
        Dim jkeyS As String = ""
        Dim jkeyC As String = ""
        Dim jkeyM As String = ""
        Dim jkeyfill As String = True

        ' The JSON names use the same stems as the text files, with a .json extension.
        jkeyP = "P" & qno & dd1 & mm1 & yy1 & ".json"
        jkeyS = "S" & qno & dd1 & mm1 & yy1 & ".json"
        jkeyC = "C" & qno & dd1 & mm1 & yy1 & ".json"
        jkeyM = "M" & qno & dd1 & mm1 & yy1 & ".json"
        jkeyfill = "Sas" & qno & dd1 & mm1 & yy1 & ".json"

        If System.IO.File.Exists(WArea & "\" & jkeyP) Then
            System.IO.File.Delete(WArea & "\" & jkeyP)
        End If
        If System.IO.File.Exists(WArea & "\" & jkeyS) Then
            System.IO.File.Delete(WArea & "\" & jkeyS)
        End If
        If System.IO.File.Exists(WArea & "\" & jkeyC) Then
            System.IO.File.Delete(WArea & "\" & jkeyC)
        End If
        If System.IO.File.Exists(WArea & "\" & jkeyM) Then
            System.IO.File.Delete(WArea & "\" & jkeyM)
        End If
        If System.IO.File.Exists(WArea & "\" & jkeyfill) Then
            System.IO.File.Delete(WArea & "\" & jkeyfill)
        End If

        ' Reset in each section to the last row index. The JSON object on that row is the one
        ' closed without a trailing comma.
        Dim COUNTER As Integer = 0

        ' JsonbldP holds parties and is written to the C json file, and JsonbldC holds products
        ' and is written to the P json file. JsonbldS and JsonbldM hold sales and returns, both
        ' written into the S json file. JsonbldMS holds the M listing, and JsonbldSas holds the
        ' stock header and transactions.
        Dim JsonbldP As New System.Text.StringBuilder
        Dim JsonbldC As New System.Text.StringBuilder
        Dim JsonbldS As New System.Text.StringBuilder
        Dim JsonbldM As New System.Text.StringBuilder
        Dim JsonbldMS As New System.Text.StringBuilder
        Dim JsonbldSas As New System.Text.StringBuilder


        Dim cdate1 As String = ""
        Dim cdate2 As String = ""
        Dim taxtbl As New DataTable


        ' Builds the #...# date literal used in Access SQL, month first. Whatever the machine's
        ' date format, cdt1 becomes "#MM-dd-yyyy#" with its own digits.
        cdate1 = "#" & Format(cdt1, "MM") & "-" & Format(cdt1, "dd") & "-" & Format(cdt1, "yyyy") & "#"
        cdate2 = "#" & Format(cdt2, "MM") & "-" & Format(cdt2, "dd") & "-" & Format(cdt2, "yyyy") & "#"

        Dim TIMESTAMP As String = Now.ToString & vbCrLf


        ' Totals the percent of each tax name once. The loops below then pick a product's total
        ' with Compute and a taxname filter. For example, a tax name with two 6 percent entries
        ' gives 12, and a name with no entry gives DBNull, whose ToString is "" and whose Val is
        ' 0.
        taxtbl = mpReturnDatatable("Select taxname, sum(percent) as TotTaxPer from taxplan group by taxname", G_DtoleCon)
        ' Distinct party rows that appear on sales in the window containing a product of the
        ' chosen companies. The filter on product.company drops sale lines whose product is
        ' missing, despite the left joins.
        LPQUALIFIER = "select distinct party.* from ((sale left join party on sale.pcode=party.pcode) left join saledetail on sale.invno=saledetail.invno) " &
              " left join product on saledetail.pno1=product.pno1 where invdate between " & cdate1 & " And " & cdate2 & " and product.company in(" & companyCodes &
              ") order by party.pname"
        dtsal = mpReturnDatatable(LPQUALIFIER, G_DtoleCon)

        ' One row per product sold in the window for the chosen companies. Access's Last picks
        ' pts, ptr and smrp from whichever stock row it meets last in each group, and the
        ' supplying company's name comes from party.
        LPPRODUCT_IUC = "select  product.pno1, product.pname,product.saletax,product.company,product.pack1, product.pack2, product.prodpack, product.iuc as product_iuc,  last(stock.salerate) as pts, last(stock.traderate) as ptr,last(stock.mrp) as smrp, party.pcode, party.pname as CompanyName" &
   "    from (((sale left join saledetail on sale.invno=saledetail.invno) left join product on saledetail.pno1=product.pno1) left join stock on product.pno1=stock.pno1) left join party on product.company=party.pcode " &
   " where invdate between " & cdate1 & " And " & cdate2 & " And product.company in (" & companyCodes & ") " &
   " group by product.pno1, product.pname,product.saletax,product.company,product.pack1, product.pack2, product.prodpack, product.iuc, party.pcode, party.pname" &
   " order by product.pname"


        dtproduct = mpReturnDatatable(LPPRODUCT_IUC, G_DtoleCon)

        ' One row per sale line in the window, kept only where the line's batch matches a stock
        ' row. That stock row supplies purchaserate and expiryDate for the sales and M listings.
        LPDOCUMENT_NUMBER = "select saledetail.*, stock.purchaserate, stock.expdate as expiryDate, sale.invdate, sale.pcode, product.pname as PrdName, product.pack1, product.pack2, product.prodpack, party.pname as CompanyName,product.company as companyCode" &
        " from (((sale left join saledetail on sale.invno=saledetail.invno) " &
        "  left join stock on saledetail.pno1=stock.pno1 ) left join product on stock.pno1=product.pno1) " &
        " left join party on product.company=party.pcode " &
        " where (invdate >=" & cdate1 & " And invdate <=" & cdate2 & ") And product.company In (" & companyCodes & ") " &
        " And saledetail.batchno=stock.batchno"

        dtdetail = mpReturnDatatable(LPDOCUMENT_NUMBER, G_DtoleCon)

        ' Credit-note lines in the window for the chosen companies; these drive the SR rows of the
        ' S files.
        LPTAX_CATEGORY = "Select creditdetail.* from (credit inner join creditdetail On credit.creditno=creditdetail.creditno) " &
                         " inner join product On creditdetail.pno1=product.pno1" &
                         " where creditdate between " & cdate1 & " And " & cdate2 & " And product.company In (" & companyCodes & ")"
        dtcredit = mpReturnDatatable(LPTAX_CATEGORY, G_DtoleCon)

        LPTRADE_ID = "Select prodstockopening.* from ((sale left join saledetail On sale.invno=saledetail.invno)  Left join prodstockopening On saledetail.pno1=prodstockopening.pno1) " &
                     " left join product On prodstockopening.pno1=product.pno1 " &
                     " where sale.invdate between " & cdate1 & " And " & cdate2 & " And product.company In (" & companyCodes & ")"

        Dim dtStock As New DataTable
        Dim stockheader As String = ""
        Dim qryforopening As String = ""
        Dim qrycls As String = ""
        Dim sr_query As String = ""
        Dim cl_query As String = ""

        ' Sale, purchase, credit (status F) and debit (status F) lines in the window are combined
        ' below. The result is distinct rows of product, batch, rates and expiry, used only to
        ' find an expiry date for each sales-return line.
        qryforopening = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from " &
                        "((((sale inner join saledetail On sale.invno=saledetail.invno)  inner join stock As s On saledetail.pno1=s.pno1 And saledetail.batchno=s.batchno)  inner join product On saledetail.pno1=product.pno1) " &
                        " left join party On product.company=party.pcode" &
                        ") where (sale.invdate between " & cdate1 & " And " & cdate2 & ") And product.company In(" & companyCodes & ")"

        qrycls = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from " &
                 "((((purchase inner join purchasedetail On purchase.sno=purchasedetail.sno)  inner join stock As s On purchasedetail.pno1=s.pno1 And purchasedetail.batchno=s.batchno)  inner join product On purchasedetail.pno1=product.pno1) " &
                 " left join party On product.company=party.pcode" &
                 ") where (purchase.sdate between " & cdate1 & " And " & cdate2 & ") And product.company In(" & companyCodes & ")"

        sr_query = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from " &
                         "((((credit inner join creditdetail On credit.creditno=creditdetail.creditno)  inner join stock As s On creditdetail.pno1=s.pno1 And creditdetail.batchno=s.batchno)  inner join product On creditdetail.pno1=product.pno1) " &
                         " left join party On product.company=party.pcode" &
                         ") where (credit.creditdate between " & cdate1 & " And " & cdate2 & ") And creditdetail.status='F' and product.company in(" & companyCodes & ")"

        cl_query = "Select product.pname,s.pno1,s.batchno,s.salerate As pts,s.traderate As ptr,s.mrp As smrp,s.batchno,s.expdate, product.company, party.pname as CompanyName from " &
                         "((((debit inner join debitdetail On debit.creditno=debitdetail.creditno)  inner join stock as s On debitdetail.pno1=s.pno1 And debitdetail.batchno=s.batchno)  inner join product On debitdetail.pno1=product.pno1) " &
                         " left join party On product.company=party.pcode" &
                         ") where (debit.creditdate between " & cdate1 & " and " & cdate2 & ") and debitdetail.status='F' and product.company in(" & companyCodes & ")"


        stockheader = qryforopening & " union all " & qrycls & " union all " & sr_query & " union all " & cl_query

        ' The outer DISTINCT removes duplicates across the four sources, so a batch both bought
        ' and sold in the window appears once unless its rates or expiry differ.
        stockheader = " select distinct temptbl.pname,temptbl.pno1,temptbl.batchno,temptbl.pts,temptbl.ptr,temptbl.smrp,temptbl.expdate, temptbl.company , temptbl.companyname from (" & stockheader & ") as temptbl order by temptbl.pname"

        dtStock = mpReturnDatatable(stockheader, G_DtoleCon)

        ''''IMS''''

        If CallingSource = False Then
            ' Maximum is the row count plus one, so Value, which stops at count minus one, always
            ' stays in range.
            Wait.Show()
            Wait.ProgressBar1.Maximum = dtsal.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Parties..."
        End If
        ' Lets the Wait form repaint between sections; on the unattended path it simply processes
        ' pending messages.
        Application.DoEvents()

        Dim j As Integer = 0

        Dim dtparty As New DataTable

        dtparty.Columns.Add("STK_CODE")
        dtparty.Columns.Add("CUST_CODE")
        dtparty.Columns.Add("CUST_NAME")
        dtparty.Columns.Add("CUST_ADD")
        dtparty.Columns.Add("cust_add1")
        dtparty.Columns.Add("cust_add2")
        dtparty.Columns.Add("city")
        dtparty.Columns.Add("state")
        dtparty.Columns.Add("zip")
        dtparty.Columns.Add("tel")
        dtparty.Columns.Add("DL_Number")
        dtparty.Columns.Add("GSTIN")

        Dim drSALE As DataRow
        Dim LPSALE As String = ""
        Dim LPSALE_ROW As String = ""

        Dim objSBPARTY As New System.Text.StringBuilder


        objSBPARTY.Clear()
        ' Header line of the C text file, written once before the rows.
        LPSALE = "STK_CODE|CUST_CODE|CUST_NAME|CUST_ADD|CUST_ADD1|CUST_ADD2|CITY|STATE|ZIP|TEL|DL_NUMBER|GSTIN"
        objSBPARTY.AppendLine(LPSALE)
        Dim qno43 As String = ""
        Dim qno_code As String = ""
        Dim qno_name As String = ""
        Dim qno_add As String = ""
        Dim qno_add1 As String = ""
        Dim qno_add2 As String = ""
        Dim qno_city As String = ""
        Dim qno_state As String = ""
        Dim qno_zip As String = ""
        Dim qno_tel As String = ""
        Dim qno_dl As String = ""
        Dim qno_gst As String = ""

        COUNTER = 0
        ' With 3 party rows COUNTER is 2, so the third JSON object ends with "}]". With no rows
        ' the loop never runs and the builder stays empty.
        COUNTER = dtsal.Rows.Count - 1
        Call mpWriteToTextFile(f, "Party Row:" & dtsal.Rows.Count.ToString, 1)

        Do Until j >= dtsal.Rows.Count

            If CallingSource = False Then
                Wait.ProgressBar1.Value = j
            End If

            qno43 = qno
            ' Str puts a leading space before a non-negative number and LTrim removes it. For
            ' example, pcode 12 becomes " 12" and then "12".
            qno_code = LTrim(Str(dtsal.Rows(j)("pcode").ToString))
            ' Names are cut to 30 characters and the three address lines to 50. PadRight only
            ' pads, so a longer value in any other field widens its column instead of being cut.
            qno_name = Mid(dtsal.Rows(j)("pname").ToString, 1, 30)
            qno_add = IIf(IsDBNull(dtsal.Rows(j)("address1")), "", CStr(dtsal.Rows(j)("address1").ToString))
            If qno_add.Length > 50 Then
                qno_add = qno_add.Substring(0, 50)
            End If
            qno_add1 = IIf(IsDBNull(dtsal.Rows(j)("address2")), "", CStr(dtsal.Rows(j)("address2").ToString))
            If qno_add1.Length > 50 Then
                qno_add1 = qno_add1.Substring(0, 50)
            End If
            qno_add2 = IIf(IsDBNull(dtsal.Rows(j)("address3")), "", CStr(dtsal.Rows(j)("address3").ToString))
            If qno_add2.Length > 50 Then
                qno_add2 = qno_add2.Substring(0, 50)
            End If
            qno_city = IIf(IsDBNull(dtsal.Rows(j)("city")), "", CStr(dtsal.Rows(j)("city").ToString))
            qno_state = IIf(IsDBNull(dtsal.Rows(j)("state")), "", CStr(dtsal.Rows(j)("state").ToString))
            qno_zip = IIf(IsDBNull(dtsal.Rows(j)("pincode")), "", CStr(dtsal.Rows(j)("pincode").ToString))
            qno_tel = IIf(IsDBNull(dtsal.Rows(j)("phone1")), "", CStr(dtsal.Rows(j)("phone1").ToString))
            qno_dl = dtsal.Rows(j)("dlno").ToString
            qno_gst = dtsal.Rows(j)("bstno").ToString
            ' Fixed widths per column, joined by pipes. For example, STK_CODE takes 5 characters,
            ' CUST_CODE 20 and the name 50.
            LPSALE_ROW = qno43.PadRight(5) & "|" & qno_code.PadRight(20) & "|" & qno_name.PadRight(50) & "|" & qno_add.PadRight(50) & "|" & qno_add1.PadRight(50) & "|" & qno_add2.PadRight(50) & "|" & qno_city.PadRight(30) & "|" & qno_state.PadRight(30) & "|" & qno_zip.PadRight(10) & "|" & qno_tel.PadRight(15) & "|" & qno_dl.PadRight(25) & "|" & qno_gst.PadRight(18)
            objSBPARTY.AppendLine(LPSALE_ROW)

            drSALE = dtparty.NewRow()
            drSALE("STK_CODE") = qno
            drSALE("CUST_CODE") = LTrim(Str(dtsal.Rows(j)("pcode").ToString))
            drSALE("CUST_NAME") = Mid(dtsal.Rows(j)("pname").ToString, 1, 30)
            drSALE("CUST_ADD") = qno_add2
            drSALE("cust_add1") = qno_add2
            drSALE("city") = qno_city
            drSALE("state") = qno_state
            drSALE("zip") = qno_zip
            drSALE("tel") = qno_tel
            drSALE("DL_Number") = qno_dl
            drSALE("GSTIN") = qno_gst
            dtparty.Rows.Add(drSALE)

            ' The JSON array is "[" before the first object, "}," between objects and "}]" after
            ' the last. Two parties give [{...},{...}]. With no parties the json file is written
            ' with no content at all.
            If j = 0 Then
                JsonbldP.Append("[")
            End If
            JsonbldP.Append("{")
            JsonbldP.Append("""STK_CODE"":" & """" & qno & """" & ",")
            JsonbldP.Append("""CUST_CODE"":" & """" & qno_code & """" & ",")
            ' Free-text fields go through JsonText before being quoted; code fields are quoted as
            ' they are.
            JsonbldP.Append("""CUST_NAME"":" & """" & JsonText(qno_name) & """" & ",")
            JsonbldP.Append("""CUST_ADD"":" & """" & JsonText(qno_add) & """" & ",")
            JsonbldP.Append("""CUST_ADD1"":" & """" & JsonText(qno_add1) & """" & ",")
            JsonbldP.Append("""CUST_ADD2"":" & """" & JsonText(qno_add2) & """" & ",")
            JsonbldP.Append("""CITY"":" & """" & JsonText(qno_city) & """" & ",")
            JsonbldP.Append("""STATE"":" & """" & JsonText(qno_state) & """" & ",")
            ' ZIP is written as a bare number through Val, which skips spaces and stops at the
            ' first non-digit. For example, "01 234" becomes 1234 and an empty pincode becomes 0.
            JsonbldP.Append("""ZIP"":" & Val(qno_zip) & ",")
            JsonbldP.Append("""TEL"":" & """" & JsonText(qno_tel) & """" & ",")
            JsonbldP.Append("""DL_Number"":" & """" & JsonText(qno_dl) & """" & ",")
            JsonbldP.Append("""GSTIN"":" & """" & JsonText(qno_gst) & """")
            If j = COUNTER Then
                JsonbldP.Append("}")
                JsonbldP.Append("]")
            Else
                JsonbldP.Append("},")
            End If
            j = j + 1
        Loop

        ' Party text goes to the C file and party JSON to the C json file, both overwriting.
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & keyc, objSBPARTY.ToString, False)
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & jkeyC, JsonbldP.ToString, False)


        '########################PRODUCT##############################
        Dim abc1 As String = ""
        abc1 = "select product.*,s.batchno,s.salerate as pts,s.traderate as ptr,s.mrp as smrp,s.batchno,s.expdate from " &
                " (product  left join stock as s on product.pno1=s.pno1) where product.pno1 in " &
                " (select saledetail.pno1 from saledetail where invno in " &
                " (select sale.invno from sale where invdate between " & cdate1 & " and " & cdate2 & ")) where product.company in (" & companyCodes & ")"

        ' Product section; it walks dtproduct, one row per product sold in the window.
        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = dtproduct.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Products..."
        End If
        Application.DoEvents()
        j = 0

        Dim dtproduct1 As New DataTable

        dtproduct1.Columns.Add("STK_CODE")
        dtproduct1.Columns.Add("COMP_CODE")
        dtproduct1.Columns.Add("COMP_NAME")
        dtproduct1.Columns.Add("PROD_CODE")
        dtproduct1.Columns.Add("PROD_NAME")
        dtproduct1.Columns.Add("PACK_NAME")
        dtproduct1.Columns.Add("PTS")
        dtproduct1.Columns.Add("PTR")
        dtproduct1.Columns.Add("MRP")
        dtproduct1.Columns.Add("HSNCODE")
        dtproduct1.Columns.Add("GST")
        dtproduct1.Columns.Add("PRODUCT_IUC")


        Dim drproduct1 As DataRow
        Dim LPproduct1 As String = ""
        Dim LPsaleproduct1 As String = ""

        Dim objSBproduct1 As New System.Text.StringBuilder

        objSBproduct1.Clear()
        LPproduct1 = "STK_CODE|COMP_CODE|COMP_NAME|PROD_CODE|PROD_NAME|PACK_NAME|PTS|PTR|MRP|HSNCODE|GST|PRODUCT_IUC"
        objSBproduct1.AppendLine(LPproduct1)

        Dim qno1 As String = ""
        Dim qno_comp_code As String = ""
        Dim qno_comp_name As String = ""
        Dim qno_prod_code As String = ""
        Dim qno_prod_name As String = ""
        Dim qno_pack_name As String = ""
        Dim qno_pts As String = ""
        Dim qno_ptr As String = ""
        Dim qno_mrp As String = ""
        Dim qno_hsn As String = ""
        Dim qno_gst1 As String = ""
        Dim qno_p_iuc As String = ""


        COUNTER = 0
        COUNTER = dtproduct.Rows.Count - 1

        Call mpWriteToTextFile(f, "Product Row:" & dtproduct.Rows.Count.ToString, 1)

        Do Until j >= dtproduct.Rows.Count
            qno_gst1 = 0
            ' Looks up the product's saletax name in taxtbl. An unknown name yields "", which
            ' appears blank in the text file and as 0 in JSON.
            qno_gst1 = taxtbl.Compute("sum(TotTaxPer)", "taxname='" & dtproduct.Rows(j)("saletax").ToString & "'").ToString
            qno1 = qno
            Mytable3_.MoveFirst()

            qno_comp_code = dtproduct.Rows(j)("pcode").ToString
            qno_comp_name = dtproduct.Rows(j)("CompanyName").ToString
            qno_prod_code = dtproduct.Rows(j)("PNO1").ToString
            qno_prod_name = dtproduct.Rows(j)("pname").ToString
            ' Pack name is pack1, "x", pack2; for example, 10 and 15 give "10x15".
            qno_pack_name = LTrim(Str(dtproduct.Rows(j)("pack1").ToString)) & "x" & LTrim(Str(dtproduct.Rows(j)("pack2").ToString))
            qno_pts = LTrim(Str(dtproduct.Rows(j)("pts").ToString))
            qno_ptr = dtproduct.Rows(j)("ptr").ToString
            qno_mrp = LTrim(Str(dtproduct.Rows(j)("smrp").ToString))
            ' HSNCODE is taken from the ProdPack column. In JSON it passes through Val, so any
            ' text after the leading digits is dropped.
            qno_hsn = dtproduct.Rows(j)("ProdPack").ToString
            qno_p_iuc = dtproduct.Rows(j)("product_iuc").ToString

            If CallingSource = False Then
                Wait.ProgressBar1.Value = j
            End If

            ' GST is padded to 3 characters and PRODUCT_IUC to 9.
            LPproduct1 = qno1.PadRight(5) & "|" & qno_comp_code.PadRight(20) & "|" & qno_comp_name.PadRight(50) & "|" & qno_prod_code.PadRight(20) & "|" & qno_prod_name.PadRight(50) & "|" & qno_pack_name.PadRight(50) & "|" & qno_pts.PadRight(8) & "|" & qno_ptr.PadRight(8) & "|" & qno_mrp.PadRight(8) & "|" & qno_hsn.PadRight(10) & "|" & qno_gst1.ToString.PadRight(3) & "|" & qno_p_iuc.PadRight(9)
            objSBproduct1.AppendLine(LPproduct1)

            drproduct1 = dtproduct1.NewRow()
            drproduct1("STK_CODE") = qno
            drproduct1("COMP_CODE") = LTrim(Str(dtproduct.Rows(j)("company").ToString))
            drproduct1("COMP_NAME") = dtproduct.Rows(j)("CompanyName").ToString
            drproduct1("PROD_CODE") = LTrim(Str(dtproduct.Rows(j)("pno1").ToString))
            drproduct1("PROD_NAME") = dtproduct.Rows(j)("pname").ToString
            drproduct1("PACK_NAME") = LTrim(Str(dtproduct.Rows(j)("pack1").ToString)) & "x" & LTrim(Str(dtproduct.Rows(j)("pack2").ToString))
            drproduct1("PTS") = qno_pts
            drproduct1("PTR") = qno_ptr
            drproduct1("MRP") = qno_mrp
            drproduct1("HSNCODE") = qno_hsn
            drproduct1("GST") = qno_gst1
            drproduct1("PRODUCT_IUC") = qno_p_iuc
            dtproduct1.Rows.Add(drproduct1)


            ' Same array framing as the party JSON: open on the first row, close with "]" on the
            ' COUNTER row.
            If j = 0 Then
                JsonbldC.Append("[")
            End If
            JsonbldC.Append("{")
            JsonbldC.Append("""STK_CODE"":" & """" & qno1 & """" & ",")
            JsonbldC.Append("""COMP_CODE"":" & """" & qno_comp_code & """" & ",")
            JsonbldC.Append("""COMP_NAME"":" & """" & JsonText(qno_comp_name) & """" & ",")
            JsonbldC.Append("""PROD_CODE"":" & """" & qno_prod_code & """" & ",")
            JsonbldC.Append("""PROD_NAME"":" & """" & JsonText(qno_prod_name) & """" & ",")
            JsonbldC.Append("""PACK_NAME"":" & """" & qno_pack_name & """" & ",")
            JsonbldC.Append("""PTS"":" & Val(qno_pts) & ",")
            JsonbldC.Append("""PTR"":" & Val(qno_ptr) & ",")
            JsonbldC.Append("""MRP"":" & Val(qno_mrp) & ",")
            JsonbldC.Append("""HSNCODE"":" & Val(qno_hsn) & ",")
            JsonbldC.Append("""GST"":" & Val(qno_gst1) & ",")
            JsonbldC.Append("""PRODUCT_IUC"":" & """" & qno_p_iuc & """")
            If j = COUNTER Then
                JsonbldC.Append("}")
                JsonbldC.Append("]")
            Else
                JsonbldC.Append("},")
            End If
            j = j + 1

        Loop

        ' Product text goes to the P file and product JSON, held in JsonbldC, to the P json file.
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & key, objSBproduct1.ToString, False)
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & jkeyP, JsonbldC.ToString, False)

        '########################SALES##############################
        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = dtdetail.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales..."
        End If


        Application.DoEvents()
        j = 0

        Dim qnos As String = ""
        Dim qnos1 As String = ""
        Dim dtdetail1 As New DataTable

        dtdetail1.Columns.Add("STK_CODE")
        dtdetail1.Columns.Add("CUST_CODE")
        dtdetail1.Columns.Add("PROD_CODE")
        dtdetail1.Columns.Add("TRAN_DATE")
        dtdetail1.Columns.Add("INV_NUM")
        dtdetail1.Columns.Add("BATCH_NUM")
        dtdetail1.Columns.Add("EXP_DATE")
        dtdetail1.Columns.Add("QTY")
        dtdetail1.Columns.Add("FREE_UNITS")
        dtdetail1.Columns.Add("DISCOUNTS")
        dtdetail1.Columns.Add("SALE_PRICE")
        dtdetail1.Columns.Add("GST")
        dtdetail1.Columns.Add("TRAN_TYPE")

        Dim drdetail1 As DataRow
        Dim LPdetail1 As String = ""
        Dim LPdetail1_val As String = ""

        Dim objSBdetail1 As New System.Text.StringBuilder
        objSBdetail1.Clear()
        LPdetail1 = "STK_CODE|CUST_CODE|PROD_CODE|TRAN_DATE|INV_NUM|BATCH_NUM|EXP_DATE|QTY|FREE_UNITS|DISCOUNTS|SALE_PRICE|GST|TRAN_TYPE"
        ' Header line of the S text file; the sales-return lines appended later share it.
        objSBdetail1.Append(LPdetail1)
        objSBdetail1.Append(vbCrLf)

        Dim q_date_num As String = ""
        Dim q_cust_code As String = ""
        Dim q_prod_code As String = ""
        Dim q_tran_date As String = ""
        Dim q_inv_num As String = ""
        Dim q_batch_num As String = ""
        Dim q_exp_date As String = ""
        Dim q_qty As String = ""
        Dim q_free_unit As String = ""
        Dim q_discount As String = ""
        Dim q_sale_price As String = ""
        Dim q_gst1 As String = ""
        Dim q_type As String = ""

        COUNTER = 0
        COUNTER = dtdetail.Rows.Count - 1
        Call mpWriteToTextFile(f, "Sale Row:" & dtdetail.Rows.Count.ToString, 1)
        Do Until j >= dtdetail.Rows.Count
            If CallingSource = False Then
                Wait.ProgressBar1.Value = j
            End If
            q_date_num = qno
            q_cust_code = LTrim(Str(dtdetail.Rows(j)("pcode").ToString))
            q_prod_code = LTrim(Str(dtdetail.Rows(j)("pNO1").ToString))
            ' A null invoice date gives an empty TRAN_DATE, otherwise dd/MM/yy. Expiry is written
            ' as MM/yyyy, or empty when the stock row has none.
            q_tran_date = If(IsDBNull(dtdetail.Rows(j)("invdate")), "", Format(dtdetail.Rows(j)("invdate"), "dd/MM/yy"))
            q_inv_num = dtdetail.Rows(j)("invno").ToString
            q_batch_num = dtdetail.Rows(j)("batchno").ToString

            If IsDBNull(dtdetail.Rows(j)("expiryDate")) = False Then
                q_exp_date = Format(dtdetail.Rows(j)("expiryDate"), "MM/yyyy")
            Else
                q_exp_date = ""
            End If

            q_gst1 = 0
            ' The sale line's taxper column names the tax in taxtbl; the summed percent becomes
            ' GST.
            q_gst1 = taxtbl.Compute("sum(TotTaxPer)", "taxname='" & dtdetail.Rows(j)("taxper").ToString & "'").ToString

            q_qty = dtdetail.Rows(j)("quantity").ToString
            q_free_unit = dtdetail.Rows(j)("freequantity").ToString
            q_discount = dtdetail.Rows(j)("discountper").ToString

            q_sale_price = dtdetail.Rows(j)("rate").ToString

            ' SO marks sale lines, so they can be told apart from the SR lines that follow them in
            ' the same S file.
            q_type = "SO"
            qnos1 = q_date_num.PadRight(5) & "|" & q_cust_code.PadRight(20) & "|" & q_prod_code.PadRight(20) & "|" & q_tran_date.PadRight(8) & "|" & q_inv_num.PadRight(20) & "|" & q_batch_num.PadRight(20) & "|" & q_exp_date.PadRight(8) & "|" & q_qty.PadRight(10) & "|" & q_free_unit.PadRight(10) & "|" & q_discount.PadRight(6) & "|" & q_sale_price.PadRight(8) & "|" & q_gst1.PadRight(5) & "|" & q_type.PadRight(2)
            objSBdetail1.AppendLine(qnos1)

            drdetail1 = dtdetail1.NewRow()
            drdetail1("STK_CODE") = qno

            drdetail1("STK_CODE") = q_cust_code

            drdetail1("PROD_CODE") = q_prod_code

            drdetail1("TRAN_DATE") = q_tran_date

            drdetail1("INV_NUM") = q_inv_num

            drdetail1("BATCH_NUM") = q_batch_num

            drdetail1("EXP_DATE") = q_exp_date

            drdetail1("QTY") = q_qty

            drdetail1("FREE_UNITS") = q_free_unit

            drdetail1("DISCOUNTS") = q_discount

            drdetail1("SALE_PRICE") = q_sale_price

            drdetail1("GST") = q_gst1

            drdetail1("TRAN_TYPE") = q_type

            dtdetail1.Rows.Add(drdetail1)

            ' Unlike the other arrays, the sales array gets its "[" here but never its closing
            ' "]". Closing it is left to the sales-return section, which may append more objects
            ' first.
            If j = 0 Then
                JsonbldS.Append("[")
            End If
            JsonbldS.Append("{")
            JsonbldS.Append("""STK_CODE"":" & """" & q_date_num & """" & ",")
            JsonbldS.Append("""CUST_CODE"":" & """" & q_cust_code & """" & ",")
            JsonbldS.Append("""PROD_CODE"":" & """" & q_prod_code & """" & ",")
            JsonbldS.Append("""TRAN_DATE"":" & """" & q_tran_date & """" & ",")
            JsonbldS.Append("""INV_NUM"":" & """" & q_inv_num & """" & ",")
            JsonbldS.Append("""BATCH_NUM"":" & """" & q_batch_num & """" & ",")
            JsonbldS.Append("""EXP_DATE"":" & """" & q_exp_date & """" & ",")
            JsonbldS.Append("""QTY"":" & Val(q_qty) & ",")
            JsonbldS.Append("""FREE_UNITS"":" & Val(q_free_unit) & ",")
            JsonbldS.Append("""DISCOUNTS"":" & Val(q_discount) & ",")
            JsonbldS.Append("""SALE_PRICE"":" & Val(q_sale_price) & ",")
            JsonbldS.Append("""GST"":" & Val(q_gst1) & ",")
            JsonbldS.Append("""TRAN_TYPE"":" & """" & q_type & """")

            ' The last sale object ends with "}" only, with no comma and no "]".
            If j = COUNTER Then
                JsonbldS.Append("}")
            Else
                JsonbldS.Append("},")
            End If
            j = j + 1
        Loop

        If IO.File.Exists(WArea & "\" & keys) Then IO.File.Delete(WArea & "\" & keys)
        ' The S text file is written fresh with the header and sale lines. Sales-return lines are
        ' appended to it later without a second header.
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & keys, objSBdetail1.ToString, False)
        Application.DoEvents()

        '########################SALES RETURN##############################

        If CallingSource = False Then
            ' Sales-return section; it walks dtcredit, one row per credit-note line in the window.
            Wait.ProgressBar1.Maximum = dtcredit.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Sales Return..."
        End If


        Application.DoEvents()
        j = 0

        Dim qnosr As String = ""
        Dim qnos1sr As String = ""

        Dim objSBdetail1SR As New System.Text.StringBuilder
        objSBdetail1SR.Clear()
        Dim q_date_numsr As String = ""
        Dim q_cust_codesr As String = ""
        Dim q_prod_codesr As String = ""
        Dim q_tran_datesr As String = ""
        Dim q_inv_numsr As String = ""
        Dim q_batch_numsr As String = ""
        Dim q_exp_datesr As String = ""

        Dim q_qtysr As String = ""
        Dim q_free_unitsr As String = ""
        Dim q_discountsr As String = ""
        Dim q_sale_pricesr As String = ""

        Dim q_gst1SR As String = ""
        Dim q_typeSR As String = ""

        COUNTER = 0
        COUNTER = dtcredit.Rows.Count - 1
        Call mpWriteToTextFile(f, "Sales Return Row: " & dtcredit.Rows.Count.ToString, 1)
        Do Until j >= dtcredit.Rows.Count
            If CallingSource = False Then
                Wait.ProgressBar1.Value = j
            End If
            Mytable8_.MoveFirst()

            Mytable8_.Find("pno1=" & Val(dtcredit.Rows(j)("pNO1").ToString))

            q_date_numsr = qno
            ' Customer and date come from the sale invoice named by RetInvno, less a "SALE-"
            ' prefix; empty when there is none or it is not in the sale table.
            Dim retInvno As String = Replace(dtcredit.Rows(j)("RetInvno").ToString.ToUpper, "SALE-", "")
            ' Find searches from the current record, so MoveFirst makes each lookup start at the
            ' first sale. EOF after Find means the invoice was not found.
            Mytable5_.MoveFirst()
            Mytable5_.Find("invno='" & retInvno.Replace("'", "''") & "'")
            If retInvno <> "" And Not Mytable5_.EOF Then
                q_cust_codesr = LTrim(Str(Mytable5_.Fields("pcode").Value))
            Else
                q_cust_codesr = ""
            End If
            q_prod_codesr = LTrim(Str(dtcredit.Rows(j)("pNO1").ToString))
            ' The return's TRAN_DATE is the invoice date of the same looked-up sale, or empty when
            ' the lookup reached EOF.
            q_tran_datesr = If(Mytable5_.EOF, "", Format((Mytable5_.Fields("invdate").Value), "dd/MM/yy"))
            ' INV_NUM for a return is the credit note number, not the original sale invoice.
            q_inv_numsr = dtcredit.Rows(j)("creditno").ToString
            q_batch_numsr = dtcredit.Rows(j)("batchno").ToString
            Dim result As DataRow()

            ' Finds the return's product and batch among the window's movement rows; only the
            ' first match is used. Apostrophes in the batch are doubled so the DataTable filter
            ' stays valid.
            result = dtStock.Select("pno1=" & q_prod_codesr.ToString & " and batchno='" & q_batch_numsr.Replace("'", "''") & "'")

            If result.Length > 0 Then
                If IsDBNull(result(0)("expdate")) = True Then
                    q_exp_datesr = ""
                Else

                    Dim captureDate As Date
                    Dim ccDate As Date
                    ccDate = (result(0)("expdate"))
                    ' Moves the expiry to the last day of its month. For example, day 14 of a
                    ' 30-day month becomes day 30. Only month and year reach the output.
                    captureDate = New DateTime(ccDate.Year, ccDate.Month, Date.DaysInMonth(ccDate.Year, ccDate.Month))

                    q_exp_datesr = Format(captureDate, "MM/yyyy")

                End If
            End If

            q_qtysr = dtcredit.Rows(j)("quantity").ToString
            q_free_unitsr = dtcredit.Rows(j)("quantityfree").ToString
            q_discountsr = dtcredit.Rows(j)("discountper").ToString
            q_sale_pricesr = dtcredit.Rows(j)("rate1").ToString

            q_gst1SR = 0
            ' The credit line's taxtype column names the tax whose summed percent becomes GST.
            q_gst1SR = taxtbl.Compute("sum(TotTaxPer)", "taxname='" & dtcredit.Rows(j)("taxtype").ToString & "'").ToString

            'add field for indicator SR
            q_typeSR = "SR"
            Dim q_srtran_No As String = ""

            ' Same columns and widths as a sale line, ending in SR.
            qnos1sr = q_date_numsr.PadRight(5) & "|" & q_cust_codesr.PadRight(20) & "|" & q_prod_codesr.PadRight(20) & "|" & q_tran_datesr.PadRight(8) & "|" & q_inv_numsr.PadRight(20) & "|" & q_batch_numsr.PadRight(20) & "|" & q_exp_datesr.PadRight(8) & "|" & q_qtysr.PadRight(10) & "|" & q_free_unitsr.PadRight(10) & "|" & q_discountsr.PadRight(6) & "|" & q_sale_pricesr.PadRight(8) & "|" & q_gst1SR.PadRight(5) & "|" & q_typeSR.PadRight(2)

            objSBdetail1SR.AppendLine(qnos1sr)


            ' Return objects continue the sales array. If sales JSON exists, the first return
            ' object is preceded by "," so it follows the last sale object; otherwise it opens the
            ' array with "[". For example, two sales and one return give [{sale},{sale} followed
            ' by ,{return}.
            If j = 0 Then
                If JsonbldS.Length > 0 Then
                    JsonbldM.Append(",")
                Else
                    JsonbldM.Append("[")
                End If
            End If
            JsonbldM.Append("{")
            JsonbldM.Append("""STK_CODE"":" & """" & q_date_numsr & """" & ",")
            JsonbldM.Append("""CUST_CODE"":" & """" & q_cust_codesr & """" & ",")
            JsonbldM.Append("""PROD_CODE"":" & """" & q_prod_codesr & """" & ",")
            JsonbldM.Append("""TRAN_DATE"":" & """" & q_tran_datesr & """" & ",")
            JsonbldM.Append("""INV_NUM"":" & """" & q_inv_numsr & """" & ",")
            JsonbldM.Append("""BATCH_NUM"":" & """" & q_batch_numsr & """" & ",")
            JsonbldM.Append("""EXP_DATE"":" & """" & q_exp_datesr & """" & ",")
            JsonbldM.Append("""QTY"":" & Val(q_qtysr) & ",")
            JsonbldM.Append("""FREE_UNITS"":" & Val(q_free_unitsr) & ",")
            JsonbldM.Append("""DISCOUNTS"":" & Val(q_discountsr) & ",")
            JsonbldM.Append("""SALE_PRICE"":" & Val(q_sale_pricesr) & ",")
            JsonbldM.Append("""GST"":" & Val(q_gst1SR) & ",")
            JsonbldM.Append("""TRAN_TYPE"":" & """" & q_typeSR & """")
            If j = COUNTER Then
                JsonbldM.Append("}")
            Else
                JsonbldM.Append("},")
            End If
            j = j + 1
        Loop
        ' Return lines are appended to the S text file after the sale lines.
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & keys, objSBdetail1SR.ToString, True)

        ' If there were returns, the S json file gets the sales text followed by the returns text
        ' ending in "]". If there were sales only, "]" closes them. If there was neither, "[" and
        ' "]" give an empty array.
        If JsonbldM.Length > 0 Then

            JsonbldM.Append("]")

            ' Writes the sales part fresh, then appends the returns part to the same file, so the
            ' two builders join into one array.
            Call My.Computer.FileSystem.WriteAllText(WArea & "\" & jkeyS, JsonbldS.ToString, False)
            Call My.Computer.FileSystem.WriteAllText(WArea & "\" & jkeyS, JsonbldM.ToString, True)

        Else
            If JsonbldS.Length = 0 Then JsonbldS.Append("[")
            JsonbldS.Append("]")

            Call My.Computer.FileSystem.WriteAllText(WArea & "\" & jkeyS, JsonbldS.ToString, False)

        End If

        '########################M SALES##############################

        If CallingSource = False Then
            ' The M listing walks the same dtdetail sale lines as the sales section, with product,
            ' company and price columns instead of customer data.
            Wait.ProgressBar1.Maximum = dtdetail.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting M Sales..."
        End If

        Application.DoEvents()
        j = 0

        Dim m_stk_code As String = ""
        Dim m_inv_date As String = ""
        Dim m_prod_code As String = ""
        Dim m_prod_name As String = ""
        Dim m_pack_size As String = ""
        Dim m_comp_name As String = ""
        Dim m_comp_code As String = ""
        Dim m_batch_num As String = ""
        Dim m_exp_date As String = ""
        Dim m_pts As String = ""
        Dim m_ptr As String = ""
        Dim m_mrp As String = ""
        Dim m_hsn As String = ""
        Dim m_gst As String = ""

        Dim dtmsale As New DataTable

        dtmsale.Columns.Add("STK_CODE")
        dtmsale.Columns.Add("inv_date")
        dtmsale.Columns.Add("prod_CODE")
        dtmsale.Columns.Add("prod_name")
        dtmsale.Columns.Add("pack_size")
        dtmsale.Columns.Add("comp_name")
        dtmsale.Columns.Add("comp_code")
        dtmsale.Columns.Add("BatchNum")
        dtmsale.Columns.Add("exp_date")
        dtmsale.Columns.Add("pts")
        dtmsale.Columns.Add("ptr")
        dtmsale.Columns.Add("mrp")
        dtmsale.Columns.Add("HSNCODE")
        dtmsale.Columns.Add("GST")

        Dim drmsale As DataRow
        Dim LPmsale As String = ""
        Dim LPmsale_row As String = ""

        Dim objSBmsale As New System.Text.StringBuilder
        objSBmsale.Clear()
        LPmsale = "STK_CODE|inv_date|prod_CODE|prod_name|pack_size|comp_name|comp_code|BatchNum|EXP_DATE|pts|PTR|MRP|HSNCODE|GST"
        objSBmsale.AppendLine(LPmsale)

        COUNTER = 0
        COUNTER = dtdetail.Rows.Count - 1
        Call mpWriteToTextFile(f, "M Sales Row:" & dtdetail.Rows.Count.ToString, 1)
        Do Until j >= dtdetail.Rows.Count
            If CallingSource = False Then
                Wait.ProgressBar1.Value = j
            End If
            m_stk_code = qno
            ' The M listing uses dd/MM/yyyy, while the sales file uses dd/MM/yy.
            m_inv_date = Format(dtdetail.Rows(j)("invdate"), "dd/MM/yyyy")
            m_prod_code = LTrim(Str(dtdetail.Rows(j)("pNO1").ToString))
            m_prod_name = dtdetail.Rows(j)("PrdName").ToString
            ' Same pack text as the product file but with an upper-case "X"; for example, 10 and
            ' 15 give "10X15".
            m_pack_size = LTrim(Str(dtdetail.Rows(j)("pack1").ToString)) & "X" & LTrim(Str(dtdetail.Rows(j)("pack2").ToString))
            m_comp_name = dtdetail.Rows(j)("companyname").ToString
            m_comp_code = dtdetail.Rows(j)("companycode").ToString
            m_batch_num = dtdetail.Rows(j)("batchno").ToString
            If Not IsDBNull(dtdetail.Rows(j)("expiryDate")) Then
                m_exp_date = Format(dtdetail.Rows(j)("expiryDate"), "MM/yyyy")
            Else
                m_exp_date = ""
            End If
            ' Here pts is the stock purchase rate and PTR is the sale line's rate.
            m_pts = dtdetail.Rows(j)("purchaserate").ToString
            m_ptr = dtdetail.Rows(j)("rate").ToString
            m_mrp = dtdetail.Rows(j)("mrp").ToString
            m_gst = 0
            m_gst = taxtbl.Compute("sum(TotTaxPer)", "taxname='" & dtdetail.Rows(j)("taxper").ToString & "'").ToString
            m_hsn = dtdetail.Rows(j)("prodpack").ToString

            ' m_prod_code is padded to 10 here, against 20 for PROD_CODE in the sales file.
            LPmsale_row = m_stk_code.PadRight(5) & "|" & m_inv_date.PadRight(8) & "|" & m_prod_code.PadRight(10) & "|" & m_prod_name.PadRight(50) & "|" & m_pack_size.PadRight(50) & "|" & m_comp_name.PadRight(50) & "|" & m_comp_code.PadRight(10) & "|" & m_batch_num.PadRight(20) & "|" & m_exp_date.PadRight(8) & "|" & m_pts.PadRight(8) & "|" & m_ptr.PadRight(8) & "|" & m_mrp.PadRight(8) & "|" & m_hsn.PadRight(10) & "|" & m_gst.PadRight(3)
            objSBmsale.AppendLine(LPmsale_row)

            drmsale = dtmsale.NewRow()
            drmsale("STK_CODE") = m_stk_code
            drmsale("inv_date") = m_inv_date
            drmsale("prod_CODE") = m_prod_code
            drmsale("prod_name") = m_prod_name
            drmsale("pack_size") = m_pack_size
            drmsale("comp_name") = m_comp_name
            drmsale("comp_code") = m_comp_code
            drmsale("BatchNum") = m_batch_num
            drmsale("exp_date") = m_exp_date
            drmsale("pts") = m_pts
            drmsale("PTR") = m_ptr
            drmsale("MRP") = m_mrp
            drmsale("HSNCODE") = m_hsn
            drmsale("GST") = m_gst
            dtmsale.Rows.Add(drmsale)

            ' Same array framing as the party and product JSON, closed with "]" on the COUNTER
            ' row.
            If j = 0 Then
                JsonbldMS.Append("[")
            End If
            JsonbldMS.Append("{")
            JsonbldMS.Append("""STK_CODE"":" & """" & m_stk_code & """" & ",")
            JsonbldMS.Append("""inv_date"":" & """" & m_inv_date & """" & ",")
            JsonbldMS.Append("""prod_CODE"":" & """" & m_prod_code & """" & ",")
            JsonbldMS.Append("""prod_name"":" & """" & JsonText(m_prod_name) & """" & ",")
            JsonbldMS.Append("""pack_size"":" & """" & m_pack_size & """" & ",")
            JsonbldMS.Append("""comp_name"":" & """" & JsonText(m_comp_name) & """" & ",")
            JsonbldMS.Append("""comp_code"":" & """" & m_comp_code & """" & ",")
            JsonbldMS.Append("""BatchNum"":" & """" & m_batch_num & """" & ",")
            JsonbldMS.Append("""EXP_DATE"":" & """" & m_exp_date & """" & ",")
            JsonbldMS.Append("""pts"":" & Val(m_pts) & ",")
            JsonbldMS.Append("""PTR"":" & Val(m_ptr) & ",")
            JsonbldMS.Append("""MRP"":" & Val(m_mrp) & ",")
            JsonbldMS.Append("""HSNCODE"":" & Val(m_hsn) & ",")
            JsonbldMS.Append("""GST"":" & Val(m_gst))
            If j = COUNTER Then
                JsonbldMS.Append("}")
                JsonbldMS.Append("]")
            Else
                JsonbldMS.Append("},")
            End If
            j = j + 1
        Loop

        ' M text and M json are both written fresh.
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & keym, objSBmsale.ToString, False)
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & jkeyM, JsonbldMS.ToString, False)

        '########################STOCK LIST##############################

        Dim qryUnion As String = ""
        Dim qrySale As String = ""
        Dim qryPurchase As String = ""
        Dim qryCredit As String = ""
        Dim qryDebit As String = ""
        Dim sbTimeCheck As New System.Text.StringBuilder

        ' Lists every product and batch of the chosen companies held in opening stock. Like the
        ' queries below it has no date filter, so rows come from all time, not just the window.
        Dim qryOpening As String = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from ((prodstockopening left join product on product.pno1=prodstockopening.pno1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=prodstockopening.batchno and party.pcode in (" & companyCodes & ")"
        ' Each movement query returns product, batch, rates and expiry for lines with a non-zero
        ' quantity whose stock batch matches. The company filter is on party.pcode.
        qrySale = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((saledetail left join sale on sale.invno=saledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALEDETAIL.PNO1) LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=SALEDETAIL.batchno and SALEDETAIL.quantity<>0 and party.pcode in (" & companyCodes & ") "
        qryPurchase = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((purchasedetail left join purchase on purchase.sno=purchasedetail.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PURCHASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode WHERE STOCK.batchno=PURCHASEDETAIL.batchno and PURCHASEDETAIL.qtybilled<>0 and party.pcode in (" & companyCodes & ") "
        qryCredit = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company,stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((creditdetail left join credit on credit.creditno=creditdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CREDITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=creditdetail.batchno and  creditdetail.status='F' and creditdetail.quantity<>0 and party.pcode in (" & companyCodes & ") "
        qryDebit = "Select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((debitdetail left join debit on debit.creditno=debitdetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=DEBITDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=DEBitdetail.batchno and debitdetail.status='F' and DEBitdetail.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryTransferIn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((transferindetail left join transferin on transferindetail.sno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFERINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where  STOCK.batchno=TRANSFERINDETAIL.batchno and TRANSFERINDETAIL.qtybilled<>0 and party.pcode in (" & companyCodes & ")  "
        Dim qrySurplus As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((surplusdetail left join surplus on surplusdetail.invno=surplus.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SURPLUSDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=SURPLUSDETAIL.batchno and SURPLUSDETAIL.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryTransferOut As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TRANSFEROUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=TRANSFEROUTDETAIL.batchno and TRANSFEROUTDETAIL.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qrySample As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((sampledetail left join sample on sample.invno=sampledetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SAMPLEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=SAMPLEDETAIL.batchno and SAMPLEDETAIL.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryShortage As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((shortagedetail left join shortage on shortage.invno=shortagedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SHORTAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=SHORTAGEDETAIL.batchno and SHORTAGEDETAIL.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryBreakage As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((breakagedetail left join breakage on breakagedetail.invno=breakage.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=BREAKAGEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=breakagedetail.batchno and breakagedetail.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryHold As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((holddetail left join hold on hold.invno=holddetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=HOLDDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=holddetail.batchno and holddetail.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryChallan As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((challandetail left join challan on challandetail.sno=challan.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=CHALLANDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where STOCK.batchno=CHALLANDETAIL.batchno and CHALLANDETAIL.qtybilled<>0 and party.pcode in (" & companyCodes & ") "
        Dim qrySalesReturn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=SALESRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where SALESRETURNDETAIL.status='F' and STOCK.batchno=SALESRETURNDETAIL.batchno and SALESRETURNDETAIL.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryToutReturn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TOUTRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where TOUTRETURNDETAIL.status='F' and STOCK.batchno=TOUTRETURNDETAIL.batchno and TOUTRETURNDETAIL.quantity<>0  and party.pcode in (" & companyCodes & ") "
        Dim qryRelease As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((releasedetail left join release on release.invno=releasedetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=RELEASEDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=RELEASEDETAIL.batchno and RELEASEDETAIL.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryReplaceIn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((replaceindetail left join replacein on replacein.creditno =replaceindetail.creditno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEINDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where REPLACEINDETAIL.status='F' and STOCK.batchno=REPLACEINDETAIL.batchno and REPLACEINDETAIL.quantity<>0 and party.pcode in (" & companyCodes & ") "
        ' The pack and pack-return queries also require convert to be false.
        Dim qryPack As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate  from (((packdetail left join pack on packdetail.invno=pack.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PACKDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode  where convert=false and STOCK.batchno=packdetail.batchno and packdetail.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryReplaceOut As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=REPLACEOUTDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where STOCK.batchno=replaceoutdetail.batchno and replaceoutdetail.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryTinReturn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=TINRETURNDETAIL.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where TinReturnDetail.status='F' and STOCK.batchno=TinReturnDetail.batchno  and TinReturnDetail.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryPurReturn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate  from (((PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=PurReturnDetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where PurReturnDetail.status='F' and STOCK.batchno=PurReturnDetail.batchno and PurReturnDetail.quantity<>0 and party.pcode in (" & companyCodes & ") "
        Dim qryPackReturn As String = "select product.pno1, product.pname, product.pack1, product.pack2, product.pno, product.prodpack,product.saletax,party.pname As CompanyName,product.company, stock.batchno,stock.salerate As pts, stock.traderate As ptr,stock.mrp As smrp,stock.expdate from (((packreturndetail left join PACK on packreturndetail.creditno=PACK.INVNO)RIGHT JOIN PRODUCT ON PRODUCT.PNO1=packreturndetail.PNO1)LEFT JOIN STOCK ON STOCK.PNO1=prodUCT.PNO1)left join party On product.company=party.pcode where packreturndetail.status='F' and convert=false and STOCK.batchno=packreturndetail.batchno and packreturndetail.quantity<>0 and party.pcode in (" & companyCodes & ") "

        ' Plain UNION removes duplicate rows, so each distinct combination of product, batch,
        ' rates and expiry appears once. These rows drive the stock transaction loop.
        qryUnion = qrySale & " union " & qryPurchase & " union " & qryCredit & " union " & qryDebit & " union " & qryTransferIn & " union " & qryTransferOut & " union " & qrySurplus & " union " & qryBreakage & " union " & qryShortage & " union " & qrySample & " union " & qryHold & " union " & qryChallan & " union " & qrySalesReturn & " union " & qryToutReturn & " union " & qryRelease & " union " & qryReplaceIn & " union " & qryPack & " union " & qryReplaceOut & " union " & qryTinReturn & " union " & qryPurReturn & " union " & qryPackReturn & " union " & qryOpening
        dtStockTran = mpReturnDatatable(qryUnion, G_DtoleCon)
        ' sbTimeCheck gathers step markers and a timestamp per stock row, written to
        ' IMSTIMECHECK.TXT once the loop ends.
        sbTimeCheck.Append("mytemp6 COMPLETED" & vbCrLf)

        '########################Sales AND Stock##############################

        If CallingSource = False Then
            Wait.Command1.Text = "Inserting Sales And Stock..."
            Wait.Command1.Text = "Inserting Sales And Stock Header..."
        End If

        Application.DoEvents()

        j = 0
        Dim LpdetailSPL As String = ""
        Dim LpdetailSPL_Val As String = ""
        Dim LpdetailTran As String = ""
        Dim LpdetailTran_Val As String = ""
        Dim qnosspl As String = ""
        Dim objSBdetailSPL As New System.Text.StringBuilder
        objSBdetailSPL.Clear()

        ' The text header line below is built without this column list.
        LpdetailSPL = "RECORD_TYPE|DOCUMENT_VERSION|SUPPLIEER_CODE|SS_GEN_DATE|PERIOD_START_DATE|PERIOD_END_DATE|SOURCE_ID|CREATED_DATE|CREATED_TIME"
        Dim RECORDTYPE_F As String = ""
        Dim DOCUMENTVERSION_F As String = ""
        Dim SUPPLIEERCODE_F As String = ""
        Dim SSGENDATE_F As String = ""
        Dim PERIODSTARTDATE_F As String = ""
        Dim PERIODENDDATE_F As String = ""
        Dim SOURCEID_F As String = ""
        Dim CREATEDDATE_F As String = ""
        Dim CREATEDTIME_F As String = ""

        RECORDTYPE_F = "H"
        DOCUMENTVERSION_F = "1.1"

        ' The supplier code in the header is the padded stockist code qno.
        SUPPLIEERCODE_F = qno ' Depend upon Qno of the Distributor

        ' Generation and creation dates are both the current date in ddMMyyyy, and the time is
        ' HHmmss.
        SSGENDATE_F = Format(Now, "ddMMyyyy")

        'PERIOD START DATE According to the CONVENTION Mentioned
        Dim vtm As String = ""
        ' The period starts on the first of cdt1's month, whatever day cdt1 is. For example, a
        ' window starting on day 14 reports day 01 of that month, as ddMMyyyy.
        vtm = "01/" & Format(cdt1, "MM/yyyy")
        PERIODSTARTDATE_F = Format(CDate(vtm), "ddMMyyyy")

        ' The period end is cdt2 itself, not the end of its month.
        PERIODENDDATE_F = Format(cdt2, "ddMMyyyy")
        SOURCEID_F = "0020"
        CREATEDDATE_F = Format(Now, "ddMMyyyy")  'depends upon Convention Mentioned
        CREATEDTIME_F = Format(Now, "HHmmss")

        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = dtStockTran.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.ProgressBar1.Value = dtStockTran.Rows.Count + 1
        End If

        LpdetailSPL_Val = RECORDTYPE_F & "|" & DOCUMENTVERSION_F & "|" & SUPPLIEERCODE_F.PadRight(5) & "|" &
                  SSGENDATE_F.PadRight(8) & "|" & PERIODSTARTDATE_F.PadRight(8) & "|" & PERIODENDDATE_F.PadRight(8) & "|" & SOURCEID_F.PadRight(5) & "|" & CREATEDDATE_F.PadRight(8) & "|" & CREATEDTIME_F.PadRight(8)

        objSBdetailSPL.AppendLine(LpdetailSPL_Val)

        ' The Sas text file is written fresh with the single H line; T lines are appended to it
        ' after the loop.
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & keyfill, objSBdetailSPL.ToString, False)
        ' The Sas JSON is one object: a "header" array with one object, then a "transaction" array
        ' added when the first stock row is written.
        JsonbldSas.Append("{")
        JsonbldSas.Append("""header"":")
        JsonbldSas.Append("[{")
        JsonbldSas.Append("""RECORD_TYPE"":" & """" & RECORDTYPE_F & """" & ",")
        JsonbldSas.Append("""DOCUMENT_VERSION"":" & """" & DOCUMENTVERSION_F & """" & ",")
        JsonbldSas.Append("""SUPPLIEER_CODE"":" & """" & SUPPLIEERCODE_F & """" & ",")
        JsonbldSas.Append("""SS_GEN_DATE"":" & """" & SSGENDATE_F & """" & ",")
        JsonbldSas.Append("""PERIOD_START_DATE"":" & """" & PERIODSTARTDATE_F & """" & ",")
        JsonbldSas.Append("""PERIOD_END_DATE"":" & """" & PERIODENDDATE_F & """" & ",")
        JsonbldSas.Append("""SOURCE_ID"":" & """" & SOURCEID_F & """" & ",")
        JsonbldSas.Append("""CREATED_DATE"":" & """" & CREATEDDATE_F & """" & ",")
        JsonbldSas.Append("""CREATED_TIME"":" & """" & CREATEDTIME_F & """")
        JsonbldSas.Append("}]")
        If CallingSource = False Then
            Wait.ProgressBar1.Maximum = dtStockTran.Rows.Count + 1
            Wait.ProgressBar1.Minimum = 0
            Wait.Command1.Text = "Inserting Stock & sales Transaction..."
        End If

        Application.DoEvents()
        Dim objSBtran As New System.Text.StringBuilder
        objSBtran.Clear()
        LpdetailTran = "RECORD_TYPE|Prod_Code|PRODUCT_IUC|IMS_COMPANY_CODE|PRODUCT_NAME|BATCH_NUMBER|EXPIRY_DATE|OPENING_STOCK|GOODS_RECEIVED|GOODS_RECEIVED_FREE|PURCHASE_RETURN|PURCHASE_RETURN_FREE|SECONDARY_SALES|SECONDARY_SALES_FREE|SALES_RETURN|SALES_RETURN_FREE |ADJUSTMENTS|CLOSING_STOCK"

        Dim RECORDTYPE As String = ""
        Dim PRODCODE As String = ""
        Dim PRODUCT_IUC As String = ""
        Dim IMS_COMPCODE As String = ""
        Dim IMS_PRODNAME As String = ""
        Dim BATCHNO As String = ""
        Dim EXPDATE As String = ""
        Dim OPENINGSTK As String = ""
        Dim GRECEIVED As String = ""
        Dim GREVICEDFREE As String = ""
        Dim PRETURN As String = ""
        Dim PRETURNFREE As String = ""
        Dim SECONDARYSALES As String = ""
        Dim SECONDARYSALESFREE As String = ""
        Dim SRETURN As String = ""
        Dim SRETURNFREE As String = ""
        Dim ADJUSTMENTS As String = ""
        Dim CLOSINGSTOCK As String = ""

        j = 0
        ' Opening stock is taken as of cdt1. Closing stock is taken as of the day after cdt2, so
        ' the loop reads it as stock after the window's last day.
        dtopen = MR_ReturnOpeningStock_04092019(cdt1, G_DtoleCon, True, "", "")
        sbTimeCheck.Append("mytempop COMPLETED" & vbCrLf)

        dtcls = MR_ReturnOpeningStock_04092019(cdt2.AddDays(1), G_DtoleCon, True, "", "")
        sbTimeCheck.Append("mytempcls COMPLETED" & vbCrLf)

        Dim dtpo1 As New DataTable
        Dim p_query1 As String = String.Empty
        ' Purchases in the window grouped by company name, product and batch: qt1 is quantity
        ' billed and qtyfree1 is free quantity.
        p_query1 = "Select sum(qtybilled) As qt1,sum(qtyfree) as qtyfree1,party.pcode,party.pname as company,Purchasedetail.pno1,Purchasedetail.batchno from ((purchase left join purchasedetail on purchase.sno=purchasedetail.sno)left join product on purchasedetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & companyCodes & ") and purchase.sdate between " & cdate1 & " and " & cdate2 & " group by party.pname,Purchasedetail.pno1,Purchasedetail.batchno,party.pcode "
        dtpo1 = mpReturnDatatable(p_query1, G_DtoleCon)

        Dim dtpo2 As New DataTable
        Dim p_query2 As String = String.Empty
        ' Transfers in during the window, counted only when postinginaccount is true; they are
        ' added to goods received.
        p_query2 = "Select sum(qtybilled) As qt1,sum(qtyfree) As freeqty,party.pcode,party.pname as company,transferindetail.pno1,transferindetail.batchno from ((transferin left join transferindetail On transferin.sno=transferindetail.sno)left join product on transferindetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & companyCodes & ") and transferin.sdate  between " & cdate1 & " and " & cdate2 & " and postinginaccount=true group by party.pname,transferindetail.pno1,transferindetail.batchno,party.pcode "
        dtpo2 = mpReturnDatatable(p_query2, G_DtoleCon)

        Dim dtpo3 As New DataTable
        Dim p_query3 As String = String.Empty
        ' Debit-note lines with status F in the window become PURCHASE_RETURN and
        ' PURCHASE_RETURN_FREE.
        p_query3 = "Select sum(quantity) As qt1,sum(quantityfree) as freeqty,party.pcode,party.pname as company,debitdetail.pno1,debitdetail.batchno from ((debit left join debitdetail on debit.creditno=debitdetail.creditno )left join product on debitdetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & companyCodes & ") and debit.creditdate between" & cdate1 & " and " & cdate2 & "  and debitdetail.status='F' group by party.pname,debitdetail.pno1,debitdetail.batchno,party.pcode "
        dtpo3 = mpReturnDatatable(p_query3, G_DtoleCon)

        ' Credit-note lines with status F in the window become SALES_RETURN and SALES_RETURN_FREE.
        Dim p_query4 As String = "Select sum(quantity) As qt1,sum(quantityfree) as freeqty,party.pcode,party.pname as company,creditdetail.pno1,creditdetail.batchno from ((credit left join creditdetail on credit.creditno=creditdetail.creditno )left join product on creditdetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & companyCodes & ") and credit.creditdate between" & cdate1 & " and " & cdate2 & "  and creditdetail.status='F' group by party.pname,creditdetail.pno1,creditdetail.batchno,party.pcode "
        Dim dtpo4 As DataTable = mpReturnDatatable(p_query4, G_DtoleCon)

        Dim dtpr3 As New DataTable
        Dim p_query5 As String = String.Empty
        ' Sale lines in the window, the base of SECONDARY_SALES.
        p_query5 = "Select sum(quantity) As qt1,sum(freequantity) As freeqty,party.pcode,party.pname as company,saledetail.pno1,saledetail.batchno from  ((sale left join saledetail On sale.invno = saledetail.invno)left join product on saledetail.pno1=product.pno1)left join party On product.company=party.pcode  where party.pcode in (" & companyCodes & ") and sale.invdate  between " & cdate1 & " and " & cdate2 & " group by party.pname,saledetail.pno1,saledetail.batchno,party.pcode "
        dtpr3 = mpReturnDatatable(p_query5, G_DtoleCon)

        Dim dtpr4 As New DataTable
        Dim p_query6 As String = String.Empty
        ' Posted transfers out in the window; they are added to secondary sales and also read for
        ' adjustments.
        p_query6 = "Select sum(quantity) As qt1,sum(freequantity) As freeqty,party.pcode,party.pname as company,transferoutdetail.pno1,transferoutdetail.batchno from ((transferout left join transferoutdetail On transferout.invno = transferoutdetail.invno)left join product on transferoutdetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & companyCodes & ") and transferout.invdate  between " & cdate1 & " and " & cdate2 & " and postinginaccount=true group by party.pname,transferoutdetail.pno1,transferoutdetail.batchno,party.pcode "
        dtpr4 = mpReturnDatatable(p_query6, G_DtoleCon)

        Dim dtpr5 As New DataTable
        Dim p_query7 As String = String.Empty
        ' Five inward sources joined with UNION ALL, each summing paid plus free quantity. The
        ' iif/isnull wrapper turns a null sum into 0. Sales-return-detail rows are dated by their
        ' linked sale's invoice date, and release rows need postinginaccount true.
        p_query7 = p_query7 & "Select iif(isnull(sum(surplusdetail.quantity+surplusdetail.freequantity)),0,sum(surplusdetail.quantity+surplusdetail.freequantity)) As qt1,party.pcode,party.pname as company ,surplusdetail.pno1,surplusdetail.batchno from  ((surplus left join surplusdetail  On  surplus.invno=surplusdetail.invno)left join product on surplusdetail.pno1=product.pno1)left join party On product.company=party.pcode  where party.pcode in (" & companyCodes & ") and surplus.invdate  between " & cdate1 & " and " & cdate2 & " group by party.pname,surplusdetail.pno1,surplusdetail.batchno,party.pcode "
        p_query7 = p_query7 & " union all "
        p_query7 = p_query7 & "Select  iif(isnull(sum(replaceindetail.quantity+replaceindetail.quantityfree)),0,sum(replaceindetail.quantity+replaceindetail.quantityfree)) As qt1,party.pcode,party.pname as company ,replaceindetail.pno1,replaceindetail.batchno from  ((replacein left join replaceindetail  On replacein.creditno=replaceindetail.creditno)left join product on replaceindetail.pno1=product.pno1)left join party On product.company=party.pcode  where party.pcode in (" & companyCodes & ") and replacein.creditdate  between " & cdate1 & " and " & cdate2 & " group by party.pname,replaceindetail.pno1,replaceindetail.batchno,party.pcode "
        p_query7 = p_query7 & " union all "
        p_query7 = p_query7 & "Select  iif(isnull(sum(releasedetail.quantity+releasedetail.freequantity)),0,sum(releasedetail.quantity+releasedetail.freequantity)) As qt1,party.pcode,party.pname as company ,releasedetail.pno1,releasedetail.batchno from ((release left join releasedetail  On release.invno=releasedetail.invno)left join product on releasedetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & companyCodes & ") and release.invdate  between " & cdate1 & " and " & cdate2 & " and postinginaccount=true group by party.pname,releasedetail.pno1,releasedetail.batchno,party.pcode "
        p_query7 = p_query7 & " union all "
        p_query7 = p_query7 & "Select  iif(isnull(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)),0,sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) As qt1,party.pcode,party.pname as company ,salesreturndetail.pno1,salesreturndetail.batchno from ((salesreturndetail left join sale on sale.invno=salesreturndetail.creditno)left join product on salesreturndetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & companyCodes & ") and sale.invdate  between " & cdate1 & " and " & cdate2 & " group by party.pname,salesreturndetail.pno1,salesreturndetail.batchno,party.pcode "
        p_query7 = p_query7 & " union all "
        p_query7 = p_query7 & "Select  iif(isnull(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)),0,sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) As qt1,party.pcode,party.pname as company ,toutreturndetail.pno1,toutreturndetail.batchno from ((toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno)left join product on toutreturndetail.pno1=product.pno1)left join party On product.company=party.pcode where party.pcode in (" & companyCodes & ") and transferout.invdate  between " & cdate1 & " and " & cdate2 & " group by party.pname,toutreturndetail.pno1,toutreturndetail.batchno,party.pcode "
        dtpr5 = mpReturnDatatable(p_query7, G_DtoleCon)

        COUNTER = 0
        COUNTER = dtStockTran.Rows.Count - 1

        Call mpWriteToTextFile(f, "Stock & sales Transaction Row:" & dtStockTran.Rows.Count.ToString, 1)

        Dim ProductCode As String
        Dim tempQty As Double
        Dim tempTrIn, tempTrInFree, tempTrOut, tempTrOutFree, tempAdjOut, tempAdjIn As String
        Dim rowsFound As DataRow()
        ' Product IUC lookup, loaded once and searched per row instead of querying inside the
        ' loop.
        Dim dtIuc As DataTable = mpReturnDatatable("select pno1, iuc from product", G_DtoleCon)

        ' One T line and one JSON transaction per distinct row of dtStockTran. Each quantity is
        ' looked up by product number, batch and company name.
        Do Until j >= dtStockTran.Rows.Count
            sbTimeCheck.Append((j + 1).ToString.PadLeft(8) & ". " & Now.ToString & vbCrLf)

            If CallingSource = False Then
                Wait.ProgressBar1.Value = j
            End If

            RECORDTYPE = "T"

            PRODCODE = LTrim(Str(dtStockTran.Rows(j)("pno1").ToString))

            ProductCode = PRODCODE

            PRODUCT_IUC = ""
            ' Filters on the numeric product number. No match leaves PRODUCT_IUC empty.
            rowsFound = dtIuc.Select("pno1=" & Val(ProductCode))
            If rowsFound.Length > 0 Then PRODUCT_IUC = rowsFound(0)("iuc").ToString

            BATCHNO = ""
            IMS_COMPCODE = LTrim(Str(dtStockTran.Rows(j)("company").ToString))
            IMS_PRODNAME = dtStockTran.Rows(j)("pname").ToString.Trim
            BATCHNO = dtStockTran.Rows(j)("batchno").ToString
            EXPDATE = ""
            ' Expiry is MM/yyyy, or empty when the stock row has none.
            If Not IsDBNull(dtStockTran.Rows(j)("expdate")) Then
                EXPDATE = Format(dtStockTran.Rows(j)("expdate"), "MM/yyyy")
            End If

            '************For OPENING STOCK********************
            tempQty = Val(dtopen.Compute("sum(Qty)", "pno1=" & Val(ProductCode) & " And batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'").ToString)
            ' The Compute just above sums Qty over the dtopen rows matching product, batch and
            ' company name. With no match it returns DBNull, which Val turns into 0.
            OPENINGSTK = 0
            OPENINGSTK = tempQty.ToString

            '************For GOODS RECEIVED********************
            GRECEIVED = "0"
            ' Only the first matching purchase row is read, and null sums become "0".
            rowsFound = dtpo1.Select("pno1=" & Val(ProductCode) & " and batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'")
            If rowsFound.Length > 0 Then
                If Not IsDBNull(rowsFound(0)("qt1")) Then
                    GRECEIVED = rowsFound(0)("qt1").ToString
                Else
                    GRECEIVED = "0"
                End If
                If Not IsDBNull(rowsFound(0)("qtyfree1")) Then
                    GREVICEDFREE = rowsFound(0)("qtyfree1").ToString
                Else
                    GREVICEDFREE = "0"
                End If
            Else
                GRECEIVED = "0"
                GREVICEDFREE = "0"
            End If

            tempTrIn = "0"
            tempTrInFree = "0"
            rowsFound = dtpo2.Select("pno1=" & Val(ProductCode) & " and batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'")
            If rowsFound.Length > 0 Then
                If Not IsDBNull(rowsFound(0)("qt1")) Then
                    tempTrIn = rowsFound(0)("qt1").ToString
                Else
                    tempTrIn = "0"
                End If
                If Not IsDBNull(rowsFound(0)("freeqty")) Then
                    tempTrInFree = rowsFound(0)("freeqty").ToString
                Else
                    tempTrInFree = "0"
                End If
            Else
                tempTrIn = "0"
                tempTrInFree = "0"
            End If
            ' Goods received combine purchases and transfers in. For example, 10 bought plus 5
            ' transferred in gives 15; free quantities are added the same way.
            GRECEIVED = Val(GRECEIVED) + Val(tempTrIn)
            GREVICEDFREE = Val(GREVICEDFREE) + Val(tempTrInFree)

            '************For PURCHASE RETURN********************
            PRETURN = "0"
            PRETURNFREE = "0"
            ' Purchase returns come from the first matching debit row.
            rowsFound = dtpo3.Select("pno1=" & Val(ProductCode) & " and batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'")
            If rowsFound.Length > 0 Then
                If Not IsDBNull(rowsFound(0)("qt1")) Then
                    PRETURN = rowsFound(0)("qt1").ToString
                Else
                    PRETURN = "0"
                End If
                If Not IsDBNull(rowsFound(0)("freeqty")) Then
                    PRETURNFREE = rowsFound(0)("freeqty").ToString
                Else
                    PRETURNFREE = "0"
                End If
            Else
                PRETURN = "0"
                PRETURNFREE = "0"
            End If

            '**********For SECONDARY SALES RETURN*****************
            SRETURN = "0"
            SRETURNFREE = "0"
            ' Sales returns come from the first matching credit row.
            rowsFound = dtpo4.Select("pno1=" & Val(ProductCode) & " and batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'")
            If rowsFound.Length > 0 Then
                If Not IsDBNull(rowsFound(0)("qt1")) Then
                    SRETURN = (Val(SRETURN) + Val(rowsFound(0)("qt1").ToString)).ToString
                Else
                    SRETURN = "0"
                End If
                If Not IsDBNull(rowsFound(0)("freeqty")) Then
                    SRETURNFREE = (Val(SRETURNFREE) + CDbl(rowsFound(0)("freeqty").ToString)).ToString
                Else
                    SRETURNFREE = "0"
                End If
            Else
                SRETURN = "0"
                SRETURNFREE = "0"
            End If

            '************For SECONDARY SALES********************
            rowsFound = dtpr3.Select("pno1=" & Val(ProductCode) & " and batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'")
            If rowsFound.Length > 0 Then
                If Not IsDBNull(rowsFound(0)("qt1")) Then
                    SECONDARYSALES = rowsFound(0)("qt1").ToString
                Else
                    SECONDARYSALES = "0"
                End If
                If Not IsDBNull(rowsFound(0)("freeqty")) Then
                    SECONDARYSALESFREE = rowsFound(0)("freeqty").ToString
                Else
                    SECONDARYSALESFREE = "0"
                End If
            Else
                SECONDARYSALES = "0"
                SECONDARYSALESFREE = "0"
            End If

            tempTrOut = "0"
            tempTrOutFree = "0"
            rowsFound = dtpr4.Select("pno1=" & Val(ProductCode) & " and batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'")
            If rowsFound.Length > 0 Then
                If Not IsDBNull(rowsFound(0)("qt1")) Then
                    tempTrOut = rowsFound(0)("qt1").ToString
                Else
                    tempTrOut = "0"
                End If
                If Not IsDBNull(rowsFound(0)("freeqty")) Then
                    tempTrOutFree = rowsFound(0)("freeqty").ToString
                Else
                    tempTrOutFree = "0"
                End If
            Else
                tempTrOut = "0"
                tempTrOutFree = "0"
            End If
            ' For example, 20 sold plus 3 transferred out gives SECONDARY_SALES 23.
            SECONDARYSALES = Val(SECONDARYSALES) + Val(tempTrOut)
            SECONDARYSALESFREE = Val(SECONDARYSALESFREE) + Val(tempTrOutFree)

            '**********For ADJUSTMENT************************************
            tempAdjOut = "0"
            ' The outward part of the adjustment is the qt1 of the first matching dtpr4 row; free
            ' quantity is not included.
            rowsFound = dtpr4.Select("pno1=" & Val(ProductCode) & " and batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'")
            If rowsFound.Length > 0 Then
                If Not IsDBNull(rowsFound(0)("qt1")) Then
                    tempAdjOut = rowsFound(0)("qt1").ToString
                Else
                    tempAdjOut = "0"
                End If
            Else
                tempAdjOut = "0"
            End If

            tempAdjIn = "0"
            rowsFound = dtpr5.Select("pno1=" & Val(ProductCode) & " and batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'")
            ' dtpr5 is a UNION ALL of five sources, so every matching row is added.
            For Each rAdj As DataRow In rowsFound
                If Not IsDBNull(rAdj("qt1")) Then tempAdjIn = (CDbl(tempAdjIn) + CDbl(rAdj("qt1"))).ToString
            Next

            ' Inward total minus outward. For example, dtpr5 rows of 3 and 2 with an outward 4
            ' give 1. A negative result is written as it is.
            ADJUSTMENTS = CDbl(tempAdjIn) - CDbl(tempAdjOut)

            '**********For CLOSING STOCK************************************
            tempQty = 0
            ' Closing stock is summed like opening stock, but from dtcls, the table taken as of
            ' the day after the window.
            tempQty = Val(dtcls.Compute("sum(Qty)", "pno1=" & Val(PRODCODE) & " And batchno='" & BATCHNO.Replace("'", "''") & "' And company='" & dtStockTran.Rows(j)("CompanyName").ToString.Replace("'", "''") & "'").ToString)
            CLOSINGSTOCK = 0
            CLOSINGSTOCK = tempQty.ToString

            ' Quantities are padded to 7 characters, the batch to 30 and the name to 50.
            LpdetailTran_Val = "T|" & PRODCODE.PadRight(10) & "|" & PRODUCT_IUC.PadRight(9) & "|" & IMS_COMPCODE.PadRight(5) & "|" & IMS_PRODNAME.PadRight(50) & "|" & BATCHNO.PadRight(30) & "|" & EXPDATE.PadRight(8) & "|" & OPENINGSTK.PadRight(7) &
                "|" & GRECEIVED.PadRight(7) & "|" & GREVICEDFREE.PadRight(7) & "|" & PRETURN.PadRight(7) & "|" &
                PRETURNFREE.PadRight(7) & "|" &
               SECONDARYSALES.PadRight(7) & "|" & SECONDARYSALESFREE.PadRight(7) & "|" & SRETURN.PadRight(7) & "|" &
              SRETURNFREE.PadRight(7) & "|" & ADJUSTMENTS.PadRight(7) & "|" & CLOSINGSTOCK.PadRight(7)

            objSBtran.AppendLine(LpdetailTran_Val)

            ' The first stock row adds ,"transaction":[ after the header array. With no stock rows
            ' that key never appears and the object holds only the header.
            If j = 0 Then
                JsonbldSas.Append(",")
                JsonbldSas.Append("""transaction"":")
                JsonbldSas.Append("[")
            End If
            JsonbldSas.Append("{")
            JsonbldSas.Append("""RECORD_TYPE"":" & """" & RECORDTYPE & """" & ",")
            JsonbldSas.Append("""Prod_Code"":" & """" & PRODCODE & """" & ",")
            JsonbldSas.Append("""PRODUCT_IUC"":" & """" & PRODUCT_IUC & """" & ",")
            JsonbldSas.Append("""IMS_COMPANY_CODE"":" & """" & IMS_COMPCODE & """" & ",")
            JsonbldSas.Append("""PRODUCT_NAME"":" & """" & JsonText(IMS_PRODNAME) & """" & ",")
            JsonbldSas.Append("""BATCH_NUMBER"":" & """" & BATCHNO & """" & ",")
            JsonbldSas.Append("""EXPIRY_DATE"":" & """" & EXPDATE & """" & ",")
            JsonbldSas.Append("""OPENING_STOCK"":" & Val(OPENINGSTK) & ",")
            JsonbldSas.Append("""GOODS_RECEIVED"":" & Val(GRECEIVED) & ",")
            JsonbldSas.Append("""GOODS_RECEIVED_FREE"":" & Val(GREVICEDFREE) & ",")
            JsonbldSas.Append("""PURCHASE_RETURN"":" & Val(PRETURN) & ",")
            JsonbldSas.Append("""PURCHASE_RETURN_FREE"":" & Val(PRETURNFREE) & ",")
            ' SECONDARY_SALES is written as a quoted string, while every other quantity is a bare
            ' number.
            JsonbldSas.Append("""SECONDARY_SALES"":" & """" & Val(SECONDARYSALES) & """" & ",")
            JsonbldSas.Append("""SECONDARY_SALES_FREE"":" & Val(SECONDARYSALESFREE) & ",")
            JsonbldSas.Append("""SALES_RETURN"":" & Val(SRETURN) & ",")
            JsonbldSas.Append("""SALES_RETURN_FREE"":" & Val(SRETURNFREE) & ",")
            JsonbldSas.Append("""ADJUSTMENTS"":" & Val(ADJUSTMENTS) & ",")
            JsonbldSas.Append("""CLOSING_STOCK"":" & Val(CLOSINGSTOCK))

            ' The COUNTER row closes the transaction array with "}]".
            If j = COUNTER Then
                JsonbldSas.Append("}")
                JsonbldSas.Append("]")
            Else
                JsonbldSas.Append("},")
            End If

            j = j + 1

        Loop

        ' The timing file is deleted first, so the append below writes only this run's markers.
        If IO.File.Exists(WArea & "\OPERATION\IMSTIMECHECK.TXT") Then IO.File.Delete(WArea & "\OPERATION\IMSTIMECHECK.TXT")
        Call My.Computer.FileSystem.WriteAllText(WArea & "\OPERATION\IMSTIMECHECK.TXT", sbTimeCheck.ToString, True)
        ' T lines are appended under the H line written earlier.
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & keyfill, objSBtran.ToString, True)

        ' Closes the outer Sas object and writes the whole JSON fresh.
        JsonbldSas.Append("}")
        Call My.Computer.FileSystem.WriteAllText(WArea & "\" & jkeyfill, JsonbldSas.ToString, False)

        If CallingSource = False Then
            Wait.ProgressBar1.Value = dtStockTran.Rows.Count + 1
            Wait.Hide()
        End If
        TIMESTAMP = TIMESTAMP & vbCrLf & Now().ToString
        Dim dsK As String = ""
        Dim diK As String = ""
        If CallingSource = False Then
            ' Optional copy location for the zip. A blank answer or a folder that does not exist
            ' falls back to WArea.
            dsK = InputBox("Enter Full Path To Copy/Backup Files [Optional].")
            If dsK = "" Then
                diK = WArea
            Else
                diK = dsK
                If IO.Directory.Exists(dsK) = False Then
                    MsgBox("The Location You Have Enter Is Not Exists. Now Using " & WArea)
                    diK = WArea
                End If
            End If
        Else
            diK = WArea
        End If

        'zip and create file

        Dim ker As New ZipFile
        ' Zip name is "IMS_", qno, "_", then cdt1's day, cdt2's day, cdt1's month and cdt1's
        ' two-digit year.
        Dim kyr As String = "IMS" & "_" & qno & "_" & Format(cdt1, "dd") & Format(cdt2, "dd") & Format(cdt1, "MM") &
                            Format(cdt1, "yy")
        Dim kfile As String = diK & "\" & kyr

        ' Only the five .txt files written above are zipped. The .json files stay in WArea beside
        ' the zip.
        Dim files() As String = {WArea & "\" & keyc, WArea & "\" & key, WArea & "\" & keys, WArea & "\" & keym, WArea & "\" & keyfill}

        For Each s As String In files

            ' Each text file is placed at the root of the archive. A missing file raises an error,
            ' which is logged and sets hadError.
            ker.AddFile(s, "")

        Next

        ' ".zip" is added unless the path already contains ".ZIP" in any letter case.
        If kfile.ToUpper.Contains(".ZIP") = False Then kfile = kfile & ".zip"
        ker.Save(kfile)
        ker.Dispose()

        Dim isSaveFlag As Integer

        ' Success is judged by whether the zip file exists after Save and no error was logged
        ' during the run. LastUploadDateTime
        ' advances only in that case, so a run that produces no zip is retried over the same
        ' window next time.
        If System.IO.File.Exists(kfile) Then
            isSaveFlag = 1
        End If
        If hadError Then isSaveFlag = 0

        ' Any non-zero isSaveFlag counts as True here.
        If isSaveFlag Then
            Using cmd2 As New OleDb.OleDbCommand
                cmd2.Connection = G_DtoleCon
                ' Stores cdt2 as the new last upload date, so the next unattended window starts
                ' the day after. For example, a weekly window D+1 to D+7 stores D+7, and the next
                ' run covers D+8 to D+14.
                cmd2.CommandText = "update ExportDetail_AI set LastUploadDateTime=#" & Format(cdt2, "MM/dd/yyyy") & "#"
                cmd2.CommandType = CommandType.Text
                cmd2.ExecuteNonQuery()
            End Using
        End If
        ' The interactive path reports the result and closes the Wait form; the unattended path
        ' appends to a history file instead.
        If CallingSource = False Then
            If isSaveFlag > 0 Then
                MsgBox("Text And Json Files Generated Successfully At: " & kfile, MsgBoxStyle.Information, "PMS IMS")
            Else
                MsgBox("Text And Json Files Generated Failed!", MsgBoxStyle.Critical, "PMS IMS")
            End If
            Wait.Close()
        Else
            Dim ex2 As String = Application.StartupPath & "\OPERATION"
            If System.IO.Directory.Exists(ex2) = False Then
                System.IO.Directory.CreateDirectory(ex2)
            End If
            ex2 = Application.StartupPath & "\OPERATION\PatchAutoUploadHistory"
            If System.IO.Directory.Exists(ex2) = False Then
                System.IO.Directory.CreateDirectory(ex2)
            End If

            ' One history file per calendar day, appended to on each unattended run, holding the e
            ' lines and the outcome.
            ex2 = Application.StartupPath & "\OPERATION\PatchAutoUploadHistory\IMS_History_" & Format(Now.Date, "ddMMyy") & ".txt"
            Dim ex As String = vbCrLf & "=========================================" & vbCrLf

            ex = ex & e & vbCrLf
            If isSaveFlag > 0 Then
                ex = ex & Format(Now, "dd/MM/yy hh:mm:ss tt") & ":     Text And Json Files Generated Successfully At: " & kfile
            Else
                ex = ex & Format(Now, "dd/MM/yy hh:mm:ss tt") & ":     Text And Json Files Generated Failed!"
            End If
            My.Computer.FileSystem.WriteAllText(ex2, ex, True)
        End If

        ' The unattended run always ends the application here after closing the connections.
        If CallingSource = True Then

            G_DtoleCon.Close()
            If G_con.State = 1 Then G_con.Close()
            Call Application.Exit()

        End If

        ' Keeps normal completion from falling into the error handler below.
        Exit Sub
Err_Handler:
        ' Appends to the run log if it exists, otherwise creates it, so an error raised before the
        ' log was first written is still recorded.
        If IO.File.Exists(f) = True Then
            Call mpWriteToTextFile(f, Err.Description & " " & Err.Number, 1)
        Else
            Call mpWriteToTextFile(f, Err.Description & " " & Err.Number, 0)
        End If

        hadError = True
        ' Continues with the statement after the failing one, so a single error does not stop the
        ' remaining sections; hadError keeps the upload date from advancing.
        Resume Next
    End Sub
End Module
