Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports PmsPatch

''' <summary>
''' Behind the licence check: Import > New Patch for the ARTERIA vendor,
''' Module17.Json_FileGenerate_Upload with its prompts answered.
''' </summary>
Public Class JsonJobTests

    ''' <summary>
    ''' Sales, purchases and stock of November 2026 for two of the three companies go into one
    ''' JSON file per company and data set, and each file is posted to its URL.
    ''' </summary>
    <Fact>
    Public Sub ArteriaExportWritesAndPostsThePeriodOfTheTickedCompanies()
        Dim companyDb = System.IO.Path.Combine(Sample.Folder, "pms01.mdb")
        Dim folder = System.IO.Path.Combine(Sample.Folder, "OPERATION", "PMSPATCH", "ARTERIA")
        Dim postedBefore = Directory.GetFiles(Sample.Received, "json_*")
        Dim messages = RunArteria("http://127.0.0.1:8765/json/stock")

        Assert.Equal({"Do You Want To Write Arteria File?", "Arteria Conversion And Upload Completed Successfully."}, messages)
        Dim suffix = "_20261101_20261130.json"
        Assert.Equal({"PurchaseInvoiceItem_102", "SaleInvoiceItem_101", "SaleInvoiceItem_102", "StockItem_101", "StockItem_102"},
                     Directory.GetFiles(folder).Select(Function(f) System.IO.Path.GetFileName(f).Replace(suffix, "")).OrderBy(Function(n) n, StringComparer.Ordinal))
        Dim json = Function(name As String) System.IO.File.ReadAllText(System.IO.Path.Combine(folder, name & suffix))
        ' Alpha Pharma (101) sold on S002 (two lines) in the month, S001 and S005 fall outside it;
        ' Beta Labs (102) on S003; Gamma Remedies (103, S004) was not ticked.
        Assert.Equal({"S002", "S002"}, Values(json("SaleInvoiceItem_101"), "InvoiceNo"))
        Assert.Equal({"S003"}, Values(json("SaleInvoiceItem_102"), "InvoiceNo"))
        ' Only purchase 2 (3 Nov) is in the month.
        Assert.Equal({"2"}, Values(json("PurchaseInvoiceItem_102"), "PurchaseNo"))
        ' Closing stock at 30 Nov: opening + bought - sold up to then.
        Assert.Equal({"113", "40"}, Values(json("StockItem_101"), "ClosingQuantity"))
        Assert.Equal({"59"}, Values(json("StockItem_102"), "ClosingQuantity"))
        ' The ticked codes are kept for the unattended runs.
        Assert.Equal("101,102", CStr(Sample.Query(companyDb, "select CompanyCodes from ExportDetail_AI").Rows(0)(0)))

        ' Each file reached the stand-in service at the URL of its data set.
        Dim posted = Directory.GetFiles(Sample.Received, "json_*").Except(postedBefore).ToList()
        For Each pair In {({"sale", "SaleInvoiceItem"}), ({"purchase", "PurchaseInvoiceItem"}), ({"stock", "StockItem"})}
            Dim sent = Directory.GetFiles(folder, pair(1) & "_*").Select(Function(f) System.IO.File.ReadAllText(f)).OrderBy(Function(t) t).ToList()
            Dim arrived = posted.Where(Function(f) System.IO.Path.GetFileName(f).StartsWith("json_" & pair(0) & "_")).Select(Function(f) System.IO.File.ReadAllText(f)).OrderBy(Function(t) t).ToList()
            Assert.Equal(sent, arrived)
        Next
    End Sub

    ''' <summary>A data set that can't be posted leaves the last upload date where it was.</summary>
    <Fact>
    Public Sub AFailedPostKeepsTheLastUploadDate()
        Dim messages = RunArteria("http://127.0.0.1:1/json/stock")
        Assert.Equal({"Do You Want To Write Arteria File?"}, messages)
        Assert.Equal(New Date(2026, 11, 1), Convert.ToDateTime(Sample.Query(System.IO.Path.Combine(Sample.Folder, "pms01.mdb"), "select LastUploadDateTime from ExportDetail_AI").Rows(0)(0)))
    End Sub

    ''' <summary>
    ''' Runs the export for November 2026 with Alpha Pharma and Beta Labs ticked, vendor 1 with
    ''' its three data sets at the stand-in service (stock at the URL given), until it ends with
    ''' its message or its logged failure; returns the messages shown.
    ''' </summary>
    Private Shared Function RunArteria(ByVal stockUrl As String) As List(Of String)
        Sample.Reset()
        Sample.EnsureService()
        Sample.OpenCompany()
        Sample.Execute(System.IO.Path.Combine(Sample.Folder, "pms01.mdb"), "update ExportDetail_AI set Vendor = 1, DataListOfVendor = '1,2,3', SaleUrl = @p0, PurchaseUrl = @p1, StockUrl = @p2",
                       "http://127.0.0.1:8765/json/sale", "http://127.0.0.1:8765/json/purchase", stockUrl)
        Dim folder = System.IO.Path.Combine(Sample.Folder, "OPERATION", "PMSPATCH", "ARTERIA")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Dim log = System.IO.Path.Combine(Sample.Folder, "OPERATION", "PMSPATCH", "PmsPatchLog.txt")
        Dim logged = Function() If(System.IO.File.Exists(log), System.IO.File.ReadAllText(log), "")
        Dim logBefore = logged().Length
        Dim messages As New List(Of String)
        Dim context = SynchronizationContext.Current
        ' As under Application.Run: what follows each Await comes back to this (the UI) thread.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            Using New Sample.Answerer(
                Function(f) Box(f, messages, "Yes"),
                Function(f) Period(f),
                Function(f) Tick(f, "Alpha Pharma", "Beta Labs"),
                Function(f) Box(f, messages, "OK"))
                Module17.Json_FileGenerate_Upload(0)
                Dim until = Date.Now.AddSeconds(90)
                Do While messages.Count < 2 AndAlso Not logged().Substring(logBefore).Contains("Automatic JSON upload failed") AndAlso Date.Now < until
                    Application.DoEvents()
                    Thread.Sleep(20)
                Loop
            End Using
        Finally
            SynchronizationContext.SetSynchronizationContext(context)
        End Try
        Return messages
    End Function

    ''' <summary>The values of a field in the records of a JSON file, in order.</summary>
    Private Shared Function Values(ByVal json As String, ByVal field As String) As List(Of String)
        Return Regex.Matches(json, """" & field & """:""?([^"",}]*)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ''' <summary>The company picker: the named companies are ticked with Space in the grid, then Accept.</summary>
    Private Shared Function Tick(ByVal f As Form, ParamArray names() As String) As String
        Dim picker = TryCast(f, SK_FrmCusparty)
        If picker Is Nothing Then Return Nothing
        Dim grid = picker.MSHFlexGrid1
        Dim onKeyDown = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        For r = 1 To grid.Rows - 1
            If names.Contains(grid.TextMatrix(r, 2)) Then
                grid.Row = r
                grid.Col = 2
                onKeyDown.Invoke(grid, {New KeyEventArgs(Keys.Space)})
            End If
        Next
        Return picker.cmdAccept.Text.Replace("&", "")
    End Function

End Class
