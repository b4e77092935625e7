Imports System.Reflection
Imports System.Windows.Forms
Imports PmsPatch

''' <summary>What the jobs rest on in the outside libraries' stand-ins: the auto-report setting.</summary>
Public Class LibsTests

    ''' <summary>Save Setting stores the names, and FrmUpload shows them again when next opened.</summary>
    <Fact>
    Public Sub SavedAutoReportSettingComesBackInFrmUpload()
        Sample.Reset()
        Sample.OpenCompany()
        Dim saved = System.IO.Path.Combine(Sample.Folder, "OPERATION", "AutoReport", "SaleReportBillCopyByProductDatewise_Weekly.xml")
        If System.IO.File.Exists(saved) Then System.IO.File.Delete(saved)
        Using form As New FrmUpload
            form.Show()
            form.txtSettingName.Text = " Weekly bill copy "
            form.txtReportName.Text = "SaleReportBillCopyByProductDatewise"
            Dim onLinkClicked = GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance)
            onLinkClicked.Invoke(form.lnkSaveSettings, {New LinkLabelLinkClickedEventArgs(form.lnkSaveSettings.Links(0))})
            form.Close()
        End Using
        Using form As New FrmUpload
            form.Show()
            Assert.Equal("Weekly bill copy", form.txtSettingName.Text)
            Assert.Equal("SaleReportBillCopyByProductDatewise", form.txtReportName.Text)
            form.Close()
        End Using
    End Sub

End Class
