' Stands in for System.Data.OleDb.OleDbConnection with the Jet OLE DB provider, which Mono lacks:
' the database file is opened as an SQLite database through Mono.Data.Sqlite.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Private m_ConnectionString As String = ""
        Friend Db As SqliteConnection
        Friend ReadOnly Readers As New List(Of OleDbDataReader)
        Private m_Names As HashSet(Of String)

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            m_ConnectionString = connectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                If Db Is Nothing Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        Public Sub Open()
            Dim B As New OleDbConnectionStringBuilder
            B.ConnectionString = m_ConnectionString
            Dim Pth As String = B.DataSource
            If IO.Path.DirectorySeparatorChar = "/"c Then Pth = Pth.Replace("\"c, "/"c)
            ' Like Jet, a missing file is an error rather than a new empty database.
            Dim SB As New SqliteConnectionStringBuilder
            SB.DataSource = Pth
            SB.FailIfMissing = True
            ' Write-ahead logging lets one connection write while another still has a reader
            ' open, as Jet allows. Asked for in the connection string, since Open otherwise sets
            ' the journal mode back to Delete, which fails while another connection is open.
            Dim C As New SqliteConnection(SB.ConnectionString & ";Journal Mode=WAL")
            C.Open()
            Db = C
        End Sub

        ''' <summary>Closes its open readers too, as OLE DB does, which ends their statements so that
        ''' writes made on this connection meanwhile are kept.</summary>
        Public Sub Close()
            For Each R As OleDbDataReader In Readers.ToArray()
                R.Close()
            Next
            If Db IsNot Nothing Then
                Db.Close()
                Db = Nothing
            End If
            m_Names = Nothing
        End Sub

        ''' <summary>
        ''' Only OleDbSchemaGuid.Indexes, restricted by index name (3rd) and table name (5th):
        ''' one row per matching index.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim T As New DataTable("Indexes")
            T.Columns.Add("TABLE_NAME", GetType(String))
            T.Columns.Add("INDEX_NAME", GetType(String))
            Using Cmd As New SqliteCommand("SELECT tbl_name, name FROM sqlite_master WHERE type='index' AND (@i IS NULL OR name=@i COLLATE NOCASE) AND (@t IS NULL OR tbl_name=@t COLLATE NOCASE)", Db)
                Cmd.Parameters.Add(New SqliteParameter("@i", If(restrictions(2), DBNull.Value)))
                Cmd.Parameters.Add(New SqliteParameter("@t", If(restrictions(4), DBNull.Value)))
                Using R As SqliteDataReader = Cmd.ExecuteReader()
                    While R.Read()
                        T.Rows.Add(R.GetString(0), R.GetString(1))
                    End While
                End Using
            End Using
            Return T
        End Function

        ''' <summary>The table and column names of the database, which tell Jet's bracketed
        ''' parameters from bracketed names. Read again after any change of the schema.</summary>
        Friend Property Names() As HashSet(Of String)
            Get
                If m_Names Is Nothing Then
                    Dim N As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    Using Cmd As New SqliteCommand("SELECT m.name, c.name FROM sqlite_master m, pragma_table_info(m.name) c WHERE m.type='table'", Db)
                        Using R As SqliteDataReader = Cmd.ExecuteReader()
                            While R.Read()
                                N.Add(R.GetString(0))
                                N.Add(R.GetString(1))
                            End While
                        End Using
                    End Using
                    m_Names = N
                End If
                Return m_Names
            End Get
            Set(ByVal value As HashSet(Of String))
                m_Names = value
            End Set
        End Property
    End Class

    ''' <summary>Stands in for System.Data.OleDb.OleDbSchemaGuid: the index schema only.</summary>
    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Indexes As New Guid("c8b5221e-5cf3-11ce-ade5-00aa0044773d")
    End Class

    ''' <summary>Stands in for System.Data.OleDb.OleDbConnectionStringBuilder.</summary>
    Public Class OleDbConnectionStringBuilder
        Inherits Common.DbConnectionStringBuilder

        Public Property DataSource() As String
            Get
                Dim V As Object = Nothing
                If TryGetValue("Data Source", V) Then Return CStr(V)
                Return ""
            End Get
            Set(ByVal value As String)
                Me("Data Source") = value
            End Set
        End Property

        Public Property Provider() As String
            Get
                Dim V As Object = Nothing
                If TryGetValue("Provider", V) Then Return CStr(V)
                Return ""
            End Get
            Set(ByVal value As String)
                Me("Provider") = value
            End Set
        End Property
    End Class

End Namespace
