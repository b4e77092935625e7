' Stand-in for System.Data.OleDb.OleDbCommand and its parameters (Jet/ACE provider): the Jet SQL
' is translated by JetEngine and run on SQLite; parameters bind to the ? marks by position, as in
' OLE DB (their names are not used).
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        ''' <summary>
        ''' CommandType is never read; the text always runs as SQL in this stub, whereas OleDb sends
        ''' a StoredProcedure or TableDirect command as such.
        ''' </summary>
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ''' <summary>The SQLite command for this one; the connection must be open.</summary>
        Friend Function Prepared(ByVal member As String) As SqliteCommand
            If Connection Is Nothing OrElse Connection.Db Is Nothing Then
                Throw New InvalidOperationException(member & " requires an open and available Connection. The connection's current state is closed.")
            End If
            Dim cmd = Connection.Db.CreateCommand()
            cmd.CommandText = PmsPatch.JetEngine.Translate(CommandText)
            For Each p In Parameters.Items
                PmsPatch.JetEngine.AddParameter(cmd, p.Value)
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = Prepared("ExecuteNonQuery")
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd = Prepared("ExecuteScalar")
                Dim dt As New DataTable
                PmsPatch.JetEngine.Fill(cmd, dt)
                If dt.Rows.Count = 0 OrElse dt.Columns.Count = 0 Then Return Nothing
                Return dt.Rows(0)(0)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Items As New List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            Items.Add(p)
            Return p
        End Function

        Default Public ReadOnly Property Item(ByVal parameterName As String) As OleDbParameter
            Get
                ' A name that is not in the collection gives Nothing in this stub, unlike OleDb,
                ' which throws IndexOutOfRangeException.
                Return Items.Find(Function(p) p.ParameterName = parameterName)
            End Get
        End Property
    End Class

End Namespace
