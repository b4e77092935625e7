Imports System.Reflection
Imports System.Windows.Forms
Imports PmsPatch

''' <summary>What the jobs rest on in the outside libraries' stand-ins: the company grid and the auto-report setting.</summary>
Public Class LibsTests

    ''' <summary>Job 1: Enter in CompFilesSh's company grid opens the company of the current row.</summary>
    <Fact>
    Public Sub EnterInTheCompanyGridOpensThePickedCompany()
        Sample.Reset()
        Dim before = Application.OpenForms.Cast(Of Form).ToList()
        Dim picker As New CompFilesSh
        Try
            picker.Show()
            Application.DoEvents()
            Dim grid = picker.MSHFlexGrid1
            ' Load fills the grid from master and puts the cursor on the first company.
            Assert.Equal(1, grid.Row)
            Dim picked = grid.TextMatrix(grid.Row, 2)
            Assert.Equal(Sample.Company, picked)
            grid.Focus()
            ' The key comes to the grid as the message loop hands it over.
            Dim enterKey = Message.Create(grid.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)
            Assert.True(grid.PreProcessMessage(enterKey))
            Dim until = Date.Now.AddSeconds(20)
            Do Until Application.OpenForms.OfType(Of MDIForm1)().Any(Function(f) f.Visible) OrElse Date.Now > until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Assert.Equal(picked, PmsPatch.FILE)
            Assert.False(picker.Visible)
            Assert.Contains(Application.OpenForms.Cast(Of Form)(), Function(f) TypeOf f Is MDIForm1 AndAlso f.Visible)
        Finally
            ' Disposed, not closed: MDIForm1's FormClosed would drop the shared connections.
            For Each f In Application.OpenForms.Cast(Of Form).ToList()
                If Not before.Contains(f) Then f.Dispose()
            Next
            picker.Dispose()
        End Try
    End Sub

    ''' <summary>Job 8: Save Setting stores the names, and FrmUpload shows them again when next opened.</summary>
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
