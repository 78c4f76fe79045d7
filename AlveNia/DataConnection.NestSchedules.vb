' Stores and reads pension contribution schedules and submission records through OleDb. Most write
' methods share the NESTCon field, so OpenNestDBCon must succeed before SaveNESTContSchedule, the
' submission methods or GetNestRecord run, and CloseNestDBCon releases it. ListContSchedules,
' GetSenderIDforSub and GetNoPayrollsTaxYearsThatReqSubs take their own connection from
' Connection, close it when done, and show errors in a message box instead of throwing. A
' submission is written as one header row from CreateNESTSubmissionRec, then detail rows from
' AddNESTSubmissionRec keyed by the returned ID, then flagged by NESTSetSubmitted.
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
Imports VELROLIXDataClasses

Partial Public Class DataConnection
#Region "Contribution Schedules"
    ''' <summary>
    ''' Saves a schedule for the employer with reference EmpRef, and creates that employer row if
    ''' none exists. Any schedule with the same employer and ContRef is deleted first, so saving one
    ''' reference twice leaves a single row with the latest values. NESTCon must already be open.
    ''' Any exception is passed on to the caller.
    ''' </summary>
    Public Sub SaveNESTContSchedule(EmpRef As String, SchRef As String, AMOUNT As Decimal, Stat As String,
                                    EPED As String, EPSD As String, DueDate As String, PaymentSource As String,
                                    Frequency As String)
        Try
            ' Passing True makes a missing employer get created, so the ID is normally positive.
            ' If it is not positive, nothing is deleted or inserted and no error is raised.
            Dim NestEmpID As Long = GetNestEmpID(NESTCon, EmpRef, True)
            If NestEmpID > 0 Then
                'delete any schedules with this ref
                Dim Delcmd As OleDbCommand = New OleDbCommand("DELETE * FROM NESTContributionSchedules WHERE NESTEmployerID=? AND ContRef=?", NESTCon)
                ' OleDb ignores parameter names and binds values to the ? markers by position.
                ' Each AddWithValue here must follow the order of the markers in the SQL.
                Delcmd.Parameters.AddWithValue("NESTEmployerID", NestEmpID)
                Delcmd.Parameters.AddWithValue("ContRef", SchRef)
                Delcmd.ExecuteNonQuery()

                Dim cmd As OleDbCommand = New OleDbCommand("INSERT INTO NESTContributionSchedules(NESTEmployerID, ContRef, TotalAmount, Status, EPED, EPSD, DueDate, PaymentSource, Frequency) VALUES(?, ?, ?, ?, ?, ?, ?, ?, ?);", NESTCon)
                cmd.Parameters.AddWithValue("NESTEmployerID", NestEmpID)
                cmd.Parameters.AddWithValue("ContRef", SchRef)
                cmd.Parameters.AddWithValue("contAmount", AMOUNT)
                cmd.Parameters.AddWithValue("ContStatus", Stat)

                ' Each date arrives as a string. Text that IsDate rejects, such as "" or "n/a", is
                ' stored as NULL rather than raising a conversion error. IsDate and CDate parse
                ' with the current culture, so "03/04/2024" may be read as either day-first or
                ' month-first.
                If IsDate(EPED) Then
                    cmd.Parameters.AddWithValue("EPED", CDate(EPED))
                Else
                    cmd.Parameters.AddWithValue("EPED", DBNull.Value)

                End If
                If IsDate(EPSD) Then
                    cmd.Parameters.AddWithValue("EPSD", CDate(EPSD))
                Else
                    cmd.Parameters.AddWithValue("EPSD", DBNull.Value)

                End If
                If IsDate(DueDate) Then
                    cmd.Parameters.AddWithValue("DueDate", CDate(DueDate))
                Else
                    cmd.Parameters.AddWithValue("DueDate", DBNull.Value)

                End If
                cmd.Parameters.AddWithValue("PaymentSource", PaymentSource)
                cmd.Parameters.AddWithValue("Frequency", Frequency)
                cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the employer's ID for EmpRef, or -1 when no row matches and CreateIfMissing is
    ''' False. With CreateIfMissing True it inserts a row holding only the reference, then takes the
    ''' ID from Me(con), read on the same connection straight after the insert.
    ''' </summary>
    Private Function GetNestEmpID(con As OleDbConnection, EmpRef As String, CreateIfMissing As Boolean) As Long
        Dim rdr As OleDbDataReader = Nothing
        GetNestEmpID = -1
        Try
            Dim cmd As OleDbCommand = New OleDbCommand("SELECT NESTEmployers.NESTEmployerID, NESTEmployers.NESTEmployerReferenceNumber FROM NESTEmployers WHERE NESTEmployers.NESTEmployerReferenceNumber=?;", con)
            cmd.Parameters.AddWithValue("NESTEmployerReferenceNumber", EmpRef)
            rdr = cmd.ExecuteReader
            ' Only the first matching row is used if the reference appears more than once.
            If rdr.Read Then
                GetNestEmpID = CDecL("" & rdr("NESTEmployerID"))
            End If
            ' The reader is closed before the INSERT, because the same connection runs the next
            ' command.
            rdr.Close() : rdr = Nothing

            If GetNestEmpID <= 0 Then
                If CreateIfMissing Then
                    'create a new employer record
                    Dim addcmd As OleDbCommand = New OleDbCommand("INSERT INTO NESTEmployers(NESTEmployerReferenceNumber) VALUES(?);", con)
                    addcmd.Parameters.AddWithValue("NESTEmployerReferenceNumber", EmpRef)
                    addcmd.ExecuteNonQuery()
                    GetNestEmpID = CDecL(Me(con))
                End If
            End If
        Catch ex As Exception
            If rdr IsNot Nothing Then rdr.Close()
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Appends one condition with a ? marker to a WHERE clause. An empty N returns QryCls
    ''' unchanged. For example, AddQry("", "A", "=") gives " WHERE A = ?", and passing that back
    ''' with "B" and "&gt;=" gives " WHERE A = ? AND B &gt;= ?".
    ''' </summary>
    Private Function AddQry(QryCls As String, N As String, Comp As String) As String
        AddQry = QryCls
        If N <> "" Then
            If AddQry <> "" Then
                AddQry &= " AND "
            Else
                AddQry = " WHERE "
            End If
            AddQry &= N & " " & Comp & " ?"
        End If
    End Function
    ''' <summary>
    ''' Fills lv with the schedules that match the filters. An empty Status or empID, or a FromDate
    ''' or ToDate that IsDate rejects, drops that filter, so all-empty arguments list every
    ''' schedule. Both date bounds are inclusive on EPED. The list is cleared first and errors are
    ''' shown in a message box, so a failed query leaves lv empty.
    ''' </summary>
    Public Sub ListContSchedules(lv As ListView, Status As String, empID As String, FromDate As String, ToDate As String)
        Dim rdr As OleDbDataReader = Nothing
        Dim Lst As New List(Of ListViewItem)
        lv.Items.Clear()
        Dim con As New OleDbConnection
        Try
            con = Connection
            Dim Selqry As String = "SELECT NESTContributionSchedules.ContSchedID, NESTEmployers.NESTEmployerReferenceNumber, NESTEmployers.OrganizationName, NESTContributionSchedules.ContRef, NESTContributionSchedules.TotalAmount, NESTContributionSchedules.EPED, NESTContributionSchedules.Status FROM NESTEmployers INNER JOIN NESTContributionSchedules ON NESTEmployers.NESTEmployerID = NESTContributionSchedules.NESTEmployerID"
            Dim OrdBy As String = " ORDER BY NESTEmployers.NESTEmployerReferenceNumber, NESTEmployers.OrganizationName, NESTContributionSchedules.ContRef, NESTContributionSchedules.EPED DESC;"
            Dim Critqry As String = ""
            ' The order of these conditions sets the order of the ? markers. The parameter block
            ' below tests the same conditions in the same order, so the values bind to the right
            ' markers.
            If Status <> "" Then
                Critqry = AddQry(Critqry, "NESTContributionSchedules.Status", "=")
            End If
            If empID <> "" Then
                Critqry = AddQry(Critqry, "NESTContributionSchedules.NESTEmployerID", "=")
            End If
            ' Giving both FromDate and ToDate adds two EPED conditions. One bounds EPED from below
            ' and the other from above.
            If IsDate(FromDate) Then
                Critqry = AddQry(Critqry, "NESTContributionSchedules.EPED", ">=")
            End If
            If IsDate(ToDate) Then
                Critqry = AddQry(Critqry, "NESTContributionSchedules.EPED", "<=")
            End If

            Dim cmd As OleDbCommand = New OleDbCommand(Selqry & Critqry & OrdBy, con)
            If Status <> "" Then
                cmd.Parameters.AddWithValue("Status", Status)
            End If
            If empID <> "" Then
                ' empID stays a string and is compared with NESTEmployerID. Any conversion is left
                ' to the database provider.
                cmd.Parameters.AddWithValue("empID", empID)
            End If
            If IsDate(FromDate) Then
                cmd.Parameters.AddWithValue("FromDate", CDate(FromDate))
            End If
            If IsDate(ToDate) Then
                cmd.Parameters.AddWithValue("ToDate", CDate(ToDate))
            End If
            ' Rows come back grouped by employer reference, name and ContRef, with the newest EPED
            ' first within each group.
            rdr = cmd.ExecuteReader
            While rdr.Read
                Dim itm As New ListViewItem
                ' Name and Tag both hold ContSchedID, so a selected row can be matched to a
                ' schedule ID for calls such as NESTSetSchedstat.
                itm.Name = "" & rdr("ContSchedID")
                itm.Tag = "" & rdr("ContSchedID")
                itm.Text = "" & rdr("NESTEmployerReferenceNumber")
                itm.SubItems.Add("" & rdr("OrganizationName"))
                itm.SubItems.Add("" & rdr("ContRef"))
                ' The subitem order (name, reference, amount, EPED, status) must match the column
                ' order of the ListView.
                itm.SubItems.Add(FormatC("" & rdr("TotalAmount")))
                itm.SubItems.Add(FormatD("" & rdr("EPED")))
                itm.SubItems.Add("" & rdr("Status"))
                Lst.Add(itm)
            End While
            rdr.Close()
            ' Items are collected in a list and added in one AddRange, so the control is updated
            ' once rather than once per row.
            lv.Items.AddRange(Lst.ToArray)
            con.Close()
        Catch ex As Exception
            If rdr IsNot Nothing Then rdr.Close()
            If con IsNot Nothing Then con.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Any existing NESTCon is closed first, then a new connection is opened from ConStr. Returns
    ''' False and swallows the error if opening fails. In that case NESTCon still refers to the new,
    ''' unopened connection.
    ''' </summary>
    Public Function OpenNestDBCon() As Boolean
        Dim rv As Boolean = False
        Try
            CloseNestDBCon()
            NESTCon = New OleDbConnection(ConStr)
            NESTCon.Open()
            rv = True
        Catch ex As Exception

        End Try
        Return rv
    End Function
    ''' <summary>
    ''' NESTCon is set to Nothing only when it was open. A connection that is already closed stays
    ''' assigned. Returns True unless Close throws.
    ''' </summary>
    Public Function CloseNestDBCon() As Boolean
        Dim rv As Boolean = False
        Try
            If NESTCon IsNot Nothing Then
                If NESTCon.State <> ConnectionState.Closed Then
                    NESTCon.Close()
                    NESTCon = Nothing
                End If
            End If
            rv = True
        Catch ex As Exception

        End Try
        Return rv
    End Function
    ''' <summary>
    ''' Inserts a submission header with IsSubmitted 0 and the current local time formatted as text.
    ''' Returns the value of Me(NESTCon), which later calls pass on as subID.
    ''' </summary>
    Public Function CreateNESTSubmissionRec(empID As Long, SubTyp As String) As Long

        Dim sql As String = "INSERT INTO NESTSubmission(employerID, subType, subDate,IsSubmitted) VALUES(?, ?, ?, ?)"
        Dim cmd As OleDbCommand = New OleDbCommand(sql, NESTCon)
        cmd.Parameters.AddWithValue("empID", empID)
        cmd.Parameters.AddWithValue("SubType", SubTyp)
        cmd.Parameters.AddWithValue("SubDate", Format(Now, "yyyy-MM-dd HH:mm:ss"))
        cmd.Parameters.AddWithValue("IsSubmitted", 0)
        cmd.ExecuteNonQuery()
        Return Me(NESTCon)
    End Function
    ''' <summary>
    ''' Adds one detail row under the header created by CreateNESTSubmissionRec. The seven values
    ''' bind in the order of the column list, and the result comes from Me(NESTCon).
    ''' </summary>
    Public Function AddNESTSubmissionRec(
        subID As Long,
        Surname As String,
        NINO As String,
        PenEarn As Decimal,
        EmpCont As Decimal,
        MbrCont As Decimal,
            UniqueID As String
    ) As Long

        Dim sql As String = "INSERT INTO NESTRecord(subID, Surname, NINO, PenEarn, EmpCont, MbrCont, UniqueID) VALUES(?, ?, ?, ?, ?, ?, ?)"
        Dim cmd As OleDbCommand = New OleDbCommand(sql, NESTCon)
        cmd.Parameters.AddWithValue("subID", subID)
        cmd.Parameters.AddWithValue("Surname", Surname)
        cmd.Parameters.AddWithValue("NINO", NINO)
        cmd.Parameters.AddWithValue("PenEarn", PenEarn)
        cmd.Parameters.AddWithValue("EmpCont", EmpCont)
        cmd.Parameters.AddWithValue("MbrCont", MbrCont)
        cmd.Parameters.AddWithValue("UniqueID", UniqueID)
        cmd.ExecuteNonQuery()
        Return Me(NESTCon)
    End Function
    ''' <summary>
    ''' Sets IsSubmitted to 1 on the header whose nsID equals subID. No error is raised if no row
    ''' matches.
    ''' </summary>
    Public Sub NESTSetSubmitted(subID As Long)
        Dim SQLStr As String = "UPDATE NESTSubmission SET IsSubmitted=1 WHERE nsID=?"
        Dim cmd As OleDbCommand = New OleDbCommand(SQLStr, NESTCon)
        cmd.Parameters.AddWithValue("subID", subID)
        cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Changes the status of a single schedule, identified by the ContSchedID stored in the list
    ''' items' Name and Tag.
    ''' </summary>
    Public Sub NESTSetSchedstat(ID As String, Stat As String)
        Dim SQLStr As String = "UPDATE NESTContributionSchedules SET Status=? WHERE ContSchedID=?"
        Dim cmd As OleDbCommand = New OleDbCommand(SQLStr, NESTCon)
        cmd.Parameters.AddWithValue("Stat", Stat)
        cmd.Parameters.AddWithValue("ID", ID)
        cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Both outputs are cleared first, so a subID and UniqueID pair with no row returns two empty
    ''' strings. If several rows match, only the first is read.
    ''' </summary>
    Public Sub GetNestRecord(SubID As Long, URID As String, ByRef Surname As String, ByRef NINO As String)
        Surname = ""
        NINO = ""
        Dim SQLStr As String = "SELECT Surname, NINO FROM NESTRecord WHERE SubID=? AND UniqueID=?"
        Dim cmd As OleDbCommand = New OleDbCommand(SQLStr, NESTCon)
        cmd.Parameters.AddWithValue("subID", SubID)
        cmd.Parameters.AddWithValue("UniqueID", URID)
        Dim rdr As OleDbDataReader = cmd.ExecuteReader
        If rdr.Read Then
            Surname = "" & rdr("Surname")
            NINO = "" & rdr("NINO")
        End If
        rdr.Close()
    End Sub
    Public Function GetPayrollCarsThatRequireSubmission(prID As Long) As List(Of PayrolledCar)
        Dim rv As New List(Of PayrolledCar)
        Return rv
    End Function
    ''' <summary>
    ''' Returns 0 when Connection gives Nothing or the lookup throws. The connection is closed on
    ''' both paths.
    ''' </summary>
    Public Function GetSenderIDforSub(subID As Long) As Long
        Dim db As OleDbConnection = Nothing
        GetSenderIDforSub = 0
        Try
            db = Connection
            If db IsNot Nothing Then
                GetSenderIDforSub = SenderIDForSub(db, subID)
                If db IsNot Nothing Then db.Close() : db = Nothing
            End If
        Catch ex As Exception
            If db IsNot Nothing Then db.Close() : db = Nothing
            MsgBox(ex.Message)
        End Try

    End Function
    Public Function GetCurrPeriodNI(EmpID As Long, PaytID As Long, Freq As String, PeriodTyp As String, PeriodNo As Integer) As currPerNICalcs
        Dim rv As New currPerNICalcs
        Return rv
    End Function
    Public Function GetCurrPeriodStudLoan(EmpID As Long, PaytID As Long, Freq As String, PeriodTyp As String, PeriodNo As Integer) As currPerStudLoans
        Dim rv As New currPerStudLoans
        Return rv
    End Function
    Public Function GetCurrPeriodPGLoan(EmpID As Long, PaytID As Long, Freq As String, PeriodTyp As String, PeriodNo As Integer) As currPerStudLoans
        Dim rv As New currPerStudLoans
        Return rv
    End Function
    Public Function GetCurrPeriodDEa(EmpID As Long, PaytID As Long, Freq As String, PeriodTyp As String, PeriodNo As Integer) As currPerDEACalcs
        Dim rv As New currPerDEACalcs
        Return rv
    End Function
    Public Function NoNILettersInPeriod(
    prID As Long, empId As Long,
    ExcCurrentNIL As Boolean, PerTyp As String, PerNo As Long, Freq As String, Optional conObj As ConnectionObj = Nothing) As Long
        NoNILettersInPeriod = 0

    End Function
    ''' <summary>
    ''' Counts the distinct tax year end dates returned by FPSPayrollTYEDList. TYED is left holding
    ''' the last date read. For example, rows for two years return 2 and put the second year's date
    ''' in TYED. If no rows come back, TYED keeps the value the caller passed in.
    ''' </summary>
    Public Function GetNoPayrollsTaxYearsThatReqSubs(ByRef TYED As String) As Long
        Dim DB As OleDbConnection = Nothing
        Dim rdr As OleDbDataReader = Nothing
        GetNoPayrollsTaxYearsThatReqSubs = 0
        Try
            DB = Connection
            If DB IsNot Nothing Then
                rdr = FPSPayrollTYEDList(DB)
                While rdr.Read
                    TYED = GetText(rdr, "CurrTaxYrEndDate")
                    GetNoPayrollsTaxYearsThatReqSubs = GetNoPayrollsTaxYearsThatReqSubs + 1
                End While
                ' The reader must be closed before its connection, since it is still reading
                ' through DB.
                If rdr IsNot Nothing Then
                    If Not rdr.IsClosed Then
                        rdr.Close()
                    End If
                    rdr = Nothing
                End If
                If DB IsNot Nothing Then DB.Close() : DB = Nothing
            End If
        Catch ex As Exception
            If rdr IsNot Nothing Then
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
                rdr = Nothing
            End If
            If DB IsNot Nothing Then DB.Close() : DB = Nothing
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader of distinct payroll tax year end dates. A payroll qualifies if it has
    ''' an employee with a leave date whose leave submission flag is null or 0, or an employee with
    ''' a payment whose FPSSubmitted flag is null or 0. The caller owns the reader and must close it
    ''' before closing DB.
    ''' </summary>
    Private ReadOnly Property FPSPayrollTYEDList(DB As OleDbConnection) As OleDbDataReader
        Get
            Dim Cmd As New OleDbCommand("SELECT DISTINCT Payrolls.CurrTaxYrEndDate FROM Employees INNER JOIN Payrolls ON Employees.PayrollID=Payrolls.PayrollID" &
                                    " WHERE ((Not (Employees.leaveDate) Is Null) AND ((Employees.leaveDateSubmitted) Is Null Or (Employees.leaveDateSubmitted)=0))" &
                                    " OR (((Employees.employeeID) In (SELECT employeeID FROM Payments WHERE payments.FPSSubmitted Is Null Or payments.FPSSubmitted=0)));", DB)
            Return Cmd.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' Holds a connection that callers supply. Close assumes Con has been assigned and calls its
    ''' Close directly.
    ''' </summary>
    Public Class ConnectionObj
        Public Con As OleDbConnection
        Public Sub New()
        End Sub
        Public Sub Close()
            Con.Close()
        End Sub
    End Class
End Class
