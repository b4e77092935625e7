' Stand-in for DAO (Microsoft DAO 3.6 / ACE DAO, a COM library not on this machine): the members
' the program calls. A database opened with the "foxpro 2.5;" or "dBase IV;" connect string is a
' folder of .dbf files (DbfTable reads and writes them); a table is a .dbf file named without
' regard to case.
Imports System.Text.RegularExpressions

Namespace Global.DAO

    Public Enum RecordsetTypeEnum
        dbOpenDynaset = 2
    End Enum

    Public Enum UpdateTypeEnum
        dbUpdateRegular = 1
    End Enum

    Public Class DBEngine
        Private ReadOnly first As New Workspace

        Public ReadOnly Property Workspaces(ByVal Index As Integer) As Workspace
            Get
                If Index <> 0 Then Err.Raise(3265, "DAO.Workspaces", "Item not found in this collection.")
                Return first
            End Get
        End Property
    End Class

    Public Class Workspace
        Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
            Dim c As String = LCase(CStr(If(Connect, "")))
            ' Only a FoxPro or dBase connect string is accepted. An empty Connect, which in DAO
            ' opens an Access database file, raises 3170 here. Options and ReadOnly are ignored,
            ' so a database opened read-only can still be written.
            If Not (c.StartsWith("foxpro") OrElse c.StartsWith("dbase")) Then Err.Raise(3170, "DAO.Workspace", "Could not find installable ISAM.")
            Dim folder = Global.PmsPatch.JetEngine.ResolvePath(Name)
            If folder Is Nothing OrElse Not IO.Directory.Exists(folder) Then Err.Raise(3044, "DAO.Workspace", "'" & Name & "' is not a valid path.  Make sure that the path name is spelled correctly and that you are connected to the server on which the file resides.")
            Return New Database(folder)
        End Function
    End Class

    Public Class Database
        Private ReadOnly folder As String
        Private ReadOnly tables As New Dictionary(Of String, DbfTable)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal folder As String)
            Me.folder = folder
        End Sub

        ''' <summary>The table (its .dbf file, found without regard to case), loaded once per database.</summary>
        Private Function Table(ByVal name As String) As DbfTable
            name = name.Trim()
            If tables.ContainsKey(name) Then Return tables(name)
            Dim path = IO.Directory.GetFiles(folder).FirstOrDefault(Function(f) String.Equals(IO.Path.GetFileName(f), name & ".dbf", StringComparison.OrdinalIgnoreCase))
            If path Is Nothing Then Err.Raise(3078, "DAO.Database", "The Microsoft Jet database engine cannot find the input table or query '" & name & "'.  Make sure it exists and that its name is spelled correctly.")
            tables(name) = DbfTable.Load(path)
            Return tables(name)
        End Function

        ''' <summary>Opens a table by name or by "select * from table".</summary>
        Public Function OpenRecordset(ByVal Name As String, Optional ByVal [Type] As Object = Nothing, Optional ByVal Options As Object = Nothing, Optional ByVal LockEdit As Object = Nothing) As Recordset
            ' Type, Options and LockEdit are ignored. Any text other than "select * from table" is
            ' taken as a table name, so a query with a WHERE clause fails as an unknown table.
            Dim m = Regex.Match(Name, "^\s*select\s+\*\s+from\s+(\S+)\s*$", RegexOptions.IgnoreCase)
            Return New Recordset(Table(If(m.Success, m.Groups(1).Value, Name)))
        End Function

        ''' <summary>Runs "delete [*] from table": every record of the table is flagged deleted.</summary>
        Public Sub Execute(ByVal Query As String, Optional ByVal Options As Object = Nothing)
            Dim m = Regex.Match(Query, "^\s*delete\s+(\*\s*)?from\s+(\S+)\s*$", RegexOptions.IgnoreCase)
            ' Any other action query, including a DELETE with a WHERE clause, raises 3129 here,
            ' though Jet runs such statements.
            If Not m.Success Then Err.Raise(3129, "DAO.Database", "Invalid SQL statement; expected 'DELETE', 'INSERT', 'PROCEDURE', 'SELECT', or 'UPDATE'.")
            Dim t = Table(m.Groups(2).Value)
            For Each r In t.Records
                r.Deleted = True
            Next
            t.Save()
        End Sub

        Public Sub Close()
            tables.Clear()
        End Sub
    End Class

    Public Class Recordset
        Friend ReadOnly Table As DbfTable
        Private ReadOnly rows As List(Of DbfRecord)
        Private pos As Integer
        Friend Buffer() As Object
        Private adding As Boolean

        Friend Sub New(ByVal table As DbfTable)
            Me.Table = table
            rows = table.Records.Where(Function(r) Not r.Deleted).ToList()
            Fields = New Fields(Me)
        End Sub

        Public ReadOnly Property Fields As Fields

        ''' <summary>The name of the field Seek looks in (a .dbf file has no index of its own).</summary>
        Public Property Index As String

        Public Property NoMatch As Boolean

        Public ReadOnly Property EOF As Boolean
            Get
                Return pos >= rows.Count
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                ' This is always the full count of records that are not deleted. A DAO dynaset
                ' counts only the records reached so far until MoveLast.
                Return rows.Where(Function(r) Not r.Deleted).Count()
            End Get
        End Property

        Public ReadOnly Property AbsolutePosition As Integer
            Get
                If EOF Then Return -1
                Return rows.Take(pos).Count(Function(r) Not r.Deleted)
            End Get
        End Property

        Public ReadOnly Property PercentPosition As Single
            Get
                If EOF OrElse RecordCount = 0 Then Return 0
                Return CSng(AbsolutePosition * 100 / RecordCount)
            End Get
        End Property

        ''' <summary>The record under the cursor.</summary>
        Friend Function Current() As DbfRecord
            If EOF Then Err.Raise(3021, "DAO.Recordset", "No current record.")
            If rows(pos).Deleted Then Err.Raise(3167, "DAO.Recordset", "Record is deleted.")
            Return rows(pos)
        End Function

        Private Sub Skip()
            While pos < rows.Count AndAlso rows(pos).Deleted
                pos += 1
            End While
        End Sub

        Public Sub MoveFirst()
            If RecordCount = 0 Then Err.Raise(3021, "DAO.Recordset", "No current record.")
            pos = 0
            Skip()
        End Sub

        Public Sub MoveNext()
            If EOF Then Err.Raise(3021, "DAO.Recordset", "No current record.")
            pos += 1
            Skip()
        End Sub

        Public Sub MoveLast(Optional ByVal Options As Integer = 0)
            If RecordCount = 0 Then Err.Raise(3021, "DAO.Recordset", "No current record.")
            pos = rows.Count - 1
            While rows(pos).Deleted
                pos -= 1
            End While
        End Sub

        Public Sub AddNew()
            Buffer = New Object(Table.Fields.Count - 1) {}
            For i = 0 To Buffer.Length - 1
                Buffer(i) = DBNull.Value
            Next
            adding = True
        End Sub

        Public Sub Edit()
            Buffer = CType(Current().Values.Clone(), Object())
            adding = False
        End Sub

        ''' <summary>Stores the record begun by AddNew or Edit and writes the file.</summary>
        Public Sub Update(Optional ByVal UpdateType As Integer = UpdateTypeEnum.dbUpdateRegular, Optional ByVal Force As Boolean = False)
            If Buffer Is Nothing Then Err.Raise(3020, "DAO.Recordset", "Update or CancelUpdate without AddNew or Edit.")
            If adding Then
                Dim r As New DbfRecord With {.Values = Buffer}
                Table.Records.Add(r)
                rows.Add(r)
            Else
                Current().Values = Buffer
            End If
            Buffer = Nothing
            ' UpdateType and Force are ignored, and every Update or Delete rewrites the whole .dbf
            ' file at once.
            Table.Save()
        End Sub

        Public Sub Delete()
            Current().Deleted = True
            Table.Save()
        End Sub

        ''' <summary>Seek("=", key): the first record whose Index field equals key; NoMatch tells.</summary>
        Public Sub Seek(ByVal Comparison As String, ByVal Key1 As Object)
            ' Comparison is ignored and every call tests for equality. DAO also takes <, <=, >=
            ' and >, and its Index names an index of the table, not a field.
            Dim i = Fields.Ordinal(Index)
            For p = 0 To rows.Count - 1
                If Not rows(p).Deleted AndAlso Not IsDBNull(rows(p).Values(i)) AndAlso rows(p).Values(i) = Key1 Then
                    pos = p
                    NoMatch = False
                    Exit Sub
                End If
            Next
            NoMatch = True
        End Sub

        Public Sub Close()
            ' Only a pending AddNew or Edit is dropped, and the recordset stays usable afterwards.
            ' DAO raises an error when a closed recordset is used.
            Buffer = Nothing
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly rs As Recordset

        Friend Sub New(ByVal rs As Recordset)
            Me.rs = rs
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return rs.Table.Fields.Count
            End Get
        End Property

        ''' <summary>The position of a field given by name (without regard to case) or by number.</summary>
        Friend Function Ordinal(ByVal Item As Object) As Integer
            Dim i As Integer
            If TypeOf Item Is String Then
                i = rs.Table.Fields.FindIndex(Function(f) String.Equals(f.Name, CStr(Item), StringComparison.OrdinalIgnoreCase))
            Else
                i = CInt(Item)
            End If
            If i < 0 OrElse i >= Count Then Err.Raise(3265, "DAO.Fields", "Item not found in this collection.")
            Return i
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return New Field(rs, Ordinal(Index))
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly rs As Recordset
        Private ReadOnly i As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal i As Integer)
            Me.rs = rs
            Me.i = i
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return rs.Table.Fields(i).Name
            End Get
        End Property

        ''' <summary>Read from the record being added or edited, else the current record; set only while adding or editing.</summary>
        Public Property Value As Object
            Get
                If rs.Buffer IsNot Nothing Then Return rs.Buffer(i)
                Return rs.Current().Values(i)
            End Get
            Set(ByVal v As Object)
                If rs.Buffer Is Nothing Then Err.Raise(3020, "DAO.Field", "Update or CancelUpdate without AddNew or Edit.")
                rs.Buffer(i) = rs.Table.Convert(i, v)
            End Set
        End Property
    End Class

End Namespace
