Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports PmsPatch

''' <summary>
''' Import > New Patch, vendor AIOCD, behind the licence check:
''' clsConvert.OpenTableAIOCD_DtOleDbAll on the sample company (November 2026).
''' </summary>
Public Class AiocdJobTests

    ''' <summary>Set in the child process that runs the unattended path, which ends with End.</summary>
    Private Const ChildFlag As String = "PMSPATCH_AIOCD_CHILD"

    ''' <summary>
    ''' The prompted run: Yes, November 2026, Alpha Pharma (101) and Gamma Remedies (103) ticked
    ''' of the three companies. Beta Labs' sale S003 and return C003 stay out, as do the sales of
    ''' October and December and the return with status P.
    ''' </summary>
    <Fact>
    Public Sub NewPatchWritesTheTickedCompaniesMonthZipsAndUploadsIt()
        Sample.Reset()
        Sample.EnsureService()
        ClearOutput()
        Sample.OpenCompany()
        Dim uploadsBefore = Stored()
        Dim messages As New List(Of String)
        Using New Sample.Answerer(Say("Yes", messages), AddressOf PickNovember, AddressOf TickAlphaAndGamma, Say("OK", messages), Say("OK", messages))
            clsConvert.OpenTableAIOCD_DtOleDbAll(Nothing, Nothing, 0, "")
        End Using
        Assert.Equal({"Alpha Pharma:101", "Beta Labs:102", "Gamma Remedies:103"}, Listed)
        Dim zip = Path.Combine(Sample.Folder, "S01301126.zip")
        Assert.Equal({"Do You Want To Write AIOCD File?",
                      "AIOCD Data Preparation And Writing Completed Successfuly.",
                      "AIOCD Conversion And Upload Completed Successfully." & vbCrLf & "File Name: " & Sample.Folder & "\S01301126.zip"}, messages)

        Assert.Equal({"BuyerCode|ProductCode|BillNumber|BillDate|Quantity|FreeQuantity|Rate|amount|Batch|ExpiryDate|GST|TranType",
                      "201|1|S002|05112026|20|2|28|560|A1001|31032028|12|S",
                      "201|2|S002|05112026|10|0|64.8|648|A2001|31102027|12|S",
                      "203|4|S004|30112026|10|0|96|960|G4001|31012028|12|S",
                      "201|1|C002|20112026|3|0|28|84|A1001|31032028|12|N",
                      "201|2|C002|20112026|1|0|66|66|A2001|31102027|12|E"}, Lines("P01301126.txt"))
        Assert.Equal({"Pincode|ProductCode|Quantity|FreeQuantity|Batch|ExpiryDate|GST|TranType",
                      "411005|1|20|2|A1001|31032028|12|S",
                      "411005|2|10|0|A2001|31102027|12|S",
                      "411038|4|10|0|G4001|31012028|12|S",
                      "411005|1|3|0|A1001|31032028|12|N",
                      "411005|2|1|0|A2001|31102027|12|E"}, Lines("PC01301126.txt"))
        Dim customers = Lines("C01301126.txt")
        Assert.Equal("UserId|Code|Name|Address1|Address2|Address3|City|State|Area|Pincode|KeyPerson|Cell|Phone| Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|PAN|GSTN",
                     System.IO.File.ReadAllLines(Path.Combine(Sample.Folder, "C01301126.txt"))(0))
        Assert.Equal({"MH1234|201|City Chemists|12 Main Road|Shivaji Nagar||Pune|Maharashtra|Pune|411005|R Kulkarni|9800000001|020-2550001|city@example.com|DL-20B-1001|DL-21B-1001|||||AAAPC1001A|27AAAPC1001A1Z5",
                      "MH1234|203|Health Plus|9 Hill Lane|Kothrud||Pune|Maharashtra|Pune|411038|A Joshi|9800000003|||DL-20B-1003|||||||"}, customers.Skip(1).OrderBy(Function(l) l).ToArray())
        ' Stock on 1 Nov: opening 100 + October purchase 50 + 5 free + return C001 2 - S001 20 = 137;
        ' on 1 Dec: 137 - S002 (20 + 2 free) + C002 3 = 118. A2001's expiry return (status E) stays out of stock.
        Assert.Equal({"H1|1|MH1234|01112026|30112026",
                      "T1|1|101|Alpha Pharma|1|Alphacet 500 Tab|10x10|8901000000011|25|28|35|137|20|2|3|0|12|30049099|0|0|0|0|118|0",
                      "T1|2|101|Alpha Pharma|2|Alphamox 250 Cap|10x10|8901000000028|60|66|82|50|10|0|1|1|12|30041010|0|0|0|0|40|0",
                      "T1|3|103|Gamma Remedies|4|Gammadol Gel|1x30|8901000000042|90|96|120|20|10|0|0|0|12|30049099|0|0|0|0|10|0",
                      "F1|COMPLETED",
                      "H2|1|MH1234|01112026|30112026",
                      "T2|1|Alphacet 500 Tab|10x10|8901000000011|A1001|31032028|118",
                      "T2|2|Alphamox 250 Cap|10x10|8901000000028|A2001|31102027|40",
                      "T2|3|Gammadol Gel|1x30|8901000000042|G4001|31012028|10",
                      "F2|COMPLETED",
                      "H3|1|MH1234|01112026|30112026",
                      "T3|1|201|City Chemists|S002|05112026|1208",
                      "T3|2|201|City Chemists|S002|05112026|1208",
                      "T3|3|203|Health Plus|S004|30112026|960",
                      "F3|COMPLETED",
                      "FF|PMS01|" & Date.Today.ToString("ddMMyyyy")}, Lines("S01301126.txt"))

        Using z = Ionic.Zip.ZipFile.Read(zip)
            Assert.Equal({"C01301126.txt", "P01301126.txt", "PC01301126.txt", "S01301126.txt"}, z.Entries.Select(Function(e) e.FileName).OrderBy(Function(n) n).ToArray())
            For Each e In z.Entries
                Using m As New MemoryStream
                    e.Extract(m)
                    Assert.Equal(System.IO.File.ReadAllBytes(Path.Combine(Sample.Folder, e.FileName)), m.ToArray())
                End Using
            Next
        End Using
        Dim uploads = Stored().Except(uploadsBefore).ToList()
        Assert.Single(uploads)
        Assert.Equal(System.IO.File.ReadAllBytes(zip), System.IO.File.ReadAllBytes(uploads(0)))
        Assert.Equal({New Date(2026, 11, 30), New Date(2026, 11, 30)}, {LastUpload("pms01.mdb"), LastUpload("PmsArAi01.accdb")})
    End Sub

    ''' <summary>A range of more than one month is refused before anything is written or sent.</summary>
    <Fact>
    Public Sub NewPatchRefusesARangeLongerThanOneMonth()
        Sample.Reset()
        Sample.EnsureService()
        ClearOutput()
        Sample.OpenCompany()
        Dim uploadsBefore = Stored()
        Dim messages As New List(Of String)
        Using New Sample.Answerer(Say("Yes", messages), Function(f) PickRange(f, New Date(2026, 10, 1), New Date(2026, 11, 30)), Say("OK", messages))
            clsConvert.OpenTableAIOCD_DtOleDbAll(Nothing, Nothing, 0, "")
        End Using
        Assert.Equal(2, messages.Count)
        Assert.StartsWith("AIOCD data must be generated one calendar month at a time.", messages(1))
        Assert.Empty(Output())
        Assert.Empty(Stored().Except(uploadsBefore))
        Assert.Equal(New Date(2026, 11, 1), LastUpload("pms01.mdb"))
    End Sub

    ''' <summary>
    ''' An export file that can't be written (a folder stands where the sales file goes) stops the
    ''' run with its error: nothing is uploaded and the last upload date stays.
    ''' </summary>
    <Fact>
    Public Sub NewPatchStopsWithTheErrorWhenAnExportFileCannotBeWritten()
        Sample.Reset()
        Sample.EnsureService()
        ClearOutput()
        Sample.OpenCompany()
        Dim uploadsBefore = Stored()
        Dim blocked = Path.Combine(Sample.Folder, "P01301126.txt")
        Directory.CreateDirectory(blocked)
        Dim messages As New List(Of String)
        Try
            Using New Sample.Answerer(Say("Yes", messages), AddressOf PickNovember, AddressOf TickAlphaAndGamma, Say("OK", messages), Say("OK", messages))
                clsConvert.OpenTableAIOCD_DtOleDbAll(Nothing, Nothing, 0, "")
            End Using
        Finally
            Directory.Delete(blocked)
        End Try
        Assert.Equal(2, messages.Count)
        Assert.Contains("P01301126.txt", messages(1))
        Assert.Empty(Stored().Except(uploadsBefore))
        Assert.Equal(New Date(2026, 11, 1), LastUpload("pms01.mdb"))
    End Sub

    ''' <summary>
    ''' A company name with an apostrophe still finds its stock rows, and a posted replacement-out
    ''' in October (4 + 1 free of Alphamox A2001) leaves the stock: opening 50 - 5 = 45, closing 35.
    ''' </summary>
    <Fact>
    Public Sub StockCountsForAnApostropheNameAndGoesDownByAReplacementOut()
        Sample.Reset()
        Sample.EnsureService()
        ClearOutput()
        Sample.OpenCompany()
        Dim companyDb = Path.Combine(Sample.Folder, "pms01.mdb")
        Sample.Execute(companyDb, "update party set pname = 'Dr. Reddy''s Labs' where pcode = 101")
        Sample.Execute(companyDb, "insert into replaceout values ('R1', '2026-10-10 00:00:00', 1)")
        Sample.Execute(companyDb, "insert into replaceoutdetail values ('R1', 2, 'A2001', 'Main', 4, 1)")
        Dim messages As New List(Of String)
        Using New Sample.Answerer(Say("Yes", messages), AddressOf PickNovember, AddressOf TickAlphaAndGamma, Say("OK", messages), Say("OK", messages))
            clsConvert.OpenTableAIOCD_DtOleDbAll(Nothing, Nothing, 0, "")
        End Using
        Dim stock = Lines("S01301126.txt")
        Assert.Contains("T1|1|101|Dr. Reddy's Labs|1|Alphacet 500 Tab|10x10|8901000000011|25|28|35|137|20|2|3|0|12|30049099|0|0|0|0|118|0", stock)
        Assert.Contains("T1|2|101|Dr. Reddy's Labs|2|Alphamox 250 Cap|10x10|8901000000028|60|66|82|45|10|0|1|1|12|30041010|0|0|0|0|35|0", stock)
        Assert.Contains("T2|1|Alphacet 500 Tab|10x10|8901000000011|A1001|31032028|118", stock)
        Assert.Contains("T2|2|Alphamox 250 Cap|10x10|8901000000028|A2001|31102027|35", stock)
    End Sub

    ''' <summary>
    ''' The unattended path as the command line leaves it, on the PmsArAi companion:
    ''' monthly, last upload 1 Nov 2026, so every month from November to today's is packed and
    ''' uploaded in turn, the date moves on to today and the process ends. It ends with End, so
    ''' the test runs this same method again in a child process, which does the run.
    ''' </summary>
    <Fact>
    Public Sub UnattendedRunUploadsEachDueMonthAndEnds()
        If Environment.GetEnvironmentVariable(ChildFlag) = "1" Then
            PmsPatch.WArea = Sample.Folder
            PmsPatch.WAreaAppPath = Sample.Folder
            PmsPatch.DatabaseType = "accdb"
            PmsPatch.InitPwd()
            PmsPatch.FILE = Sample.Folder & "\PmsArAi01"
            PmsPatch.CallingSource = True
            PmsPatch.DbopenAdo()
            PmsPatch.OpenOleConnection()
            clsConvert.OpenTableAIOCD_DtOleDbAll(Nothing, Nothing, 0, "")
            Throw New InvalidOperationException("the unattended run returned instead of ending the process")
        End If
        Sample.Reset()
        Sample.EnsureService()
        ClearOutput()
        Dim history = Path.Combine(Sample.Folder, "OPERATION", "PatchAutoUploadHistory", "AIODC_History_" & Date.Today.ToString("ddMMyy") & ".txt")
        System.IO.File.Delete(history)
        Dim uploadsBefore = Stored()
        Dim env As New Dictionary(Of String, String) From {{ChildFlag, "1"}, {"MONO_IOMAP", "all"}, {"LANG", "en_GB.UTF-8"}, {"LC_ALL", "en_GB.UTF-8"}}
        Sample.Run("mono", """" & Path.Combine(Sample.Folder, "xunit.console.exe") & """ """ & Path.Combine(Sample.Folder, "PmsPatch.Tests.dll") & """ -method PmsPatch.Tests.AiocdJobTests.UnattendedRunUploadsEachDueMonthAndEnds -parallel none -noshadow", env, 600000)

        Dim zips As New List(Of String)
        Dim month = New Date(2026, 11, 1)
        While month <= Date.Today
            Dim last = If(month.AddMonths(1).AddDays(-1) < Date.Today, month.AddMonths(1).AddDays(-1), Date.Today)
            zips.Add(Path.Combine(Sample.Folder, "S01" & last.ToString("ddMMyy") & ".zip"))
            month = month.AddMonths(1)
        End While
        Assert.Equal(zips.Select(Function(z) Path.GetFileName(z)).OrderBy(Function(n) n).ToArray(), Output().Where(Function(f) f.EndsWith(".zip")).OrderBy(Function(n) n).ToArray())
        Dim uploads = Stored().Except(uploadsBefore).OrderBy(Function(f) f).ToList()
        Assert.Equal(zips.Select(Function(z) Convert.ToBase64String(System.IO.File.ReadAllBytes(z))).ToArray(), uploads.Select(Function(u) Convert.ToBase64String(System.IO.File.ReadAllBytes(u))).ToArray())
        Assert.Equal(Date.Today, LastUpload("PmsArAi01.accdb"))
        Assert.Equal(zips.Count, System.Text.RegularExpressions.Regex.Matches(System.IO.File.ReadAllText(history), "AIOCD Conversion And Uploaded Completed Successfully.").Count)
    End Sub

    ''' <summary>Answers the next message box with the button given and notes its text .</summary>
    Private Shared Function Say(ByVal button As String, ByVal messages As List(Of String)) As Func(Of Form, String)
        Return Function(box) Sample.Box(box, messages, button)
    End Function

    Private Shared Function PickNovember(ByVal form As Form) As String
        Return PickRange(form, New Date(2026, 11, 1), New Date(2026, 11, 30))
    End Function

    ''' <summary>Sets the period dialog's two dates and answers OK.</summary>
    Private Shared Function PickRange(ByVal form As Form, ByVal fromDate As Date, ByVal toDate As Date) As String
        Dim period = TryCast(form, Dialog)
        If period Is Nothing Then Return Nothing
        period.DTPicker1.Value = fromDate
        period.DTPicker2.Value = toDate
        Return "OK"
    End Function

    ''' <summary>The companies the picker listed (name:code).</summary>
    Private Shared Listed As String()

    ''' <summary>Ticks Alpha Pharma (101) and Gamma Remedies (103) in the company picker (column 1 = 1) and accepts.</summary>
    Private Shared Function TickAlphaAndGamma(ByVal form As Form) As String
        Dim picker = TryCast(form, SK_FrmCusparty)
        If picker Is Nothing Then Return Nothing
        Dim grid = picker.MSHFlexGrid1
        Listed = Enumerable.Range(1, grid.Rows - 1).Select(Function(r) grid.TextMatrix(r, 2) & ":" & grid.TextMatrix(r, 3)).ToArray()
        For r = 1 To grid.Rows - 1
            If grid.TextMatrix(r, 3) = "101" OrElse grid.TextMatrix(r, 3) = "103" Then grid.TextMatrix(r, 1) = "1"
        Next
        Return picker.cmdAccept.Text.Replace("&", "")
    End Function

    ''' <summary>The export files and packages in the startup folder.</summary>
    Private Shared Function Output() As List(Of String)
        Return Directory.GetFiles(Sample.Folder).Select(Function(f) Path.GetFileName(f)).
            Where(Function(n) System.Text.RegularExpressions.Regex.IsMatch(n, "^(S|P|C|PC)\d{8}\.(txt|zip)$")).ToList()
    End Function

    Private Shared Sub ClearOutput()
        For Each n In Output()
            System.IO.File.Delete(Path.Combine(Sample.Folder, n))
        Next
    End Sub

    ''' <summary>An export file's lines with the padding of each field taken off.</summary>
    Private Shared Function Lines(ByVal name As String) As String()
        Return System.IO.File.ReadAllLines(Path.Combine(Sample.Folder, name)).Select(Function(l) String.Join("|", l.Split("|"c).Select(Function(f) f.Trim()))).ToArray()
    End Function

    ''' <summary>The uploads the stand-in service holds for the sample's developer and user.</summary>
    Private Shared Function Stored() As List(Of String)
        Return Directory.GetFiles(Sample.Received, "FileUploadDDP_PMSDEV_STK001_*").ToList()
    End Function

    Private Shared Function LastUpload(ByVal db As String) As Date
        Return Convert.ToDateTime(Sample.Query(Path.Combine(Sample.Folder, db), "select LastUploadDateTime from ExportDetail_AI").Rows(0)(0))
    End Function

End Class
