''' <summary>
''' The grid picker that Sk_ModCusparty.Sk_LoadCusparty fills and shows modally. Column 1 of a
''' grid holds each row's tick (1 or 0), column 0 its picture. Accept ticks cbCheckReject, which
''' the callers read as "go on"; Reject (or Esc) leaves it clear.
''' </summary>
Friend Class SK_FrmCusparty
    Inherits System.Windows.Forms.Form

    ''' <summary>What the user has typed in the grid to find a row.</summary>
    Private SearchText As String = ""

    ''' <summary>The pictures of a row's tick: a box (multi-select grids) or an option (single-select grids), clear or ticked.</summary>
    Private Shared Function TickImage(ByVal radio As Boolean, ByVal state As ButtonState) As Image
        Dim b As New Bitmap(13, 13)
        Using g = Graphics.FromImage(b)
            If radio Then
                ControlPaint.DrawRadioButton(g, 0, 0, 13, 13, state)
            Else
                ControlPaint.DrawCheckBox(g, 0, 0, 13, 13, state)
            End If
        End Using
        Return b
    End Function

    ''' <summary>
    ''' Space ticks or clears the current row (single-select: picks it), F3 ticks every row
    ''' (Ctrl+F3 clears them, Shift+F3 turns each over), F2 ticks the rows between the first and
    ''' the last ticked one. The routine takes VB6's Shift mask: 1 Shift, 2 Ctrl, 4 Alt.
    ''' </summary>
    Private Sub MSHFlexGrid_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As KeyEventArgs) Handles MSHFlexGrid1.KeyDown, MSHFlexGrid2.KeyDown, MSHFlexGrid3.KeyDown, MSHFlexGrid4.KeyDown
        Select Case eventArgs.KeyCode
            Case Keys.Space, Keys.F2, Keys.F3
                SK_CuspartyMultiSelection(Me, eventArgs.KeyCode, eventSender, CInt(eventArgs.Modifiers) \ &H10000)
                ShowGridAction(eventSender)
                eventArgs.Handled = True
        End Select
    End Sub

    ''' <summary>A double-click ticks the current row as Space does.</summary>
    Private Sub MSHFlexGrid_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MSHFlexGrid1.DblClick, MSHFlexGrid2.DblClick, MSHFlexGrid3.DblClick, MSHFlexGrid4.DblClick
        SK_CuspartyMultiSelection(Me, Keys.Space, eventSender, 0)
        ShowGridAction(eventSender)
    End Sub

    ''' <summary>
    ''' Enter accepts. Other characters typed (Backspace takes the last back; Space ticks, see
    ''' above) move to the first row whose cell in the current column starts with them.
    ''' </summary>
    Private Sub MSHFlexGrid_KeyPressEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxMSHierarchicalFlexGridLib.DMSHFlexGridEvents_KeyPressEvent) Handles MSHFlexGrid1.KeyPressEvent, MSHFlexGrid2.KeyPressEvent, MSHFlexGrid3.KeyPressEvent, MSHFlexGrid4.KeyPressEvent
        If eventArgs.keyAscii = 13 Then
            cmdAccept.PerformClick()
        ElseIf eventArgs.keyAscii = 8 And SearchText <> "" Then
            SearchText = SearchText.Substring(0, SearchText.Length - 1)
            SK_ResetCuspartygridtext(eventSender, SearchText)
        ElseIf eventArgs.keyAscii > 32 Then
            SearchText = SearchText & ChrW(eventArgs.keyAscii)
            SK_ResetCuspartygridtext(eventSender, SearchText)
        End If
    End Sub

    ''' <summary>
    ''' Entering a grid starts a new search. Grids 2 to 4 are refilled from their query
    ''' (LblGridN.Tag) narrowed to the rows ticked in the grid before, when LblGridN.Text links
    ''' their columns ("target=source").
    ''' </summary>
    Private Sub MSHFlexGrid_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MSHFlexGrid1.Enter, MSHFlexGrid2.Enter, MSHFlexGrid3.Enter, MSHFlexGrid4.Enter
        SearchText = ""
        If eventSender Is MSHFlexGrid2 Then SK_ResetGridFerSelection(MSHFlexGrid1, MSHFlexGrid2, LblGrid2)
        If eventSender Is MSHFlexGrid3 Then SK_ResetGridFerSelection(MSHFlexGrid2, MSHFlexGrid3, LblGrid3)
        If eventSender Is MSHFlexGrid4 Then SK_ResetGridFerSelection(MSHFlexGrid3, MSHFlexGrid4, LblGrid4)
    End Sub

    ''' <summary>Shows the count or totals of a grid's ticked rows in lblShowStatus, as its GridNAction/Col/Show say.</summary>
    Private Sub ShowGridAction(ByVal grid As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
        If grid Is MSHFlexGrid1 Then AS_ShowGridAction_220511(grid, Grid1Action.Text, Grid1Col.Text, Grid1Show.Text)
        If grid Is MSHFlexGrid2 Then AS_ShowGridAction_220511(grid, Grid2Action.Text, Grid2Col.Text, Grid2Show.Text)
        If grid Is MSHFlexGrid3 Then AS_ShowGridAction_220511(grid, Grid3Action.Text, Grid3Col.Text, Grid3Show.Text)
        If grid Is MSHFlexGrid4 Then AS_ShowGridAction_220511(grid, Grid4Action.Text, Grid4Col.Text, Grid4Show.Text)
    End Sub

    Private Sub cmdAccept_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAccept.Click
        cbCheckReject.Checked = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
