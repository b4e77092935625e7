' Stand-in for ADODB.Connection (ADO 2.x, a COM library not available here) over the Jet/ACE
' database files, which are SQLite files opened through JetEngine. Closing a connection closes the
' recordsets open on it, as ADO does.
Imports Mono.Data.Sqlite

Namespace Global.ADODB

    Public Class Connection

        Friend Db As SqliteConnection
        Friend ReadOnly OpenRecordsets As New List(Of Recordset)
        Private tableNames As HashSet(Of String)

        Public Property ConnectionString As String = ""

        Public ReadOnly Property State As Integer
            Get
                Return If(Db Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If Db IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Db = PmsPatch.JetEngine.OpenDatabase(Me.ConnectionString)
            tableNames = Nothing
        End Sub

        Public Sub Close()
            If Db Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            For Each rs In OpenRecordsets.ToList()
                rs.Close()
            Next
            Db.Dispose()
            Db = Nothing
        End Sub

        ''' <summary>Runs an action statement (Jet SQL).</summary>
        Public Sub Execute(ByVal CommandText As String)
            Using cmd = Command(CommandText)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>adSchemaTables: one row per table, with TABLE_NAME and TABLE_TYPE.</summary>
        Public Function OpenSchema(ByVal Schema As SchemaEnum, Optional ByVal Restrictions As Object = Nothing, Optional ByVal SchemaID As Object = Nothing) As Recordset
            Dim rs As New Recordset
            ' Schema, Restrictions and SchemaID are ignored, so every call lists only the tables,
            ' with just TABLE_NAME and TABLE_TYPE. ADO's adSchemaTables rowset also lists views
            ' and system tables and has more columns, such as TABLE_CATALOG and TABLE_SCHEMA.
            rs.Open("select name as TABLE_NAME, 'TABLE' as TABLE_TYPE from sqlite_master where type='table' order by name", Me, CursorTypeEnum.adOpenStatic)
            Return rs
        End Function

        ''' <summary>The provider properties in the Jet provider's order (7 = Data Source Name).</summary>
        Public ReadOnly Property Properties As Properties
            Get
                Dim names = {"Current Catalog", "Active Sessions", "Asynchable Commit", "Catalog Location", "Catalog Term", "Column Definition", "NULL Concatenation Behavior", "Data Source Name"}
                Return New Properties(names.Select(Function(n) New [Property](n, If(n = "Data Source Name", PmsPatch.JetEngine.ConnectionPart(ConnectionString, "Data Source"), Nothing))).ToList())
            End Get
        End Property

        Friend Function Command(ByVal jetSql As String) As SqliteCommand
            If Db Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Dim cmd = Db.CreateCommand()
            cmd.CommandText = PmsPatch.JetEngine.Translate(jetSql)
            Return cmd
        End Function

        Friend Function HasTable(ByVal name As String) As Boolean
            If tableNames Is Nothing Then
                tableNames = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Using cmd = Command("select name from sqlite_master where type in ('table','view')")
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            tableNames.Add(r.GetString(0))
                        End While
                    End Using
                End Using
            End If
            Return tableNames.Contains(name)
        End Function

    End Class

    Public Class Properties
        Private ReadOnly list As List(Of [Property])

        Friend Sub New(ByVal list As List(Of [Property]))
            Me.list = list
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Object) As [Property]
            Get
                ' Only an ordinal works here. ADO also accepts a property name, which this CInt
                ' turns into an InvalidCastException.
                Return list(CInt(index))
            End Get
        End Property
    End Class

    Public Class [Property]
        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

End Namespace
