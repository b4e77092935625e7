Imports System.Reflection
Imports System.Windows.Forms
Imports Ionic.Zip
Imports PmsPatch

''' <summary>
''' Import > Insert Data (DBF File) behind the licence check:
''' clsConvert.OpenTableAIOCD_DtOleDbAll_Dbf on the sample folder.
''' </summary>
Public Class DbfJobTests

    ''' <summary>
    ''' November 2026, code 4567, Alpha Pharma and Beta Labs picked: SALE_DTL holds one row per
    ''' sale line of the period with its product's figures, DIST_DTL the distributor's row, and
    ''' the zip named from the code and the period holds both.
    ''' </summary>
    <Fact>
    Public Sub InsertDataFillsSaleAndDistDtlAndZipsThem()
        Dim messages = Run("4567", {"Alpha Pharma", "Beta Labs"}, Nothing)

        Assert.Equal({"Insert  Data", "4567", "Import Completed", "!! Back Up Completed !!"}, messages)
        Dim db = New DAO.DBEngine().Workspaces(0).OpenDatabase(Sample.Folder, False, False, "foxpro 2.5;")
        Dim sales = Rows(db.OpenRecordset("SALE_DTL", DAO.RecordsetTypeEnum.dbOpenDynaset), "sale_Qty", "bon_qty", "Dis_perc", "Dis_Amt", "Spr_ptr", "Stax_perc", "sret_qty", "op_bal", "cl_bal", "acode", "from_date", "to_date")
        ' The sale lines of November: S002 (products 1 and 2), S003 (3), S004 (4, on the 30th).
        ' op_bal is the stock on 1 November, cl_bal the stock on 1 December (after the month):
        ' opening stock, purchases, less sales with free goods and purchase returns, plus fresh
        ' ('F') credit notes only. sret_qty is the month's credit notes: C002 (3 and 1), C003 (2).
        Assert.Equal({"20|2|0|0|28|6|3|137|118|4567|01/11/2026|30/11/2026",
                      "10|0|2|13.2|64.8|6|1|50|40|4567|01/11/2026|30/11/2026",
                      "10|1|0|0|52|2.5|2|40|54|4567|01/11/2026|30/11/2026",
                      "10|0|0|0|96|6|0|20|10|4567|01/11/2026|30/11/2026"}, sales)
        Assert.Equal({"Sample Distributors|Pune|Maharashtra|01/11/2026|30/11/2026|4567"},
                     Rows(db.OpenRecordset("DIST_DTL", DAO.RecordsetTypeEnum.dbOpenDynaset), "dist_name", "city_name", "stat_name", "from_date", "to_date", "acode"))
        db.Close()
        ' The name: Format(code, "0000"), day 01, day 30, ".", month 11, year digit 6; saved in
        ' the current folder.
        Using zip = ZipFile.Read(Path.Combine(Sample.Folder, "45670130.116.zip"))
            Assert.Equal({"DIST_DTL.dbf", "SALE_DTL.dbf"}, zip.Entries.Select(Function(e) e.FileName).OrderBy(Function(n) n).ToArray())
        End Using

        ' On a machine whose short date is month first, the period's queries and the opening
        ' and closing stock give the same figures.
        Dim saved = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Run("4567", {"Alpha Pharma", "Beta Labs"}, Nothing)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
        db = New DAO.DBEngine().Workspaces(0).OpenDatabase(Sample.Folder, False, False, "foxpro 2.5;")
        Assert.Equal(sales.Select(Function(r) r.Substring(0, r.IndexOf("|4567|"))),
                     Rows(db.OpenRecordset("SALE_DTL", DAO.RecordsetTypeEnum.dbOpenDynaset), "sale_Qty", "bon_qty", "Dis_perc", "Dis_Amt", "Spr_ptr", "Stax_perc", "sret_qty", "op_bal", "cl_bal"))
        db.Close()
    End Sub

    ''' <summary>
    ''' Runs the routine with its prompts answered: Yes, the period 1-30 November 2026, the code,
    ''' the companies to tick (the preselected ones are noted in preselected), OK. Returns the
    ''' texts of the message boxes.
    ''' </summary>
    Friend Shared Function Run(ByVal given As String, ByVal names() As String, ByVal preselected As List(Of String), Optional ByVal offered As List(Of String) = Nothing) As List(Of String)
        Sample.Reset()
        Sample.OpenCompany()
        Environment.CurrentDirectory = Sample.Folder
        Return Again(given, names, preselected, offered)
    End Function

    ''' <summary>As Run, on the folder as it is.</summary>
    Friend Shared Function Again(ByVal given As String, ByVal names() As String, ByVal preselected As List(Of String), Optional ByVal offered As List(Of String) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Using New Sample.Answerer(
            Function(f) Box(f, messages, "Yes"),
            Function(f) Period(f),
            Function(f) Code(f, given, offered),
            Function(f) Box(f, messages, "OK"),
            Function(f) Pick(f, names, preselected),
            Function(f) Box(f, messages, "OK"),
            Function(f) Box(f, messages, "OK"))
            clsConvert.OpenTableAIOCD_DtOleDbAll_Dbf()
        End Using
        Return messages
    End Function

    ''' <summary>The InputBox: the code offered is noted, the code given typed in.</summary>
    Private Shared Function Code(ByVal f As Form, ByVal given As String, ByVal offered As List(Of String)) As String
        Dim box = Sample.AllControls(f).OfType(Of TextBox).FirstOrDefault()
        If box Is Nothing OrElse TypeOf f Is Dialog Then Return Nothing
        If offered IsNot Nothing Then offered.Add(box.Text)
        box.Text = given
        Return "OK"
    End Function

    Private Shared Function Pick(ByVal f As Form, ByVal names() As String, ByVal preselected As List(Of String)) As String
        Dim c = TryCast(f, CustomParty)
        If c Is Nothing Then Return Nothing
        If preselected IsNot Nothing Then preselected.AddRange(c.List1.SelectedItems.Cast(Of String))
        c.List1.ClearSelected()
        For Each n In names
            c.List1.SetSelected(c.List1.Items.IndexOf(n), True)
        Next
        Return "OK"
    End Function

    ''' <summary>The rows of a recordset, each as its fields' values joined by "|" (dates dd/MM/yyyy).</summary>
    Friend Shared Function Rows(ByVal rs As DAO.Recordset, ParamArray fields() As String) As List(Of String)
        Dim list As New List(Of String)
        If rs.RecordCount > 0 Then rs.MoveFirst()
        Do While Not rs.EOF
            list.Add(String.Join("|", fields.Select(Function(n) Text(rs.Fields(n).Value))))
            rs.MoveNext()
        Loop
        Return list
    End Function

    Private Shared Function Text(ByVal v As Object) As String
        If IsDBNull(v) Then Return "null"
        If TypeOf v Is Date Then Return CDate(v).ToString("dd/MM/yyyy")
        If TypeOf v Is Double Then Return CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)
        Return CStr(v)
    End Function

End Class
