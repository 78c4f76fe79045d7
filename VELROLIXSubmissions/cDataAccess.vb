''' <summary>
''' Reads and writes the submissions table of the payroll database for the submitter, the
''' response requests and the submission history.
''' </summary>
Public Class cDataAccess
    Public Const AWAITING As String = "AWAITING"
    Private Con As OleDbConnection

    Public Sub New(ByVal DBFile As String)
        Dim ConB As New OleDbConnectionStringBuilder
        ConB.DataSource = DBFile
        ConB.Provider = "Microsoft.Jet.Oledb.4.0"
        Con = New OleDbConnection(ConB.ConnectionString)
        Con.Open()
    End Sub

    Public Sub Close()
        If Con IsNot Nothing Then Con.Close()
        Con = Nothing
    End Sub

    Private Function Cmd(ByVal SQL As String, ByVal Vals() As Object) As OleDbCommand
        Dim C As New OleDbCommand(SQL, Con)
        For i As Integer = 0 To UBound(Vals)
            C.Parameters.AddWithValue("p" & i, Vals(i))
        Next
        Return C
    End Function

    Friend Function Exec(ByVal SQL As String, ByVal ParamArray Vals() As Object) As Integer
        Return Cmd(SQL, Vals).ExecuteNonQuery()
    End Function

    Friend Function Value(ByVal SQL As String, ByVal ParamArray Vals() As Object) As Object
        Dim R As OleDbDataReader = Cmd(SQL, Vals).ExecuteReader()
        Value = If(R.Read(), R.GetValue(0), Nothing)
        R.Close()
    End Function

    ''' <summary>Each row as a dictionary of column name to value.</summary>
    Private Function Rows(ByVal SQL As String, ByVal ParamArray Vals() As Object) As List(Of Dictionary(Of String, Object))
        Dim L As New List(Of Dictionary(Of String, Object))
        Dim R As OleDbDataReader = Cmd(SQL, Vals).ExecuteReader()
        Dim Cols() As String = {"subID", "SubmissionType", "SenderID", "TimeStamp", "xmlFile", "IRmark", "Status", "ClassString", "CorrelationID", "RecFile", "ErrorFile"}
        Do While R.Read()
            Dim D As New Dictionary(Of String, Object)
            For Each C As String In Cols
                D(C) = If(R.IsDBNull(R.GetOrdinal(C)), "", R(C))
            Next
            L.Add(D)
        Loop
        R.Close()
        Return L
    End Function

    Private Const SELSUB As String = "SELECT subID, SubmissionType, SenderID, [TimeStamp], xmlFile, IRmark, Status, ClassString, CorrelationID, RecFile, ErrorFile FROM submissions "

    ''' <summary>A submission record for a document the gateway acknowledged (or refused); returns its subID.</summary>
    Public Function AddSubmission(ByVal Sender As String, ByVal Typ As String, ByVal XMLFile As String, ByVal Status As String, ByVal IRmark As String,
                                  ByVal ClassString As String, ByVal DocRef As String, ByVal CorrID As String, ByVal MinDt As String, ByVal MaxDt As String) As Long
        Exec("INSERT INTO submissions([SenderID], [SubmissionType], [TimeStamp], [xmlFile], [IRmark], [Status], [ClassString], [documentRef], [CorrelationID], [MinDate], [MaxDate]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?);",
             Sender, Typ, Now, XMLFile, IRmark, Status, ClassString, DocRef, CorrID, If(IsDate(MinDt), CObj(CDate(MinDt)), DBNull.Value), If(IsDate(MaxDt), CObj(CDate(MaxDt)), DBNull.Value))
        Return CLng(Value("SELECT @@IDENTITY;"))
    End Function

    ''' <summary>The outcome of a submission: SUCCESS with its receipt, or ERROR with its error file.</summary>
    Public Sub SetResponse(ByVal SubID As Long, ByVal Status As String, ByVal RecFile As String, ByVal ErrorFile As String)
        Exec("UPDATE submissions SET Status=?, RecFile=?, ErrorFile=? WHERE subID=?;", Status, RecFile, ErrorFile, SubID)
    End Sub

    ''' <summary>Marks the statistics of the submission as sent to the server.</summary>
    Public Sub SetSubToServer(ByVal CorrID As String)
        Exec("UPDATE submissions SET SubToServer=? WHERE CorrelationID=?;", True, CorrID)
    End Sub

    ''' <summary>True when a document of this type with this IRmark was sent before; gives when and its status.</summary>
    Public Function HasMatchingIRMark(ByVal DocTyp As String, ByVal File As String, ByRef SubDt As String, ByRef SubOutcome As String, ByVal IRMark As String) As Boolean
        If IRMark = "" Then Return False
        Dim L = Rows(SELSUB & "WHERE SubmissionType=? AND IRmark=? ORDER BY [TimeStamp] DESC;", DocTyp, IRMark)
        If L.Count = 0 Then Return False
        SubDt = CStr(L(0)("TimeStamp"))
        SubOutcome = CStr(L(0)("Status"))
        Return True
    End Function

    ''' <summary>The submissions of the given payrolls still waiting for the gateway's response; Tag holds the subID.</summary>
    Public Function GetAwaitingResponseLVI(ByVal PRNames As Dictionary(Of Integer, String), ByVal prID() As Long) As List(Of ListViewItem)
        Dim L As New List(Of ListViewItem)
        For Each R In Rows(SELSUB & "WHERE Status=? ORDER BY [TimeStamp];", AWAITING)
            If prID Is Nothing OrElse Array.IndexOf(prID, CLng(Val(R("SenderID")))) >= 0 Then L.Add(LVI(R, PRNames))
        Next
        Return L
    End Function

    ''' <summary>Every submission of one payroll, newest first; Tag holds the subID.</summary>
    Public Function GetSubmissionsLVI(ByVal PRNames As Dictionary(Of Integer, String), ByVal prID As Long) As List(Of ListViewItem)
        Dim L As New List(Of ListViewItem)
        For Each R In Rows(SELSUB & "WHERE SenderID=? ORDER BY [TimeStamp] DESC;", CStr(prID))
            L.Add(LVI(R, PRNames))
        Next
        Return L
    End Function

    ''' <summary>One submission record: subID, SubmissionType, SenderID, TimeStamp, xmlFile, IRmark, Status, ClassString, CorrelationID, RecFile, ErrorFile.</summary>
    Public Function GetSubmission(ByVal SubID As Long) As Dictionary(Of String, Object)
        Dim L = Rows(SELSUB & "WHERE subID=?;", SubID)
        Return If(L.Count > 0, L(0), Nothing)
    End Function

    Private Function LVI(ByVal R As Dictionary(Of String, Object), ByVal PRNames As Dictionary(Of Integer, String)) As ListViewItem
        Dim PR As Integer = CInt(Val(R("SenderID")))
        Dim I As New ListViewItem(If(PRNames IsNot Nothing AndAlso PRNames.ContainsKey(PR), PRNames(PR), CStr(R("SenderID"))))
        I.SubItems.Add(CStr(R("SubmissionType")))
        I.SubItems.Add(If(IsDate(R("TimeStamp")), Format(CDate(R("TimeStamp")), "dd/MM/yyyy HH:mm:ss"), CStr(R("TimeStamp"))))
        I.SubItems.Add(CStr(R("Status")))
        I.SubItems.Add(CStr(R("CorrelationID")))
        I.Tag = R("subID")
        Return I
    End Function
End Class
