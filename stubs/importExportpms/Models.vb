' Stand-in for ImportExportPMS.dll (namespace importExportpms.Models), the maker's JSON
' export library for the ARTERIA and ALKEM vendors, which is not in the repository. A plain
' stand-in: it reads the period's sales, purchases or batch stock of the given companies
' (party codes that product.company holds) from the company database through
' System.Data.OleDb, writes them as JSON files into the folder given, and, where a URL is
' given, posts each file to it (HTTP POST, application/json, Basic credentials of the user).
Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text

Namespace Global.importExportpms.Models

    ''' <summary>Reads the data sets from the company database and writes them as JSON files.</summary>
    Public MustInherit Class JsonExport
        Private ReadOnly connectionString As String

        Protected Sub New(ByVal connectionString As String)
            Me.connectionString = connectionString
        End Sub

        ''' <summary>
        ''' The company codes: a comma list ("3,5"), or a SELECT whose first column gives them
        ''' (as the program passes "select dlong from temp333").
        ''' </summary>
        Private Function ReadCodes(ByVal conn As OleDbConnection, ByVal companyCodes As String) As List(Of Integer)
            Dim codes As New List(Of Integer)
            If companyCodes.Trim().StartsWith("select", StringComparison.OrdinalIgnoreCase) Then
                Dim dt As New DataTable
                Using da As New OleDbDataAdapter(companyCodes, conn)
                    da.Fill(dt)
                End Using
                For Each r As DataRow In dt.Rows
                    If Not IsDBNull(r(0)) Then codes.Add(CInt(r(0)))
                Next
            Else
                For Each part In companyCodes.Split(","c)
                    If part.Trim() <> "" Then codes.Add(CInt(Val(part)))
                Next
            End If
            Return codes.Distinct().ToList()
        End Function

        ''' <summary>Runs a SELECT whose last condition is "product.company in (...)" for the codes.</summary>
        Private Function Query(ByVal conn As OleDbConnection, ByVal sql As String, ByVal codes As List(Of Integer)) As DataTable
            Dim dt As New DataTable
            If codes.Count = 0 Then Return dt
            Using cmd As New OleDbCommand(sql & " product.company in (" & String.Join(",", codes.Select(Function(c) "?")) & ")", conn)
                For Each c In codes
                    cmd.Parameters.AddWithValue("@company", c)
                Next
                Using da As New OleDbDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        Private Shared Function InPeriod(ByVal value As Object, ByVal fromDate As Date, ByVal toDate As Date) As Boolean
            If IsDBNull(value) Then Return False
            Dim d = Convert.ToDateTime(value).Date
            Return d >= fromDate AndAlso d <= toDate
        End Function

        Private Shared Function ParseDate(ByVal text As String) As Date
            Return Date.ParseExact(text.Trim(), "MM-dd-yyyy", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The sale lines of the period: one record per sale detail line.</summary>
        Protected Function ReadSales(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String) As List(Of Dictionary(Of String, Object))
            Dim fromDate = ParseDate(dtStart), toDate = ParseDate(dtEnd)
            Dim list As New List(Of Dictionary(Of String, Object))
            Using conn As New OleDbConnection(connectionString)
                conn.Open()
                Dim dt = Query(conn, "select product.company, sale.invno, sale.invdate, sale.pcode, party.pname as customername, sd.pno1, product.pname, sd.batchno, sd.quantity, sd.freequantity, sd.rate, sd.amount" &
                                     " from ((sale inner join saledetail as sd on sale.invno = sd.invno) inner join product on sd.pno1 = product.pno1)" &
                                     " left join party on sale.pcode = party.pcode where", ReadCodes(conn, companyCodes))
                For Each r As DataRow In dt.Rows
                    If Not InPeriod(r("invdate"), fromDate, toDate) Then Continue For
                    list.Add(New Dictionary(Of String, Object) From {
                        {"CompanyCode", r("company")}, {"InvoiceNo", r("invno")}, {"InvoiceDate", r("invdate")},
                        {"CustomerCode", r("pcode")}, {"CustomerName", r("customername")}, {"ProductCode", r("pno1")},
                        {"ProductName", r("pname")}, {"Batch", r("batchno")}, {"Quantity", r("quantity")},
                        {"FreeQuantity", r("freequantity")}, {"Rate", r("rate")}, {"Amount", r("amount")}})
                Next
            End Using
            Return list
        End Function

        ''' <summary>The purchase (goods received) lines of the period; with a supplier code, only that supplier's.</summary>
        Protected Function ReadPurchases(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String, Optional ByVal supplierCode As String = "") As List(Of Dictionary(Of String, Object))
            Dim fromDate = ParseDate(dtStart), toDate = ParseDate(dtEnd)
            Dim list As New List(Of Dictionary(Of String, Object))
            Using conn As New OleDbConnection(connectionString)
                conn.Open()
                Dim dt = Query(conn, "select product.company, purchase.sno, purchase.sdate, purchase.pcode, pd.pno1, product.pname, pd.batchno, pd.qtybilled, pd.qtyfree" &
                                     " from (purchase inner join purchasedetail as pd on purchase.sno = pd.sno) inner join product on pd.pno1 = product.pno1 where", ReadCodes(conn, companyCodes))
                For Each r As DataRow In dt.Rows
                    If Not InPeriod(r("sdate"), fromDate, toDate) Then Continue For
                    If supplierCode.Trim() <> "" AndAlso r("pcode").ToString() <> supplierCode.Trim() Then Continue For
                    list.Add(New Dictionary(Of String, Object) From {
                        {"CompanyCode", r("company")}, {"PurchaseNo", r("sno")}, {"PurchaseDate", r("sdate")}, {"SupplierCode", r("pcode")},
                        {"ProductCode", r("pno1")}, {"ProductName", r("pname")}, {"Batch", r("batchno")},
                        {"Quantity", r("qtybilled")}, {"FreeQuantity", r("qtyfree")}})
                Next
            End Using
            Return list
        End Function

        ''' <summary>
        ''' The stock of each batch of the companies' products: quantities bought and sold in the
        ''' period, and the closing stock at its end (the opening stock, plus everything bought up to
        ''' then, less everything sold up to then). Batches with no movement and no stock are left out.
        ''' </summary>
        Protected Function ReadStock(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String) As List(Of Dictionary(Of String, Object))
            Dim fromDate = ParseDate(dtStart), toDate = ParseDate(dtEnd)
            Dim list As New List(Of Dictionary(Of String, Object))
            Using conn As New OleDbConnection(connectionString)
                conn.Open()
                Dim codes = ReadCodes(conn, companyCodes)
                Dim batches = Query(conn, "select product.company, stock.pno1, product.pname, stock.batchno, stock.mrp, stock.expdate" &
                                          " from stock inner join product on stock.pno1 = product.pno1 where", codes)
                Dim opening = Query(conn, "select o.pno1, o.batchno, o.quantity + o.quantityfree as qty" &
                                          " from prodstockopening as o inner join product on o.pno1 = product.pno1 where", codes)
                Dim bought = Query(conn, "select pd.pno1, pd.batchno, pd.qtybilled + pd.qtyfree as qty, purchase.sdate as tdate" &
                                         " from (purchase inner join purchasedetail as pd on purchase.sno = pd.sno) inner join product on pd.pno1 = product.pno1 where", codes)
                Dim sold = Query(conn, "select sd.pno1, sd.batchno, sd.quantity + sd.freequantity as qty, sale.invdate as tdate" &
                                       " from (sale inner join saledetail as sd on sale.invno = sd.invno) inner join product on sd.pno1 = product.pno1 where", codes)
                For Each b As DataRow In batches.Rows
                    Dim closing As Double = 0
                    For Each m As DataRow In opening.Rows
                        If SameBatch(m, b) Then closing += Val(m("qty").ToString())
                    Next
                    Dim inPeriodIn = Moved(bought, b, fromDate, toDate, 1, closing)
                    Dim inPeriodOut = Moved(sold, b, fromDate, toDate, -1, closing)
                    If inPeriodIn = 0 AndAlso inPeriodOut = 0 AndAlso closing = 0 Then Continue For
                    list.Add(New Dictionary(Of String, Object) From {
                        {"CompanyCode", b("company")}, {"ProductCode", b("pno1")}, {"ProductName", b("pname")},
                        {"Batch", b("batchno")}, {"Mrp", b("mrp")}, {"ExpiryDate", b("expdate")},
                        {"FromDate", fromDate}, {"ToDate", toDate},
                        {"PurchasedQuantity", inPeriodIn}, {"SoldQuantity", inPeriodOut}, {"ClosingQuantity", closing}})
                Next
            End Using
            Return list
        End Function

        ''' <summary>
        ''' Adds a batch's movements (qty, tdate) up to toDate to closing, with the sign given, and
        ''' returns the quantity moved inside the period.
        ''' </summary>
        Private Shared Function Moved(ByVal moves As DataTable, ByVal b As DataRow, ByVal fromDate As Date, ByVal toDate As Date, ByVal sign As Integer, ByRef closing As Double) As Double
            Dim inPeriod As Double = 0
            For Each m As DataRow In moves.Rows
                If Not SameBatch(m, b) OrElse IsDBNull(m("tdate")) Then Continue For
                Dim d = Convert.ToDateTime(m("tdate")).Date
                If d <= toDate Then closing += sign * Val(m("qty").ToString())
                If d >= fromDate AndAlso d <= toDate Then inPeriod += Val(m("qty").ToString())
            Next
            Return inPeriod
        End Function

        Private Shared Function SameBatch(ByVal a As DataRow, ByVal b As DataRow) As Boolean
            Return a("pno1").ToString() = b("pno1").ToString() AndAlso
                String.Equals(a("batchno").ToString().Trim(), b("batchno").ToString().Trim(), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Writes the records into "&lt;name&gt;_&lt;from&gt;_&lt;to&gt;.json" in the folder, or, with
        ''' multiFiles, one file per company ("&lt;name&gt;_&lt;company&gt;_&lt;from&gt;_&lt;to&gt;.json").
        ''' Returns the files written; a data set with no records gives a file holding [].
        ''' </summary>
        Protected Function WriteFiles(ByVal records As List(Of Dictionary(Of String, Object)), ByVal name As String, ByVal dtStart As String, ByVal dtEnd As String, ByVal folder As String, ByVal multiFiles As Boolean) As List(Of String)
            Directory.CreateDirectory(folder)
            Dim period = ParseDate(dtStart).ToString("yyyyMMdd") & "_" & ParseDate(dtEnd).ToString("yyyyMMdd")
            Dim groups As New Dictionary(Of String, List(Of Dictionary(Of String, Object)))
            If multiFiles AndAlso records.Count > 0 Then
                For Each rec In records
                    Dim key = name & "_" & rec("CompanyCode").ToString()
                    If Not groups.ContainsKey(key) Then groups(key) = New List(Of Dictionary(Of String, Object))
                    groups(key).Add(rec)
                Next
            Else
                groups(name) = records
            End If
            Dim files As New List(Of String)
            For Each g In groups
                Dim file = Path.Combine(folder, g.Key & "_" & period & ".json")
                System.IO.File.WriteAllText(file, ToJson(g.Value), New UTF8Encoding(False))
                files.Add(file)
            Next
            Return files
        End Function

        ''' <summary>Posts a JSON file to the URL and returns the answer.</summary>
        Protected Shared Function Post(ByVal file As String, ByVal url As String, ByVal user As String, ByVal password As String) As String
            Using client As New WebClient()
                client.Encoding = Encoding.UTF8
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(user & ":" & password))
                Return client.UploadString(url, "POST", System.IO.File.ReadAllText(file, Encoding.UTF8))
            End Using
        End Function

        Private Shared Function ToJson(ByVal records As List(Of Dictionary(Of String, Object))) As String
            Dim sb As New StringBuilder("[")
            For i = 0 To records.Count - 1
                If i > 0 Then sb.Append(",")
                sb.Append(vbCrLf & "{")
                Dim first = True
                For Each kv In records(i)
                    If Not first Then sb.Append(",")
                    first = False
                    sb.Append(Quote(kv.Key)).Append(":").Append(JsonValue(kv.Value))
                Next
                sb.Append("}")
            Next
            sb.Append(vbCrLf & "]")
            Return sb.ToString()
        End Function

        Private Shared Function JsonValue(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return "null"
            If TypeOf value Is Date Then Return Quote(CDate(value).ToString("yyyy-MM-dd"))
            If TypeOf value Is Boolean Then Return If(CBool(value), "true", "false")
            If TypeOf value Is String Then Return Quote(CStr(value))
            If IsNumeric(value) Then Return Convert.ToDouble(value).ToString("R", CultureInfo.InvariantCulture)
            Return Quote(value.ToString())
        End Function

        Private Shared Function Quote(ByVal text As String) As String
            Dim sb As New StringBuilder("""")
            For Each ch In text
                Select Case ch
                    Case """"c : sb.Append("\""")
                    Case "\"c : sb.Append("\\")
                    Case Else
                        If AscW(ch) < 32 Then sb.Append("\u" & AscW(ch).ToString("x4")) Else sb.Append(ch)
                End Select
            Next
            Return sb.Append("""").ToString()
        End Function
    End Class

    ''' <summary>
    ''' ARTERIA: sale invoice items, purchase invoice items and stock, each written to JSON and
    ''' posted to its URL. Each method returns the answers of the posts (one line per file), or ""
    ''' when no URL is given.
    ''' </summary>
    Public Class Arteria
        Inherits JsonExport

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub

        Private Function Export(ByVal records As List(Of Dictionary(Of String, Object)), ByVal name As String, ByVal dtStart As String, ByVal dtEnd As String, ByVal path As String, ByVal multiFiles As Boolean, ByVal user As String, ByVal password As String, ByVal url As String) As String
            Dim answers As New List(Of String)
            For Each file In WriteFiles(records, name, dtStart, dtEnd, path, multiFiles)
                If url.Trim() <> "" Then answers.Add(Post(file, url.Trim(), user, password))
            Next
            Return String.Join(vbCrLf, answers)
        End Function

        Public Function GetSaleInvoiceItemJson(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String, ByVal path As String, ByVal multiFiles As Boolean, ByVal user As String, ByVal password As String, ByVal url As String) As Task(Of String)
            Return Task.Run(Function() Export(ReadSales(companyCodes, dtStart, dtEnd), "SaleInvoiceItem", dtStart, dtEnd, path, multiFiles, user, password, url))
        End Function

        ''' <summary>supplierCode: only the purchases from that supplier (purchase.pcode); "" for all.</summary>
        Public Function GetPurchaseInvoiceItemJson(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String, ByVal path As String, ByVal multiFiles As Boolean, ByVal supplierCode As String, ByVal user As String, ByVal password As String, ByVal url As String) As Task(Of String)
            Return Task.Run(Function() Export(ReadPurchases(companyCodes, dtStart, dtEnd, supplierCode), "PurchaseInvoiceItem", dtStart, dtEnd, path, multiFiles, user, password, url))
        End Function

        Public Function GetStockInvoiceItemJson(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String, ByVal path As String, ByVal multiFiles As Boolean, ByVal user As String, ByVal password As String, ByVal url As String) As Task(Of String)
            Return Task.Run(Function() Export(ReadStock(companyCodes, dtStart, dtEnd), "StockItem", dtStart, dtEnd, path, multiFiles, user, password, url))
        End Function
    End Class

    ''' <summary>
    ''' ALKEM: customer batch inventory (stock), secondary invoices (sales) and GRN (purchases),
    ''' written to JSON files only. Each method returns True when it wrote files.
    ''' </summary>
    Public Class Alkem
        Inherits JsonExport

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub

        Public Function GetCustomerBatchInventoryJson(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String, ByVal path As String, ByVal multiFiles As Boolean, ByVal user As String, ByVal password As String) As Task(Of Boolean)
            Return Task.Run(Function() WriteFiles(ReadStock(companyCodes, dtStart, dtEnd), "CustomerBatchInventory", dtStart, dtEnd, path, multiFiles).Count > 0)
        End Function

        Public Function GetSecondaryInvoicePULL(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String, ByVal path As String, ByVal multiFiles As Boolean, ByVal user As String, ByVal password As String) As Task(Of Boolean)
            Return Task.Run(Function() WriteFiles(ReadSales(companyCodes, dtStart, dtEnd), "SecondaryInvoice", dtStart, dtEnd, path, multiFiles).Count > 0)
        End Function

        Public Function GetGrn(ByVal companyCodes As String, ByVal dtStart As String, ByVal dtEnd As String, ByVal path As String, ByVal multiFiles As Boolean, ByVal user As String, ByVal password As String) As Task(Of Boolean)
            Return Task.Run(Function() WriteFiles(ReadPurchases(companyCodes, dtStart, dtEnd), "Grn", dtStart, dtEnd, path, multiFiles).Count > 0)
        End Function
    End Class

End Namespace
