Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports PmsPatch

''' <summary>
''' Upload File And Settings (FrmUpload), tab Settings: Update Settings on the sample company.
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' On a reset sample, Update Settings must write the same account and choices to both
    ''' databases, write the Auto Report switch file, and show all of it again when the window is
    ''' opened anew.
    ''' </summary>
    <Fact>
    Public Sub UpdateSettingsSavesTheSettingsAndTheWindowShowsThemAgain()
        Sample.Reset()
        Sample.OpenCompany()
        ' With the switch file gone, its presence later can only come from this save with Auto
        ' Report ticked.
        System.IO.File.Delete(SettingsFile)
        Dim form = OpenWindow()
        Dim messages As New List(Of String)
        form.TextBox1.Text = "DEV9"
        form.TextBox2.Text = "USR9"
        form.TextBox3.Text = "pw9"
        form.TextBox5.Text = "STK9"
        ' Fortnightly is stored as AutoUploadFrequency "6", as the check below expects.
        form.optFortnightly.Checked = True
        ' Vendor index 1 is saved as "1", and checked items 0 and 2 are saved as DataListOfVendor
        ' "1,3", one-based.
        form.cbVendorName.SelectedIndex = 1
        form.clbDataAccordingVendor.SetItemChecked(0, True)
        form.clbDataAccordingVendor.SetItemChecked(2, True)
        form.rdbCompanyWise.Checked = True
        Dim grid = form.dgvCompanyList
        Assert.True(grid.Rows.Count >= 2, "the sample lists fewer than two companies")
        ' Every column but 1 and 2 is cleared, so only the ticks set next count; column 2 holds
        ' the company code read below.
        For i = 0 To grid.Rows.Count - 1
            For c = 0 To 6
                If c <> 1 AndAlso c <> 2 Then grid(c, i).Value = False
            Next
        Next
        ' First company: pin code and stock data; second: customer and sales data.
        grid(0, 0).Value = True : grid(3, 0).Value = True : grid(5, 0).Value = True
        ' Column 0 picks the company, and columns 3 to 6 are PinCodeData, CompanyData, StockData
        ' and SalesData: row 0 ticks 3 and 5 and gives "1,0,1,0", row 1 ticks 4 and 6 and gives
        ' "0,1,0,1".
        grid(0, 1).Value = True : grid(4, 1).Value = True : grid(6, 1).Value = True
        Dim code1 = CLng(grid(2, 0).Value), code2 = CLng(grid(2, 1).Value)
        form.Cb_AutoReport.Checked = True
        ' Box puts the first message box's text into messages, so the empty list below means the
        ' save raised none.
        Using New Sample.Answerer(Function(m) Box(m, messages))
            Sample.Click(form, "Update Settings")
        End Using
        Assert.Empty(messages)

        ' The four account fields and the frequency and vendor choices must match in the company
        ' database and in the PmsArAi companion.
        For Each database In {CompanyDb, CompanionDb}
            Dim saved = Query(database, "select * from ExportDetail_AI")
            Assert.Equal(1, saved.Rows.Count)
            Dim r = saved.Rows(0)
            Assert.Equal({"DEV9", "USR9", "pw9", "STK9", "6", "1", "1,3"},
                         {r("DeveloperID"), r("UserIDEX"), r("PasswordEX"), r("stockistscode"), r("AutoUploadFrequency"), r("Vendor"), r("DataListOfVendor")}.Select(Function(v) v.ToString()).ToArray())
        Next
        ' ExportType is checked in the company database only; with Company Wise picked it is 1.
        Assert.Equal("1", Query(CompanyDb, "select ExportType from ExportDetail_AI").Rows(0)(0).ToString())
        Assert.Equal({"1"}, Query(CompanyDb, "select fieldvalue1 from parameter2 where fieldname1='IMSAIOCDACTIVE'").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray())
        Dim companies = Query(CompanyDb, "select CompanyCode,PinCodeData,CompanyData,StockData,SalesData from ExportDetail_AI_WithCompanyDetail order by CompanyCode")
        ' Both sides are sorted by numeric company code, so the grid's row order does not matter.
        Assert.Equal({code1 & ":1,0,1,0", code2 & ":0,1,0,1"}.OrderBy(Function(s) CLng(s.Split(":"c)(0))).ToArray(),
                     companies.Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1) & "," & r(2) & "," & r(3) & "," & r(4)).ToArray())
        Dim settings = System.IO.File.ReadAllLines(SettingsFile)
        ' With Auto Report ticked the file holds exactly these two lines, the second carrying
        ' today's date as dd/MM/yyyy.
        Assert.Equal({"AutoReport=Weekly", "ReportDate=" & Date.Today.ToString("dd/MM/yyyy")}, settings)

        ' Close disposes the form, so the new window has to read everything back from what was
        ' saved.
        Sample.Click(form, "Close")
        Assert.True(form.IsDisposed)
        form = OpenWindow()
        Assert.Equal({"DEV9", "USR9", "pw9", "STK9"}, {form.TextBox1.Text, form.TextBox2.Text, form.TextBox3.Text, form.TextBox5.Text})
        Assert.True(form.optFortnightly.Checked)
        Assert.Equal(1, form.cbVendorName.SelectedIndex)
        Assert.Equal({0, 2}, form.clbDataAccordingVendor.CheckedIndices.Cast(Of Integer).ToArray())
        Assert.True(form.rdbCompanyWise.Checked)
        Assert.True(form.Cb_AutoReport.Checked)
        grid = form.dgvCompanyList
        ' The companies ticked in column 0 are rebuilt in the same "code:flags" form as above, in
        ' the same order.
        Dim shown = Enumerable.Range(0, grid.Rows.Count).Where(Function(i) CBool(grid(0, i).Value)).
            Select(Function(i) grid(2, i).Value & ":" & String.Join(",", {3, 4, 5, 6}.Select(Function(c) If(CBool(grid(c, i).Value), "1", "0")))).OrderBy(Function(s) CLng(s.Split(":"c)(0))).ToArray()
        Assert.Equal({code1 & ":1,0,1,0", code2 & ":0,1,0,1"}.OrderBy(Function(s) CLng(s.Split(":"c)(0))).ToArray(), shown)

        ' Saved again without Auto Report, the switch file goes.
        form.Cb_AutoReport.Checked = False
        ' Saving with Auto Report unticked has to remove the switch file.
        Using New Sample.Answerer(Function(m) Box(m, messages))
            Sample.Click(form, "Update Settings")
        End Using
        Assert.Empty(messages)
        Assert.False(System.IO.File.Exists(SettingsFile))
        Sample.Click(form, "Close")
    End Sub

    ''' <summary>
    ''' An empty Developer ID, and then Quarterly and Half Yearly, each show a message and save
    ''' nothing.
    ''' </summary>
    <Fact>
    Public Sub UpdateSettingsSavesNothingWithoutDeveloperIdOrForQuarterlyAndHalfYearly()
        Sample.Reset()
        Sample.OpenCompany()
        System.IO.File.Delete(SettingsFile)
        Dim before = Snapshot()
        Dim form = OpenWindow()
        Dim messages As New List(Of String)
        form.TextBox1.Text = ""
        form.TextBox2.Text = "USR9"
        form.TextBox3.Text = "pw9"
        form.TextBox5.Text = "STK9"
        form.optWeekly.Checked = True
        form.Cb_AutoReport.Checked = False
        ' There is one answer per click, and each one records its box's text in the order the
        ' boxes come up.
        Using New Sample.Answerer(Function(m) Box(m, messages), Function(m) Box(m, messages), Function(m) Box(m, messages))
            Sample.Click(form, "Update Settings")
            ' Once the Developer ID is filled in, the next two refusals can only come from the
            ' frequency.
            form.TextBox1.Text = "DEV9"
            form.optQuarterly.Checked = True
            Sample.Click(form, "Update Settings")
            form.optHalfYearly.Checked = True
            Sample.Click(form, "Update Settings")
        End Using
        Assert.Equal({"Please Enter The Devloper ID",
                      "Not Available Quarterly and Half Yearly Please Select Other.",
                      "Not Available Quarterly and Half Yearly Please Select Other."}, messages)
        ' An equal snapshot shows that no row in either database changed.
        Assert.Equal(before, Snapshot())
        Assert.False(System.IO.File.Exists(SettingsFile))
        Sample.Click(form, "Close")
    End Sub

    Private Shared ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(Sample.Folder, "OPERATION\AutoReport", "Settings.txt")
        End Get
    End Property

    Private Shared ReadOnly Property CompanyDb As String
        Get
            Return Path.Combine(Sample.Folder, "pms01.mdb")
        End Get
    End Property

    Private Shared ReadOnly Property CompanionDb As String
        Get
            Return Path.Combine(Sample.Folder, "PmsArAi01.accdb")
        End Get
    End Property

    ''' <summary>Opens the window the way MDIForm1 does and shows its Settings tab.</summary>
    Private Shared Function OpenWindow() As FrmUpload
        ' The form is shown, pending events run, then the Settings tab is selected, so the fields
        ' are filled before the test reads them.
        Dim form As New FrmUpload()
        form.StartPosition = FormStartPosition.CenterParent
        form.Show()
        Application.DoEvents()
        form.TabControl1.SelectedTab = form.TabPage2
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Every row of the three company tables and of the companion's ExportDetail_AI, prefixed by
    ''' its table ("ArAi" for the companion), with values joined by "|", so any changed value or row
    ''' changes the string.
    ''' </summary>
    Private Shared Function Snapshot() As String
        Dim parts As New List(Of String)
        For Each t In {"ExportDetail_AI", "parameter2", "ExportDetail_AI_WithCompanyDetail"}
            For Each r As DataRow In Query(CompanyDb, "select * from " & t).Rows
                parts.Add(t & ":" & String.Join("|", r.ItemArray))
            Next
        Next
        For Each r As DataRow In Query(CompanionDb, "select * from ExportDetail_AI").Rows
            parts.Add("ArAi:" & String.Join("|", r.ItemArray))
        Next
        Return String.Join(vbLf, parts)
    End Function

End Class
