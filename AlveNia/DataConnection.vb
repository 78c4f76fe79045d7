' Opens a Jet OLE DB connection to an Access database file and runs the payroll, employee,
' payment, submission and NEST employer queries the rest of the class uses. Path and Password are
' stored first, then ConStr builds the connection string from them, and Connection opens a new
' connection on each read. Opencon hands that connection to callers inside a ConnectionObj. The
' query properties each take an open OleDbConnection: most return an open OleDbDataReader that the
' caller must read and close, and a few read a single value and close their own reader. Every
' query uses positional "?" placeholders, so the order in which parameters are added must match
' their order in the SQL text.
Imports System.Data.OleDb
Partial Public Class DataConnection
#Region "Connection Code"
    'ORIGINAL CONNECTION
    Protected m_Path As String
    ''' <summary>
    ''' Set through Password. When it is non-empty, ConStr adds it as the Jet database password.
    ''' When it is empty, no password key is written.
    ''' </summary>
    Protected m_Password As String
    Private NESTCon As OleDbConnection
    ''' <summary>
    ''' Wraps a freshly opened connection in a ConnectionObj. If opening fails, Connection has
    ''' already shown the error, and Con is set to Nothing, so callers must check Con before using
    ''' it.
    ''' </summary>
    Function Opencon() As ConnectionObj
        Dim c As New ConnectionObj
        c.Con = Connection
        Return c
    End Function

    ''' <summary>
    ''' Only stores the value. It takes effect the next time ConStr is read, which happens each time
    ''' a connection is opened.
    ''' </summary>
    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property
    Public Property TestMode() As Boolean
        Get
            Return m_TestMode
        End Get
        Set(ByVal value As Boolean)
            m_TestMode = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the database file location. ConStr reads it each time, so a change applies to
    ''' connections opened afterwards, not to ones already open.
    ''' </summary>
    Public Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal value As String)
            m_Path = value
        End Set
    End Property
    Private ReadOnly Property ConStr() As String
        Get

            ' The builder quotes and escapes the path and password as needed, so a file path with
            ' spaces or semicolons still yields a valid connection string.
            Dim ConB As New OleDbConnectionStringBuilder
            ConB.DataSource = Path
            ConB.Provider = "Microsoft.Jet.Oledb.4.0"
            ' The password key is left out when there is no password, so unprotected databases
            ' open without a database password entry.
            If m_Password <> "" Then
                ConB("Jet OLEDB:Database Password") = m_Password
            End If
            Return ConB.ConnectionString

        End Get
    End Property
    ''' <summary>
    ''' Each read creates and opens a new OleDbConnection, so two reads give two separate
    ''' connections. Closing each one is the caller's job.
    ''' </summary>
    Private ReadOnly Property Connection() As OleDbConnection
        Get
            Try
                Dim dbcon As New OleDbConnection(ConStr)
                dbcon.Open()
                Return dbcon
            Catch ex As Exception
                MsgBox(ex.Message)
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Default property, so an instance indexed with a connection returns the last autonumber value
    ''' Jet generated on that connection. It must be called on the same connection that ran the
    ''' INSERT. A different connection does not see that value.
    ''' </summary>
    Default Friend ReadOnly Property IDENTITY(ByVal DB As OleDbConnection) As String
        Get
            ' Returns an empty string when no row is read or when the query throws, because the
            ' exception is swallowed. Callers cannot tell "no identity" from an error.
            Dim Rv As String = ""
            Try
                Dim dbcomm As New OleDbCommand("SELECT @@IDENTITY AS ID", DB)
                Dim dbreader As OleDbDataReader = dbcomm.ExecuteReader
                If Not dbreader.IsClosed Then
                    If dbreader.Read Then
                        Rv = GetData(dbreader, "ID")
                    End If
                    dbreader.Close()
                End If
            Catch ex As Exception

            End Try
            Return Rv
        End Get
    End Property
    ''' <summary>
    ''' Looks up the year-end row for one payroll and tax-year-end date. The date goes through
    ''' FormatXD before binding. Returns 0 when no row matches or when any error occurs.
    ''' </summary>
    Private ReadOnly Property GetYearEndID(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal TaxYrEndDate As String) As Long
        Get
            Dim Rv As Long = 0
            Try
                Dim dbcomm As New OleDbCommand("SELECT yearEndID FROM yearEnds WHERE payrollID=? AND taxYearEndDate=?", DB)
                ' Parameter names are only labels for OleDb. prID fills the first "?" (payrollID)
                ' and the formatted date fills the second (taxYearEndDate).
                dbcomm.Parameters.AddWithValue("[prID]", prID)
                dbcomm.Parameters.AddWithValue("[TYED]", FormatXD(TaxYrEndDate))
                Dim dbreader As OleDbDataReader = dbcomm.ExecuteReader
                If Not dbreader.IsClosed Then
                    If dbreader.Read Then
                        Rv = CDecL(GetData(dbreader, "yearEndID"))
                    End If
                    dbreader.Close()
                End If
            Catch ex As Exception
            End Try
            Return Rv
        End Get
    End Property
    ''' <summary>
    ''' Returns every NEST employer row in ID order, including the user ID and password columns. The
    ''' reader is left open for the caller to close.
    ''' </summary>
    Private ReadOnly Property NESTEMPREFList(ByVal DB As OleDbConnection) As OleDbDataReader
        Get
            Dim dbcomm As New OleDbCommand("SELECT NESTEmployers.NESTEmployerID, NESTEmployers.OrganizationName, NESTEmployers.NESTEmployerReferenceNumber, " & _
                    "NESTEmployers.NESTUserID, NESTEmployers.NESTPassword FROM NESTEmployers ORDER BY NESTEmployers.NESTEmployerID;", DB)
            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' Unfiltered list of all payrolls, ceased ones included, sorted by name then HMRC office
    ''' reference. It matches the overload below when that one gets empty filters and ExcCeased is
    ''' False.
    ''' </summary>
    Private ReadOnly Property PayrollsList(ByVal DB As OleDbConnection) As OleDbDataReader
        Get
            Dim dbcomm As New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
            "FROM payrolls ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)

            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' Returns the distinct payroll IDs that still have something to report. A payroll is listed if
    ''' it has a leaver whose leave date has not been marked submitted (null or 0), or if it has an
    ''' employee with any payment whose FPSSubmitted flag is null or 0.
    ''' </summary>
    Private ReadOnly Property FPSPayrollsList(ByVal DB As OleDbConnection) As OleDbDataReader
        Get
            Dim dbcomm As New OleDbCommand("SELECT DISTINCT payrollID FROM Employees WHERE ((Not (Employees.leaveDate) Is Null) AND ((Employees.leaveDateSubmitted) Is Null Or (Employees.leaveDateSubmitted)=0)) OR (((Employees.employeeID) In (SELECT employeeID FROM Payments WHERE payments.FPSSubmitted Is Null Or payments.FPSSubmitted=0)));", DB)

            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' Counts rows with a non-null payrollID. Returns 0 if the query fails, and closes the reader
    ''' in both the success path and the error path.
    ''' </summary>
    Private ReadOnly Property NoPayrolls(ByVal DB As OleDbConnection) As Long
        Get
            Dim dbreader As OleDbDataReader = Nothing
            Dim Rv As Long = 0
            Try
                Dim dbcomm As New OleDbCommand("SELECT COUNT(payRollID) AS NoPayrolls FROM payrolls ", DB)
                dbreader = dbcomm.ExecuteReader
                If dbreader.Read Then
                    Rv = GetInt(dbreader, "NoPayrolls")
                End If
                dbreader.Close()
            Catch ex As Exception
                If dbreader IsNot Nothing Then
                    dbreader.Close()
                End If
            End Try
            Return Rv
        End Get
    End Property
    ''' <summary>
    ''' Filtered payroll search with eight SQL variants: ExcCeased on or off, crossed with which of
    ''' Pname and PRef are non-empty. The name is always a contains match. The reference is passed
    ''' as given, so it is an exact match unless the caller puts wildcards in it.
    ''' </summary>
    Private ReadOnly Property PayrollsList(ByVal DB As OleDbConnection, ByVal Pname As String, ByVal PRef As String, ByVal ExcCeased As Boolean) As OleDbDataReader
        Get
            Dim dbcomm As OleDbCommand
            ' A payroll counts as not ceased when Ceased is null or 0. Any other value removes it
            ' from the list when ExcCeased is True.
            If ExcCeased Then
                If Pname = "" And PRef = "" Then
                    dbcomm = New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
                    "FROM payrolls WHERE (payrolls.Ceased Is Null OR payrolls.Ceased=0) ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)
                ElseIf Pname = "" Then
                    dbcomm = New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
                    "FROM payrolls WHERE (payrolls.Ceased Is Null OR payrolls.Ceased=0) AND payrolls.HMRCOfficeRef LIKE ? ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)
                    dbcomm.Parameters.AddWithValue("[Ref]", PRef)
                ElseIf PRef = "" Then
                    dbcomm = New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
                    "FROM payrolls WHERE (payrolls.Ceased Is Null OR payrolls.Ceased=0) AND payrolls.payrollName LIKE ? ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)
                    ' The name is wrapped in wildcards, so "North" becomes "%North%" and matches
                    ' any payroll name containing that text.
                    dbcomm.Parameters.AddWithValue("[Nm]", "%" & Pname & "%")
                Else
                    dbcomm = New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
                    "FROM payrolls WHERE (payrolls.Ceased Is Null OR payrolls.Ceased=0) AND payrolls.payrollName LIKE ? AND payrolls.HMRCOfficeRef LIKE ? " & _
                    "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)
                    ' Name is added before Ref because the name LIKE comes first in this SQL.
                    ' Swapping these two lines would bind each value to the other column.
                    dbcomm.Parameters.AddWithValue("[Nm]", "%" & Pname & "%")
                    dbcomm.Parameters.AddWithValue("[Ref]", PRef)
                End If
            Else
                If Pname = "" And PRef = "" Then
                    dbcomm = New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
                    "FROM payrolls ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)
                ElseIf Pname = "" Then
                    dbcomm = New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
                    "FROM payrolls WHERE payrolls.HMRCOfficeRef LIKE ? ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)
                    dbcomm.Parameters.AddWithValue("[Ref]", PRef)
                ElseIf PRef = "" Then
                    dbcomm = New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
                    "FROM payrolls WHERE payrolls.payrollName LIKE ? ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)
                    dbcomm.Parameters.AddWithValue("[Nm]", "%" & Pname & "%")
                Else
                    dbcomm = New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo " & _
                    "FROM payrolls WHERE payrolls.payrollName LIKE ? AND payrolls.HMRCOfficeRef LIKE ? " & _
                    "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef", DB)
                    dbcomm.Parameters.AddWithValue("[Nm]", "%" & Pname & "%")
                    dbcomm.Parameters.AddWithValue("[Ref]", PRef)
                End If
            End If
            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' NESTEmployerList searches NEST employers by organisation name and/or reference number,
    ''' always sorted by organisation name. The WHERE fragment psl2 is chosen by which inputs are
    ''' non-empty. With both empty, psl2 is skipped and every employer is returned.
    ''' </summary>
    Private ReadOnly Property NESTEmployerList(ByVal DB As OleDbConnection, ByVal OrgName As String, ByVal empRef As String) As OleDbDataReader
        Get
            Dim dbcomm As OleDbCommand
            Dim psl1 As String = "SELECT NESTEmployers.NESTEmployerID, NESTEmployers.OrganizationName, NESTEmployers.NESTEmployerReferenceNumber FROM NESTEmployers"
            Dim psl2 As String = ""
            Dim psl3 As String = " ORDER BY NESTEmployers.OrganizationName ASC"
            If OrgName <> "" And empRef <> "" Then
                'Build SQL String as undecided/everything
                psl2 = " WHERE NESTEmployers.OrganizationName LIKE ? AND  NESTEmployers.NESTEmployerReferenceNumber LIKE ?"
                dbcomm = New OleDbCommand(psl1 & psl2 & psl3, DB)
                ' Name and reference match differently. With OrgName "Green" and empRef "12", the
                ' bound values are "Green%", a starts-with match, and "%12%", a contains match.
                dbcomm.Parameters.AddWithValue("[OrgName]", OrgName & "%")
                dbcomm.Parameters.AddWithValue("[empRef]", "%" & empRef & "%")
            ElseIf OrgName <> "" Then
                psl2 = " WHERE NESTEmployers.OrganizationName LIKE ?"
                dbcomm = New OleDbCommand(psl1 & psl2 & psl3, DB)
                dbcomm.Parameters.AddWithValue("[OrgName]", OrgName & "%")
            ElseIf empRef <> "" Then
                psl2 = " WHERE NESTEmployers.NESTEmployerReferenceNumber LIKE ?"
                dbcomm = New OleDbCommand(psl1 & psl2 & psl3, DB)
                dbcomm.Parameters.AddWithValue("[empRef]", "%" & empRef & "%")
            Else
                dbcomm = New OleDbCommand(psl1 & psl3, DB)
            End If
            Return dbcomm.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns all columns of the single payroll with the given ID. An unknown ID gives a reader
    ''' with no rows.
    ''' </summary>
    Private ReadOnly Property PayrollRec(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            Dim dbcomm As New OleDbCommand("SELECT payrolls.* FROM payrolls " & _
                "WHERE (((payrolls.payrollID)=?));", DB)
            dbcomm.Parameters.AddWithValue("[prID]", prID)
            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' Lists individual payments joined to their employee and payroll, newest payment date first. A
    ''' prID of 0 or less drops the payroll filter and exports payments for all payrolls.
    ''' </summary>
    Private ReadOnly Property PaymentsToExport(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            Dim dbcomm As OleDbCommand
            If prID > 0 Then
                ' NetPay is derived in SQL as gross pay minus tax deducted minus deductions from
                ' net pay. For example, 1000 - 150 - 50 gives 800. A negative tax value (a refund)
                ' raises net pay. Inner joins leave out payments with no matching employee or
                ' payroll.
                dbcomm = New OleDbCommand("SELECT employees.payrollID, Payrolls.HMRCOfficeNo, Payrolls.HMRCOfficeRef, employees.Ttl, employees.Fore1, " & _
                "employees.Fore2, employees.Initials, employees.Sur, employees.NINO, payments.PayId, payments.PmtDate, payments.GrossPay, " & _
                "payments.TaxablePay, payments.NonTaxOrNICPmt, payments.TaxDeductedOrRefunded,  payments.GrossPay - payments.TaxDeductedOrRefunded - " & _
                "Payments.DednsFromNetPay AS NetPay, payments.IncBHC, payments.OrigSortCode, payments.RecSortCode, payments.BACSRndStr, " & _
                "Payments.DednsFromNetPay, payments.ExtRef " & _
                "FROM (employees INNER JOIN payments ON employees.employeeID = payments.employeeID) INNER JOIN Payrolls ON employees.payrollID = " & _
                "Payrolls.payrollID WHERE Payrolls.payrollID=? ORDER BY PmtDate DESC;", DB)
                dbcomm.Parameters.AddWithValue("[prID]", prID)
            Else
                dbcomm = New OleDbCommand("SELECT employees.payrollID, Payrolls.HMRCOfficeNo, Payrolls.HMRCOfficeRef, employees.Ttl, employees.Fore1, " & _
                "employees.Fore2, employees.Initials, employees.Sur, employees.NINO, payments.PayId, payments.PmtDate, payments.GrossPay, " & _
                "payments.TaxablePay, payments.NonTaxOrNICPmt, payments.TaxDeductedOrRefunded, payments.GrossPay - payments.TaxDeductedOrRefunded" & _
                " - Payments.DednsFromNetPay AS NetPay, payments.IncBHC, payments.OrigSortCode, payments.RecSortCode, payments.BACSRndStr, " & _
                "Payments.DednsFromNetPay, payments.ExtRef " & _
                "FROM (employees INNER JOIN payments ON employees.employeeID = payments.employeeID) INNER JOIN Payrolls " & _
                "ON employees.payrollID = Payrolls.payrollID ORDER BY payments.PmtDate DESC;", DB)
            End If

            Return dbcomm.ExecuteReader
        End Get
    End Property

    ''' <summary>
    ''' Produces one summed row per employee: gross, taxable, non-tax, tax, net and deductions
    ''' across all of that employee's payments. A prID above 0 limits the groups to that payroll
    ''' through HAVING. Employees with no payments are left out by the inner join.
    ''' </summary>
    Private ReadOnly Property YTDsToExport(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            Dim dbcomm As OleDbCommand
            If prID > 0 Then
                dbcomm = New OleDbCommand("SELECT E.payrollID, E.employeeID, PR.HMRCOfficeNo, PR.HMRCOfficeRef, E.Ttl, E.Fore1, E.Fore2, E.Initials, E.Sur, " & _
                "E.NINO, E.PayId, Sum(PY.GrossPay) AS SumOfGrossPay, Sum(PY.TaxablePay) AS TaxablePay, Sum(PY.NonTaxOrNICPmt) AS NonTaxOrNICPmt, " & _
                "Sum(PY.TaxDeductedOrRefunded) AS TaxDeductedOrRefunded, Sum(PY.GrossPay-PY.TaxDeductedOrRefunded-PY.DednsFromNetPay) AS NetPay, " & _
                "Sum(PY.DednsFromNetPay) AS DednsFromNetPay FROM (employees AS E INNER JOIN payments AS PY ON E.employeeID = PY.employeeID) " & _
                "INNER JOIN Payrolls AS PR ON E.payrollID = PR.payrollID GROUP BY E.payrollID, E.employeeID, PR.HMRCOfficeNo, PR.HMRCOfficeRef, E.Ttl, " & _
                "E.Fore1, E.Fore2, E.Initials, E.Sur, E.NINO, E.PayId HAVING E.payrollID=[?];", DB)
                ' This single parameter fills the one placeholder in the HAVING clause.
                dbcomm.Parameters.AddWithValue("[prID]", prID)
            Else
                dbcomm = New OleDbCommand("SELECT E.payrollID, E.employeeID, PR.HMRCOfficeNo, PR.HMRCOfficeRef, E.Ttl, E.Fore1, E.Fore2, E.Initials, E.Sur, " & _
                "E.NINO, E.PayId, Sum(PY.GrossPay) AS SumOfGrossPay, Sum(PY.TaxablePay) AS TaxablePay, Sum(PY.NonTaxOrNICPmt) AS NonTaxOrNICPmt, " & _
                "Sum(PY.TaxDeductedOrRefunded) AS TaxDeductedOrRefunded, Sum(PY.GrossPay-PY.TaxDeductedOrRefunded-PY.DednsFromNetPay) AS NetPay, " & _
                "Sum(PY.DednsFromNetPay) AS DednsFromNetPay FROM (employees AS E INNER JOIN payments AS PY ON E.employeeID = PY.employeeID) " & _
                "INNER JOIN Payrolls AS PR ON E.payrollID = PR.payrollID GROUP BY E.payrollID, E.employeeID, PR.HMRCOfficeNo, PR.HMRCOfficeRef, E.Ttl, " & _
                "E.Fore1, E.Fore2, E.Initials, E.Sur, E.NINO, E.PayId;", DB)
            End If

            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' Returns all columns of one NEST employer by its ID. The reader is left open for the caller.
    ''' </summary>
    Private ReadOnly Property NestEmployerRec(ByVal DB As OleDbConnection, ByVal nestID As Long) As OleDbDataReader
        Get
            Dim dbcomm As New OleDbCommand("SELECT NESTEmployers.* FROM NESTEmployers " & _
                "WHERE (((NESTEmployers.NESTEmployerID)=?));", DB)
            dbcomm.Parameters.AddWithValue("[nestID]", nestID)
            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' Builds the employee export SQL from three parts: base SELECT, optional WHERE, and ORDER BY.
    ''' Sur chooses surname order over PayId order. The LEFT JOIN keeps employees that have no
    ''' matching payroll, with null office fields.
    ''' </summary>
    Private ReadOnly Property EmployeesToExport(ByVal DB As OleDbConnection, ByVal All As Boolean, ByVal Sur As Boolean, ByVal prID As Long) As OleDbDataReader
        Get
            Dim SqlS1 As String = "SELECT PR.HMRCOfficeNo, PR.HMRCOfficeRef, E.PayId, E.Ttl, E.Initials, E.Fore1, E.Fore2, E.Sur, E.Gender, " & _
                "E.BirthDate, E.TaxCode, E.BasisNonCumulative, E.NINO, E.passportNumber, E.Address1, E.Address2, E.Address3, " & _
                "E.Address4, E.UKPostCode, E.ForeignCountry, E.RegPaytTyp FROM employees AS E LEFT JOIN Payrolls PR ON E.payrollID=PR.payrollID"
            Dim SqlS2 As String = ""
            Dim SqlS3 As String = ""
            If Sur Then
                SqlS3 = " ORDER BY E.sur"
            Else
                SqlS3 = " ORDER BY E.PayId"
            End If
            ' prID is a Long, so it is concatenated as digits, not bound as a parameter. For prID
            ' 3 with All False, the WHERE becomes " WHERE E.payRollID = 3 AND (((E.leaveDate) Is
            ' Null))".
            If prID > 0 Then
                SqlS2 = " WHERE E.payRollID = " & prID
            End If
            ' When All is False, employees with a leave date are dropped. The condition is joined
            ' with AND or opens a new WHERE, depending on whether a payroll filter is already
            ' present.
            If Not All Then
                If SqlS2 <> "" Then
                    SqlS2 += " AND (((E.leaveDate) Is Null))"
                Else
                    SqlS2 = " WHERE (((E.leaveDate) Is Null))"
                End If
            End If
            SqlS1 = "SELECT PR.HMRCOfficeNo, PR.HMRCOfficeRef, E.PayId, E.Ttl, E.Initials, E.Fore1, E.Fore2, E.Sur, E.Gender, " & _
                "E.BirthDate, E.TaxCode, E.BasisNonCumulative, E.NINO, E.passportNumber, E.Address1, E.Address2, E.Address3, " & _
                "E.Address4, E.UKPostCode, E.ForeignCountry, E.RegPaytTyp FROM employees AS E LEFT JOIN Payrolls PR" & _
                " ON E.payrollID=PR.payrollID" & SqlS2 & SqlS3
            Dim dbcomm As OleDbCommand
            If SqlS1 <> "" Then
                dbcomm = New OleDbCommand(SqlS1, DB)
                Return dbcomm.ExecuteReader
            Else
                Return Nothing
            End If

        End Get
    End Property
    ''' <summary>
    ''' Lists payrolls active at some point up to EndDate: those not ceased (Ceased 0 or null), plus
    ''' ceased ones whose DateCeased is after EndDate. Only EndDate is bound. Results are sorted by
    ''' name then office reference.
    ''' </summary>
    Private ReadOnly Property NonCeasedPR(ByVal DB As OleDbConnection, ByVal StartDate As Date, ByVal EndDate As Date) As OleDbDataReader
        Get
            'Return all of the NON-Ceased Payrolls within the Date Period!!!
            Dim dbcomm As New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM " & _
                    "payrolls WHERE payrolls.Ceased=0 OR payrolls.Ceased IS Null OR payrolls.DateCeased>? ORDER BY payrolls.payrollName, " & _
                    "payrolls.HMRCOfficeRef ", DB)
            dbcomm.Parameters.AddWithValue("[TMED]", FormatXD(EndDate))
            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' Lists non-ceased payrolls filtered on the EAApplicable and EAClaimed columns. Each filter is
    ''' picked from its string input: an empty string matches null or blank, and otherwise SToB
    ''' decides between 'Y' and 'N'.
    ''' </summary>
    Private ReadOnly Property AnnNicEAPR(ByVal DB As OleDbConnection, ByVal App As String, ByVal Clm As String) As OleDbDataReader
        Get
            Dim SApp As String = ""
            Dim SClm As String = ""
            Dim SCease As String = "(payrolls.Ceased Is Null OR payrolls.Ceased=0)"
            ' For example, App "" and Clm "Y" (if SToB treats it as true) produce
            ' "(ISNULL(EAApplicable) OR EAApplicable='') AND EAClaimed = 'Y'" plus the not-ceased
            ' test.
            If App = "" Then
                SApp = "(ISNULL(EAApplicable) OR EAApplicable='')"
            ElseIf SToB(App) Then
                SApp = "EAApplicable = 'Y'"
            Else
                SApp = "EAApplicable = 'N'"
            End If
            If Clm = "" Then
                SClm = "(ISNULL(EAClaimed) OR EAClaimed='')"
            ElseIf SToB(Clm) Then
                SClm = "EAClaimed = 'Y'"
            Else
                SClm = "EAClaimed = 'N'"
            End If
            'Return all of the NON-Ceased Payrolls applicable to EA!!!
            Dim dbcomm As New OleDbCommand("SELECT payrolls.payrollID, payrolls.payrollName, payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM " & _
                    "payrolls WHERE " & SApp & " AND " & SClm & " AND " & SCease & " ORDER BY payrolls.payrollName, " & _
                    "payrolls.HMRCOfficeRef;", DB)
            Return dbcomm.ExecuteReader
        End Get
    End Property
    ''' <summary>
    ''' True if the sender has at least one FPS submission whose MinDate or MaxDate falls within
    ''' StartDate to EndDate, inclusive. Only the first row is checked before the reader is closed.
    ''' </summary>
    Private ReadOnly Property HasSubPaymentsInTaxMonth(ByVal DB As OleDbConnection, ByVal PRID As Long, ByVal StartDate As Date, ByVal EndDate As Date) As Boolean
        'Return whether the current Sub within the Date Period!!!
        Get
            Dim dbcomm As New OleDbCommand("SELECT submissions.subID FROM submissions WHERE SubmissionType='FPS' AND submissions.SenderID=? AND " & _
                "((submissions.MinDate>=? And submissions.MinDate<=?) OR (submissions.MaxDate>=? And submissions.MaxDate<=?));", DB)
            dbcomm.Parameters.AddWithValue("[prID]", PRID)
            ' Placeholders are positional, so the start and end dates are bound twice, once for
            ' the MinDate range and once for the MaxDate range. Removing the repeat would shift
            ' every later value.
            dbcomm.Parameters.AddWithValue("[TMSD1]", FormatXD(StartDate))
            dbcomm.Parameters.AddWithValue("[TMED1]", FormatXD(EndDate))
            dbcomm.Parameters.AddWithValue("[TMSD2]", FormatXD(StartDate))
            dbcomm.Parameters.AddWithValue("[TMED2]", FormatXD(EndDate))
            Dim dbreader As OleDbDataReader = dbcomm.ExecuteReader
            If dbreader.Read Then
                dbreader.Close()
                Return True
            Else
                dbreader.Close()
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Handles FPS submissions that have no MinDate by testing their TimeStamp against the period
    ''' instead. The bounds go through FormatXDT rather than FormatXD, so they are compared as
    ''' date-times, not dates.
    ''' </summary>
    Private ReadOnly Property HasSubInTaxMonth(ByVal DB As OleDbConnection, ByVal PRID As Long, ByVal StartDate As Date, ByVal EndDate As Date) As Boolean
        'Return whether the current Sub within the Date Period!!!
        Get
            Dim dbcomm As New OleDbCommand("SELECT submissions.subID FROM submissions WHERE SubmissionType='FPS' AND submissions.SenderID=? AND " & _
                "(submissions.TimeStamp>=? And submissions.TimeStamp<=?) AND submissions.minDate IS NULL;", DB)
            dbcomm.Parameters.AddWithValue("[prID]", PRID)
            dbcomm.Parameters.AddWithValue("[TMSD1]", FormatXDT(StartDate))
            dbcomm.Parameters.AddWithValue("[TMED1]", FormatXDT(EndDate))
            Dim dbreader As OleDbDataReader = dbcomm.ExecuteReader
            If dbreader.Read Then
                dbreader.Close()
                Return True
            Else
                dbreader.Close()
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Lists one payroll's employees, including leave date and submission fields, sorted by
    ''' surname, then first and second forenames, so the order stays stable when surnames are equal.
    ''' </summary>
    Private ReadOnly Property EmployeesList(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            Dim dbcomm As New OleDbCommand("SELECT employees.employeeID, employees.PaymentToNonInd, employees.Fore1, employees.Fore2, employees.Sur, " & _
            "employees.Initials AS Initials, employees.leaveDate, employees.leaveDateSubmitted, employees.PayId FROM employees WHERE (((employees.payrollID)=?)) " & _
            "ORDER BY employees.Sur ASC, employees.Fore1 ASC, employees.Fore2 ASC;", DB)
            dbcomm.Parameters.AddWithValue("[prID]", prID)
            Return dbcomm.ExecuteReader
        End Get
    End Property
    'FullDataExp
    Private ReadOnly Property FullDataExp(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            ' FullDataExp returns one row per employee with summed gross, taxable and tax values
            ' plus personal, P45, previous-pay and payroll fields. A prID above 0 restricts the
            ' rows to that payroll; otherwise every payroll is included.
            Dim dbcomm As OleDbCommand
            If prID > 0 Then
                ' The LEFT JOIN to payments keeps employees who have no payments. Their Gross,
                ' Taxable and Tax sums come back null, not 0. Every non-summed column must also
                ' appear in GROUP BY, so a column added to the SELECT has to be added there too.
                dbcomm = New OleDbCommand("SELECT employees.PayId, employees.TaxCode, employees.BasisNonCumulative, " & _
                "Sum(payments.GrossPay) AS Gross, Sum(payments.TaxablePay) AS Taxable, Sum(payments.TaxDeductedOrRefunded) AS Tax, " & _
                "employees.P45LeavingDate, employees.P45TotalPay, employees.P45TotalTax, employees.PayFreq, employees.Ttl, employees.Fore1, " & _
                "employees.Fore2, employees.Sur, employees.Gender, employees.BirthDate, employees.NINO, employees.Address1, employees.Address2, " & _
                "employees.Address3, employees.Address4, employees.UKPostcode, employees.ForeignCountry, employees.PaymentToNonInd, employees.StartDate, " & _
                "employees.leaveDate, employees.OccPenInd, payrolls.CurrTaxYrEndDate, employees.PFTDTaxYearEndDate, employees.PFTDGross, " & _
                "employees.PFTDTax, payrolls.HMRCOfficeNo, payrolls.HMRCOfficeRef, employees.RegPaytTyp, employees.OccPensionAmount " & _
                "FROM (employees LEFT JOIN payments ON employees.employeeID = payments.employeeID) INNER JOIN payrolls " & _
                "ON employees.payrollID = payrolls.payrollID WHERE (((employees.payrollID)=[?])) GROUP BY employees.PayId, employees.TaxCode, " & _
                "employees.BasisNonCumulative, employees.P45LeavingDate, employees.P45TotalPay, employees.P45TotalTax, employees.PayFreq, " & _
                "employees.Ttl, employees.Fore1, employees.Fore2, employees.Sur, employees.Gender, employees.BirthDate, employees.NINO, " & _
                "employees.Address1, employees.Address2, employees.Address3, employees.Address4, employees.UKPostcode, employees.ForeignCountry, " & _
                "employees.PaymentToNonInd, employees.StartDate, employees.leaveDate, employees.OccPenInd, payrolls.CurrTaxYrEndDate, " & _
                "employees.PFTDTaxYearEndDate, employees.PFTDGross, employees.PFTDTax, payrolls.HMRCOfficeNo, payrolls.HMRCOfficeRef, employees.RegPaytTyp, " & _
                "employees.OccPensionAmount;", DB)
                ' Binds the payroll ID to the single placeholder in the WHERE clause.
                dbcomm.Parameters.AddWithValue("[prID]", prID)
            Else
                dbcomm = New OleDbCommand("SELECT employees.PayId, employees.TaxCode, employees.BasisNonCumulative, " & _
                "Sum(payments.GrossPay) AS Gross, Sum(payments.TaxablePay) AS Taxable, Sum(payments.TaxDeductedOrRefunded) AS Tax, " & _
                "employees.P45LeavingDate, employees.P45TotalPay, employees.P45TotalTax, employees.PayFreq, employees.Ttl, employees.Fore1, " & _
                "employees.Fore2, employees.Sur, employees.Gender, employees.BirthDate, employees.NINO, employees.Address1, employees.Address2, " & _
                "employees.Address3, employees.Address4, employees.UKPostcode, employees.ForeignCountry, employees.PaymentToNonInd, employees.StartDate, " & _
                "employees.leaveDate, employees.OccPenInd, payrolls.CurrTaxYrEndDate, employees.PFTDTaxYearEndDate, employees.PFTDGross, " & _
                "employees.PFTDTax, payrolls.HMRCOfficeNo, payrolls.HMRCOfficeRef, employees.RegPaytTyp, employees.OccPensionAmount " & _
                "FROM (employees LEFT JOIN payments ON employees.employeeID = payments.employeeID) INNER JOIN payrolls " & _
                "ON employees.payrollID = payrolls.payrollID GROUP BY employees.PayId, employees.TaxCode, " & _
                "employees.BasisNonCumulative, employees.P45LeavingDate, employees.P45TotalPay, employees.P45TotalTax, employees.PayFreq, " & _
                "employees.Ttl, employees.Fore1, employees.Fore2, employees.Sur, employees.Gender, employees.BirthDate, employees.NINO, " & _
                "employees.Address1, employees.Address2, employees.Address3, employees.Address4, employees.UKPostcode, employees.ForeignCountry, " & _
                "employees.PaymentToNonInd, employees.StartDate, employees.leaveDate, employees.OccPenInd, payrolls.CurrTaxYrEndDate, " & _
                "employees.PFTDTaxYearEndDate, employees.PFTDGross, employees.PFTDTax, payrolls.HMRCOfficeNo, payrolls.HMRCOfficeRef, employees.RegPaytTyp, " & _
                "employees.OccPensionAmount;", DB)
            End If
            Return dbcomm.ExecuteReader
        End Get
    End Property
#End Region
End Class
