Imports System.Reflection
Imports System.Windows.Forms
Imports PmsPatch

''' <summary>
''' The upload to the AIOCD service (FileUploadDDP), answered by the stand-in service: through
''' clsConvert.uploadFile and through the Upload File tab of FrmUpload.
''' </summary>
Public Class UploadTests

    <Fact>
    Public Sub UploadFileSendsTheZipAndReturnsOK()
        Sample.Reset()
        Sample.OpenCompany()
        Sample.EnsureService()
        Dim zip = MakeZip()
        Dim before = Stored()
        Assert.Equal("OK", clsConvert.uploadFile(zip, clsConvert.G_DtoleCon))
        Dim arrived = Stored().Except(before).ToList()
        Assert.Single(arrived)
        Assert.Equal(System.IO.File.ReadAllBytes(zip), System.IO.File.ReadAllBytes(arrived(0)))
    End Sub

    <Fact>
    Public Sub UploadFileWithAWrongPasswordReturnsTheFaultText()
        Sample.Reset()
        Sample.Execute(Path.Combine(Sample.Folder, "pms01.mdb"), "update ExportDetail_AI set PasswordEX = @p0", "wrong")
        Sample.OpenCompany()
        Sample.EnsureService()
        Dim before = Stored()
        Assert.Equal("Invalid Developer ID, User ID or Password.", clsConvert.uploadFile(MakeZip(), clsConvert.G_DtoleCon))
        Assert.Empty(Stored().Except(before))
    End Sub

    <Fact>
    Public Sub UploadFileTabSendsThePickedFile()
        Sample.Reset()
        Sample.OpenCompany()
        Sample.EnsureService()
        Dim zip = MakeZip()
        Dim form As New FrmUpload()
        form.Show()
        Application.DoEvents()
        form.TabControl1.SelectedTab = form.TabPage1
        Application.DoEvents()
        Dim messages As New List(Of String)
        Dim before = Stored()
        ' With no file picked yet, the empty path shows its error and nothing is sent.
        Dim noFile As New List(Of String)
        Using New Sample.Answerer(Function(m) Box(m, noFile))
            Sample.Click(form, "Upload File")
        End Using
        Assert.Single(noFile)
        Using New Sample.Answerer(Function(dialog) PickFile(form.OFD, zip))
            Sample.Click(form, "...")
        End Using
        Assert.Equal(zip, form.TextBox4.Text)
        Using New Sample.Answerer(Function(m) Box(m, messages))
            Sample.Click(form, "Upload File")
        End Using
        Dim arrived = Stored().Except(before).ToList()
        Assert.Single(arrived)
        Assert.Equal(System.IO.File.ReadAllBytes(zip), System.IO.File.ReadAllBytes(arrived(0)))

        ' With a wrong password the service's fault text shows and nothing is stored.
        form.TextBox3.Text = "wrong"
        Using New Sample.Answerer(Function(m) Box(m, messages))
            Sample.Click(form, "Upload File")
        End Using
        Assert.Equal({"File Uploaded Successfully.!", "Invalid Developer ID, User ID or Password."}, messages)
        Assert.Single(Stored().Except(before))
        form.Close()
    End Sub

    ''' <summary>A small zip of a text file in the startup folder, the way the jobs upload one.</summary>
    Private Shared Function MakeZip() As String
        Dim text = Path.Combine(Sample.Folder, "S01112026.txt")
        System.IO.File.WriteAllText(text, "SALE|101|Alphacet 500 Tab|10" & vbCrLf)
        Dim zip = Path.Combine(Sample.Folder, "upload-test.zip")
        System.IO.File.Delete(zip)
        Using z As New Ionic.Zip.ZipFile(zip)
            z.AddFile(text, "")
            z.Save()
        End Using
        Return zip
    End Function

    ''' <summary>The uploads the stand-in service holds for the sample's developer and user.</summary>
    Private Shared Function Stored() As List(Of String)
        Return Directory.GetFiles(Sample.Received, "FileUploadDDP_PMSDEV_STK001_*").ToList()
    End Function

    ''' <summary>Types the file's path into the open file dialog (Mono's own dialog) and opens it.</summary>
    Private Shared Function PickFile(ByVal dialog As FileDialog, ByVal file As String) As String
        Dim box = CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), ComboBox)
        box.Text = file
        Return "Open"
    End Function

End Class
