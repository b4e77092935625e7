' Stand-in for System.Data.OleDb.OleDbConnection with the Jet 4.0 / ACE 12.0 provider (Mono's
' System.Data.OleDb is not implemented). A type in the program's own source takes precedence over
' Mono's, so the program's OleDb code lands here; the work goes to SQLite through JetEngine.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend Db As SqliteConnection

        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Db Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open()
            If Db IsNot Nothing Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Db = PmsPatch.JetEngine.OpenDatabase(ConnectionString)
        End Sub

        Public Sub Close()
            If Db Is Nothing Then Exit Sub
            Db.Dispose()
            Db = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>The tables (TABLE) and queries (VIEW) of the database; restriction 4 picks the type.</summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions() As Object) As DataTable
            Using cmd = Db.CreateCommand()
                cmd.CommandText = "select null as TABLE_CATALOG, null as TABLE_SCHEMA, name as TABLE_NAME, case type when 'view' then 'VIEW' else 'TABLE' end as TABLE_TYPE from sqlite_master where type in ('table','view') and name not like 'sqlite%' order by name"
                Dim dt As New DataTable
                PmsPatch.JetEngine.Fill(cmd, dt)
                If restrictions IsNot Nothing AndAlso restrictions.Length > 3 AndAlso restrictions(3) IsNot Nothing Then
                    For Each r In dt.Select("TABLE_TYPE<>'" & restrictions(3).ToString() & "'")
                        r.Delete()
                    Next
                    dt.AcceptChanges()
                End If
                Return dt
            End Using
        End Function

    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

End Namespace
