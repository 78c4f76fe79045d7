' Records filing submissions and payment links in an OLE DB database, clears and deletes payroll
' data, and reads employee and payment figures for year-to-date tax totals and P32 sums. The
' database methods usually take a connection from Connection, run parameterised SQL and close the
' connection on both the success and the error path. Errors are shown in a message box and not
' rethrown, so callers get a default result such as 0, False or zeroed totals. GetWeekMonthNo
' calls GetEmpDates and PaymentSummary and merges payment, P45 and previous-pay figures into its
' totals. A set of private reader helpers turns named columns into strings, decimals, dates and
' integers, with empty or zero fallbacks.
Imports VELROLIXDataClasses
Imports System.Data.OleDb
Imports System.Xml

Partial Public Class DataConnection

    ''' <summary>
    ''' Inserts one row into submissions and returns its new key, or 0 if no connection is available
    ''' or the insert fails. senderID is always written. Every other column is added only when its
    ''' argument is non-empty, so an empty string leaves that column to the database default rather
    ''' than storing "".
    ''' </summary>
    Public Function AddSubToPR(ByVal payrollID As Long, ByVal Typ As String, ByVal FN As String, ByVal RN As String, ByVal EN As String, ByVal TS As String, ByVal Stat As String, ByVal IR As String, ByVal CS As String, ByVal DR As String, ByVal CID As String) As Integer
        Dim DB As OleDbConnection = Nothing
        Dim wrkID As Long = 0
        Try
            DB = Connection
            If DB IsNot Nothing Then
                Dim SQL As New SQLBuilder
                With SQL
                    .IDName = "subID"
                    .IsInsert = True
                    .TableName = "submissions"
                    If Typ <> "" Then .Add("SubmissionType", Typ, True)
                    ' AddN is used for the numeric key and AddTS for the timestamp, while the
                    ' other fields go through Add as text. The builder then emits the statement
                    ' and binds the values.
                    .AddN("senderID", payrollID, True)
                    If TS <> "" Then .AddTS("TimeStamp", TS, True)
                    If FN <> "" Then .Add("xmlFile", FN, True)
                    If IR <> "" Then .Add("IRmark", IR, True)
                    If Stat <> "" Then .Add("Status", Stat, True)
                    If CS <> "" Then .Add("ClassString", CS, True)
                    If DR <> "" Then .Add("documentRef", DR, True)
                    If CID <> "" Then .Add("CorrelationID", CID, True)
                    If RN <> "" Then .Add("RecFile", RN, True)
                    If EN <> "" Then .Add("ErrorFile", EN, True)
                End With
                Dim CMD As New OleDbCommand(SQL.BuildStatement2, DB)
                SQL.SetParameters(CMD)
                CMD.ExecuteNonQuery()
                ' The new key is read through this class's default member on the connection that
                ' did the insert, so this has to happen before the close on the next line.
                wrkID = CLongS(Me(DB))
                If DB IsNot Nothing Then DB.Close()
            End If
        Catch ex As Exception
            If DB IsNot Nothing Then DB.Close()
            MsgBox(ex.Message)
        End Try
        Return wrkID
    End Function

    ''' <summary>
    ''' Links one payment row to a submission. OleDb binds "?" markers by position, not by the
    ''' bracketed names, so SubID must be added before PymtID to match the SET and WHERE order.
    ''' </summary>
    Public Sub AddSubToPayment(ByVal prID As Long, ByVal empID As Long, ByVal PymtID As Long, ByVal SubID As Long)
        Dim DB As OleDbConnection = Nothing
        Try
            DB = Connection
            If DB IsNot Nothing Then
                Dim CMD1 As New OleDbCommand("UPDATE Payments SET SubID=? WHERE paymentID=?;", DB)
                CMD1.Parameters.AddWithValue("[subID]", SubID)
                CMD1.Parameters.AddWithValue("[PymtID]", PymtID)
                CMD1.ExecuteNonQuery()
                If DB IsNot Nothing Then DB.Close()
            End If
        Catch ex As Exception
            If DB IsNot Nothing Then DB.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the five P45 columns for employees of the payroll whose P45 leaving date is earlier
    ''' than Dt. A payrollID of 0 or less returns False without touching the database.
    ''' </summary>
    Public Function ClearP45Leaver(ByVal payrollID As Long, ByVal Dt As Date) As Boolean
        Dim Cleared As Boolean = False
        If payrollID > 0 Then
            Dim DB As OleDbConnection = Nothing
            Try
                DB = Connection
                If DB IsNot Nothing Then
                    ' Rows with a NULL P45LeavingDate do not satisfy the "<" comparison and are
                    ' left unchanged. Rows dated on or after Dt keep their P45 figures.
                    Dim CMD1 As New OleDbCommand("UPDATE employees SET P45TaxCode=NULL, P45BasisNonCumulative=NULL, P45TotalPay=NULL, P45TotalTax=NULL, P45LeavingDate=NULL WHERE payrollID=? AND P45LeavingDate<?;", DB)
                    CMD1.Parameters.AddWithValue("[payrollID]", payrollID)
                    ' The date is passed as yyyy-MM-dd text, so the comparison depends on the
                    ' provider converting that string to a date.
                    CMD1.Parameters.AddWithValue("[LD]", Format(Dt, "yyyy-MM-dd"))
                    CMD1.ExecuteNonQuery()
                    If DB IsNot Nothing Then DB.Close()
                End If
                Cleared = True
            Catch ex As Exception
                If DB IsNot Nothing Then DB.Close()
                MsgBox(ex.Message)
            End Try
        End If
        Return Cleared
    End Function

    ''' <summary>
    ''' Deletes every payment row belonging to any employee of the given payroll. The employees rows
    ''' themselves stay. A payrollID of 0 or less returns False and runs nothing.
    ''' </summary>
    Public Function DeleteEmployments(ByVal payrollID As Long) As Boolean
        Dim Cleared As Boolean = False
        If payrollID > 0 Then
            Dim DB As OleDbConnection = Nothing
            Try
                DB = Connection
                If DB IsNot Nothing Then
                    Dim CMD1 As New OleDbCommand("DELETE payments.* FROM payments WHERE payments.employeeID IN (SELECT employeeID FROM Employees WHERE payrollID=[prID])", DB)
                    ' [prID] in the SQL is an unnamed provider parameter, so this single value
                    ' fills it by position whatever name is given here.
                    CMD1.Parameters.AddWithValue("[payrollID]", payrollID)
                    CMD1.ExecuteNonQuery()
                    If DB IsNot Nothing Then DB.Close()
                End If
                Cleared = True
            Catch ex As Exception
                If DB IsNot Nothing Then DB.Close()
                MsgBox(ex.Message)
            End Try
        End If
        Return Cleared
    End Function

    Public Function IsLinkedToPayment(ByVal Typ As String, ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As Boolean
        Return False
    End Function

    Public Function IsLinkedToSRPayment(ByVal Typ As String, ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As Boolean
        Return False
    End Function

    Public Function IsLinkedToSSPayment(ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As Boolean
        Return False
    End Function


    Public Function DeleteStatRec(ByVal Typ As String, ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As Boolean
        Return True
    End Function

    Public Function DeleteSSPRec(ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As Boolean
        Return True
    End Function

    Private Function IsStatPaytLinked(ByVal Doc As XmlDocument, ByVal Typ As String, ByVal pr As Integer, ByVal emp As Integer, ByVal id As String) As Boolean
        Return False
    End Function
    Private Function IsSSPPaytLinked(ByVal Doc As XmlDocument, ByVal pr As Integer, ByVal emp As Integer, ByVal id As String) As Boolean
        Return False
    End Function

    Private Function IsStatPaytSRLinked(ByVal Doc As XmlDocument, ByVal Typ As String, ByVal pr As Integer, ByVal emp As Integer, ByVal id As Integer) As Boolean
        Return False
    End Function


    Public Sub SaveSMPRec(ByVal pr As Integer, ByVal emp As Integer, ByRef R As SMPRec)
    End Sub
    Public Function GetSMPRec(ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As SMPRec
        Return Nothing
    End Function
    Public Sub SaveOSPPRec(ByVal pr As Integer, ByVal emp As Integer, ByRef R As OSPPRec)
    End Sub
    Public Function GetOSPPRec(ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As OSPPRec
        Return Nothing
    End Function
    Public Sub SaveASPPRec(ByVal pr As Integer, ByVal emp As Integer, ByRef R As ASPPRec)
    End Sub
    Public Function GetASPPRec(ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As ASPPRec
        Return Nothing
    End Function
    Public Sub SaveSAPRec(ByVal pr As Integer, ByVal emp As Integer, ByVal R As SAPRec)
    End Sub
    Public Function GetSAPRec(ByVal pr As Integer, ByVal emp As Integer, ByVal ID As Integer) As SAPRec
        Return Nothing
    End Function
    Public Sub SaveSMPRecWDOnly(ByVal pr As Integer, ByVal emp As Integer, ByVal R As SMPRec)
    End Sub
    Public Sub SaveASPPRecWDOnly(ByVal pr As Integer, ByVal emp As Integer, ByVal R As ASPPRec)
    End Sub
    Public Sub SaveSAPRecWDOnly(ByVal pr As Integer, ByVal emp As Integer, ByVal R As SAPRec)
    End Sub
    Public Sub SaveSchedOnly(ByVal Typ As String, ByVal pr As Integer, ByVal emp As Integer, ByVal id As Integer, ByVal S() As SchedRec)
    End Sub


    ''' <summary>
    ''' Convenience overload that always opens and closes its own connection by passing Nothing for
    ''' the connection object.
    ''' </summary>
    Public Function GetPRNoSubmitted(ByVal id As String, ByVal TYSD As Date) As Integer
        Return GetPRNoSubmitted(id, TYSD, Nothing)
    End Function

    ''' <summary>
    ''' When conObj is given, its connection is borrowed and left open for the caller, and CloseCon
    ''' stays False. Otherwise a fresh connection is opened and closed here. id is converted with
    ''' CLongS before counting, and the result is 0 on failure.
    ''' </summary>
    Public Function GetPRNoSubmitted(ByVal id As String, ByVal TYSD As Date, ByVal conObj As DataConnection.ConnectionObj) As Integer
        Dim No As Integer = 0
        Dim DB As OleDbConnection = Nothing
        Dim CloseCon As Boolean = False
        Try
            If conObj Is Nothing Then
                DB = Connection
                CloseCon = True
            Else
                DB = conObj.Con
            End If
            If DB IsNot Nothing Then
                No = NumberOfSubmittedRecords(DB, CLongS(id), TYSD)
                If CloseCon Then
                    If DB IsNot Nothing Then DB.Close()
                End If
            End If
        Catch ex As Exception
            If CloseCon Then
                If DB IsNot Nothing Then DB.Close()
            End If
            MsgBox(ex.Message)
        End Try
        Return No
    End Function

    ''' <summary>
    ''' Counts submitted records for one employee in the tax year starting TYSD, using a connection
    ''' opened and closed here. prID is not used in the lookup.
    ''' </summary>
    Public Function GetEmpNoSubmitted(ByVal prID As Long, ByVal empId As Long, ByVal TYSD As Date) As Integer
        Dim No As Integer = 0
        Dim DB As OleDbConnection = Nothing
        Try
            DB = Connection
            If DB IsNot Nothing Then
                No = EmpNumberOfSubmittedRecords(DB, empId, TYSD)
                If DB IsNot Nothing Then DB.Close()
            End If
        Catch ex As Exception
            If DB IsNot Nothing Then DB.Close()
            MsgBox(ex.Message)
        End Try
        Return No
    End Function

    ''' <summary>
    ''' Same pattern as GetEmpNoSubmitted, but counts all the employee's records through
    ''' EmpNumberOfRecords, not only the submitted ones.
    ''' </summary>
    Public Function GetEmpNo(ByVal prID As Long, ByVal empId As Long, ByVal TYSD As Date) As Integer
        Dim No As Integer = 0
        Dim DB As OleDbConnection = Nothing
        Try
            DB = Connection
            If DB IsNot Nothing Then
                No = EmpNumberOfRecords(DB, empId, TYSD)
                If DB IsNot Nothing Then DB.Close()
            End If
        Catch ex As Exception
            If DB IsNot Nothing Then DB.Close()
            MsgBox(ex.Message)
        End Try
        Return No
    End Function

    ''' <summary>
    ''' Works out the last week and month numbers and four year-to-date totals for an employee. EPTD
    ''' and ETTD cover this employment's pay and tax, and CPTD and CTTD add earlier-employment
    ''' figures. Every ByRef output is reset first, so an error or missing data leaves blanks and
    ''' zeros.
    ''' </summary>
    Public Sub GetWeekMonthNo(ByVal prID As Long, ByVal eID As Long, ByVal LD As Date, ByRef WN As String, ByRef MN As String, ByRef CPTD As Decimal, ByRef CTTD As Decimal, ByRef EPTD As Decimal, ByRef ETTD As Decimal)
        WN = ""
        MN = ""
        CPTD = 0
        CTTD = 0
        EPTD = 0
        ETTD = 0
        Dim YSD As Date = GetTaxYrStartDate(LD)
        ' The year end is one day before the same date a year later. A start on day d therefore
        ' ends on day d-1 twelve months on, and this end is used only for the previous-pay window
        ' below.
        Dim YED As Date = YSD.AddYears(1).AddDays(-1)
        Dim BNC As Boolean = False
        Dim P45LD As String = ""
        Dim P45TT As Decimal = 0
        Dim P45TP As Decimal = 0
        Dim PFTDTYD As String = ""
        Dim PFTDG As Decimal = 0
        Dim PFTDT As Decimal = 0
        Dim DB As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing
        Try
            DB = Connection
            If DB IsNot Nothing Then
                GetEmpDates(DB, eID, BNC, P45LD, P45TT, P45TP, PFTDTYD, PFTDT, PFTDG)
                DR = PaymentSummary(DB, eID, YSD)
                Do While DR.Read
                    ' For non-cumulative employees WN and MN stay blank. Otherwise each row
                    ' overwrites them, so they end up holding the values of the last row
                    ' PaymentSummary returns.
                    If Not BNC Then
                        WN = GetText(DR, "WeekNo")
                        MN = GetText(DR, "MonthNo")
                    End If
                    ' Only payments dated on or after the tax-year start count. For example, rows
                    ' of 1000 and 200 taxable pay in the year with an earlier row of 300 give EPTD
                    ' = 1200.
                    If YSD <= CDate(GetText(DR, "PmtDate")) Then
                        EPTD += CDecS(GetText(DR, "TaxablePay"))
                        ETTD += CDecS(GetText(DR, "TaxDeductedOrRefunded"))
                    End If
                Loop
                If DR IsNot Nothing Then DR.Close()
                If DB IsNot Nothing Then DB.Close()
                ' The combined totals start from the employment totals and are closed only after
                ' the reader and connection are closed, because the remaining steps use values
                ' already in memory.
                CPTD = EPTD
                CTTD = ETTD
                Select Case P45LD
                    Case ""
                    Case Else
                        ' P45 figures from a previous employer count only when their leaving date
                        ' falls on or after the year start. With EPTD 1200 and P45 pay 500, CPTD
                        ' becomes 1700 and EPTD stays 1200.
                        If YSD <= CDate(P45LD) Then
                            CPTD += P45TP
                            CTTD += P45TT
                        End If
                End Select
                If IsDate(PFTDTYD) Then
                    ' Previous-pay figures are added to both the combined and the employment
                    ' totals, but only when their tax-year-end date lies inside this tax year,
                    ' start and end included.
                    If YSD <= CDate(PFTDTYD) AndAlso YED >= CDate(PFTDTYD) Then
                        CPTD += PFTDG
                        CTTD += PFTDT
                        EPTD += PFTDG
                        ETTD += PFTDT
                    End If
                End If
            End If
        Catch ex As Exception
            If DR IsNot Nothing Then DR.Close()
            If DB IsNot Nothing Then DB.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the basis flag and the P45 and previous-pay fields from the employee's record. Every
    ''' output is reset before the read, so a missing employee row leaves False, empty strings and
    ''' zeros. Dates pass through FormatXD, so callers receive strings that CDate and IsDate can
    ''' test.
    ''' </summary>
    Private Sub GetEmpDates(ByVal DB As OleDbConnection, ByVal empID As Long, ByRef BNC As Boolean, ByRef P45LD As String, ByRef P45TT As Decimal, ByRef P45TP As Decimal, ByRef PFTDTYD As String, ByRef PFTDT As Decimal, ByRef PFTDG As Decimal)
        Dim DR As OleDbDataReader = EmployeeRec(DB, empID)
        BNC = False
        P45LD = ""
        P45TT = 0
        P45TP = 0
        PFTDTYD = ""
        PFTDG = 0
        PFTDT = 0
        If DR.Read Then
            BNC = SToB(GetText(DR, "BasisNonCumulative"))
            P45LD = FormatXD(GetText(DR, "P45LeavingDate"))
            P45TP = CDecS(GetText(DR, "P45TotalPay"))
            P45TT = CDecS(GetText(DR, "P45TotalTax"))
            PFTDTYD = FormatXD(GetText(DR, "PFTDTaxYearEndDate"))
            PFTDG = CDecS(GetText(DR, "PFTDGross"))
            PFTDT = CDecS(GetText(DR, "PFTDTax"))
        End If
        DR.Close()
    End Sub

    Public Function HasNonKitWorkingDay(ByVal prID As Integer, ByVal empID As Integer, ByVal sd As String, ByVal ed As String, ByVal Typ As String) As Boolean
        Return False
    End Function

    Public Function IsAfterNonWorkingDay(ByVal prID As Integer, ByVal empID As Integer, ByVal rID As Integer, ByVal Typ As String, ByVal ED As String) As Boolean
        Return False
    End Function

    Public Function DoesSSPOverlap(ByVal prID As Integer, ByVal empID As Integer, ByVal sd As String, ByVal ed As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' With TestMode on, four configuration field names, matched without regard to case, return
    ''' fixed strings instead of the reader value. Any other name, or TestMode off, reads the column
    ''' through GetText.
    ''' </summary>
    Private Function GetTextTest(ByVal DR As OleDbDataReader, ByRef N As String) As String
        On Error Resume Next
        If (StrComp(N, "HMRCOfficeNo", CompareMethod.Text) = 0) And TestMode Then
            Return "564"
        ElseIf (StrComp(N, "HMRCOfficeRef", CompareMethod.Text) = 0) And TestMode Then
            Return "A564"
        ElseIf (StrComp(N, "SenderPassword", CompareMethod.Text) = 0) And TestMode Then
            Return "SENDER_PASSWORD_PLACEHOLDER"
        ElseIf (StrComp(N, "SenderID", CompareMethod.Text) = 0) And TestMode Then
            Return "SENDER_ID_PLACEHOLDER"
        Else
            Return GetText(DR, N)
        End If
    End Function

    ''' <summary>
    ''' Same substitution as the two-argument overload, then an empty result is replaced by the
    ''' default DIB.
    ''' </summary>
    Private Function GetTextTest(ByVal DR As OleDbDataReader, ByRef N As String, ByVal DIB As String) As String
        On Error Resume Next
        Dim Txt As String
        If (StrComp(N, "HMRCOfficeNo", CompareMethod.Text) = 0) And TestMode Then
            Txt = "564"
        ElseIf (StrComp(N, "HMRCOfficeRef", CompareMethod.Text) = 0) And TestMode Then
            Txt = "A564"
        ElseIf (StrComp(N, "SenderPassword", CompareMethod.Text) = 0) And TestMode Then
            Txt = "SENDER_PASSWORD_PLACEHOLDER"
        ElseIf (StrComp(N, "SenderID", CompareMethod.Text) = 0) And TestMode Then
            Txt = "SENDER_ID_PLACEHOLDER"
        Else
            Txt = GetText(DR, N)
        End If
        If Txt = "" Then Txt = DIB
        Return Txt
    End Function

    Private Function GetText(ByVal DR As OleDbDataReader, ByRef N As String) As String
        On Error Resume Next
        Dim Txt As String = ""
        Txt = GetData(DR, N)
        Return Txt
    End Function

    ''' <summary>
    ''' Returns DIB when the column reads as an empty string. On Error Resume Next means a failing
    ''' read also leaves Txt empty, so the default is used then too.
    ''' </summary>
    Private Function GetText(ByRef DR As OleDbDataReader, ByRef N As String, ByVal DIB As String) As String
        On Error Resume Next
        Dim Txt As String = ""
        Txt = GetData(DR, N)
        If Txt = "" Then Txt = DIB
        Return Txt
    End Function

    Private Function GetDec(ByRef DR As OleDbDataReader, ByRef N As String) As Decimal
        On Error Resume Next
        Dim I As Decimal = 0
        I = GetData(DR, N)
        Return I
    End Function

    ''' <summary>
    ''' Adds the values of several columns together. A Nothing array gives 0, and On Error Resume
    ''' Next skips any column whose read or conversion fails.
    ''' </summary>
    Private Function GetDec(ByRef DR As OleDbDataReader, ByRef N() As String) As Decimal
        On Error Resume Next
        Dim I As Decimal = 0
        If N IsNot Nothing Then
            For j As Integer = 0 To UBound(N)
                I += GetData(DR, N(j))
            Next
        End If
        Return I
    End Function

    Private Function GetDate(ByRef DR As OleDbDataReader, ByRef N As String) As Date
        On Error Resume Next
        Dim I As Date = GetData(DR, N)
        Return I
    End Function

    Private Function GetInit(ByVal I As String, ByVal F1 As String, ByVal F2 As String) As String
        If I <> "" Then Return I
        Dim S As String = ""
        Dim F As String = ""
        If F1 <> "" Then S = F1.Trim.Substring(0, 1)
        If F2 <> "" Then F = F2.Trim.Substring(0, 1)
        If F1 <> "" And F2 <> "" Then
            Return S & " " & F
        ElseIf S <> "" Then
            Return S
        Else
            Return F
        End If
    End Function

    ''' <summary>
    ''' Turns a boolean column into "Yes" when it is True. NULL or False both give "", and a missing
    ''' column name throws from GetOrdinal to the caller.
    ''' </summary>
    Private Function GetTaxCode(ByVal DR As OleDbDataReader, ByVal W1 As String) As String
        Dim V As String = ""
        Dim I As Integer = DR.GetOrdinal(W1)
        If Not (DR.IsDBNull(I)) AndAlso DR.GetBoolean(I) Then
            V = "Yes"
        End If
        Return V
    End Function

    ''' <summary>
    ''' Sums one or more column values through the decimal helper and formats the total with
    ''' FormatC.
    ''' </summary>
    Protected Function GetNodesTextDec(ByRef DR As OleDbDataReader, ByVal P As String) As String
        Return FormatC(GetDec(DR, P))
    End Function
    Protected Function GetNodeTextDec(ByRef DR As OleDbDataReader, ByVal P As String) As String
        Return FormatC(GetDec(DR, P))
    End Function

    ''' <summary>
    ''' Reads a 32-bit integer column. NULL, a missing column or a non-integer type all give 0
    ''' instead of an exception.
    ''' </summary>
    Private Function GetInt(ByRef DR As OleDbDataReader, ByRef N As String) As Long
        Try
            Dim I As Integer = DR.GetOrdinal(N)
            If DR.IsDBNull(I) Then Return 0
            Return DR.GetInt32(I)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Converts the column's value to text and parses it, so string columns holding dates also
    ''' work. Date.TryParse follows the current culture. An unparseable value or a read error gives
    ''' "", and Frmt overrides the FormatXD default.
    ''' </summary>
    Private Function GetDateStringS(ByRef DR As OleDbDataReader, ByRef N As String, Optional Frmt As String = "") As String
        Dim DS As String = ""
        Try
            Dim D As Date
            If Date.TryParse("" & DR(N), D) Then
                If Frmt <> "" Then
                    Return Format(D, Frmt)
                Else
                    Return FormatXD(D)
                End If
            Else
                Return DS
            End If
        Catch ex As Exception
            Return DS
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetDateStringS, this reads the column as a real DateTime, so only true date columns
    ''' succeed. NULL or a type mismatch gives "".
    ''' </summary>
    Private Function GetDateString(ByRef DR As OleDbDataReader, ByRef N As String, Optional Frmt As String = "") As String
        Dim DS As String = ""
        Try
            Dim I As Integer = DR.GetOrdinal(N)
            If Not DR.IsDBNull(I) Then
                If Frmt <> "" Then
                    Return Format(DR.GetDateTime(I), Frmt)
                Else
                    Return FormatXD(DR.GetDateTime(I))
                End If
            Else
                Return DS
            End If
        Catch ex As Exception
            Return DS
        End Try
    End Function

    ''' <summary>
    ''' A row is rejected only when leavers are excluded, a leave date is present and that leaving
    ''' has already been marked as submitted. Every other combination is valid.
    ''' </summary>
    Private Function IsValidLeaver(ByVal DR As OleDbDataReader, ByVal IncLeaver As Boolean) As Boolean
        Dim Valid As Boolean = True
        If Not IncLeaver Then
            If GetData(DR, "leaveDate") <> "" Then
                If SToB(GetData(DR, "leaveDateSubmitted")) Then Valid = False
            End If
        End If
        Return Valid
    End Function

    ''' <summary>
    ''' Builds a display name beginning with the surname. Forenames and initials are ignored for
    ''' payments to non-individuals. Forenames, when present, take priority over initials and are
    ''' joined to the surname with ", ".
    ''' </summary>
    Private Function BuildEmpRec(ByVal DR As OleDbDataReader) As String
        Dim PNI As Boolean = SToB(GetText(DR, "PaymentToNonInd"))
        Dim F1 As String = ""
        Dim F2 As String = ""
        Dim FN As String = ""
        Dim IN2 As String = ""
        If Not PNI Then
            F1 = GetText(DR, "Fore1")
            F2 = GetText(DR, "Fore2")
            FN = F1 : AddString(FN, F2, " ")
            IN2 = GetText(DR, "Initials")
        End If
        Dim SN As String = GetText(DR, "Sur")
        If FN <> "" Then
            AddString(SN, FN, ", ")
        Else
            AddString(SN, IN2, ", ")
        End If
        Return SN
    End Function

    Private Function IsValidEmp(ByVal T As String, ByVal SS As String) As Boolean
        Dim V As Boolean = True
        ' InStr returns 1 only when SS begins T, ignoring case. With T "Smith, Anne", SS "sm" is
        ' valid but "ith" returns 3 and fails. An empty SS accepts everything.
        If SS <> "" AndAlso InStr(T, SS, CompareMethod.Text) <> 1 Then V = False
        Return V
    End Function

    ''' <summary>
    ''' Marks a single payment as printed. The one positional parameter EmptID fills the [prID]
    ''' marker, and the payroll and employee arguments are not used in the query.
    ''' </summary>
    Public Sub SetPayslipPrinted(ByVal payrollID As Long, ByVal employeeID As Long, ByVal EmptID As Long)
        Dim DB As OleDbConnection = Nothing
        Try
            DB = Connection
            If DB IsNot Nothing Then
                Dim CMD1 As New OleDbCommand("UPDATE payments SET payments.Printed = 1 WHERE (((payments.paymentID)=[prID]));", DB)
                CMD1.Parameters.AddWithValue("[emptID]", EmptID)
                CMD1.ExecuteNonQuery()
                If DB IsNot Nothing Then DB.Close()
            End If
        Catch ex As Exception
            If DB IsNot Nothing Then DB.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sums tax deducted or refunded across all payments of the payroll dated from SD to ED
    ''' inclusive. The outputs are zeroed first, so a failure or an empty range returns zeros.
    ''' </summary>
    Public Sub GetP32Data(ByVal pID As Long, ByVal SD As Date, ByVal ED As Date, ByRef PIT As Decimal, ByRef SLR As Decimal, ByRef GNIC As Decimal)
        Dim DB As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing
        PIT = 0
        SLR = 0
        GNIC = 0
        Try
            DB = Connection
            If DB IsNot Nothing Then
                ' Sum returns NULL when no payment matches. CDecS of the resulting empty text then
                ' decides PIT, and SLR is always the constant 0 from the query.
                Dim CMD1 As New OleDbCommand("SELECT Sum(payments.TaxDeductedOrRefunded) AS TDOR, 0 AS SLR, 0 AS TEMIP FROM employees INNER JOIN payments ON employees.employeeID = payments.employeeID WHERE (((employees.payrollID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?));", DB)
                CMD1.Parameters.AddWithValue("[pID]", pID)
                ' Both bounds are sent as FormatXD strings, and OleDb binds them by position after
                ' the payroll id, so the order of these three additions must match the three "?"
                ' markers.
                CMD1.Parameters.AddWithValue("[SD]", FormatXD(SD))
                CMD1.Parameters.AddWithValue("[ED]", FormatXD(ED))
                DR = CMD1.ExecuteReader
                If DR.Read Then
                    PIT = CDecS(GetText(DR, "TDOR"))
                    SLR = CDecS(GetText(DR, "SLR"))
                    GNIC = CDecS(GetText(DR, "TEMPIP"))
                End If
                If DR IsNot Nothing Then DR.Close()
                If DB IsNot Nothing Then DB.Close()
            End If
        Catch ex As Exception
            If DR IsNot Nothing Then DR.Close()
            If DB IsNot Nothing Then DB.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Function GetStatPaytAmount(ByVal pID As Long, ByVal SD As Date, ByVal ED As Date) As StatPaytsAmt()
        Return Nothing
    End Function

    Private Function IsOverSER_SMP(ByVal Nd As XmlNode) As Boolean
        Return False
    End Function
    Private Function IsUnderSER_SMP(ByVal Nd As XmlNode) As Boolean
        Return False
    End Function
    Private Function IsOverSER_OSPP(ByVal Nd As XmlNode) As Boolean
        Return False
    End Function
    Private Function IsUnderSER_OSPP(ByVal Nd As XmlNode) As Boolean
        Return False
    End Function
    Private Function IsOverSER_ASPP(ByVal Nd As XmlNode) As Boolean
        Return False
    End Function
    Private Function IsUnderSER_ASPP(ByVal Nd As XmlNode) As Boolean
        Return False
    End Function

End Class
