Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports PmsPatch

''' <summary>
''' The program's own parts the jobs rest on: Module1 (checkColumnNamePresent, LoadPatch) and the
''' New Patch entry (RunIMS_AIOCD, pmsLoadIMS_AIOCD).
''' </summary>
Public Class OwnTests

    ''' <summary>
    ''' Jobs 2 and 6: an ExportDetail_AI of an older database gets the columns the program reads
    ''' and writes (its row kept), ExportDetail_AI_WithCompanyDetail is made; a current one is left
    ''' as it is.
    ''' </summary>
    <Fact>
    Public Sub CheckColumnNamePresentBringsAnOlderExportDetailUpToDate()
        Sample.Reset()
        Dim db = Path.Combine(Sample.Folder, "pms01.mdb")
        Execute(db, "drop table ExportDetail_AI; drop table ExportDetail_AI_WithCompanyDetail;" &
                "create table ExportDetail_AI(DeveloperID TEXT, UserIDEX TEXT, PasswordEX TEXT, stockistscode TEXT);" &
                "insert into ExportDetail_AI values('PMSDEV', 'STK001', 'secret', 'MH1234');")
        Sample.OpenCompany()

        ' As FrmUpload calls it, with the open company connection's string.
        Module1.checkColumnNamePresent(clsConvert.G_DtoleCon.ConnectionString)

        Dim settings = Query(db, "select * from ExportDetail_AI")
        Assert.Equal({"DeveloperID", "UserIDEX", "PasswordEX", "stockistscode", "AutoUploadFrequency", "CompanyCodes", "LastUploadDateTime", "IMSHostName", "Vendor", "DataListOfVendor", "SaleUrl", "PurchaseUrl", "StockUrl", "ExportType"},
                     settings.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal({"PMSDEV", "STK001", "secret", "MH1234"}, settings.Rows(0).ItemArray.Take(4).Select(Function(v) v.ToString()).ToArray())
        Assert.Equal({"CompanyCode", "PinCodeData", "CompanyData", "StockData", "SalesData"},
                     Query(db, "select * from ExportDetail_AI_WithCompanyDetail").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())

        Dim current = Schema(db)
        Module1.checkColumnNamePresent(clsConvert.G_DtoleCon.ConnectionString)
        Assert.Equal(current, Schema(db))
    End Sub

    ''' <summary>
    ''' From the menu: Import > New Patch with no licence shows the registration
    ''' message on the main window.
    ''' </summary>
    <Fact>
    Public Sub NewPatchWithoutLicenceSaysTheRegistrationNumberIsNotFound()
        Sample.Reset()
        Sample.OpenCompany()
        Dim main As New MDIForm1
        main.Show()
        Application.DoEvents()
        Dim messages As New List(Of String)
        Using New Sample.Answerer(Function(box) Sample.Box(box, messages))
            main.NewPatchToolStripMenuItem.PerformClick()
        End Using
        main.Hide()
        Assert.Equal({"Registration No (License No) Not Found For Your Firm Sample Distributors." & vbCrLf & "Please Register Firm Then Use This Utility."}, messages)
    End Sub

    ''' <summary>
    ''' The command line "&lt;folder&gt;\pms01|PMS|&lt;password&gt;" runs the
    ''' patch on the PmsArAi companion unattended; with no licence the program ends by itself,
    ''' writes no export file, and its log shows it stopped at the registration check.
    ''' </summary>
    <Fact>
    Public Sub CommandLineRunWithoutLicenceEndsByItselfWithoutExport()
        ' The program lower-cases the path it is given and turns every "pms" in it into "PmsArAi",
        ' so the folder's name is lower case without "pms". The companion it runs on is always an
        ' .accdb, so the folder is an accdb one.
        Dim folder = Path.Combine(Path.GetTempPath(), "ownunattendedrun")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Sample.Run("bash", """" & Path.Combine(Sample.Root, "data", "make-sample.sh") & """ """ & folder & """ accdb")
        Dim bin = Path.Combine(Sample.Root, "src/bin/Debug/net48")
        For Each f In Directory.GetFiles(bin)
            System.IO.File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        Dim env As New Dictionary(Of String, String) From {{"MONO_IOMAP", "all"}, {"LANG", "en_GB.UTF-8"}}

        Sample.Run("mono", """" & Path.Combine(folder, "PmsPatch.exe") & """ """ & folder & "\pms01|PMS|x""", env, 60000)

        Assert.Empty(Directory.GetFiles(folder, "*.zip"))
        Assert.Empty(Directory.GetFiles(folder, "S*.txt"))
        Dim log = System.IO.File.ReadAllText(Path.Combine(folder, "OPERATION", "PMSPATCH", "PmsPatchLog.txt"))
        Assert.Contains("Registration No (License No) Not Found For Your Firm Sample Distributors.", log)
        Assert.DoesNotContain("OpenTableAIOCD_DtOleDbAll", log)
        Directory.Delete(folder, True)
    End Sub

    Private Shared Function Schema(ByVal db As String) As String
        Return String.Join(vbLf, Query(db, "select sql from sqlite_master order by name").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
    End Function


End Class
