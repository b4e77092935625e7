Imports System.Windows.Forms

''' <summary>The program's own forms: the company picker opening the main window, the period dialog, the grid picker.</summary>
Public Class FormsTests

    ''' <summary>
    ''' Job: the picker CompFilesSh lists the companies of master; Enter in its grid sets FILE, hides the
    ''' picker and (through Form2) brings up MDIForm1 with that company in its caption.
    ''' </summary>
    <Fact>
    Public Sub PickingACompanyOpensTheMainWindow()
        Sample.Reset()
        Dim picker = PmsPatch.My.MyProject.Forms.CompFilesSh
        Dim main As Form = Nothing
        Try
            picker.Show()
            Assert.Equal("Sample Distributors", picker.MSHFlexGrid1.TextMatrix(1, 0))
            Assert.Equal(Sample.Company, picker.MSHFlexGrid1.TextMatrix(1, 2))
            ' Enter comes to the grid as the message loop hands it over, and the grid hands it on
            ' to the picker's open path.
            Dim grid = picker.MSHFlexGrid1
            grid.Focus()
            Assert.True(grid.PreProcessMessage(Message.Create(grid.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)))
            For i = 1 To 100
                Application.DoEvents()
                main = Application.OpenForms.OfType(Of PmsPatch.MDIForm1)().FirstOrDefault()
                If main IsNot Nothing AndAlso main.Visible Then Exit For
                Threading.Thread.Sleep(50)
            Next
            Assert.Equal(Sample.Company, PmsPatch.FILE)
            Assert.False(picker.Visible)
            Assert.Contains("Sample Distributors", main.Text)
            Assert.Equal("Reg No: Not Registered", CType(main, PmsPatch.MDIForm1).tssRegNo.Text)
        Finally
            If main IsNot Nothing Then main.Close()
            picker.Close()
        End Try
    End Sub

    ''' <summary>The period dialog shows cdt1 and cdt2; OK stores the dates chosen, Cancel leaves them.</summary>
    <Fact>
    Public Sub PeriodDialogStoresTheDatesOnOkOnly()
        PmsPatch.cdt1 = #10/31/2026#
        PmsPatch.cdt2 = #12/1/2026#
        Dim shown As New List(Of Date)
        Using New Answerer(Function(f)
                               Dim d = CType(f, PmsPatch.Dialog)
                               shown.Add(d.DTPicker1.Value.Date)
                               d.DTPicker1.Value = #11/1/2026#
                               d.DTPicker2.Value = #11/30/2026#
                               Return "OK"
                           End Function,
                           Function(f)
                               CType(f, PmsPatch.Dialog).DTPicker1.Value = #1/1/2026#
                               Return "Cancel"
                           End Function)
            PmsPatch.My.MyProject.Forms.Dialog.ShowDialog()
            Assert.Equal({#10/31/2026#}, shown)
            Assert.Equal(#11/1/2026#, PmsPatch.cdt1)
            Assert.Equal(#11/30/2026#, PmsPatch.cdt2)
            PmsPatch.My.MyProject.Forms.Dialog.ShowDialog()
            Assert.Equal(#11/1/2026#, PmsPatch.cdt1)
        End Using
    End Sub

    ''' <summary>
    ''' The grid picker of the AIOCD export (as clsConvert.OpenTableAIOCD_DtOleDbAll calls it): Space
    ''' ticks the current row (column 1 = 1) and Enter accepts (cbCheckReject checked); the ticks stay
    ''' readable once the picker has closed.
    ''' </summary>
    <Fact>
    Public Sub GridPickerTicksRowsAndAccepts()
        Sample.Reset()
        Sample.OpenCompany()
        Dim picker = PmsPatch.My.MyProject.Forms.SK_FrmCusparty
        Using New Answerer(Function(f)
                               Dim g = picker.MSHFlexGrid1
                               g.Row = 2
                               RaiseKey(g, "OnKeyDown", New KeyEventArgs(Keys.Space))
                               RaiseKey(g, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
                               Return "x"
                           End Function)
            PmsPatch.Sk_LoadCusparty("select pname,pcode from party where accounttype=2 order by pname", 0, "COMPANY NAME,NO ", "4500,1000", "1,1", 1, PmsPatch.G_con, 1, "", "", Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, Nothing, 0, Nothing, Nothing, Nothing, 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", False, 0, "1:N", "1", "0", "NG", "OD", "Select The Range")
        End Using
        Dim grid = picker.MSHFlexGrid1
        Assert.True(picker.cbCheckReject.Checked)
        Assert.Equal({"0", "1", "0"}, Enumerable.Range(1, grid.Rows - 1).Select(Function(r) grid.TextMatrix(r, 1)))
    End Sub

    ''' <summary>A key reaching the grid as it does from the keyboard.</summary>
    Private Shared Sub RaiseKey(ByVal grid As Control, ByVal method As String, ByVal e As EventArgs)
        grid.GetType().GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, {e})
    End Sub

End Class
