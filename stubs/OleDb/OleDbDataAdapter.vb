' Stand-in for System.Data.OleDb.OleDbDataAdapter (Jet/ACE provider): Fill runs the select
' command on SQLite through JetEngine, opening a closed connection and closing it again, as the
' real adapter does.
Namespace Global.System.Data.OleDb

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            SelectCommand = New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            ' A missing SelectCommand or connection fails here with NullReferenceException, unlike
            ' OleDb, which throws InvalidOperationException.
            Dim con = SelectCommand.Connection
            Dim opened = con.State = ConnectionState.Closed
            If opened Then con.Open()
            Try
                Using cmd = SelectCommand.Prepared("Fill")
                    Return PmsPatch.JetEngine.Fill(cmd, dataTable)
                End Using
            Finally
                If opened Then con.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
