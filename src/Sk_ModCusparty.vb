''' <summary>
''' Runs a modal range-selection dialog, SK_FrmCusparty, with up to four flex grids. Column 0 of
''' each grid holds a selection picture, column 1 a hidden 0/1 flag, and the data starts at column
''' 2. Sk_LoadCusparty builds the grids through Sk_PrepareCuspartyGrid, can restore saved flags from
''' the Cusparty table before showing the form, and writes them back after the dialog closes. The
''' other routines act on the same form's grids: keyboard selection, prefix search, refiltering one
''' grid from another, and counts or totals of flagged rows. All shared state lives in the form's
''' controls.
''' </summary>
Module Sk_ModCusparty

    ''' <summary>
    ''' Each grid is described by a parallel group of parameters: source string, source type,
    ''' headers, widths, alignments, selection type and connection. A grid is built and shown only
    ''' when its selection type is above zero. The function returns no value; its work is to
    ''' configure SK_FrmCusparty, show it modally and save defaults afterwards. Runtime errors jump
    ''' to the handler at the end, which logs them and then either retries or continues.
    ''' </summary>
    Public Function Sk_LoadCusparty(ByVal P_RSql1 As Object, ByVal P_SqlType1 As Integer, ByVal P_Header1 As Object, ByVal P_ColWidth1 As Object, ByVal P_Align1 As Object, ByVal P_SelType1 As Integer, ByVal P_Cnn1 As ADODB.Connection, _
                                    Optional ByVal P_AutoResize As Integer = 0, Optional ByVal P_Txthead As String = "", Optional ByVal P_ChkBoxCap As String = "", Optional ByVal P_RSql2 As Object = Nothing, Optional ByVal P_SqlType2 As Integer = 0, Optional ByVal P_Header2 As Object = Nothing, _
                                    Optional ByVal P_ColWidth2 As Object = Nothing, Optional ByVal P_Align2 As Object = Nothing, Optional ByVal P_SelType2 As Integer = 0, Optional ByVal P_Cnn2 As ADODB.Connection = Nothing, _
                                    Optional ByVal P_RSql3 As Object = Nothing, Optional ByVal P_SqlType3 As Integer = 0, Optional ByVal P_Header3 As Object = Nothing, _
                                    Optional ByVal P_ColWidth3 As Object = Nothing, Optional ByVal P_Align3 As Object = Nothing, Optional ByVal P_SelType3 As Integer = 0, Optional ByVal P_Cnn3 As ADODB.Connection = Nothing, _
                                    Optional ByVal P_RSql4 As Object = Nothing, Optional ByVal P_SqlType4 As Integer = 0, Optional ByVal P_Header4 As Object = Nothing, _
                                    Optional ByVal P_ColWidth4 As Object = Nothing, Optional ByVal P_Align4 As Object = Nothing, Optional ByVal P_SelType4 As Integer = 0, Optional ByVal P_Cnn4 As ADODB.Connection = Nothing, _
                                    Optional ByVal P_ReportName As String = "", Optional ByVal P_CuspartyNo As Integer = 0, Optional ByVal P_GetGrid1Def As Integer = 0, Optional ByVal P_GetGrid2Def As Integer = 0, Optional ByVal P_GetGrid3Def As Integer = 0, Optional ByVal P_GetGrid4Def As Integer = 0, Optional ByVal P_GetTextDef As Integer = 0, Optional ByVal P_GetCheckDef As Integer = 0, _
                                    Optional ByVal ShowGird1Act As Boolean = False, Optional ByVal Grid1Action As Int16 = 0, Optional ByVal Grid1ActionColNo As String = "1:N", Optional ByVal ShowGird2Act As Boolean = False, Optional ByVal Grid2Action As Int16 = 0, Optional ByVal Grid2ActionColNo As String = "1:N", Optional ByVal ShowGird3Act As Boolean = False, Optional ByVal Grid3Action As Int16 = 0, Optional ByVal Grid3ActionColNo As String = "1:N", Optional ByVal ShowGird4Act As Boolean = False, Optional ByVal Grid4Action As Int16 = 0, Optional ByVal Grid4ActionColNo As String = "1:N", _
                                    Optional ByVal EditableColFlx As Object = Nothing, Optional ByVal ValidationRequiredFlx As Object = Nothing, Optional ByVal ValidationCriteriaFlx As Object = Nothing, Optional ByVal InputValueValidationCriteriaFlx As Object = Nothing, _
                                    Optional ByVal ReportTitle As String = "Select The Range")
        On Error GoTo Err_Sk_LoadCusparty


        Dim SqlResult As String
        Dim ErrValue As Integer
        Dim Grid1Rec As String, Grid2Rec As String, Grid3Rec As String, Grid4Rec As String
        Dim Grid1strArray() As String, Grid2strArray() As String, Grid3strArray() As String, Grid4strArray() As String
        Dim Grid1RowValue As Integer, Grid2RowValue As Integer, Grid3RowValue As Integer, Grid4RowValue As Integer
        Dim GridCreation As Integer
        Dim ShowGridActionStatus As Boolean
        Dim Rs1 As New ADODB.Recordset, StackList, Framename As String, dErrr


        ' Every caption, text, check state and visibility that a call can set is reset first, so
        ' nothing from an earlier use of the form carries over into this one.
        With SK_FrmCusparty
            .Label1.Text = ReportTitle
            .cbCheckReject.Checked = False
            .Label5.Text = ""
            .lblShowStatus.Text = ""

            .MSHFlexGrid1.Visible = False
            .MSHFlexGrid2.Visible = False
            .MSHFlexGrid3.Visible = False
            .MSHFlexGrid4.Visible = False

            .Label2.Visible = False
            .Text1.Visible = False
            .Text1.Text = ""
            .Check1.Visible = False
            .Check1.Checked = False

            ' The default layout is two by two: grids 1 and 2 sit side by side on top, 193 high,
            ' and grids 3 and 4 sit below them, 117 high. The auto-resize block further down can
            ' override this.
            .MSHFlexGrid1.Size = New Size(265, 193)
            .MSHFlexGrid1.Location = New Point(5, 26)
            .MSHFlexGrid2.Size = New Size(265, 193)
            .MSHFlexGrid2.Location = New Point(273, 26)
            .MSHFlexGrid3.Size = New Size(265, 117)
            .MSHFlexGrid3.Location = New Point(5, 222)
            .MSHFlexGrid4.Size = New Size(265, 117)
            .MSHFlexGrid4.Location = New Point(273, 222)

            ' These four label arrays carry per-grid editing and validation settings, index 0 for
            ' grid 1 through index 3 for grid 4. They are cleared here and refilled only for grids
            ' that are built.
            .lblEditableCol(3).Text = ""
            .lblEditableCol(2).Text = ""
            .lblEditableCol(1).Text = ""
            .lblEditableCol(0).Text = ""

            .lblValidationRequiredFlx(3).Text = ""
            .lblValidationRequiredFlx(2).Text = ""
            .lblValidationRequiredFlx(1).Text = ""
            .lblValidationRequiredFlx(0).Text = ""

            .lblValidationCriteria(3).Text = ""
            .lblValidationCriteria(2).Text = ""
            .lblValidationCriteria(1).Text = ""
            .lblValidationCriteria(0).Text = ""

            .lblInputValidationCriteria(3).Text = ""
            .lblInputValidationCriteria(2).Text = ""
            .lblInputValidationCriteria(1).Text = ""
            .lblInputValidationCriteria(0).Text = ""


            'Grid4..
            If Val(P_SelType4) > 0 Then

                ' For a query source (type 0) the string may be 'sql::text'. The query goes into
                ' LblGrid4.Tag and the text after '::' into LblGrid4.Text, the same Tag/Text pair
                ' that SK_ResetGridFerSelection reads. Any other type passes the string on
                ' unchanged as a comma-separated item list.
                If P_SqlType4 = 0 Then
                    Grid4strArray = Split(P_RSql4, "::")
                    Grid4Rec = Grid4strArray(0)
                    .LblGrid4.Tag = Grid4Rec
                    If UBound(Grid4strArray) >= 1 Then
                        .LblGrid4.Text = Grid4strArray(1)
                    End If
                Else
                    Grid4Rec = P_RSql4
                End If

                ' The return value is the row marked |CURP| in a list source, or 0. The
                ' cursor-placement block below uses it.
                Grid4RowValue = Sk_PrepareCuspartyGrid(.MSHFlexGrid4, Grid4Rec, P_SqlType4, P_Header4, P_ColWidth4, P_Align4, P_SelType4, P_Cnn4, 4)

                ' ErrValue counts the grids that were built, and the layout code below branches on
                ' it. For example, 1 means one grid can take the whole area.
                ErrValue = Val(ErrValue) + 1

                ' Element 3 of each settings array belongs to grid 4. The same arrays are read at
                ' 2, 1 and 0 for grids 3, 2 and 1.
                .lblEditableCol(3).Text = EditableColFlx(3)
                .lblValidationRequiredFlx(3).Text = ValidationRequiredFlx(3)
                .lblValidationCriteria(3).Text = ValidationCriteriaFlx(3)
                .lblInputValidationCriteria(3).Text = InputValueValidationCriteriaFlx(3)
            End If

            'Grid3..
            If Val(P_SelType3) > 0 Then

                ' Same split as for grid 4: the part before '::' goes into LblGrid3.Tag and the
                ' part after it into LblGrid3.Text.
                If P_SqlType3 = 0 Then
                    Grid3strArray = Split(P_RSql3, "::")
                    Grid3Rec = Grid3strArray(0)
                    .LblGrid3.Tag = Grid3Rec
                    If UBound(Grid3strArray) >= 1 Then
                        .LblGrid3.Text = Grid3strArray(1)
                    End If
                Else
                    Grid3Rec = P_RSql3
                End If

                Grid3RowValue = Sk_PrepareCuspartyGrid(.MSHFlexGrid3, Grid3Rec, P_SqlType3, P_Header3, P_ColWidth3, P_Align3, P_SelType3, P_Cnn3, 3)

                ErrValue = Val(ErrValue) + 1

                .lblEditableCol(2).Text = EditableColFlx(2)
                .lblValidationRequiredFlx(2).Text = ValidationRequiredFlx(2)
                .lblValidationCriteria(2).Text = ValidationCriteriaFlx(2)
                .lblInputValidationCriteria(2).Text = InputValueValidationCriteriaFlx(2)
            End If

            'Grid2..
            If Val(P_SelType2) > 0 Then

                If P_SqlType2 = 0 Then
                    Grid2strArray = Split(P_RSql2, "::")
                    Grid2Rec = Grid2strArray(0)
                    .LblGrid2.Tag = Grid2Rec
                    If UBound(Grid2strArray) >= 1 Then
                        .LblGrid2.Text = Grid2strArray(1)
                    End If
                Else
                    Grid2Rec = P_RSql2
                End If

                Grid2RowValue = Sk_PrepareCuspartyGrid(.MSHFlexGrid2, Grid2Rec, P_SqlType2, P_Header2, P_ColWidth2, P_Align2, P_SelType2, P_Cnn2, 2)

                ErrValue = Val(ErrValue) + 1

                .lblEditableCol(1).Text = EditableColFlx(1)
                .lblValidationRequiredFlx(1).Text = ValidationRequiredFlx(1)
                .lblValidationCriteria(1).Text = ValidationCriteriaFlx(1)
                .lblInputValidationCriteria(1).Text = InputValueValidationCriteriaFlx(1)
            End If

            'Grid1..
            If Val(P_SelType1) > 0 Then

                ' Grid 1 is built last, and its settings come from element 0 of each array.
                If P_SqlType1 = 0 Then
                    Grid1strArray = Split(P_RSql1, "::")
                    Grid1Rec = Grid1strArray(0)
                    .LblGrid1.Tag = Grid1Rec
                    If UBound(Grid1strArray) >= 1 Then
                        .LblGrid1.Text = Grid1strArray(1)
                    End If
                Else
                    Grid1Rec = P_RSql1
                End If

                Grid1RowValue = Sk_PrepareCuspartyGrid(.MSHFlexGrid1, Grid1Rec, P_SqlType1, P_Header1, P_ColWidth1, P_Align1, P_SelType1, P_Cnn1, 1)

                ErrValue = Val(ErrValue) + 1

                .lblEditableCol(0).Text = EditableColFlx(0)
                .lblValidationRequiredFlx(0).Text = ValidationRequiredFlx(0)
                .lblValidationCriteria(0).Text = ValidationCriteriaFlx(0)
                .lblInputValidationCriteria(0).Text = InputValueValidationCriteriaFlx(0)
            End If


            ' With auto-resize on and exactly one grid built, that grid gets the full 533 by 313
            ' area. All four grids are moved to the top-left corner, but only the built one is
            ' visible.
            If Val(ErrValue) = 1 And P_AutoResize > 0 Then
                If Val(P_SelType1) > 0 Then
                    .MSHFlexGrid1.Size = New Size(533, 313)
                End If
                .MSHFlexGrid1.Location = New Point(5, 26)
                If Val(P_SelType2) > 0 Then
                    .MSHFlexGrid2.Size = New Size(533, 313)
                End If
                .MSHFlexGrid2.Location = New Point(5, 26)
                If Val(P_SelType3) > 0 Then
                    .MSHFlexGrid3.Size = New Size(533, 313)
                End If
                .MSHFlexGrid3.Location = New Point(5, 26)
                If Val(P_SelType4) > 0 Then
                    .MSHFlexGrid4.Size = New Size(533, 313)
                End If
                .MSHFlexGrid4.Location = New Point(5, 26)
            Else
                ' This block handles two or three built grids. Grids 1 and 2 together become two
                ' tall side-by-side columns; grids 1 and 3 together become two full-width rows.
                ' When grids 1, 2 and 3 are all built, both blocks run and the second one sets
                ' grid 1's final size.
                If Val(ErrValue) <= 3 And P_AutoResize > 0 Then
                    If P_SelType1 > 0 And P_SelType2 > 0 Then
                        .MSHFlexGrid1.Size = New Size(265, 313)
                        .MSHFlexGrid1.Location = New Point(5, 26)
                        .MSHFlexGrid2.Size = New Size(265, 313)
                        .MSHFlexGrid2.Location = New Point(273, 26)
                    End If
                    If P_SelType1 > 0 And P_SelType3 > 0 Then
                        .MSHFlexGrid1.Size = New Size(533, 193)
                        .MSHFlexGrid1.Location = New Point(5, 26)
                        .MSHFlexGrid3.Size = New Size(533, 117)
                        .MSHFlexGrid3.Location = New Point(5, 222)
                    End If
                End If
            End If

            ' The current cell of each built grid goes to its |CURP| row if the list had one,
            ' otherwise to row 1. In both cases it lands in column 2, the first data column.
            If P_SelType4 > 0 Then
                If Val(Grid4RowValue) > 0 Then
                    .MSHFlexGrid4.Row = Val(Grid4RowValue)
                    .MSHFlexGrid4.Col = 2
                Else
                    .MSHFlexGrid4.Row = 1
                    .MSHFlexGrid4.Col = 2
                End If
            End If

            If P_SelType3 > 0 Then
                If Val(Grid3RowValue) > 0 Then
                    .MSHFlexGrid3.Row = Val(Grid3RowValue)
                    .MSHFlexGrid3.Col = 2
                Else
                    .MSHFlexGrid3.Row = 1
                    .MSHFlexGrid3.Col = 2
                End If
            End If

            If P_SelType2 > 0 Then
                If Val(Grid2RowValue) > 0 Then
                    .MSHFlexGrid2.Row = Val(Grid2RowValue)
                    .MSHFlexGrid2.Col = 2
                Else
                    .MSHFlexGrid2.Row = 1
                    .MSHFlexGrid2.Col = 2
                End If
            End If


            If P_SelType1 > 0 Then
                If Val(Grid1RowValue) > 0 Then
                    .MSHFlexGrid1.Row = Val(Grid1RowValue)
                    .MSHFlexGrid1.Col = 2
                Else
                    .MSHFlexGrid1.Row = 1
                    .MSHFlexGrid1.Col = 2
                End If
            End If

            ' The checkbox and the text box with its label appear only when a non-blank caption is
            ' supplied. Whitespace-only captions keep them hidden.
            If P_ChkBoxCap.Trim <> "" Then
                .Check1.Text = P_ChkBoxCap
                .Check1.Visible = True
            End If

            If P_Txthead.Trim <> "" Then
                .Label2.Text = P_Txthead
                .Label2.Visible = True
                .Text1.Visible = True
            End If

            ' Any non-zero default flag makes the call load saved selections now and save them
            ' again after the dialog closes. Example: P_GetGrid1Def = 1 and P_GetTextDef = 1 sum
            ' to 2, so both steps run. Loading has to follow grid construction because it writes
            ' flags into rows that must already exist.
            GridCreation = P_GetGrid1Def + P_GetGrid2Def + P_GetGrid3Def + P_GetGrid4Def + P_GetTextDef + P_GetCheckDef
            If Val(GridCreation) > 0 Then
                ' The selection types are passed along so that restored rows get the picture
                ' matching their grid's type.
                Call Sk_GetCuspartyDefault(P_ReportName, P_CuspartyNo, P_GetGrid1Def, P_GetGrid2Def, P_GetGrid3Def, P_GetGrid4Def, P_GetTextDef, P_GetCheckDef, P_SelType1, P_SelType2, P_SelType3, P_SelType4)
            End If


            If ShowGridActionStatus Then
                .LblShowAction.Text = "YES"
            Else
                .LblShowAction.Text = "NO"
            End If
            ' The action settings are stored as text in the form's controls: action number,
            ' 'column:format' list and a 'Y'/'N' show flag. 'Y' is the status
            ' AS_ShowGridAction_220511 checks.
            .Grid1Action.Text = Grid1Action
            .Grid1Col.Text = Grid1ActionColNo
            If ShowGird1Act Then .Grid1Show.Text = "Y" Else .Grid1Show.Text = "N"

            .Grid2Action.Text = Grid2Action
            .Grid2Col.Text = Grid2ActionColNo
            If ShowGird2Act Then .Grid2Show.Text = "Y" Else .Grid2Show.Text = "N"

            .Grid3Action.Text = Grid3Action
            .Grid3Col.Text = Grid3ActionColNo
            If ShowGird3Act Then .Grid3Show.Text = "Y" Else .Grid3Show.Text = "N"

            .Grid4Action.Text = Grid4Action
            .Grid4Col.Text = Grid4ActionColNo
            If ShowGird4Act Then .Grid4Show.Text = "Y" Else .Grid4Show.Text = "N"


            ' A parameter2 row named CUSPARTYGRIDLINE whose FIELDVALUE1 is 1 ticks Check2 and
            ' switches all four grids to flat silver grid lines. With no such row, or any other
            ' value, the grids keep their own line settings.
            SqlResult = "SELECT FIELDVALUE1 from  parameter2 where ucase(fieldname1)='CUSPARTYGRIDLINE'"
            ' A static cursor is used so that RecordCount holds a usable count for the test below.
            Rs1.Open(SqlResult, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            If Rs1.RecordCount > 0 Then
                If Rs1.Fields("fieldvalue1").Value = 1 Then
                    .Check2.Checked = True

                    .MSHFlexGrid1.GridColor = System.Drawing.Color.Silver
                    .MSHFlexGrid1.GridColorFixed = System.Drawing.Color.Silver
                    .MSHFlexGrid1.GridLines = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat
                    .MSHFlexGrid1.GridLinesFixed = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat

                    .MSHFlexGrid2.GridColor = System.Drawing.Color.Silver
                    .MSHFlexGrid2.GridColorFixed = System.Drawing.Color.Silver
                    .MSHFlexGrid2.GridLines = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat
                    .MSHFlexGrid2.GridLinesFixed = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat

                    .MSHFlexGrid3.GridColor = System.Drawing.Color.Silver
                    .MSHFlexGrid3.GridColorFixed = System.Drawing.Color.Silver
                    .MSHFlexGrid3.GridLines = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat
                    .MSHFlexGrid3.GridLinesFixed = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat

                    .MSHFlexGrid4.GridColor = System.Drawing.Color.Silver
                    .MSHFlexGrid4.GridColorFixed = System.Drawing.Color.Silver
                    .MSHFlexGrid4.GridLines = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat
                    .MSHFlexGrid4.GridLinesFixed = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat

                End If
            End If
            If Rs1 IsNot Nothing Then
                Rs1.Close()
            End If
            ' ShowDialog blocks until the user closes the form, so the save below records whatever
            ' selections the user left.
            .ShowDialog()
            If Val(GridCreation) > 0 Then
                Call Sk_SaveCuspartyDefault(P_ReportName, P_CuspartyNo, P_GetGrid1Def, P_GetGrid2Def, P_GetGrid3Def, P_GetGrid4Def)
            End If

        End With
        ShowGridActionStatus = Nothing
        GridCreation = Nothing
        SqlResult = Nothing
        Grid1Rec = Nothing
        Grid1strArray = Nothing
        Grid1RowValue = Nothing
        Grid2Rec = Nothing
        Grid2strArray = Nothing
        Grid2RowValue = Nothing
        Grid3Rec = Nothing
        Grid3strArray = Nothing
        Grid3RowValue = Nothing
        Grid4Rec = Nothing
        Grid4strArray = Nothing
        Grid4RowValue = Nothing
        ErrValue = Nothing
        Rs1 = Nothing
        Exit Function

' The log entry is built from the exception: the last 9 characters of the stack-trace text, then
' the method name of every frame, one per line.
Err_Sk_LoadCusparty:
        dErrr = New System.Diagnostics.StackTrace(Err.GetException, True)
        StackList = Right(dErrr.ToString, 9)
        Framename = ""
        For Each Frame As System.Diagnostics.StackFrame In dErrr.GetFrames
            Framename = Framename & Frame.GetMethod.Name & vbNewLine
        Next
        ' Errors whose message mentions a lock or a failed update are logged; after a two-second
        ' pause Resume re-runs the same statement, repeating for as long as the error recurs.
        ' Other errors are logged once and execution continues at the statement after the failing
        ' one. Both paths append to the same file under the application's startup folder.
        If Err.Description.Contains("currently locked") Or Err.Description.Contains("Could not update") Then
            My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\operation\errorlog\ModCuspartySaveErr.txt", "  LN: -" & StackList & Err.Number.ToString & " -Run Time Ex:" & "(" & Err.Description & ") Fun:" & Framename & vbNewLine, True)
            Threading.Thread.Sleep(2000)
            Resume
        End If
        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\operation\errorlog\ModCuspartySaveErr.txt", "  LN: -" & StackList & Err.Number.ToString & " -Run Time Ex:" & "(" & Err.Description & ") Fun:" & Framename & vbNewLine, True)
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the saved row for one report name and dialog number from Cusparty and applies it to
    ''' the form. That means a comma-separated flag string for each requested grid, plus the text
    ''' box and checkbox values. Parts whose flag is zero are not touched, and nothing changes when
    ''' no row matches.
    ''' </summary>
    Public Function Sk_GetCuspartyDefault(ByRef P_ReportName As String, ByRef P_CuspartyNo As Integer, ByRef P_GetGrid1Def As Integer, ByRef P_GetGrid2Def As Integer, ByRef P_GetGrid3Def As Integer, ByRef P_GetGrid4Def As Integer, ByRef P_GetTextDef As Integer, ByRef P_GetCheckDef As Integer, ByRef P_SelType1 As Object, ByRef P_SelType2 As Object, ByRef P_SelType3 As Object, ByRef P_SelType4 As Object)
        On Error Resume Next

        Dim SqlResult As String = ""
        Dim Rs1 As New ADODB.Recordset, RecordCount As Integer, Grid1 As String, Grid2 As String, Grid3 As String, Grid4 As String

        With SK_FrmCusparty

            ' Apostrophes in the report name are doubled so it stays one SQL string literal; the
            ' number is inserted as it is.
            SqlResult = "Select * From Cusparty Where ReportName = '" & Replace(P_ReportName, "'", "''") & "' And cuspartyno = (" & P_CuspartyNo & ")"
            ' The static cursor lets RecordCount tell whether a saved row exists.
            Rs1.Open(SqlResult, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            RecordCount = Rs1.RecordCount

            If RecordCount > 0 Then

                ' Null and empty Grid columns both become an empty string, which
                ' Sk_GetGridCuspartyDef skips as 'nothing saved'.
                If Not IsDBNull(Rs1.Fields("Grid1").Value) Then
                    If Rs1.Fields("Grid1").Value.ToString <> "" Then
                        Grid1 = Rs1.Fields("Grid1").Value
                    Else
                        Grid1 = ""
                    End If
                Else
                    Grid1 = ""
                End If
                If Not IsDBNull(Rs1.Fields("Grid2").Value) Then
                    If Rs1.Fields("Grid2").Value.ToString <> "" Then
                        Grid2 = Rs1.Fields("Grid2").Value
                    Else
                        Grid2 = ""
                    End If
                Else
                    Grid2 = ""
                End If
                If Not IsDBNull(Rs1.Fields("Grid3").Value) Then
                    If Rs1.Fields("Grid3").Value.ToString <> "" Then
                        Grid3 = Rs1.Fields("Grid3").Value
                    Else
                        Grid3 = ""
                    End If
                Else
                    Grid3 = ""
                End If
                If Not IsDBNull(Rs1.Fields("Grid4").Value) Then
                    If Rs1.Fields("Grid4").Value.ToString <> "" Then
                        Grid4 = Rs1.Fields("Grid4").Value
                    Else
                        Grid4 = ""
                    End If
                Else
                    Grid4 = ""
                End If
                If P_GetGrid1Def > 0 Then
                    Call Sk_GetGridCuspartyDef(.MSHFlexGrid1, Grid1, P_SelType1)
                End If
                If P_GetGrid2Def > 0 Then
                    Call Sk_GetGridCuspartyDef(.MSHFlexGrid2, Grid2, P_SelType2)
                End If
                If P_GetGrid3Def > 0 Then
                    Call Sk_GetGridCuspartyDef(.MSHFlexGrid3, Grid3, P_SelType3)
                End If
                If P_GetGrid4Def > 0 Then
                    Call Sk_GetGridCuspartyDef(.MSHFlexGrid4, Grid4, P_SelType4)
                End If
                If P_GetTextDef > 0 Then
                    If Not IsDBNull(Rs1.Fields("Textvalue").Value) Then
                        If Rs1.Fields("Textvalue").Value.ToString <> "" Then
                            .Text1.Text = Rs1.Fields("Textvalue").Value
                        Else
                            .Text1.Text = ""
                        End If
                    Else
                        .Text1.Text = ""
                    End If
                End If
                ' A true Checkbox column ticks Check1; any other stored value clears it.
                If P_GetCheckDef > 0 Then
                    If Rs1.Fields("Checkbox").Value = True Then
                        .Check1.Checked = True
                    Else
                        .Check1.Checked = False
                    End If
                End If
            End If
            If Rs1 IsNot Nothing Then
                Rs1.Close()
            End If
        End With
        SqlResult = Nothing
        Grid1 = Nothing
        Grid2 = Nothing
        Grid3 = Nothing
        Grid4 = Nothing
        RecordCount = Nothing
        Rs1 = Nothing

    End Function

    ''' <summary>
    ''' Applies a saved flag string to a grid by row position: element i goes to column 1 of row
    ''' i+1, and column 0 gets the matching picture. Example: '1,0,1' selects rows 1 and 3 and
    ''' clears row 2, using Image2/Image1 for selection type 1 or Image4/Image3 for type 2. Rows
    ''' with no entry keep their current flag.
    ''' </summary>
    Public Function Sk_GetGridCuspartyDef(ByRef P_Tgt As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef P_DefVal As Object, ByRef P_SelType As Object)

        On Error Resume Next

        Dim LineNo As Integer, strArray() As String

        With SK_FrmCusparty
            ' A blank string leaves the grid as Sk_PrepareCuspartyGrid built it.
            If P_DefVal.ToString.Trim <> "" Then
                strArray = Split(P_DefVal, ",")
                For LineNo = LBound(strArray) To UBound(strArray)
                    ' Val turns a non-numeric entry into 0, so such a row is restored as
                    ' unselected.
                    P_Tgt.TextMatrix(LineNo + 1, 1) = Val(strArray(LineNo))
                    If Val(strArray(LineNo)) = 0 Then
                        P_Tgt.Row = (LineNo + 1)
                        P_Tgt.Col = 0
                        If P_SelType = 1 Then
                            P_Tgt.CellPicture = .Image1.Image
                        End If
                        If P_SelType = 2 Then
                            P_Tgt.CellPicture = .Image3.Image
                        End If
                        P_Tgt.CellPictureAlignment = 4
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                        ' Widths and alignments are set again on every row. Column 1 stays 1 unit
                        ' wide, so the flag is stored but practically invisible.
                        P_Tgt.ColWidth(0) = 300
                        P_Tgt.ColAlignmentFixed(0) = 4
                        P_Tgt.ColAlignment(0) = 1
                        P_Tgt.ColWidth(1) = 1
                    Else
                        P_Tgt.Row = (LineNo + 1)
                        P_Tgt.Col = 0
                        If P_SelType = 1 Then
                            P_Tgt.CellPicture = .Image2.Image
                        End If
                        If P_SelType = 2 Then
                            P_Tgt.CellPicture = .Image4.Image
                        End If
                        P_Tgt.CellPictureAlignment = 4
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                        P_Tgt.ColWidth(0) = 300
                        P_Tgt.ColAlignmentFixed(0) = 4
                        P_Tgt.ColAlignment(0) = 1
                        P_Tgt.ColWidth(1) = 1
                    End If

                Next
                ' The cursor returns to the first data cell after the row-by-row changes.
                P_Tgt.Row = 1
                P_Tgt.Col = 2
            End If
        End With
        LineNo = Nothing
        strArray = Nothing

    End Function
    ''' <summary>
    ''' Replaces the stored selection for one report name and dialog number. The existing Cusparty
    ''' row is deleted, then a new row is added with the text box, the checkbox and, for each grid
    ''' whose flag is above zero, its flag string. Blank values are stored as Null, which
    ''' Sk_GetCuspartyDefault reads back as 'nothing saved'.
    ''' </summary>
    Public Function Sk_SaveCuspartyDefault(ByRef P_ReportName As String, ByRef P_CuspartyNo As Integer, ByRef P_GetGrid1Def As Integer, ByRef P_GetGrid2Def As Integer, ByRef P_GetGrid3Def As Integer, ByRef P_GetGrid4Def As Integer)

        On Error Resume Next
        Dim VGrid4 As String
        Dim VGrid3 As String
        Dim VGrid2 As String
        Dim SqlResult As String = ""
        Dim SqlResult1 As String = ""
        Dim VGrid1Status As String
        Dim Rs1 As New ADODB.Recordset

        With SK_FrmCusparty

            ' Deleting first keeps a single row per report name and number, so the load side reads
            ' one unambiguous match.
            SqlResult = "Delete * From Cusparty Where ReportName = '" & Replace(P_ReportName, "'", "''") & "' And cuspartyno = (" & P_CuspartyNo & ")"
            Rs1.Open(SqlResult, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)

            ' Opening the same recordset on the now-empty selection gives a pessimistically locked
            ' cursor on Cusparty to append the new row to.
            SqlResult1 = "Select * From Cusparty Where ReportName = '" & Replace(P_ReportName, "'", "''") & "' And cuspartyno = (" & P_CuspartyNo & ")"
            Rs1.Open(SqlResult1, G_con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)

            Rs1.AddNew()

            Rs1.Fields("ReportName").Value = P_ReportName
            Rs1.Fields("cuspartyno").Value = P_CuspartyNo

            ' Whitespace-only text is saved as Null, not as blanks.
            If Not .Text1.Text.Trim = "" Then
                Rs1.Fields("Textvalue").Value = .Text1.Text
            Else
                Rs1.Fields("Textvalue").Value = DBNull.Value
            End If

            If .Check1.Checked = True Then
                Rs1.Fields("Checkbox").Value = True
            Else
                Rs1.Fields("Checkbox").Value = False
            End If


            ' Each requested grid is turned into its positional flag string, for example '1,0,1'
            ' for three rows.
            If P_GetGrid1Def > 0 Then
                VGrid1Status = Sk_GetCuspartyGridStatus(.MSHFlexGrid1)
            End If
            If P_GetGrid2Def > 0 Then
                VGrid2 = Sk_GetCuspartyGridStatus(.MSHFlexGrid2)
            End If
            If P_GetGrid3Def > 0 Then
                VGrid3 = Sk_GetCuspartyGridStatus(.MSHFlexGrid3)
            End If
            If P_GetGrid4Def > 0 Then
                VGrid4 = Sk_GetCuspartyGridStatus(.MSHFlexGrid4)
            End If

            If VGrid1Status.Trim <> "" Then
                Rs1.Fields("Grid1").Value = VGrid1Status
            Else
                Rs1.Fields("Grid1").Value = DBNull.Value
            End If
            If VGrid2.Trim <> "" Then
                Rs1.Fields("Grid2").Value = VGrid2
            Else
                Rs1.Fields("Grid2").Value = DBNull.Value
            End If
            If VGrid3.Trim <> "" Then
                Rs1.Fields("Grid3").Value = VGrid3
            Else
                Rs1.Fields("Grid3").Value = DBNull.Value
            End If
            If VGrid4.Trim <> "" Then
                Rs1.Fields("Grid4").Value = VGrid4
            Else
                Rs1.Fields("Grid4").Value = DBNull.Value
            End If

            ' The new row is written only here; between the delete above and this Update, no row
            ' exists for the report.
            Rs1.Update()

            If Rs1 IsNot Nothing Then
                Rs1.Close()
            End If

        End With
        VGrid4 = Nothing
        VGrid3 = Nothing
        VGrid2 = Nothing
        SqlResult = Nothing
        SqlResult1 = Nothing
        VGrid1Status = Nothing
        Rs1 = Nothing

    End Function
    ''' <summary>
    ''' Turns a grid's selection flags into a comma-separated string of the column 1 values from row
    ''' 1 to the last row; row 0 is the header. Example: flags 1, 0, 1 give '1,0,1', and a grid with
    ''' no data rows gives an empty string. Because the string is positional, Sk_GetGridCuspartyDef
    ''' restores the same items only if the grid lists them in the same order.
    ''' </summary>
    Public Function Sk_GetCuspartyGridStatus(ByRef P_Tgt As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
        On Error Resume Next

        Dim GridValue As Double, LineNo As Integer, StrValue As String

        For LineNo = 1 To (P_Tgt.Rows - 1)
            GridValue = Val(P_Tgt.TextMatrix(LineNo, 1))

            ' StrValue starts as Nothing, which VB compares equal to an empty string, so the first
            ' value is stored without a leading comma.
            If StrValue = "" Then
                StrValue = GridValue
            Else
                StrValue = StrValue & "," & GridValue
            End If

        Next

        Sk_GetCuspartyGridStatus = StrValue

        StrValue = Nothing
        GridValue = Nothing
        LineNo = Nothing
    End Function

    ''' <summary>
    ''' Fills one grid and returns the row marked |CURP| in a list source, or 0. Type 0 binds the
    ''' result of the SQL query; any other type builds one row per comma-separated item. Afterwards
    ''' headers, widths and alignments are applied from column 2 on, and Tag is set to the selection
    ''' type that SK_CuspartyMultiSelection reads.
    ''' </summary>
    Public Function Sk_PrepareCuspartyGrid(ByRef P_Tgt As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef P_Sql As Object, ByRef P_SqlType As Object, ByRef P_Header As Object, ByRef P_ColWidth As Object, ByRef P_Align As Object, ByRef P_SelType As Object, ByRef P_Cnn As ADODB.Connection, ByRef P_GridNo As Object)
        On Error Resume Next

        Dim ColHeader() As String, ColWidth() As String, ColAlign() As String, GetCTP() As String
        Dim ColHeaderVal As String, ColWidthVal As String, ColAlignVal As String, LineNo As Integer, RowValue As Integer, StrCheck As String, PrevCTP As Integer, StrCheckLen As Integer, Header_SelectOrNot As Integer
        Dim Rs1 As New ADODB.Recordset


        With SK_FrmCusparty

            If P_SqlType = 0 Then

                ' The grid is shaped before binding. If the query returns no rows, the grid keeps
                ' this one empty data row with two fixed and two data columns.
                P_Tgt.Rows = 2
                P_Tgt.Cols = 4
                P_Tgt.FixedRows = 1
                P_Tgt.FixedCols = 2

                ' Each grid opens its query on its own connection parameter, so the four grids can
                ' read from different connections.
                Rs1.Open(P_Sql, P_Cnn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockUnspecified)
                If Not Rs1.EOF Then
                    P_Tgt.Recordset = Rs1
                End If

                If Rs1 IsNot Nothing Then
                    Rs1.Close()
                End If

                P_Tgt.RowHeight(0) = 250
                ' FillStyle 1 makes CellPicture, CellBackColor and Text apply to the whole block
                ' from Row/Col to RowSel/ColSel: first all of column 0, then all of column 1.
                ' FillStyle 0 afterwards goes back to single-cell changes.
                P_Tgt.FillStyle = 1

                P_Tgt.Row = 1
                P_Tgt.Col = 0
                P_Tgt.RowSel = P_Tgt.Rows - 1
                P_Tgt.ColSel = 0
                If P_SelType = 1 Then
                    P_Tgt.CellPicture = .Image1.Image
                End If
                If P_SelType = 2 Then
                    P_Tgt.CellPicture = .Image3.Image
                End If
                P_Tgt.CellPictureAlignment = 4
                P_Tgt.CellBackColor = P_Tgt.BackColorFixed

                P_Tgt.Row = 1
                P_Tgt.Col = 1
                P_Tgt.RowSel = P_Tgt.Rows - 1
                P_Tgt.ColSel = 1
                ' For a query source every row starts unselected; only a list source can
                ' pre-select rows, through |SL|.
                P_Tgt.Text = "0"

                P_Tgt.Row = 1
                P_Tgt.Col = 2
                P_Tgt.FillStyle = 0

                ' Column 0 holds only the picture, and column 1 is 1 unit wide so the flag is kept
                ' but effectively hidden.
                P_Tgt.ColWidth(0) = 300
                P_Tgt.ColAlignmentFixed(0) = 4
                P_Tgt.ColAlignment(0) = 1
                P_Tgt.ColWidth(1) = 1

            Else

                ' For a list source the grid starts with just the header row and three columns
                ' (picture, flag, item text), and each item appends one row.
                P_Tgt.Rows = 1
                P_Tgt.Cols = 3


                ' Example: 'North, |SL|South, |CURP|East' gives row 1 North with flag 0, row 2
                ' South with flag 1, and row 3 East with flag 0; the method returns 3. Items are
                ' trimmed before the prefix test, so spaces after the commas are allowed.
                GetCTP = Split(P_Sql, ",")
                For LineNo = LBound(GetCTP) To UBound(GetCTP)

                    RowValue = P_Tgt.Rows
                    P_Tgt.Rows = P_Tgt.Rows + 1

                    StrCheck = GetCTP(LineNo).Trim
                    StrCheckLen = StrCheck.Length
                    Header_SelectOrNot = 0
                    ' |SL| marks an item as selected, and |CURP| marks the row the cursor starts
                    ' on; if several items carry |CURP|, the last one wins. Prefix matching is
                    ' case-sensitive, and only one prefix is removed per item, so '|SL||CURP|X'
                    ' shows '|CURP|X' as its text.
                    If Microsoft.VisualBasic.Left(StrCheck, 4) = "|SL|" Then
                        StrCheck = Microsoft.VisualBasic.Right(StrCheck, StrCheckLen - 4)
                        Header_SelectOrNot = 1

                    ElseIf Microsoft.VisualBasic.Left(StrCheck, 6) = "|CURP|" Then
                        StrCheck = Microsoft.VisualBasic.Right(StrCheck, StrCheckLen - 6)
                        Header_SelectOrNot = 0
                        PrevCTP = RowValue

                    End If

                    P_Tgt.TextMatrix(RowValue, 2) = StrCheck
                    P_Tgt.TextMatrix(RowValue, 1) = Header_SelectOrNot

                    If Header_SelectOrNot = 0 Then
                        P_Tgt.Row = RowValue
                        P_Tgt.Col = 0
                        If P_SelType = 1 Then
                            P_Tgt.CellPicture = .Image1.Image
                        End If
                        If P_SelType = 2 Then
                            P_Tgt.CellPicture = .Image3.Image
                        End If
                        P_Tgt.CellPictureAlignment = 4
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                        P_Tgt.ColWidth(0) = 300
                        P_Tgt.ColAlignmentFixed(0) = 4
                        P_Tgt.ColAlignment(0) = 1
                        P_Tgt.ColWidth(1) = 1
                    Else
                        P_Tgt.Row = RowValue
                        P_Tgt.Col = 0
                        If P_SelType = 1 Then
                            P_Tgt.CellPicture = .Image2.Image
                        End If
                        If P_SelType = 2 Then
                            P_Tgt.CellPicture = .Image4.Image
                        End If
                        P_Tgt.CellPictureAlignment = 4
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                        P_Tgt.ColWidth(0) = 300
                        P_Tgt.ColAlignmentFixed(0) = 4
                        P_Tgt.ColAlignment(0) = 1
                        P_Tgt.ColWidth(1) = 1
                    End If


                Next
                ' Fixed rows and columns are set only after the rows exist, because the grid must
                ' have more rows and columns than fixed ones.
                If P_Tgt.Rows > 1 Then
                    P_Tgt.FixedRows = 1
                End If
                If P_Tgt.Cols > 2 Then
                    P_Tgt.FixedCols = 2
                End If
                ' A list source has no column titles, so the header row is shrunk to 1 unit high.
                P_Tgt.RowHeight(0) = 1
            End If
            'Call Value For Coll Header..

            ColHeader = Split(P_Header, ",")
            ColWidth = Split(P_ColWidth, ",")
            ColAlign = Split(P_Align, ",")

            ' The header, width and alignment lists are matched to grid columns from column 2 on,
            ' so element 0 goes to column 2. For a missing entry the failing index read is skipped
            ' under On Error Resume Next and the value stays empty. The header cell is then left
            ' as it is, the width falls back to 1500 and the alignment to 1.
            For LineNo = 2 To P_Tgt.Cols - 1
                ColHeaderVal = ""
                ColWidthVal = ""
                ColAlignVal = ""
                ColHeaderVal = ColHeader(LineNo - 2)
                ColWidthVal = ColWidth(LineNo - 2)
                ColAlignVal = ColAlign(LineNo - 2)
                If Not ColHeaderVal.Trim = "" Then
                    P_Tgt.TextMatrix(0, LineNo) = ColHeaderVal
                End If
                If Val(ColWidthVal) > 0 Then
                    P_Tgt.ColWidth(LineNo) = Val(ColWidthVal)
                Else
                    P_Tgt.ColWidth(LineNo) = 1500
                End If
                If Val(ColAlignVal) > 0 Then
                    P_Tgt.ColAlignment(LineNo) = Val(ColAlignVal)
                Else
                    P_Tgt.ColAlignment(LineNo) = 1
                End If
                ' Each data column's header cell gets alignment 1, whatever alignment its data
                ' uses.
                P_Tgt.ColAlignmentFixed(LineNo) = 1
            Next

            ' SK_CuspartyMultiSelection treats Tag = 1 as multi-select and any other value as
            ' single-select.
            P_Tgt.Tag = P_SelType

            P_Tgt.Row = 1
            P_Tgt.Col = 2

            ' Only the grid this call built becomes visible; Sk_LoadCusparty hid all four first.
            If P_GridNo = 1 Then
                .MSHFlexGrid1.Visible = True
            End If
            If P_GridNo = 2 Then
                .MSHFlexGrid2.Visible = True
            End If
            If P_GridNo = 3 Then
                .MSHFlexGrid3.Visible = True
            End If
            If P_GridNo = 4 Then
                .MSHFlexGrid4.Visible = True
            End If

            If P_Tgt.Rows > 1 Then
                P_Tgt.FixedRows = 1
            End If
            If P_Tgt.Cols > 2 Then
                P_Tgt.FixedCols = 2
            End If
            ' PrevCTP stays 0 for query sources and for lists without |CURP|, and Sk_LoadCusparty
            ' then starts the grid on row 1.
            Sk_PrepareCuspartyGrid = Val(PrevCTP)
        End With

        ColHeader = Nothing
        ColWidth = Nothing
        ColAlign = Nothing
        ColHeaderVal = Nothing
        ColWidthVal = Nothing
        ColAlignVal = Nothing
        LineNo = Nothing
        RowValue = Nothing
        StrCheck = Nothing
        StrCheckLen = Nothing
        Header_SelectOrNot = Nothing
        PrevCTP = Nothing
        GetCTP = Nothing
        Rs1 = Nothing

    End Function

    ''' <summary>
    ''' Handles selection keys on a grid, using P_Frm's images and the flags in column 1. With Tag
    ''' 1: Space toggles the row; F3 selects all rows; Ctrl+F3 (Shift = 2) clears all; Shift+F3
    ''' (Shift = 1) inverts every row; F2 fills between the first and last selected rows; Ctrl+F2
    ''' selects every row after the last selected one. With any other Tag, Space makes the current
    ''' row the only selected row. Finally the original cell is restored, highlighted and focused.
    ''' </summary>
    Public Function SK_CuspartyMultiSelection(ByRef P_Frm As Object, ByRef KeyCode As Object, ByRef P_Tgt As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef Shift As Object)

        On Error Resume Next
        Dim LineNoC As Integer, PrevRowNo As Integer, PrevColNo As Integer, FromRowNo As Integer, ToRowNo As Integer, LineNoB As Integer, LineNoA As Integer

        ' The cell where the key was pressed is remembered, because every branch moves the cursor
        ' and the end of the method puts it back.
        PrevRowNo = P_Tgt.Row
        PrevColNo = P_Tgt.Col
        LineNoA = P_Tgt.Row
        LineNoB = P_Tgt.Col

        Select Case KeyCode
            Case Keys.Space
                If Val(P_Tgt.Tag) = 1 Then
                    If Val(P_Tgt.TextMatrix(PrevRowNo, 1)) = 0 Then
                        P_Tgt.Col = 0
                        P_Tgt.CellPicture = P_Frm.Image2.image
                        P_Tgt.TextMatrix(PrevRowNo, 1) = 1
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                    Else
                        P_Tgt.Col = 0
                        P_Tgt.CellPicture = P_Frm.Image1.image
                        P_Tgt.TextMatrix(PrevRowNo, 1) = 0
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                    End If
                Else
                    ' Single-select: every row's flag and picture is cleared first, then only the
                    ' current row is marked with Image4. Pressing Space on a row that is already
                    ' selected changes nothing.
                    If Val(P_Tgt.TextMatrix(PrevRowNo, 1)) = 0 Then
                        P_Tgt.FillStyle = 1
                        P_Tgt.Col = 0
                        P_Tgt.Row = 1
                        P_Tgt.RowSel = P_Tgt.Rows - 1
                        P_Tgt.ColSel = 0
                        P_Tgt.CellPicture = P_Frm.Image3.image
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed

                        P_Tgt.Col = 1
                        P_Tgt.Row = 1
                        P_Tgt.RowSel = P_Tgt.Rows - 1
                        P_Tgt.ColSel = 1
                        P_Tgt.Text = "0"

                        P_Tgt.FillStyle = 0
                        ' Row and Col are restored before the last picture is set, so that picture
                        ' lands on the pressed row in column 0.
                        P_Tgt.Row = PrevRowNo
                        P_Tgt.Col = PrevColNo

                        P_Tgt.Col = 0
                        P_Tgt.CellPicture = P_Frm.Image4.image
                        P_Tgt.TextMatrix(PrevRowNo, 1) = 1
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                    End If
                End If

            Case Keys.F3
                If Val(P_Tgt.Tag) = 1 Then
                    PrevRowNo = P_Tgt.Row
                    PrevColNo = P_Tgt.Col
                    If Shift = 0 Then
                        P_Tgt.FillStyle = 1
                        P_Tgt.Row = 1
                        P_Tgt.Col = 0
                        P_Tgt.RowSel = P_Tgt.Rows - 1
                        P_Tgt.ColSel = 0
                        P_Tgt.CellPicture = P_Frm.Image2.image
                        P_Tgt.CellPictureAlignment = 4
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed

                        P_Tgt.Row = 1
                        P_Tgt.Col = 1
                        P_Tgt.RowSel = P_Tgt.Rows - 1
                        P_Tgt.ColSel = 1
                        P_Tgt.Text = "1"

                        P_Tgt.Row = 1
                        P_Tgt.Col = 2
                        P_Tgt.FillStyle = 0
                        ' ColData(0) records whether the last bulk action selected all rows (1) or
                        ' cleared them (0).
                        P_Tgt.ColData(0) = 1
                    ElseIf Shift = 2 Then
                        P_Tgt.FillStyle = 1
                        P_Tgt.Row = 1
                        P_Tgt.Col = 0
                        P_Tgt.RowSel = P_Tgt.Rows - 1
                        P_Tgt.ColSel = 0
                        P_Tgt.CellPicture = P_Frm.Image1.image
                        P_Tgt.CellPictureAlignment = 4
                        P_Tgt.CellBackColor = P_Tgt.BackColorFixed

                        P_Tgt.Row = 1
                        P_Tgt.Col = 1
                        P_Tgt.RowSel = P_Tgt.Rows - 1
                        P_Tgt.ColSel = 1
                        P_Tgt.Text = "0"

                        P_Tgt.Row = 1
                        P_Tgt.Col = 2
                        P_Tgt.FillStyle = 0
                        P_Tgt.ColData(0) = 0
                    ElseIf Shift = 1 Then
                        ' Invert flips each row's flag on its own; for example, flags 1,0,0 become
                        ' 0,1,1.
                        For LineNoC = 1 To P_Tgt.Rows - 1
                            If Val(P_Tgt.TextMatrix(LineNoC, 1)) = 0 Then
                                P_Tgt.Row = LineNoC
                                P_Tgt.Col = 0
                                P_Tgt.CellPicture = P_Frm.Image2.image
                                P_Tgt.TextMatrix(LineNoC, 1) = 1
                                P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                            Else
                                P_Tgt.Row = LineNoC
                                P_Tgt.Col = 0
                                P_Tgt.CellPicture = P_Frm.Image1.image
                                P_Tgt.TextMatrix(LineNoC, 1) = 0
                                P_Tgt.CellBackColor = P_Tgt.BackColorFixed
                            End If
                        Next
                    End If
                End If

            Case Keys.F2
                If Val(P_Tgt.Tag) = 1 Then
                    PrevRowNo = P_Tgt.Row
                    PrevColNo = P_Tgt.Col
                    FromRowNo = 0
                    ToRowNo = 0

                    ' Range fill: FromRowNo is the first selected row and ToRowNo the last
                    ' selected row after it. Example: rows 2 and 5 selected gives rows 2 to 5
                    ' selected. With only one selected row, ToRowNo stays 0 and nothing changes.
                    If Shift = 0 Then
                        For LineNoC = 1 To P_Tgt.Rows - 1
                            If P_Tgt.TextMatrix(LineNoC, 1) = "1" Then
                                If Val(FromRowNo) = 0 Then
                                    FromRowNo = LineNoC
                                Else
                                    ToRowNo = LineNoC
                                End If
                            End If
                        Next

                        If Val(FromRowNo) > 0 And Val(ToRowNo) > 0 Then
                            P_Tgt.FillStyle = 1
                            P_Tgt.Row = FromRowNo
                            P_Tgt.Col = 0
                            P_Tgt.RowSel = ToRowNo
                            P_Tgt.ColSel = 0
                            P_Tgt.CellPicture = P_Frm.Image2.image
                            P_Tgt.CellPictureAlignment = 4
                            P_Tgt.CellBackColor = P_Tgt.BackColorFixed

                            P_Tgt.Row = FromRowNo
                            P_Tgt.Col = 1
                            P_Tgt.RowSel = ToRowNo
                            P_Tgt.ColSel = 1
                            P_Tgt.Text = "1"

                            P_Tgt.Row = FromRowNo
                            P_Tgt.Col = 2
                            P_Tgt.FillStyle = 0
                        End If
                    ElseIf Shift = 2 Then
                        For LineNoC = 1 To P_Tgt.Rows - 1
                            If P_Tgt.TextMatrix(LineNoC, 1) = "1" Then
                                ToRowNo = LineNoC
                            End If
                        Next
                        ' Example: with 6 data rows (Rows = 7) and row 3 as the last selected row,
                        ' rows 4 to 6 are marked. Nothing happens when no row is selected or when
                        ' the last row is already selected.
                        If Val(ToRowNo) > 0 And Val(ToRowNo) < P_Tgt.Rows - 1 Then
                            P_Tgt.FillStyle = 1
                            P_Tgt.Row = ToRowNo + 1
                            P_Tgt.Col = 0
                            P_Tgt.RowSel = P_Tgt.Rows - 1
                            P_Tgt.ColSel = 0
                            P_Tgt.CellPicture = P_Frm.Image2.image
                            P_Tgt.CellPictureAlignment = 4
                            P_Tgt.CellBackColor = P_Tgt.BackColorFixed

                            P_Tgt.Row = ToRowNo + 1
                            P_Tgt.Col = 1
                            P_Tgt.RowSel = P_Tgt.Rows - 1
                            P_Tgt.ColSel = 1
                            P_Tgt.Text = "1"

                            P_Tgt.Row = ToRowNo + 1
                            P_Tgt.Col = 2
                            P_Tgt.FillStyle = 0
                        End If
                    End If
                End If
        End Select

        ' The cursor goes back to the cell where the key was pressed, and that cell gets the
        ' highlight colour built from the OLE value &HFF00.
        P_Tgt.Row = LineNoA
        P_Tgt.Col = LineNoB
        P_Tgt.CellBackColor = System.Drawing.ColorTranslator.FromOle(&HFF00)
        P_Tgt.Focus()
        LineNoC = Nothing
        PrevRowNo = Nothing
        PrevColNo = Nothing
        FromRowNo = Nothing
        ToRowNo = Nothing
        LineNoB = Nothing
        LineNoA = Nothing
    End Function

    ''' <summary>
    ''' Searches the current column for the first data row whose text starts with P_Tx, ignoring
    ''' case, then scrolls that row to the top and highlights it. Example: 'ab' matches 'Abbey' but
    ''' not 'Cabin'. An empty P_Tx instead sorts the grid with Sort = 1 and returns to row 1. When
    ''' nothing matches, the cursor does not move.
    ''' </summary>
    Public Function SK_ResetCuspartygridtext(ByRef P_Tgt, ByRef P_Tx)
        On Error Resume Next
        Dim Gridtext As String, tgtText As String, CompLen As Integer, LineNo As Integer, PCol As String, RWCount As Integer, ColData As Integer
        If P_Tx <> "" Then
            ' The highlight is cleared from the current cell before any move, so only one cell
            ' carries it at a time.
            P_Tgt.CellBackColor = &H80000005
            P_Tgt.Refresh()
            RWCount = P_Tgt.rows
            ColData = P_Tgt.col
            For LineNo = 1 To RWCount - 1
                ' The prefix length comes from the trimmed search text. Left returns the whole
                ' cell text when the cell is shorter than that length.
                CompLen = P_Tx.ToString.Trim.Length
                Gridtext = P_Tgt.TextMatrix(LineNo, ColData)
                tgtText = P_Tx
                PCol = Microsoft.VisualBasic.Left(Gridtext, CompLen)
                If tgtText.ToUpper = PCol.ToUpper Then
                    P_Tgt.TopRow = LineNo
                    P_Tgt.row = LineNo
                    P_Tgt.col = ColData
                    P_Tgt.CellBackColor = &HFF00
                    Exit For
                End If
            Next
        Else
            P_Tgt.CellBackColor = &H80000005
            P_Tgt.Refresh()
            P_Tgt.sort = 1
            P_Tgt.Refresh()
            P_Tgt.TopRow = 1
            P_Tgt.row = 1
            P_Tgt.CellBackColor = &HFF00
        End If
        Gridtext = Nothing
        tgtText = Nothing
        CompLen = Nothing
        LineNo = Nothing
        PCol = Nothing
        ColData = Nothing
        RWCount = Nothing
    End Function

    ''' <summary>
    ''' Refilters target grid P_TTgt from the rows chosen in source grid P_STgt. P_LblCrt.Text holds
    ''' 'a=b' and P_LblCrt.Tag holds the target's SQL. Values from source column b+2 are matched
    ''' against the recordset field bound to target column a+2. Flagged source rows are used if
    ''' there are any, otherwise every source row. The target is rebound with its headers, widths
    ''' and alignments kept; an empty result leaves it unchanged.
    ''' </summary>
    Public Function SK_ResetGridFerSelection(ByRef P_STgt As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef P_TTgt As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef P_LblCrt As Label)
        On Error Resume Next
        Dim SourceText = CType(P_LblCrt, Label).Text
        Dim Arr1() As String = Split(SourceText, "=")
        Dim Col1 As Integer
        Col1 = Val(Arr1(0))
        Dim Col2 As Integer
        Col2 = Val(Arr1(1))
        Dim SourceSql As String = CType(P_LblCrt, Label).Tag
        Dim Array3 = P_TTgt.Cols - 1
        Dim ColVal As Integer, ColFlag As Integer, ColVal1 As Integer, ColField As String
        Dim LineNo As Integer
        Dim SqlResultC As String
        Dim MyValue As String, MyValueC As String, PrevValue As String, PrevValueQ As String
        Dim Rs As ADODB.Recordset

        'Check Not Keyfield Condition Met
        If Val(Col1) > 0 And SourceSql.Trim <> "" Then

            ' A first number of 0 or a blank SQL makes the method do nothing. Example: '1=0' reads
            ' source column 2 and filters on the field bound to target column 3.
            ColVal = Val(Col2) + 2
            ColFlag = 0

            ColVal1 = Val(Col1) + 2
            ColField = (P_TTgt.DataField(0, ColVal1))

            'Check Not Keyfield Condition Met
            If ColField.Trim <> "" Then
                ' ColFlag becomes 5 as soon as one source row is flagged, which switches the next
                ' loop from all rows to flagged rows only.
                For LineNo = 1 To P_STgt.Rows - 1
                    If Val(P_STgt.TextMatrix(LineNo, 1)) = 1 Then
                        ColFlag = 5
                        Exit For
                    End If

                Next
                ' Builds two forms of the filter and a '#'-joined value list. Example: values 10
                ' and 20 on field Code give 'Code = (10) OR Code = (20)' and the list '10#20'. The
                ' quoted form is 'Code = ('10') OR Code = ('20')', with any apostrophes in the
                ' values doubled.
                For LineNo = 1 To P_STgt.Rows - 1
                    If ColFlag = 0 Or Val(P_STgt.TextMatrix(LineNo, 1)) = 1 Then
                        MyValue = P_STgt.TextMatrix(LineNo, ColVal)
                        If MyValueC = "" Then
                            MyValueC = MyValue
                        Else
                            MyValueC = MyValueC & "#" & MyValue
                        End If
                        If PrevValue = "" Then
                            PrevValue = ColField & " = (" & MyValue & ")"
                            PrevValueQ = ColField & " = ('" & Replace(MyValue, "'", "''") & "')"
                        Else
                            PrevValue = PrevValue & " OR " & ColField & " = (" & MyValue & ")"
                            PrevValueQ = PrevValueQ & " OR " & ColField & " = ('" & Replace(MyValue, "'", "''") & "')"
                        End If
                    End If
                Next
                ' If any value is not numeric, the quoted form is used for every value, so the
                ' filter becomes "Code = ('A1') OR Code = ('7')".
                SqlResultC = AS_Check_PCTextDataType_220411(PrevValue, MyValueC)
                ' The checker returns its input unchanged only when every value is numeric, so any
                ' difference means the apostrophe-escaped quoted filter is used.
                If SqlResultC <> PrevValue Then SqlResultC = PrevValueQ
                ' The target's headers, widths and alignments are copied, sized to its current
                ' column count, so they can be put back after rebinding.
                Dim HeaderCol(Array3), WidthCol(Array3), AlignCol(Array3), AlignColFix(Array3)
                For LineNo = 0 To P_TTgt.Cols - 1
                    HeaderCol(LineNo) = P_TTgt.TextMatrix(0, LineNo)
                    WidthCol(LineNo) = P_TTgt.ColWidth(LineNo)
                    AlignCol(LineNo) = P_TTgt.ColAlignment(LineNo)
                    AlignColFix(LineNo) = P_TTgt.ColAlignmentFixed(LineNo)
                Next
                Rs = New ADODB.Recordset
                ' The full query in the Tag runs on G_con, and the selection is applied to the
                ' opened recordset through its Filter property, so the SQL text itself is not
                ' changed.
                Rs.Open(SourceSql, G_con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockUnspecified)
                Rs.Filter = SqlResultC
                If Not Rs.EOF Then
                    ' The grid gets the same shape and column 0/1 set-up as a query source in
                    ' Sk_PrepareCuspartyGrid. Every filtered row starts unselected with Image1,
                    ' whatever the grid's selection type.
                    P_TTgt.Rows = 2
                    P_TTgt.Cols = 4
                    P_TTgt.FixedRows = 1
                    P_TTgt.FixedCols = 2

                    P_TTgt.Recordset = Rs
                    Rs.Close()
                    P_TTgt.RowHeight(0) = 250
                    P_TTgt.FillStyle = 1

                    P_TTgt.Row = 1
                    P_TTgt.Col = 0
                    P_TTgt.RowSel = P_TTgt.Rows - 1
                    P_TTgt.ColSel = 0
                    P_TTgt.CellPicture = SK_FrmCusparty.Image1.Image
                    P_TTgt.CellPictureAlignment = 4
                    P_TTgt.CellBackColor = P_TTgt.BackColorFixed

                    P_TTgt.Row = 1
                    P_TTgt.Col = 1
                    P_TTgt.RowSel = P_TTgt.Rows - 1
                    P_TTgt.ColSel = 1
                    P_TTgt.Text = "0"

                    P_TTgt.Row = 1
                    P_TTgt.Col = 2
                    P_TTgt.FillStyle = 0

                    P_TTgt.ColWidth(0) = 300
                    P_TTgt.ColAlignmentFixed(0) = 4
                    P_TTgt.ColAlignment(0) = 1
                    P_TTgt.ColWidth(1) = 1
                    ' The saved layout is put back by column index over the rebound grid's
                    ' columns.
                    For LineNo = 0 To P_TTgt.Cols - 1
                        P_TTgt.TextMatrix(0, LineNo) = HeaderCol(LineNo)
                        P_TTgt.ColWidth(LineNo) = WidthCol(LineNo)
                        P_TTgt.ColAlignment(LineNo) = AlignCol(LineNo)
                        P_TTgt.ColAlignmentFixed(LineNo) = AlignColFix(LineNo)
                    Next
                    P_TTgt.Col = 2
                    P_TTgt.Row = 1
                Else
                    If Rs IsNot Nothing Then
                        Rs.Close()
                    End If
                End If
                HeaderCol = Nothing
                WidthCol = Nothing
                AlignCol = Nothing
                AlignColFix = Nothing

            End If
        End If
        Arr1 = Nothing
        Col1 = Nothing
        Col2 = Nothing
        SourceText = Nothing
        SourceSql = Nothing
        Array3 = Nothing
        ColVal = Nothing
        ColFlag = Nothing
        ColVal1 = Nothing
        ColField = Nothing
        SqlResultC = Nothing
        MyValue = Nothing
        MyValueC = Nothing
        PrevValue = Nothing
        LineNo = Nothing
        Rs = Nothing
    End Function

    ''' <summary>
    ''' Decides whether a filter needs quoted values. If any '#'-separated entry of vToCheck is not
    ''' numeric, every '(' in PCText becomes "('" and every ')' becomes "')"; otherwise PCText comes
    ''' back unchanged. Example: values '12#A1' turn 'Code = (12) OR Code = (A1)' into 'Code =
    ''' ('12') OR Code = ('A1')'. An empty entry counts as non-numeric.
    ''' </summary>
    Public Function AS_Check_PCTextDataType_220411(ByRef PCText As String, ByRef vToCheck As String) As Object
        On Error Resume Next

        Dim StrArr1() As String = Split(vToCheck, "#"), LineNo As Integer, FoundNonNumeric As Boolean = False, NewText As String

        For LineNo = LBound(StrArr1) To UBound(StrArr1)
            If Not (IsNumeric(StrArr1(LineNo))) Then
                FoundNonNumeric = True
                Exit For
            End If
        Next
        If FoundNonNumeric Then
            NewText = Replace(PCText, "(", "('")
            NewText = Replace(NewText, ")", "')")
        Else
            NewText = PCText
        End If

        AS_Check_PCTextDataType_220411 = NewText
        StrArr1 = Nothing
        LineNo = Nothing
        FoundNonNumeric = Nothing
        NewText = Nothing
    End Function

    ''' <summary>
    ''' Summarises a grid's rows with flag 1 and resizes SK_FrmCusparty to fit the text. ActionNo 0
    ''' counts them, 1 sums the listed columns, 2 gives the count followed by the sums, and other
    ''' numbers return an empty string. ColumnNo is a comma list of 'column:format' pairs that use
    ''' actual grid column numbers; format 'F' shows two decimals, and anything else shows the plain
    ''' number.
    ''' </summary>
    Public Function AS_CustPartyTakeAction_220511(ByRef grid As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef ActionNo As Int16, ByRef ColumnNo As String) As String

        On Error Resume Next
        Dim sumValue As String = ""
        Dim ToValue As String = ""
        Dim ICount As Integer = 0
        Dim sumAmt As Double = 0
        Dim ColNoArr() As String = Split(ColumnNo, ",")
        Dim LineNoc As Integer, LineNo As Integer
        Dim ColArr() As String, ColArr1() As String

        If ActionNo = 0 Then
            ' A count alone fits in the base height of 494.
            SK_FrmCusparty.Height = 494
            For LineNoc = 0 To grid.Rows - 1
                If Val(grid.TextMatrix(LineNoc, 1)) = 1 Then
                    ICount = ICount + 1
                End If
            Next
            sumValue = "Total Count: " & ICount
        ElseIf ActionNo = 1 Then
            ' A height of 494 fits one or two totals; 540 fits three or more.
            If UBound(ColNoArr) + 1 <= 2 Then
                SK_FrmCusparty.Height = 494
            ElseIf UBound(ColNoArr) + 1 > 2 Then
                SK_FrmCusparty.Height = 540
            Else
                SK_FrmCusparty.Height = 425
            End If
            ' Example: '3:F,4:N' with two flagged rows holding 10.5 and 4 in column 3 (header
            ' Amount) and 2 and 3 in column 4 (header Qty) gives 'Total Amount: 14.50, Total Qty:
            ' 5'.
            For LineNo = LBound(ColNoArr) To UBound(ColNoArr)
                ColArr = Split(ColNoArr(LineNo), ":")
                sumAmt = 0.0

                For LineNoc = 0 To grid.Rows - 1
                    If Val(grid.TextMatrix(LineNoc, 1)) = 1 Then
                        ' Val treats blank or non-numeric cells as 0, so they add nothing to the
                        ' total.
                        sumAmt = sumAmt + Val(grid.TextMatrix(LineNoc, Val(ColArr(0))))
                    End If
                Next

                If ColArr(1) = "F" Then
                    If ToValue = "" Then
                        ToValue = "Total " & grid.TextMatrix(0, Val(ColArr(0))) & ": " & Format(sumAmt, "#0.00")
                    Else
                        ToValue = ToValue & ", Total " & grid.TextMatrix(0, Val(ColArr(0))) & ": " & Format(sumAmt, "#0.00")
                    End If
                Else
                    If ToValue = "" Then
                        ToValue = "Total " & grid.TextMatrix(0, Val(ColArr(0))) & ": " & sumAmt
                    Else
                        ToValue = ToValue & ", Total " & grid.TextMatrix(0, Val(ColArr(0))) & ": " & sumAmt
                    End If
                End If

            Next
            sumValue = ToValue
        ElseIf ActionNo = 2 Then
            If UBound(ColNoArr) + 1 <= 2 Then
                SK_FrmCusparty.Height = 494
            ElseIf UBound(ColNoArr) + 1 > 2 Then
                SK_FrmCusparty.Height = 540
            Else
                SK_FrmCusparty.Height = 425
            End If
            For LineNoc = 0 To grid.Rows - 1
                If Val(grid.TextMatrix(LineNoc, 1)) = 1 Then
                    ICount = ICount + 1
                End If
            Next
            For LineNo = LBound(ColNoArr) To UBound(ColNoArr)
                ColArr1 = Split(ColNoArr(LineNo), ":")
                sumAmt = 0.0
                For LineNoc = 0 To grid.Rows - 1
                    If Val(grid.TextMatrix(LineNoc, 1)) = 1 Then
                        sumAmt = sumAmt + Val(grid.TextMatrix(LineNoc, Val(ColArr1(0))))
                    End If
                Next
                If ColArr1(1) = "F" Then
                    If ToValue = "" Then
                        ToValue = "Total " & grid.TextMatrix(0, Val(ColArr1(0))) & ": " & Format(sumAmt, "#0.00")
                    Else
                        ToValue = ToValue & ", Total " & grid.TextMatrix(0, Val(ColArr1(0))) & ": " & Format(sumAmt, "#0.00")
                    End If
                Else
                    If ToValue = "" Then
                        ToValue = "Total " & grid.TextMatrix(0, Val(ColArr1(0))) & ": " & sumAmt
                    Else
                        ToValue = ToValue & ", Total " & grid.TextMatrix(0, Val(ColArr1(0))) & ": " & sumAmt
                    End If
                End If
            Next

            ' With the example values above and two flagged rows, the result is 'Total Count: 2,
            ' Total Amount: 14.50, Total Qty: 5'.
            sumValue = "Total Count: " & ICount & ", " & ToValue
        End If
        AS_CustPartyTakeAction_220511 = sumValue
        sumValue = Nothing
        ToValue = Nothing
        ICount = Nothing
        sumAmt = Nothing
        ColNoArr = Nothing
        LineNoc = Nothing
        LineNo = Nothing
        ColArr = Nothing
        ColArr1 = Nothing
    End Function

    ''' <summary>
    ''' When ShowStatus is 'Y' (the value Sk_LoadCusparty stores in the GridNShow labels), the
    ''' summary from AS_CustPartyTakeAction_220511 goes into lblShowStatus. Any other status clears
    ''' the label and sets the form back to height 425.
    ''' </summary>
    Public Sub AS_ShowGridAction_220511(ByRef grid As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef ActionNo As Int16, ByRef ColumnNo As String, ByRef ShowStatus As String)
        On Error Resume Next
        Dim TotValue As String
        Dim ToValueArr() As String

        If ShowStatus = "Y" Then
            TotValue = AS_CustPartyTakeAction_220511(grid, ActionNo, ColumnNo)
            ToValueArr = Split(TotValue, ":")
            ' Actions 0, 1 and 2 all show the summary text unchanged. Any other action number
            ' leaves the label as it was.
            If ActionNo = 0 Then
                SK_FrmCusparty.lblShowStatus.Text = TotValue
            ElseIf ActionNo = 1 Then
                SK_FrmCusparty.lblShowStatus.Text = TotValue
            ElseIf ActionNo = 2 Then
                SK_FrmCusparty.lblShowStatus.Text = TotValue
            End If
        Else
            SK_FrmCusparty.lblShowStatus.Text = ""
            SK_FrmCusparty.Height = 425
        End If
        TotValue = Nothing
        ToValueArr = Nothing
    End Sub

End Module
