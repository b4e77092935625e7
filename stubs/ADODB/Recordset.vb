' Stand-in for ADODB.Recordset, Fields and Field (ADO 2.x, a COM library not available here) over
' the Jet/ACE database files, which are SQLite files opened through JetEngine. A table opened by
' name is read on first use, so opening many tables stays cheap; AddNew/Update/Delete write back
' to the table by rowid (a table opened by name, or a SELECT over one table).
Imports System.Text.RegularExpressions

Namespace Global.ADODB

    Public Class Recordset

        Private Const RowId As String = "__rowid"
        Private Const NoCurrent As String = "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record."

        Private con As Connection
        Private selectSql As String
        Private table As String
        Private data As DataTable
        Private rows As List(Of DataRow)
        Private columns As List(Of DataColumn)
        Private pos As Integer
        Private isOpen As Boolean
        Private justDeleted As Boolean
        Private adding As DataRow
        Private ReadOnly changed As New List(Of DataColumn)
        Private filterValue As Object = ""

        Private Shared ReadOnly singleTable As New Regex("^\s*select\s+(?!distinct\b|top\b)([^()]*?)\s+from\s+\[?(\w+)\]?\s*((where|order)\b.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ''' <summary>
        ''' Opens a table by name, a SELECT, or runs an action statement (the recordset then stays
        ''' closed). A missing table fails here; a table's rows are read on first use.
        ''' </summary>
        Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Connection, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified)
            ' CursorType and LockType are ignored. A single-table source can always be written and
            ' RecordCount always counts the rows. In ADO the default forward-only, read-only
            ' cursor refuses updates.
            If isOpen Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            Dim text = CStr(Source).Trim()
            Dim first = text.Split({" "c, vbTab(0), vbCr(0), vbLf(0), "("c}, 2)(0).ToLowerInvariant()
            If {"insert", "update", "delete", "create", "drop", "alter"}.Contains(first) Then
                ActiveConnection.Execute(text)
                Exit Sub
            End If
            data = Nothing
            filterValue = ""
            If first = "select" Then
                Dim m = singleTable.Match(text)
                If m.Success AndAlso ActiveConnection.HasTable(m.Groups(2).Value) Then
                    table = m.Groups(2).Value
                    text = Regex.Replace(text, "^\s*select\s", "select rowid as " & RowId & ", ", RegexOptions.IgnoreCase)
                Else
                    table = Nothing
                End If
                con = ActiveConnection
                selectSql = text
                Load()
            Else
                If Not ActiveConnection.HasTable(text.Trim("["c, "]"c)) Then
                    Throw New InvalidOperationException("The Microsoft Jet database engine cannot find the input table or query '" & text & "'. Make sure it exists and that its name is spelled correctly.")
                End If
                con = ActiveConnection
                table = text.Trim("["c, "]"c)
                selectSql = "select rowid as " & RowId & ", * from [" & table & "]"
            End If
            isOpen = True
            con.OpenRecordsets.Add(Me)
        End Sub

        Private Sub Load()
            If data IsNot Nothing Then Exit Sub
            Dim dt As New DataTable
            Using cmd = con.Command(selectSql)
                PmsPatch.JetEngine.Fill(cmd, dt)
            End Using
            If dt.Columns.Contains(RowId) AndAlso dt.Rows.Count = 0 Then dt.Columns(RowId).DataType = GetType(Long)
            data = dt
            columns = dt.Columns.Cast(Of DataColumn)().Where(Function(c) c.ColumnName <> RowId).ToList()
            rows = dt.Rows.Cast(Of DataRow)().ToList()
            pos = 0
            justDeleted = False
        End Sub

        Private Function Loaded() As Recordset
            If Not isOpen Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Load()
            Return Me
        End Function

        Public Sub Close()
            If Not isOpen Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            isOpen = False
            data = Nothing
            rows = Nothing
            ' A pending AddNew or field change is dropped without being written. ADO instead
            ' raises an error when Close is called during an edit in immediate update mode.
            adding = Nothing
            changed.Clear()
            con.OpenRecordsets.Remove(Me)
        End Sub

        Public ReadOnly Property State As Integer
            Get
                Return If(isOpen, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Loaded()
                Return Not justDeleted AndAlso pos >= rows.Count
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                ' This is always the real count of rows shown. ADO gives -1 for a forward-only
                ' cursor.
                Return Loaded().rows.Count
            End Get
        End Property

        ''' <summary>1-based position of the current record; -3 at EOF (ADO's adPosEOF).</summary>
        Public ReadOnly Property AbsolutePosition As Integer
            Get
                Loaded()
                If pos >= rows.Count Then Return -3
                Return pos + 1
            End Get
        End Property

        Public Sub MoveFirst()
            Move(0)
        End Sub

        Public Sub MoveLast()
            Move(Loaded().rows.Count - 1)
        End Sub

        Public Sub MoveNext()
            Loaded()
            If justDeleted Then
                SaveChanges()
                justDeleted = False
                Exit Sub
            End If
            If pos >= rows.Count Then Throw New InvalidOperationException(NoCurrent)
            SaveChanges()
            pos += 1
        End Sub

        Private Sub Move(ByVal index As Integer)
            Loaded()
            If rows.Count = 0 Then Throw New InvalidOperationException(NoCurrent)
            SaveChanges()
            justDeleted = False
            pos = index
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property

        Friend ReadOnly Property FieldColumns As List(Of DataColumn)
            Get
                Return Loaded().columns
            End Get
        End Property

        Friend Function Column(ByVal index As Object) As DataColumn
            Dim cols = FieldColumns
            Dim c As DataColumn
            If TypeOf index Is String Then
                c = cols.FirstOrDefault(Function(x) String.Equals(x.ColumnName, CStr(index), StringComparison.OrdinalIgnoreCase))
            Else
                Dim i = CInt(index)
                c = If(i >= 0 AndAlso i < cols.Count, cols(i), Nothing)
            End If
            If c Is Nothing Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            Return c
        End Function

        Private Function Current() As DataRow
            Loaded()
            If justDeleted OrElse pos >= rows.Count Then Throw New InvalidOperationException(NoCurrent)
            Return rows(pos)
        End Function

        Friend Function GetValue(ByVal c As DataColumn) As Object
            Return Current()(c)
        End Function

        ''' <summary>Sets a field of the current record; Update (or moving on) writes it.</summary>
        Friend Sub SetValue(ByVal c As DataColumn, ByVal value As Object)
            Dim row = Current()
            row(c) = PmsPatch.JetEngine.ToType(value, c.DataType)
            If Not changed.Contains(c) Then changed.Add(c)
        End Sub

        Public Sub AddNew()
            Loaded()
            SaveChanges()
            adding = data.NewRow()
            data.Rows.Add(adding)
            rows.Add(adding)
            pos = rows.Count - 1
            justDeleted = False
        End Sub

        Public Sub Update()
            Loaded()
            If adding Is Nothing AndAlso changed.Count = 0 Then Exit Sub
            ' A SELECT over a join, or one with DISTINCT, TOP or a parenthesised expression, is
            ' read-only here, even where Jet would let it be updated.
            If table Is Nothing Then Throw New InvalidOperationException("Cannot update. Database or object is read-only.")
            Dim row = Current()
            Using cmd = con.Command("")
                If adding IsNot Nothing Then
                    If changed.Count = 0 Then
                        cmd.CommandText = "insert into [" & table & "] default values"
                    Else
                        cmd.CommandText = "insert into [" & table & "] (" & String.Join(",", changed.Select(Function(c) "[" & c.ColumnName & "]")) & ") values (" & String.Join(",", changed.Select(Function(c) "?")) & ")"
                    End If
                Else
                    cmd.CommandText = "update [" & table & "] set " & String.Join(",", changed.Select(Function(c) "[" & c.ColumnName & "]=?")) & " where rowid=?"
                End If
                For Each c In changed
                    PmsPatch.JetEngine.AddParameter(cmd, row(c))
                Next
                If adding Is Nothing Then PmsPatch.JetEngine.AddParameter(cmd, row(RowId))
                cmd.ExecuteNonQuery()
            End Using
            If adding IsNot Nothing Then
                Using cmd = con.Command("select last_insert_rowid()")
                    row(RowId) = cmd.ExecuteScalar()
                End Using
            End If
            adding = Nothing
            changed.Clear()
        End Sub

        Private Sub SaveChanges()
            If adding IsNot Nothing OrElse changed.Count > 0 Then Update()
        End Sub

        ''' <summary>Deletes the current record; MoveNext then goes to the record after it.</summary>
        Public Sub Delete(Optional ByVal AffectRecords As AffectEnum = AffectEnum.adAffectCurrent)
            ' AffectRecords is ignored and only the current record is deleted. In ADO,
            ' adAffectGroup deletes every record the current Filter shows.
            Dim row = Current()
            If table Is Nothing Then Throw New InvalidOperationException("Cannot update. Database or object is read-only.")
            If adding Is row Then
                adding = Nothing
                changed.Clear()
            Else
                Using cmd = con.Command("delete from [" & table & "] where rowid=?")
                    PmsPatch.JetEngine.AddParameter(cmd, row(RowId))
                    cmd.ExecuteNonQuery()
                End Using
            End If
            rows.RemoveAt(pos)
            data.Rows.Remove(row)
            justDeleted = True
        End Sub

        ''' <summary>
        ''' Shows only the records meeting the criteria ("col op value [AND|OR ...]"); "" or
        ''' adFilterNone shows all. The current record becomes the first shown.
        ''' </summary>
        Public Property Filter As Object
            Get
                Return filterValue
            End Get
            Set(ByVal value As Object)
                Loaded()
                SaveChanges()
                filterValue = value
                ' Any value that is not a string, including every FilterGroupEnum constant, shows
                ' all records. In ADO, constants such as adFilterPendingRecords pick a subset.
                Dim criteria = If(TypeOf value Is String, CStr(value).Trim(), "")
                rows = If(criteria = "", data.Rows.Cast(Of DataRow)().ToList(), data.Select(criteria).ToList())
                pos = 0
                justDeleted = False
            End Set
        End Property

        ''' <summary>
        ''' Moves forward to the next record (from the current one, after SkipRecords) meeting the
        ''' criteria ("col op value"); to EOF when there is none.
        ''' </summary>
        Public Sub Find(ByVal Criteria As String, Optional ByVal SkipRecords As Integer = 0, Optional ByVal SearchDirection As SearchDirectionEnum = SearchDirectionEnum.adSearchForward)
            Loaded()
            SaveChanges()
            ' SearchDirection is ignored and the search always runs forward. In ADO,
            ' adSearchBackward searches toward the start. Criteria joined by AND or OR are
            ' accepted here, though ADO's Find takes a single column comparison only.
            Dim matches As New HashSet(Of DataRow)(data.Select(Criteria))
            justDeleted = False
            pos += SkipRecords
            While pos < rows.Count AndAlso Not matches.Contains(rows(pos))
                pos += 1
            End While
        End Sub

    End Class

    Public Class Fields
        Private ReadOnly rs As Recordset

        Friend Sub New(ByVal rs As Recordset)
            Me.rs = rs
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return New Field(rs, rs.Column(Index))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return rs.FieldColumns.Count
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly rs As Recordset
        Private ReadOnly col As DataColumn

        Friend Sub New(ByVal rs As Recordset, ByVal col As DataColumn)
            Me.rs = rs
            Me.col = col
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return col.ColumnName
            End Get
        End Property

        Public Property Value As Object
            Get
                Return rs.GetValue(col)
            End Get
            Set(ByVal v As Object)
                rs.SetValue(col, v)
            End Set
        End Property
    End Class

End Namespace
