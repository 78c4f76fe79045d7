' Stands in for System.Data.OleDb.OleDbCommand and OleDbParameterCollection (Jet OLE DB provider,
' which Mono lacks): the Jet SQL is rewritten by JetSql and run on SQLite through Mono.Data.Sqlite.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Public Property CommandText As String = ""
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Dim Cmd As SqliteCommand = Prepare()
            If Cmd Is Nothing Then Return 0
            Using Cmd
                Try
                    Return Cmd.ExecuteNonQuery()
                Catch ex As SqliteException When ex.ErrorCode = SQLiteErrorCode.ReadOnly
                    Throw New InvalidOperationException("Operation must use an updateable query.", ex)
                End Try
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Prepare(), Connection)
        End Function

        ''' <summary>The SQLite command for CommandText, or Nothing for a Jet statement that has
        ''' nothing to do on SQLite.</summary>
        Private Function Prepare() As SqliteCommand
            Dim N As Integer
            Dim Sql As String = JetSql.Translate(CommandText, Connection, N)
            If Sql Is Nothing Then Return Nothing
            ' Jet fills its parameters in order of first appearance; surplus values are ignored.
            If N > Parameters.Values.Count Then Throw New InvalidOperationException("No value given for one or more required parameters.")
            Dim Cmd As New SqliteCommand(Sql, Connection.Db)
            For I As Integer = 1 To N
                Cmd.Parameters.Add(New SqliteParameter("@p" & I, JetSql.StoredValue(Parameters.Values(I - 1))))
            Next
            Return Cmd
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        ''' <summary>The name is only a label: values are bound by position.</summary>
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub
    End Class

End Namespace
