' Stands in for the Jet SQL dialect of the Jet OLE DB provider, which Mono lacks: rewrites the Jet
' forms this program's SQL uses into SQLite's, numbers the parameters as Jet fills them, and keeps
' one stored form for dates.
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Friend Module JetSql

        Private Const RxOpt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        ''' <summary>
        ''' The SQLite text for a Jet statement, with its parameters named @p1..@pN (N returned),
        ''' or Nothing for a statement SQLite has no need of.
        ''' </summary>
        Friend Function Translate(ByVal Sql As String, ByVal Con As OleDbConnection, ByRef N As Integer) As String
            N = 0
            Dim Lits As New List(Of String)
            Dim S As String = Mask(Sql, Lits)

            ' DDL: Jet column types; password and column-type changes mean nothing to SQLite.
            If Regex.IsMatch(S, "^\s*(ALTER\s+DATABASE\b|ALTER\s+TABLE\s+\S+\s+ALTER\s+COLUMN\b)", RxOpt) Then Return Nothing
            If Regex.IsMatch(S, "^\s*(CREATE|ALTER|DROP)\b", RxOpt) Then
                S = Regex.Replace(S, "^(\s*DROP\s+INDEX\s+\S+)\s+ON\s+\S+", "$1", RxOpt)
                S = Regex.Replace(S, "\bCOUNTER\s+PRIMARY\s+KEY\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RxOpt)
                S = Regex.Replace(S, "\bMEMO\b", "TEXT", RxOpt)
                ' Jet compares and sorts text without regard to case.
                S = Regex.Replace(S, "\bTEXT\b(\s*\(\d+\))?", "$0 COLLATE NOCASE", RxOpt)
                Con.Names = Nothing
                Return Unmask(S, Lits)
            End If

            S = Params(S, Con, N)
            S = Regex.Replace(S, "@@IDENTITY\b", "last_insert_rowid()", RxOpt)
            S = Regex.Replace(S, "\bDELETE\s+(\w+\.)?\*\s*FROM\b", "DELETE FROM", RxOpt)
            ' [t]![c] and t!c
            S = Regex.Replace(S, "(?<=[\]\w])!(?=[\[\w])", ".")
            ' & joins strings in Jet (no statement here means a bitwise AND), taking Null as "", and
            ' Jet compares the joined text without regard to case.
            Const Opd As String = "(?:\[[^\]]*\]|@?\w+|\x01\d+\x01)(?:\.(?:\[[^\]]*\]|\w+))?"
            S = Regex.Replace(S, Opd & "(?:\s*&\s*" & Opd & ")+",
                Function(M As Match) String.Join(" || ", M.Value.Split("&"c).Select(Function(O) "IFNULL(" & O.Trim() & ", '')")) & " COLLATE NOCASE")
            S = Regex.Replace(S, "(?<=(=|<>|<|>)\s*)\b(TRUE|YES)\b", "1", RxOpt)
            S = Regex.Replace(S, "(?<=(=|<>|<|>)\s*)\b(FALSE|NO)\b", "0", RxOpt)
            S = IsNullCalls(S)
            S = TopToLimit(S)
            If Regex.IsMatch(S, "^\s*UPDATE\b", RxOpt) Then S = UpdateSet(S)
            Return Unmask(S, Lits)
        End Function

        ''' <summary>Takes the string literals out, as placeholders, so no rewrite touches them.
        ''' A Jet "..." literal comes back as an SQL '...' one.</summary>
        Private Function Mask(ByVal S As String, ByVal Lits As List(Of String)) As String
            Return Regex.Replace(S, "'(?:[^']|'')*'|""(?:[^""]|"""")*""",
                Function(M As Match)
                    Dim L As String = M.Value
                    If L.StartsWith("""") Then L = "'" & L.Substring(1, L.Length - 2).Replace("""""", """").Replace("'", "''") & "'"
                    Lits.Add(L)
                    Return ChrW(1) & (Lits.Count - 1) & ChrW(1)
                End Function)
        End Function

        Private Function Unmask(ByVal S As String, ByVal Lits As List(Of String)) As String
            Return Regex.Replace(S, ChrW(1) & "(\d+)" & ChrW(1), Function(M As Match) Lits(CInt(M.Groups(1).Value)))
        End Function

        ''' <summary>
        ''' ? and [?] are each a new parameter. A bracketed name that is no table, column or alias
        ''' is a named parameter, as in Jet: filled at its first appearance and the same value at
        ''' every later one.
        ''' </summary>
        Private Function Params(ByVal S As String, ByVal Con As OleDbConnection, ByRef N As Integer) As String
            Dim Aliases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each M As Match In Regex.Matches(S, "\bAS\s+\[?(\w+)\]?", RxOpt)
                Aliases.Add(M.Groups(1).Value)
            Next
            Dim Named As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim C As Integer = 0
            S = Regex.Replace(S, "\[([^\]]*)\]|\?",
                Function(M As Match)
                    Dim Nm As String = M.Groups(1).Value
                    If M.Value = "?" OrElse Nm = "?" Then
                        C += 1
                        Return "@p" & C
                    End If
                    If Aliases.Contains(Nm) OrElse Con.Names.Contains(Nm) Then Return M.Value
                    If Not Named.ContainsKey(Nm) Then
                        C += 1
                        Named(Nm) = C
                    End If
                    Return "@p" & Named(Nm)
                End Function)
            N = C
            Return S
        End Function

        ''' <summary>ISNULL(x) → ((x) IS NULL)</summary>
        Private Function IsNullCalls(ByVal S As String) As String
            Dim M As Match = Regex.Match(S, "(?<![\w.])ISNULL\s*\(", RxOpt)
            Do While M.Success
                Dim E As Integer = QueryEnd(S, M.Index + M.Length)
                S = S.Substring(0, M.Index) & "((" & S.Substring(M.Index + M.Length, E - M.Index - M.Length) & ") IS NULL)" & S.Substring(E + 1)
                M = Regex.Match(S, "(?<![\w.])ISNULL\s*\(", RxOpt)
            Loop
            Return S
        End Function

        ''' <summary>SELECT TOP n … → SELECT … LIMIT n, at the end of that (sub)query.</summary>
        Private Function TopToLimit(ByVal S As String) As String
            Dim M As Match = Regex.Match(S, "\bSELECT\s+(DISTINCT\s+)?(TOP\s+(\d+)\s+)", RxOpt)
            Do While M.Success
                Dim T As Group = M.Groups(2)
                Dim E As Integer = QueryEnd(S, T.Index + T.Length)
                Dim Q As String = S.Substring(T.Index + T.Length, E - T.Index - T.Length)
                Dim Trail As String = ""
                If E = S.Length Then
                    Trail = Q.Substring(Q.TrimEnd(" "c, ";"c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab).Length)
                    Q = Q.Substring(0, Q.Length - Trail.Length)
                End If
                S = S.Substring(0, T.Index) & Q & " LIMIT " & M.Groups(3).Value & Trail & S.Substring(E)
                M = Regex.Match(S, "\bSELECT\s+(DISTINCT\s+)?(TOP\s+(\d+)\s+)", RxOpt)
            Loop
            Return S
        End Function

        ''' <summary>The position of the ) closing the level that P is in, or the end of S.</summary>
        Private Function QueryEnd(ByVal S As String, ByVal P As Integer) As Integer
            Dim D As Integer = 0
            For I As Integer = P To S.Length - 1
                If S(I) = "("c Then D += 1
                If S(I) = ")"c Then
                    If D = 0 Then Return I
                    D -= 1
                End If
            Next
            Return S.Length
        End Function

        ''' <summary>
        ''' SET t.c = … → SET c = …; and Jet's UPDATE of a join updates the rows of the table set,
        ''' those the join with its WHERE selects.
        ''' </summary>
        Private Function UpdateSet(ByVal S As String) As String
            Dim M As Match = Regex.Match(S, "^\s*UPDATE\s+(?<tbl>.+?)\s+SET\s+(?<set>.+?)(?:\s+WHERE\s+(?<where>.+?))?\s*;?\s*$", RxOpt)
            If Not M.Success Then Return S
            Dim Target As String = ""
            Dim Sets As New List(Of String)
            Dim Depth As Integer = 0, Start As Integer = 0
            Dim SetText As String = M.Groups("set").Value & ","
            For I As Integer = 0 To SetText.Length - 1
                If SetText(I) = "("c Then Depth += 1
                If SetText(I) = ")"c Then Depth -= 1
                If SetText(I) = ","c AndAlso Depth = 0 Then
                    Dim A As Match = Regex.Match(SetText.Substring(Start, I - Start), "^\s*(?:(\[?\w+\]?)\.)?(.*)$", RxOpt)
                    If Target = "" Then Target = A.Groups(1).Value
                    Sets.Add(A.Groups(2).Value)
                    Start = I + 1
                End If
            Next
            Dim Tbl As String = M.Groups("tbl").Value
            Dim Wh As String = ""
            If M.Groups("where").Success Then Wh = " WHERE " & M.Groups("where").Value
            If Regex.IsMatch(Tbl, "\bJOIN\b", RxOpt) AndAlso Target <> "" Then
                Return "UPDATE " & Target & " SET " & String.Join(", ", Sets) & " WHERE rowid IN (SELECT " & Target & ".rowid FROM " & Tbl & Wh & ")"
            End If
            Return "UPDATE " & Tbl & " SET " & String.Join(", ", Sets) & Wh
        End Function

        ''' <summary>Dates are stored as yyyy-MM-dd, or yyyy-MM-dd HH:mm:ss when they carry a time,
        ''' whether bound as a Date or as ISO text; True as 1.</summary>
        Friend Function StoredValue(ByVal V As Object) As Object
            If V Is Nothing Then Return DBNull.Value
            If TypeOf V Is Boolean Then Return If(CBool(V), 1, 0)
            If TypeOf V Is Date Then
                Dim D As Date = CDate(V)
                If D.TimeOfDay = TimeSpan.Zero Then Return D.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                Return D.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            End If
            If TypeOf V Is String Then
                Dim M As Match = Regex.Match(CStr(V), "^(\d{4}-\d{2}-\d{2})(?:[T ](\d{2}):(\d{2})(?::(\d{2})(?:\.\d+)?)?)?$")
                If M.Success Then
                    Dim Tm As String = M.Groups(2).Value & ":" & M.Groups(3).Value & ":" & If(M.Groups(4).Value = "", "00", M.Groups(4).Value)
                    If Tm = "::00" OrElse Tm = "00:00:00" Then Return M.Groups(1).Value
                    Return M.Groups(1).Value & " " & Tm
                End If
            End If
            Return V
        End Function

        Friend Function IsStoredDate(ByVal S As String) As Boolean
            Return Regex.IsMatch(S, "^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}:\d{2})?$")
        End Function

    End Module

End Namespace
