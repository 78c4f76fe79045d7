' Stands in for System.Data.OleDb.OleDbDataReader (Jet OLE DB provider, which Mono lacks): reads an
' SQLite result through Mono.Data.Sqlite, giving values the types Jet gives.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbDataReader
        Private ReadOnly Cmd As SqliteCommand
        Private ReadOnly R As SqliteDataReader
        Private ReadOnly Con As OleDbConnection

        Friend Sub New(ByVal command As SqliteCommand, ByVal connection As OleDbConnection)
            Cmd = command
            R = command.ExecuteReader()
            Con = connection
            Con.Readers.Add(Me)
        End Sub

        Public Function Read() As Boolean
            Return R.Read()
        End Function

        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return R.IsClosed
            End Get
        End Property

        Public Sub Close()
            R.Close()
            Cmd.Dispose()
            Con.Readers.Remove(Me)
        End Sub

        ''' <summary>Case-insensitive, and a missing column throws as Jet's does.</summary>
        Public Function GetOrdinal(ByVal name As String) As Integer
            Dim I As Integer = R.GetOrdinal(name)
            If I < 0 Then Throw New IndexOutOfRangeException(name)
            Return I
        End Function

        Public Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return R.IsDBNull(ordinal)
        End Function

        ''' <summary>
        ''' Columns read as their declared Jet type. A computed column (MAX(PmtDate), ...) has no
        ''' declared type, and a stored date in it comes back as a Date, as from Jet.
        ''' </summary>
        Public Function GetValue(ByVal ordinal As Integer) As Object
            Dim V As Object
            Try
                V = R.GetValue(ordinal)
            Catch ex As FormatException
                ' Text in a date column that is no date (Jet refuses to store it) reads as the text.
                Return R.GetString(ordinal)
            End Try
            If TypeOf V Is String AndAlso R.GetDataTypeName(ordinal) = "" Then
                Dim D As Date
                If JetSql.IsStoredDate(CStr(V)) AndAlso Date.TryParse(CStr(V), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, D) Then Return D
            End If
            Return V
        End Function

        Public Function GetDateTime(ByVal ordinal As Integer) As Date
            Return CDate(GetValue(ordinal))
        End Function

        Public Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return CBool(GetValue(ordinal))
        End Function

        Public Function GetInt32(ByVal ordinal As Integer) As Integer
            Return CInt(GetValue(ordinal))
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property
    End Class

End Namespace
