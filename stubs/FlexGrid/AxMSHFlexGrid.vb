' Stand-in for the ActiveX Microsoft Hierarchical FlexGrid (MSHFLXGD.OCX) and its AxImp wrapper
' (AxMSHierarchicalFlexGridLib / MSHierarchicalFlexGridLib), which are COM and not on this
' machine. A plain grid control on DataGridView with the members and events the program uses.
' Rows, columns and widths follow the FlexGrid: fixed rows and columns are ordinary (frozen)
' rows and columns of the grid, ColWidth and RowHeight are in twips (15 to a pixel), and the
' Cell* properties act on the current cell, or on Row..RowSel x Col..ColSel when FillStyle is 1.
Imports System.ComponentModel

Namespace Global.MSHierarchicalFlexGridLib

    Public Enum GridLineSettings
        flexGridNone = 0
        flexGridFlat = 1
        flexGridInset = 2
        flexGridRaised = 3
    End Enum

End Namespace

Namespace Global.AxMSHierarchicalFlexGridLib

    ''' <summary>The arguments of the grid's KeyPress event: the character typed, as a VB6 key code.</summary>
    Public Class DMSHFlexGridEvents_KeyPressEvent
        Public keyAscii As Short

        Public Sub New(ByVal keyAscii As Short)
            Me.keyAscii = keyAscii
        End Sub
    End Class

    Public Delegate Sub DMSHFlexGridEvents_KeyPressEventHandler(ByVal sender As Object, ByVal e As DMSHFlexGridEvents_KeyPressEvent)

    Public Class AxMSHFlexGrid
        Inherits DataGridView

        Public Event DblClick As EventHandler
        Public Event EnterCell As EventHandler
        Public Event LeaveCell As EventHandler
        Public Event KeyPressEvent As DMSHFlexGridEvents_KeyPressEventHandler

        Private Const TwipsPerPixel As Integer = 15

        Private Class CellPic
            Public Image As Image
            Public Alignment As Short
        End Class

        Private curRow, curCol, selRow, selCol As Integer
        Private fixedRowCount, fixedColCount As Integer
        Private fixedColor As Color = SystemColors.Control
        Private fixedGridColor As Color = Color.Black
        Private lines As MSHierarchicalFlexGridLib.GridLineSettings = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat
        Private linesFixed As MSHierarchicalFlexGridLib.GridLineSettings = MSHierarchicalFlexGridLib.GridLineSettings.flexGridFlat
        Private boundRecordset As Object
        Private fieldNames As New List(Of String)
        Private colAlign As New Dictionary(Of Integer, Short)
        Private colAlignFixed As New Dictionary(Of Integer, Short)
        Private colDataValues As New Dictionary(Of Integer, Integer)
        Private syncing As Boolean
        Private userInput As Boolean
        Private enterRaised As Boolean

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            AllowUserToOrderColumns = False
            RowHeadersVisible = False
            ColumnHeadersVisible = False
            Me.ReadOnly = True
            MultiSelect = False
            SelectionMode = DataGridViewSelectionMode.CellSelect
            EditMode = DataGridViewEditMode.EditProgrammatically
            BackgroundColor = SystemColors.AppWorkspace
            DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
            ' The FlexGrid starts with 2 rows and 2 columns, one of each fixed.
            Cols = 2
            Rows = 2
            FixedRows = 1
            FixedCols = 1
            Row = 1
            Col = 1
        End Sub

        ''' <summary>Kept for the designer code of the ActiveX control; holds nothing.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property OcxState As AxHost.State

        Public Shadows Property Rows As Integer
            Get
                Return MyBase.Rows.Count
            End Get
            Set(ByVal value As Integer)
                syncing = True
                Try
                    MyBase.RowCount = value
                Finally
                    syncing = False
                End Try
                ApplyFixed()
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return MyBase.Columns.Count
            End Get
            Set(ByVal value As Integer)
                syncing = True
                Try
                    Do While MyBase.Columns.Count > value
                        MyBase.Columns.RemoveAt(MyBase.Columns.Count - 1)
                    Loop
                    Do While MyBase.Columns.Count < value
                        Dim c As New DataGridViewTextBoxColumn
                        c.SortMode = DataGridViewColumnSortMode.NotSortable
                        c.MinimumWidth = 2
                        c.Width = 64
                        MyBase.Columns.Add(c)
                    Loop
                Finally
                    syncing = False
                End Try
                ApplyFixed()
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return fixedRowCount
            End Get
            Set(ByVal value As Integer)
                fixedRowCount = value
                ApplyFixed()
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return fixedColCount
            End Get
            Set(ByVal value As Integer)
                fixedColCount = value
                ApplyFixed()
            End Set
        End Property

        Public Property BackColorFixed As Color
            Get
                Return fixedColor
            End Get
            Set(ByVal value As Color)
                fixedColor = value
                ApplyFixed()
            End Set
        End Property

        Public Property GridColorFixed As Color
            Get
                Return fixedGridColor
            End Get
            Set(ByVal value As Color)
                ' The colour is only stored in this stub and never drawn: fixed cells get the same
                ' grid lines as all others, unlike the FlexGrid, which draws the lines of its
                ' fixed cells in GridColorFixed.
                fixedGridColor = value
            End Set
        End Property

        Public Property GridLines As MSHierarchicalFlexGridLib.GridLineSettings
            Get
                Return lines
            End Get
            Set(ByVal value As MSHierarchicalFlexGridLib.GridLineSettings)
                lines = value
                Select Case value
                    Case MSHierarchicalFlexGridLib.GridLineSettings.flexGridNone : CellBorderStyle = DataGridViewCellBorderStyle.None
                    Case MSHierarchicalFlexGridLib.GridLineSettings.flexGridInset : CellBorderStyle = DataGridViewCellBorderStyle.Sunken
                    Case MSHierarchicalFlexGridLib.GridLineSettings.flexGridRaised : CellBorderStyle = DataGridViewCellBorderStyle.Raised
                    Case Else : CellBorderStyle = DataGridViewCellBorderStyle.Single
                End Select
            End Set
        End Property

        Public Property GridLinesFixed As MSHierarchicalFlexGridLib.GridLineSettings
            Get
                Return linesFixed
            End Get
            Set(ByVal value As MSHierarchicalFlexGridLib.GridLineSettings)
                ' Only stored in this stub: fixed cells keep the CellBorderStyle that GridLines
                ' chose, whereas the FlexGrid gives the fixed cells their own line style from this
                ' setting.
                linesFixed = value
            End Set
        End Property

        ''' <summary>The current row; setting it also collapses the selection to it.</summary>
        Public Property Row As Integer
            Get
                Return curRow
            End Get
            Set(ByVal value As Integer)
                ' An invalid value throws a .NET ArgumentOutOfRangeException in this stub rather
                ' than the COM error the FlexGrid raises.
                If value < 0 OrElse value >= Rows Then Throw New ArgumentOutOfRangeException("Row", "Invalid Row value")
                curRow = value
                selRow = value
                ShowCurrent()
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return curCol
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= Cols Then Throw New ArgumentOutOfRangeException("Col", "Invalid Col value")
                curCol = value
                selCol = value
                ShowCurrent()
            End Set
        End Property

        Public Property RowSel As Integer
            Get
                Return selRow
            End Get
            Set(ByVal value As Integer)
                ' Only stored in this stub: there is no range check and nothing is highlighted,
                ' since MultiSelect is off. The FlexGrid shows Row..RowSel x Col..ColSel as
                ' selected.
                selRow = value
            End Set
        End Property

        Public Property ColSel As Integer
            Get
                Return selCol
            End Get
            Set(ByVal value As Integer)
                selCol = value
            End Set
        End Property

        ''' <summary>0: the Cell* properties and Text change the current cell only; 1: the whole selection.</summary>
        Public Property FillStyle As Integer

        Public Property TextMatrix(ByVal r As Integer, ByVal c As Integer) As String
            Get
                Dim v = MyBase.Rows(r).Cells(c).Value
                If v Is Nothing Then Return ""
                Return v.ToString()
            End Get
            Set(ByVal value As String)
                MyBase.Rows(r).Cells(c).Value = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return TextMatrix(curRow, curCol)
            End Get
            Set(ByVal value As String)
                For Each cell In FillCells()
                    cell.Value = value
                Next
            End Set
        End Property

        Public Property CellBackColor As Color
            Get
                Return MyBase.Rows(curRow).Cells(curCol).InheritedStyle.BackColor
            End Get
            Set(ByVal value As Color)
                For Each cell In FillCells()
                    cell.Style.BackColor = value
                    cell.Style.SelectionBackColor = value
                    cell.Style.SelectionForeColor = cell.InheritedStyle.ForeColor
                Next
            End Set
        End Property

        Public Property CellPicture As Image
            Get
                Dim p = TryCast(MyBase.Rows(curRow).Cells(curCol).Tag, CellPic)
                If p Is Nothing Then Return Nothing
                Return p.Image
            End Get
            Set(ByVal value As Image)
                For Each cell In FillCells()
                    PicOf(cell).Image = value
                    InvalidateCell(cell)
                Next
            End Set
        End Property

        Public Property CellPictureAlignment As Short
            Get
                Dim p = TryCast(MyBase.Rows(curRow).Cells(curCol).Tag, CellPic)
                If p Is Nothing Then Return 0
                Return p.Alignment
            End Get
            Set(ByVal value As Short)
                For Each cell In FillCells()
                    PicOf(cell).Alignment = value
                    InvalidateCell(cell)
                Next
            End Set
        End Property

        ''' <summary>Column width in twips.</summary>
        Public Property ColWidth(ByVal index As Integer) As Integer
            Get
                Return MyBase.Columns(index).Width * TwipsPerPixel
            End Get
            Set(ByVal value As Integer)
                ' Any value under 30 twips gives a 2-pixel column in this stub. So -1 does not
                ' restore the default width as in the FlexGrid, and 0 leaves a thin column where
                ' the FlexGrid hides it.
                MyBase.Columns(index).Width = Math.Max(2, value \ TwipsPerPixel)
            End Set
        End Property

        ''' <summary>Row height in twips.</summary>
        Public Property RowHeight(ByVal index As Integer) As Integer
            Get
                Return MyBase.Rows(index).Height * TwipsPerPixel
            End Get
            Set(ByVal value As Integer)
                MyBase.Rows(index).MinimumHeight = 2
                ' As with ColWidth, any value under 30 twips gives 2 pixels in this stub. So -1
                ' does not restore the default height, and 0 does not hide the row as it does in
                ' the FlexGrid.
                MyBase.Rows(index).Height = Math.Max(2, value \ TwipsPerPixel)
            End Set
        End Property

        ''' <summary>Alignment of the column's non-fixed cells (FlexGrid AlignmentSettings, 0..9).</summary>
        Public Property ColAlignment(ByVal index As Integer) As Short
            Get
                If colAlign.ContainsKey(index) Then Return colAlign(index)
                Return 9
            End Get
            Set(ByVal value As Short)
                colAlign(index) = value
                MyBase.Columns(index).DefaultCellStyle.Alignment = ToAlignment(value)
                ApplyFixed()
            End Set
        End Property

        ''' <summary>Alignment of the column's cells in the fixed rows.</summary>
        Public Property ColAlignmentFixed(ByVal index As Integer) As Short
            Get
                If colAlignFixed.ContainsKey(index) Then Return colAlignFixed(index)
                Return 9
            End Get
            Set(ByVal value As Short)
                colAlignFixed(index) = value
                ApplyFixed()
            End Set
        End Property

        ''' <summary>A number the program keeps with a column.</summary>
        Public Property ColData(ByVal index As Integer) As Integer
            Get
                If colDataValues.ContainsKey(index) Then Return colDataValues(index)
                Return 0
            End Get
            Set(ByVal value As Integer)
                colDataValues(index) = value
            End Set
        End Property

        ''' <summary>The name of the recordset field shown in a column (band 0 only), or "".</summary>
        Public ReadOnly Property DataField(ByVal band As Integer, ByVal index As Integer) As String
            Get
                Dim i = index - fixedColCount
                If band <> 0 OrElse i < 0 OrElse i >= fieldNames.Count Then Return ""
                Return fieldNames(i)
            End Get
        End Property

        ''' <summary>
        ''' Binding copies the recordset into the grid: the fixed rows and columns stay, the field
        ''' names go into row 0 from the first non-fixed column on, and one row per record follows
        ''' the fixed rows. The recordset may be closed afterwards.
        ''' </summary>
        Public Property Recordset As Object
            Get
                Return boundRecordset
            End Get
            Set(ByVal value As Object)
                boundRecordset = value
                fieldNames.Clear()
                If value Is Nothing Then Exit Property
                ' Only band 0 is copied in this stub. The child bands of a hierarchical recordset,
                ' which the Hierarchical FlexGrid can show, are never read, and DataField gives ""
                ' for every other band.
                Dim fieldCount As Integer = value.Fields.Count
                For i = 0 To fieldCount - 1
                    fieldNames.Add(CStr(value.Fields.Item(i).Name))
                Next
                Dim records As New List(Of String())
                Do While Not CBool(value.EOF)
                    Dim texts(fieldCount - 1) As String
                    For i = 0 To fieldCount - 1
                        Dim v As Object = value.Fields.Item(i).Value
                        texts(i) = If(v Is Nothing OrElse IsDBNull(v), "", CStr(v))
                    Next
                    records.Add(texts)
                    value.MoveNext()
                Loop
                Dim firstCol = fixedColCount
                Cols = firstCol + fieldCount
                Rows = fixedRowCount + records.Count
                For i = 0 To fieldCount - 1
                    TextMatrix(0, firstCol + i) = fieldNames(i)
                Next
                For r = 0 To records.Count - 1
                    For i = 0 To fieldCount - 1
                        TextMatrix(fixedRowCount + r, firstCol + i) = records(r)(i)
                    Next
                Next
            End Set
        End Property

        ''' <summary>The first non-fixed row shown at the top.</summary>
        Public Property TopRow As Integer
            Get
                Return Math.Max(FirstDisplayedScrollingRowIndex, fixedRowCount)
            End Get
            Set(ByVal value As Integer)
                If value >= fixedRowCount AndAlso value < Rows Then FirstDisplayedScrollingRowIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Setting it sorts the rows Row..RowSel on the text of column Col: 1 and 2 generic
        ''' (numbers as numbers) ascending and descending, 5 and 6 as text ignoring case.
        ''' </summary>
        Public Shadows WriteOnly Property Sort As Integer
            Set(ByVal value As Integer)
                Dim first = Math.Min(curRow, selRow), last = Math.Max(curRow, selRow)
                Dim keyCol = curCol
                ' Only column Col is a key in this stub, while the FlexGrid sorts on Col..ColSel
                ' from left to right. Value 0 sorts here as ascending text, where the FlexGrid
                ' does not sort at all. Values 3 and 4 (numeric), 7 and 8 (case-sensitive) and 9
                ' (custom, through the Compare event) all fall to ascending case-insensitive text.
                ' For example, 4 on "9" and "10" puts "10" first.
                Dim generic = value = 1 OrElse value = 2
                Dim descending = value = 2 OrElse value = 6
                Dim saved As New List(Of Object())
                For r = first To last
                    Dim cells = MyBase.Rows(r).Cells
                    Dim rowData(cells.Count * 3 - 1) As Object
                    For c = 0 To cells.Count - 1
                        rowData(c * 3) = cells(c).Value
                        rowData(c * 3 + 1) = cells(c).Tag
                        rowData(c * 3 + 2) = If(cells(c).HasStyle, cells(c).Style.Clone(), Nothing)
                    Next
                    saved.Add(rowData)
                Next
                Dim compare As Comparison(Of Object()) =
                    Function(a, b)
                        Dim x = If(a(keyCol * 3), "").ToString(), y = If(b(keyCol * 3), "").ToString()
                        Dim result As Integer
                        If generic AndAlso IsNumeric(x) AndAlso IsNumeric(y) Then
                            result = Val(x).CompareTo(Val(y))
                        Else
                            result = String.Compare(x, y, StringComparison.OrdinalIgnoreCase)
                        End If
                        Return If(descending, -result, result)
                    End Function
                Dim ordered = saved.OrderBy(Function(d) d, Comparer(Of Object()).Create(compare)).ToList()
                For r = first To last
                    Dim cells = MyBase.Rows(r).Cells
                    Dim rowData = ordered(r - first)
                    For c = 0 To cells.Count - 1
                        cells(c).Value = rowData(c * 3)
                        cells(c).Tag = rowData(c * 3 + 1)
                        cells(c).Style = TryCast(rowData(c * 3 + 2), DataGridViewCellStyle)
                    Next
                Next
            End Set
        End Property

        ''' <summary>The cells the Cell* properties act on.</summary>
        Private Function FillCells() As List(Of DataGridViewCell)
            Dim list As New List(Of DataGridViewCell)
            If FillStyle = 1 Then
                For r = Math.Min(curRow, selRow) To Math.Max(curRow, selRow)
                    For c = Math.Min(curCol, selCol) To Math.Max(curCol, selCol)
                        list.Add(MyBase.Rows(r).Cells(c))
                    Next
                Next
            Else
                list.Add(MyBase.Rows(curRow).Cells(curCol))
            End If
            Return list
        End Function

        ''' <summary>The picture settings a cell keeps in its Tag, made on first use.</summary>
        Private Shared Function PicOf(ByVal cell As DataGridViewCell) As CellPic
            If TypeOf cell.Tag IsNot CellPic Then cell.Tag = New CellPic
            Return CType(cell.Tag, CellPic)
        End Function

        Private Shared Function ToAlignment(ByVal value As Short) As DataGridViewContentAlignment
            Select Case value
                Case 0 : Return DataGridViewContentAlignment.TopLeft
                Case 1 : Return DataGridViewContentAlignment.MiddleLeft
                Case 2 : Return DataGridViewContentAlignment.BottomLeft
                Case 3 : Return DataGridViewContentAlignment.TopCenter
                Case 4 : Return DataGridViewContentAlignment.MiddleCenter
                Case 5 : Return DataGridViewContentAlignment.BottomCenter
                Case 6 : Return DataGridViewContentAlignment.TopRight
                Case 7 : Return DataGridViewContentAlignment.MiddleRight
                Case 8 : Return DataGridViewContentAlignment.BottomRight
                ' Value 9, the FlexGrid's general alignment and the default ColAlignment returns,
                ' gives NotSet in this stub. Text and numbers then both take the grid's default
                ' alignment, whereas the FlexGrid puts text to the left and numbers to the right.
                Case Else : Return DataGridViewContentAlignment.NotSet
            End Select
        End Function

        ''' <summary>Freezes and colours the fixed rows and columns.</summary>
        Private Sub ApplyFixed()
            For c = 0 To MyBase.Columns.Count - 1
                Dim fixedCol = c < fixedColCount
                MyBase.Columns(c).Frozen = fixedCol
                MyBase.Columns(c).DefaultCellStyle.BackColor = If(fixedCol, fixedColor, Color.Empty)
                MyBase.Columns(c).DefaultCellStyle.SelectionBackColor = If(fixedCol, fixedColor, Color.Empty)
                MyBase.Columns(c).DefaultCellStyle.SelectionForeColor = If(fixedCol, SystemColors.ControlText, Color.Empty)
            Next
            For r = 0 To MyBase.Rows.Count - 1
                Dim fixedRow = r < fixedRowCount
                MyBase.Rows(r).Frozen = fixedRow
                Dim style = MyBase.Rows(r).DefaultCellStyle
                style.BackColor = If(fixedRow, fixedColor, Color.Empty)
                style.SelectionBackColor = If(fixedRow, fixedColor, Color.Empty)
                style.SelectionForeColor = If(fixedRow, SystemColors.ControlText, Color.Empty)
                If fixedRow Then
                    For Each kv In colAlignFixed
                        If kv.Key < MyBase.Columns.Count Then MyBase.Rows(r).Cells(kv.Key).Style.Alignment = ToAlignment(kv.Value)
                    Next
                End If
            Next
        End Sub

        ''' <summary>Moves the grid's own current cell to Row/Col, without raising the cell events.</summary>
        Private Sub ShowCurrent()
            If syncing Then Exit Sub
            syncing = True
            Try
                Dim cell = MyBase.Rows(curRow).Cells(curCol)
                If cell.Visible AndAlso Not ReferenceEquals(CurrentCell, cell) Then CurrentCell = cell
            Catch ex As Exception
            Finally
                syncing = False
            End Try
        End Sub

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            If Visible AndAlso curRow < Rows AndAlso curCol < Cols Then ShowCurrent()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            If curRow < Rows AndAlso curCol < Cols Then ShowCurrent()
        End Sub

        ''' <summary>
        ''' A move of the current cell by the mouse or the keyboard becomes the grid's Row/Col,
        ''' between LeaveCell (still on the old cell) and EnterCell. Fixed cells cannot be entered.
        ''' Moves the grid makes by itself (while filling, on showing) are put back.
        ''' </summary>
        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If syncing OrElse CurrentCell Is Nothing Then Exit Sub
            Dim r = CurrentCell.RowIndex, c = CurrentCell.ColumnIndex
            If r = curRow AndAlso c = curCol Then Exit Sub
            If Not userInput OrElse r < fixedRowCount OrElse c < fixedColCount Then
                If curRow < Rows AndAlso curCol < Cols Then BeginInvokeShowCurrent()
                Exit Sub
            End If
            RaiseEvent LeaveCell(Me, EventArgs.Empty)
            curRow = r : selRow = r
            curCol = c : selCol = c
            RaiseEvent EnterCell(Me, EventArgs.Empty)
        End Sub

        Private Sub BeginInvokeShowCurrent()
            If IsHandleCreated Then
                BeginInvoke(New MethodInvoker(AddressOf ShowCurrent))
            End If
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            userInput = True
            Try
                MyBase.OnMouseDown(e)
            Finally
                userInput = False
            End Try
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            userInput = True
            Try
                MyBase.OnKeyDown(e)
            Finally
                userInput = False
            End Try
        End Sub

        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            userInput = True
            Try
                Return MyBase.ProcessDialogKey(keyData)
            Finally
                userInput = False
            End Try
        End Function

        ''' <summary>Enter does not move down a row as in a DataGridView: it is a KeyPress of 13.</summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            If keyData = Keys.Enter Then
                enterRaised = True
                RaiseEvent KeyPressEvent(Me, New DMSHFlexGridEvents_KeyPressEvent(13))
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.KeyChar = ControlChars.Cr AndAlso enterRaised Then
                enterRaised = False
                Exit Sub
            End If
            RaiseEvent KeyPressEvent(Me, New DMSHFlexGridEvents_KeyPressEvent(AscW(e.KeyChar)))
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            RaiseEvent DblClick(Me, e)
        End Sub

        ''' <summary>Draws a cell's picture over its background, as CellPictureAlignment says.</summary>
        Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            If e.Handled OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim p = TryCast(MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag, CellPic)
            If p Is Nothing OrElse p.Image Is Nothing Then Exit Sub
            e.Paint(e.CellBounds, DataGridViewPaintParts.All)
            Dim b = e.CellBounds
            Dim w = Math.Min(p.Image.Width, b.Width), h = Math.Min(p.Image.Height, b.Height)
            Dim x As Integer
            ' Only the horizontal part of 0..8 is used, and the picture is always centred
            ' vertically. The FlexGrid's 9 (stretch) and 10 (tile) are drawn here as a single
            ' centred picture, no larger than the cell.
            Select Case p.Alignment
                Case 0, 1, 2 : x = b.Left
                Case 6, 7, 8 : x = b.Right - w
                Case Else : x = b.Left + (b.Width - w) \ 2
            End Select
            e.Graphics.DrawImage(p.Image, New Rectangle(x, b.Top + (b.Height - h) \ 2, w, h))
            e.Handled = True
        End Sub

    End Class

End Namespace
