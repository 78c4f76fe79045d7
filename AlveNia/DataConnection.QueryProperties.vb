' Provides the DataConnection class's query layer over an OleDb connection using Access-style SQL.
' Each property builds a parameterised command on the caller's open connection. It then either
' returns a live OleDbDataReader or reads a single count or date and returns that value.
' Row-returning properties leave their reader open, so the caller owns it and must close it. Count
' properties turn both an empty result and any failure into 0. OleDb binds parameters by position,
' so the AddWithValue calls must stay in placeholder order; the names passed to them are only
' labels.
Imports System.Data.OleDb
Partial Public Class DataConnection

    ''' <summary>
    ''' Returns the payroll's employees sorted by surname, then first and second forename. The list
    ''' can be narrowed by prefix matches on PayId (WkNo) and NINO. The WHERE clause and two
    ''' parallel arrays of names and values grow together, so placeholder order and parameter order
    ''' stay aligned. Example: prID 7, WkNo "12" and NINO "" give WHERE payrollID=? AND PayId LIKE
    ''' [?], with values "7" and "12%". An empty or Nothing filter is skipped, because VB compares
    ''' Nothing as equal to "".
    ''' </summary>
    Private ReadOnly Property EmployeesList(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal WkNo As String, ByVal NINO As String, ByVal All As Boolean) As OleDbDataReader
        Get
            Dim sSelect As String = "SELECT employees.employeeID, employees.PaymentToNonInd, employees.Fore1, employees.Fore2, employees.Sur, employees.Initials AS Initials, employees.leaveDate, employees.leaveDateSubmitted, employees.PayId FROM employees"
            Dim sWhere As String = " WHERE (((employees.payrollID)=?))"
            Dim sOrderBy As String = " ORDER BY employees.Sur ASC, employees.Fore1 ASC, employees.Fore2 ASC;"
            ' MaxParam counts the parameters stored so far and is also the next free index in both
            ' arrays.
            Dim ParamVals() As String = Nothing
            Dim ParamNames() As String = Nothing
            Dim MaxParam As Integer = 0
            ReDim Preserve ParamVals(MaxParam)
            ReDim Preserve ParamNames(MaxParam)
            ' The payroll test is always the first placeholder, so its value goes in slot 0. It is
            ' converted to a string first.
            ParamVals(MaxParam) = CStr(prID)
            ParamNames(MaxParam) = "[prID]"
            MaxParam += 1
            ' The % appended to the value turns LIKE into a prefix match. Values must be stored in
            ' the same order their placeholders are appended to sWhere.
            If WkNo <> "" Then
                sWhere &= " AND employees.PayId LIKE [?]"
                ReDim Preserve ParamVals(MaxParam)
                ReDim Preserve ParamNames(MaxParam)
                ParamVals(MaxParam) = WkNo & "%"
                ParamNames(MaxParam) = "[PayId]"
                MaxParam += 1
            End If
            If NINO <> "" Then
                sWhere &= " AND employees.NINO LIKE [?]"
                ReDim Preserve ParamVals(MaxParam)
                ReDim Preserve ParamNames(MaxParam)
                ParamVals(MaxParam) = NINO & "%"
                ParamNames(MaxParam) = "[NINO]"
                MaxParam += 1
            End If
            Dim command As New OleDbCommand(sSelect & sWhere & sOrderBy, DB)
            ' Only indices 0 to MaxParam-1 are filled, and they are added in the order the
            ' placeholders appear.
            For i As Integer = 0 To MaxParam - 1
                command.Parameters.AddWithValue(ParamNames(i), ParamVals(i))
            Next
            EmployeesList = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns every column of every employee in the payroll, in no set order; the caller closes
    ''' the reader.
    ''' </summary>
    Private ReadOnly Property FullEmployeesList(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT employees.* " &
                       "FROM employees " &
                       "WHERE (((employees.payrollID)=?));", DB)
            command.Parameters.AddWithValue("[prID]", prID)
            FullEmployeesList = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns employees awaiting submission in two groups. The first is those with a leaveDate
    ''' whose leaveDateSubmitted is Null or 0. The second is those with at least one payment whose
    ''' FPSSubmitted is Null or 0. UNION removes duplicate rows, so an employee matching both parts,
    ''' or having several unsubmitted payments, appears once.
    ''' </summary>
    Private ReadOnly Property ToBeSubmitedEmployeesList(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT employees.* " &
                       "FROM employees " &
                       "WHERE (((employees.payrollID)=[prID]) AND (Not (employees.leaveDate) Is Null) AND " &
                        "((employees.leaveDateSubmitted) Is Null Or (employees.leaveDateSubmitted)=0)) UNION " &
                       "SELECT employees.* " &
                       "FROM employees INNER JOIN payments ON employees.employeeID = payments.employeeID " &
                       "WHERE (((payments.FPSSubmitted) Is Null Or (payments.FPSSubmitted)=0) AND ((employees.payrollID)=[prID]));", DB)
            ' The SQL refers to [prID] twice instead of using ?. The same prID value is supplied
            ' for both, so each reference receives prID whichever way they are bound.
            command.Parameters.AddWithValue("[prID1]", prID)
            command.Parameters.AddWithValue("[prID2]", prID)
            ToBeSubmitedEmployeesList = command.ExecuteReader()
        End Get
    End Property

    ''' <summary>
    ''' Returns the one employee row with this ID, or an empty reader when none matches.
    ''' </summary>
    Private ReadOnly Property EmployeeRec(ByVal DB As OleDbConnection, ByVal employeeID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT employees.* " &
                       "FROM employees " &
                       "WHERE (((employees.employeeID)=?));", DB)
            command.Parameters.AddWithValue("[employeeID]", employeeID)
            EmployeeRec = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns the p60s row with this p60ID, or an empty reader when none matches.
    ''' </summary>
    Private ReadOnly Property P60Rec(ByVal DB As OleDbConnection, ByVal p60ID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT * " &
                       "FROM p60s " &
                       "WHERE (((p60s.p60ID)=?));", DB)
            command.Parameters.AddWithValue("[p60ID]", p60ID)
            P60Rec = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Lists P60s for one payroll and tax year end by joining p60s to yearEnds through yearEndID.
    ''' TYED is passed exactly as given, so it must be in a form the provider matches against the
    ''' stored taxYearEndDate.
    ''' </summary>
    Private ReadOnly Property P60List(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal TYED As String) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT p60s.p60ID, p60s.PayID, p60s.ForenamesOrInitials, p60s.Surname " &
                       "FROM p60s INNER JOIN yearEnds ON p60s.yearEndID = yearEnds.YearEndID " &
                       "WHERE (((yearEnds.payrollID)=?) AND ((yearEnds.taxYearEndDate)=?));", DB)
            command.Parameters.AddWithValue("[prID]", prID)
            command.Parameters.AddWithValue("[TYED]", TYED)

            P60List = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Selects the payroll's employees still in post at the tax year end. StartDate must be Null or
    ''' on or before TYED, and leaveDate must be Null or after TYED. Example: a leaveDate equal to
    ''' TYED excludes the employee, while one a day later includes them.
    ''' </summary>
    Private ReadOnly Property EmpsForP60(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal TYSD As Date, ByVal TYED As Date) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT employees.employeeID, " &
                "employees.NINO, employees.Ttl, employees.Fore1, employees.Fore2, employees.Initials, employees.Sur, " &
                "employees.PayId, employees.Address1, employees.Address2, employees.Address3, employees.Address4, employees.UKPostcode, " &
                "employees.ForeignCountry, employees.P45LeavingDate, employees.P45TotalPay, employees.P45TotalTax, " &
                "employees.TaxCode, employees.BasisNonCumulative, employees.PayFreq, employees.PFTDTaxYearEndDate, " &
                "employees.PFTDGross, employees.PFTDTax " &
                "FROM employees " &
                "WHERE (employees.payrollID=?) AND ((employees.StartDate Is Null) OR (employees.StartDate<=?)) AND ((employees.leaveDate Is Null) OR (employees.leaveDate>?));", DB)
            ' There are three placeholders, filled in order: prID, then TYED for the StartDate
            ' test, then TYED again for the leaveDate test.
            command.Parameters.AddWithValue("[prID]", prID)
            command.Parameters.AddWithValue("[TYED1]", GlobalProcs.FormatXD(TYED))
            command.Parameters.AddWithValue("[TYED2]", GlobalProcs.FormatXD(TYED))
            EmpsForP60 = command.ExecuteReader()
        End Get
    End Property

    ''' <summary>
    ''' Reads or writes payrolls.CurrTaxYrEndDate for one payroll. Get starts from Def and replaces
    ''' it only when a row exists and the column is not Null. A missing payroll or an unset date
    ''' therefore yields Def.
    ''' </summary>
    Private Property CurrTaxYearEndDate(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal Def As Date) As Date
        Get
            Dim TYED As Date = Def
            Dim command As New OleDbCommand("SELECT payrolls.CurrTaxYrEndDate " &
                       "FROM payrolls " &
                       "WHERE (((payrolls.payrollID)=?));", DB)
            command.Parameters.AddWithValue("[prID]", prID)
            Dim DBRead As OleDbDataReader = command.ExecuteReader()
            ' Only the first row is read; payrollID is expected to pick a single payroll.
            If DBRead.Read() Then
                Dim i As Integer = DBRead.GetOrdinal("CurrTaxYrEndDate")
                If Not DBRead.IsDBNull(i) Then
                    TYED = DBRead.GetDateTime(i)
                End If
            End If
            ' This reader is local and fully consumed here, so it is closed rather than handed
            ' back.
            DBRead.Close()

            CurrTaxYearEndDate = TYED

        End Get
        Set(ByVal value As Date)
            ' Set binds the formatted value, then prID, matching the two placeholders in order. An
            ' unknown prID updates no rows and raises no error.
            Dim command As New OleDbCommand("UPDATE payrolls SET CurrTaxYrEndDate = ? WHERE (((payrolls.payrollID)=?));", DB)
            command.Parameters.AddWithValue("[TYSD]", GlobalProcs.FormatXD(value))
            command.Parameters.AddWithValue("[prID]", prID)
            command.ExecuteNonQuery()
        End Set
    End Property

    ''' <summary>
    ''' Totals one employee's TaxablePay and TaxDeductedOrRefunded for payments dated TYSD to TYED
    ''' inclusive. As an aggregate without GROUP BY, it returns one row even when no payment
    ''' matches. In that case both sums are Null, so readers must check for DBNull.
    ''' </summary>
    Private ReadOnly Property PaymentsForP60(ByVal DB As OleDbConnection, ByVal empID As Long, ByVal TYSD As Date, ByVal TYED As Date) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT Sum(payments.TaxablePay) AS SumOfTaxablePay, Sum(payments.TaxDeductedOrRefunded) AS SumOfTaxDeductedOrRefunded " &
                       "FROM payments " &
                       "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?))", DB)
            command.Parameters.AddWithValue("[empID]", empID)
            command.Parameters.AddWithValue("[TYSD]", GlobalProcs.FormatXD(TYSD))
            command.Parameters.AddWithValue("[TYED]", GlobalProcs.FormatXD(TYED))
            PaymentsForP60 = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns all P32 rows for the payroll, in no set order.
    ''' </summary>
    Private ReadOnly Property P32sList(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT P32s.* " &
                       "FROM P32s " &
                       "WHERE (((P32s.payrollID)=?));", DB)
            command.Parameters.AddWithValue("[prID]", prID)
            P32sList = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Looks up the P32 row for a payroll, tax year start date and month number. The three values
    ''' are added in placeholder order.
    ''' </summary>
    Private ReadOnly Property P32Rec(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal TYSD As Date, ByVal MonthNo As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT P32s.* " &
                       "FROM P32s " &
                       "WHERE (((P32s.payrollID)=?) AND ((P32s.TYStartDate)=?) AND ((P32s.MonthNo)=?));", DB)
            command.Parameters.AddWithValue("[prID]", prID)
            command.Parameters.AddWithValue("[TYSD]", GlobalProcs.FormatXD(TYSD))
            command.Parameters.AddWithValue("[MNTHNO]", MonthNo)
            P32Rec = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Counts the payroll's payments whose FPSSubmitted is False. Grouping by payrollID and
    ''' FPSSubmitted, then filtering in HAVING, leaves at most one group, so at most one row is
    ''' read. Payments with Null FPSSubmitted form their own group, fail the =False test and are not
    ''' counted. With no matching group, Read returns False and the result stays 0.
    ''' </summary>
    Private ReadOnly Property NumberOfRecordsToSubnmit(ByVal DB As OleDbConnection, ByVal prID As Long) As Long
        Get
            NumberOfRecordsToSubnmit = 0
            Dim command As New OleDbCommand("SELECT Count(payments.paymentID) AS NoRec FROM employees INNER JOIN payments ON employees.employeeID = payments.employeeID " &
                "GROUP BY employees.payrollID, payments.FPSSubmitted HAVING (((employees.payrollID)=[?]) AND ((payments.FPSSubmitted)=False));", DB)

            command.Parameters.AddWithValue("[prID]", prID)
            ' Any error while executing or reading is returned as 0 rather than raised. Callers
            ' therefore cannot tell a failure from an empty result.
            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    NumberOfRecordsToSubnmit = GlobalProcs.CLongS(GetData(DBRead, "NoRec"))
                End If
                DBRead.Close()
            Catch ex As Exception
                NumberOfRecordsToSubnmit = 0
            End Try

        End Get
    End Property
    ''' <summary>
    ''' Only the group for prID survives HAVING, so a payroll with no payments produces no row and
    ''' returns 0.
    ''' </summary>
    Private ReadOnly Property NumberOfPayments(ByVal DB As OleDbConnection, ByVal prID As Long) As Long
        Get
            NumberOfPayments = 0
            ' Counts every payment in the payroll, submitted or not.
            Dim command As New OleDbCommand("SELECT Count(payments.paymentID) AS NoRec FROM employees INNER JOIN payments ON employees.employeeID = payments.employeeID " &
                "GROUP BY employees.payrollID HAVING ((employees.payrollID)=?);", DB)

            command.Parameters.AddWithValue("[prID]", prID)
            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    NumberOfPayments = GlobalProcs.CLongS(GetData(DBRead, "NoRec"))
                End If
                DBRead.Close()
            Catch ex As Exception
                NumberOfPayments = 0
            End Try

        End Get
    End Property
    ''' <summary>
    ''' Counts the payroll's payments dated on or after TYSD. The filter has no FPSSubmitted test,
    ''' so every payment in that range is counted. The date is sent as a yyyy-MM-dd string rather
    ''' than through GlobalProcs.FormatXD.
    ''' </summary>
    Private ReadOnly Property NumberOfSubmittedRecords(ByVal DB As OleDbConnection, ByVal prID As Long, ByVal TYSD As Date) As Long
        Get
            NumberOfSubmittedRecords = 0
            Dim command As New OleDbCommand("SELECT Count(payments.paymentID) AS NoOfSub " &
                       "FROM payments INNER JOIN employees ON payments.employeeID = employees.employeeID " &
                       "WHERE (((employees.payrollID)=?) AND ((payments.PmtDate)>=?));", DB)
            command.Parameters.AddWithValue("[prID]", prID)
            command.Parameters.AddWithValue("[TYSD]", Format(TYSD, "yyyy-MM-dd"))

            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    NumberOfSubmittedRecords = GlobalProcs.CLongS(GetData(DBRead, "NoOfSub"))
                End If
                DBRead.Close()
            Catch ex As Exception
                NumberOfSubmittedRecords = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Per-employee counterpart of NumberOfSubmittedRecords. It counts empID's payments dated on or
    ''' after TYSD, with no upper date bound and no FPSSubmitted test.
    ''' </summary>
    Private ReadOnly Property EmpNumberOfSubmittedRecords(ByVal DB As OleDbConnection, ByVal empID As Long, ByVal TYSD As Date) As Long
        Get
            EmpNumberOfSubmittedRecords = 0
            Dim command As New OleDbCommand("SELECT Count(payments.paymentID) AS NoOfSub " &
                       "FROM payments " &
                       "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?));", DB)
            command.Parameters.AddWithValue("[empID]", empID)
            command.Parameters.AddWithValue("[TYSD]", Format(TYSD, "yyyy-MM-dd"))

            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    EmpNumberOfSubmittedRecords = GlobalProcs.CLongS(GetData(DBRead, "NoOfSub"))
                End If
                DBRead.Close()
            Catch ex As Exception
                EmpNumberOfSubmittedRecords = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the same query as EmpNumberOfSubmittedRecords, so for the same arguments both return
    ''' the same count.
    ''' </summary>
    Private ReadOnly Property EmpNumberOfRecords(ByVal DB As OleDbConnection, ByVal empID As Long, ByVal TYSD As Date) As Long
        Get
            EmpNumberOfRecords = 0
            Dim command As New OleDbCommand("SELECT Count(payments.paymentID) AS NoOfSub " &
                       "FROM payments " &
                       "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?));", DB)
            command.Parameters.AddWithValue("[empID]", empID)
            command.Parameters.AddWithValue("[TYSD]", Format(TYSD, "yyyy-MM-dd"))

            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    EmpNumberOfRecords = GlobalProcs.CLongS(GetData(DBRead, "NoOfSub"))
                End If
                DBRead.Close()
            Catch ex As Exception
                EmpNumberOfRecords = 0
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Counts empID's payments with FPSSubmitted = 0. A Null FPSSubmitted does not compare equal to
    ''' 0, so those payments are left out. The count is converted to Integer with GlobalProcs.CIntS.
    ''' </summary>
    Private ReadOnly Property EmpNumberOfNonSubmittedRecords(ByVal DB As OleDbConnection, ByVal empID As Long) As Integer
        Get
            EmpNumberOfNonSubmittedRecords = 0
            Dim command As New OleDbCommand("SELECT Count(payments.paymentID) AS NoOfSub FROM payments " &
                       "WHERE (((payments.employeeID)=?) AND ((payments.FPSSubmitted)=0));", DB)
            command.Parameters.AddWithValue("[empID]", empID)

            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    EmpNumberOfNonSubmittedRecords = GlobalProcs.CIntS(GetData(DBRead, "NoOfSub"))
                End If
                DBRead.Close()
            Catch ex As Exception
                EmpNumberOfNonSubmittedRecords = 0
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Works like EmpNumberOfNonSubmittedRecords but also requires REfunded to be Null or 0, so
    ''' refunded payments are excluded.
    ''' </summary>
    Private ReadOnly Property EmpNumberOfNonSubmittedNonRefRecords(ByVal DB As OleDbConnection, ByVal empID As Long) As Integer
        Get
            EmpNumberOfNonSubmittedNonRefRecords = 0
            Dim command As New OleDbCommand("SELECT Count(payments.paymentID) AS NoOfSub FROM payments " &
                       "WHERE (((payments.employeeID)=?) AND ((payments.FPSSubmitted)=0) AND " &
                       "((payments.REfunded Is Null) OR (payments.REfunded=0)));", DB)
            command.Parameters.AddWithValue("[empID]", empID)

            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    EmpNumberOfNonSubmittedNonRefRecords = GlobalProcs.CIntS(GetData(DBRead, "NoOfSub"))
                End If
                DBRead.Close()
            Catch ex As Exception
                EmpNumberOfNonSubmittedNonRefRecords = 0
            End Try
        End Get
    End Property
    ''' <summary>
    ''' etID is matched against paymentID, so this returns at most one payment.
    ''' </summary>
    Private ReadOnly Property EmploymentRec(ByVal DB As OleDbConnection, ByVal etID As Long) As OleDbDataReader
        Get
            ' Every payments column is returned, and the caller reads and closes the reader.
            Dim command As New OleDbCommand("SELECT payments.* FROM payments " &
                       "WHERE (((payments.paymentID)=?));", DB)
            command.Parameters.AddWithValue("[paymentID]", etID)
            EmploymentRec = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns selected columns for all of one employee's payments, newest PmtDate first. There is
    ''' no paymentID tie-break, so payments sharing a date come back in no set order.
    ''' </summary>
    Private ReadOnly Property PaymentHistory(ByVal DB As OleDbConnection, ByVal eID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT payments.paymentID, payments.PmtDate, payments.PayFreq, payments.GrossPay, " &
                "payments.TaxDeductedOrRefunded, payments.PayAfterStatDedns, payments.employeeID, Payments.TaxablePay, Payments.NonTaxOrNICPmt, " &
                "payments.DednsFromNetPay, payments.UCFPLSNonTax " &
                "FROM payments WHERE payments.employeeID=? ORDER BY payments.PmtDate DESC", DB)
            command.Parameters.AddWithValue("[employeeID]", eID)
            PaymentHistory = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns the employee's latest payment as the TOP 1 row after sorting PmtDate and paymentID
    ''' descending. On a date tie, the higher paymentID wins.
    ''' </summary>
    Private ReadOnly Property LastEmploymentRec(ByVal DB As OleDbConnection, ByVal eID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT TOP 1 payments.* FROM payments " &
                       "WHERE (((payments.employeeID)=[EmpID])) " &
                       "ORDER BY payments.PmtDate DESC , payments.paymentID DESC;", DB)
            ' The SQL calls its placeholder [EmpID] while this parameter is labelled [employeeID].
            ' OleDb binds by position, so the single value still fills it.
            command.Parameters.AddWithValue("[employeeID]", eID)
            LastEmploymentRec = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns the employee's latest submitted payment, treating a Null FPSSubmitted as 0 through
    ''' Iif(ISNULL(...)). A positive pID excludes that one payment from the search. A pID of 0 or
    ''' below considers all the employee's submitted payments.
    ''' </summary>
    Private ReadOnly Property LastSubEmploymentRec(ByVal DB As OleDbConnection, ByVal eID As Long, ByVal pID As Long) As OleDbDataReader
        Get
            Dim command As OleDbCommand
            If pID > 0 Then
                command = New OleDbCommand("SELECT TOP 1 payments.* FROM payments " &
                           "WHERE (((payments.employeeID)=?) AND ((payments.paymentID)<>?) AND (Iif(ISNULL(payments.FPSSubmitted),0,payments.FPSSubmitted)<>0)) " &
                           "ORDER BY payments.PmtDate DESC, payments.paymentID DESC;", DB)
                ' The employeeID value comes before paymentID, matching the two placeholders in
                ' order.
                command.Parameters.AddWithValue("[employeeID]", eID)
                command.Parameters.AddWithValue("[paymentID]", pID)
            Else
                command = New OleDbCommand("SELECT TOP 1 payments.* FROM payments " &
                           "WHERE (((payments.employeeID)=?) AND (Iif(ISNULL(payments.FPSSubmitted),0,payments.FPSSubmitted)<>0)) " &
                           "ORDER BY payments.PmtDate DESC , payments.paymentID DESC;", DB)
                command.Parameters.AddWithValue("[employeeID]", eID)
            End If
            LastSubEmploymentRec = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Makes the same selection as LastSubEmploymentRec but returns only PmtDate. The reader
    ''' therefore has one column and at most one row.
    ''' </summary>
    Private ReadOnly Property LastSubEmploymentRecDate(ByVal DB As OleDbConnection, ByVal eID As Long, ByVal pID As Long) As OleDbDataReader
        Get
            Dim command As OleDbCommand
            If pID > 0 Then
                command = New OleDbCommand("SELECT TOP 1 payments.PmtDate FROM payments " &
                           "WHERE (((payments.employeeID)=?) AND ((payments.paymentID)<>?) AND (Iif(ISNULL(payments.FPSSubmitted),0,payments.FPSSubmitted)<>0)) " &
                           "ORDER BY payments.PmtDate DESC, payments.paymentID DESC;", DB)
                command.Parameters.AddWithValue("[employeeID]", eID)
                command.Parameters.AddWithValue("[paymentID]", pID)
            Else
                command = New OleDbCommand("SELECT TOP 1 payments.PmtDate FROM payments " &
                           "WHERE (((payments.employeeID)=?) AND (Iif(ISNULL(payments.FPSSubmitted),0,payments.FPSSubmitted)<>0)) " &
                           "ORDER BY payments.PmtDate DESC , payments.paymentID DESC;", DB)
                command.Parameters.AddWithValue("[employeeID]", eID)
            End If
            LastSubEmploymentRecDate = command.ExecuteReader()
        End Get
    End Property

    ''' <summary>
    ''' Returns the payslip data for a single payment, with its employee and payroll name joined in.
    ''' </summary>
    Private ReadOnly Property PayslipRec(ByVal DB As OleDbConnection, ByVal ppID As Long) As OleDbDataReader
        Get
            ' Payments join employees on employeeID, and employees join Payrolls on payrollID.
            ' Both are INNER JOINs, so a payment whose employee or payroll row is missing returns
            ' no row.
            Dim command As New OleDbCommand("SELECT employees.employeeID, employees.PaymentToNonInd, employees.Ttl, employees.Fore1, employees.Fore2, employees.Initials, employees.Sur, employees.Address1, employees.Address2, employees.Address3, employees.Address4, employees.UKPostcode, employees.ForeignCountry, " &
                                "Payrolls.payrollName, Payments.PayFreq, Payments.GrossPay, Payments.TaxDeductedOrRefunded, " &
                                "Payments.FTDGrossPay, Payments.TaxablePay, Payments.FTDTaxablePay, Payments.FTDTotalTax, " &
                                "employees.NINO, Payments.WeekNo, Payments.MonthNo, Payments.PmtDate, " &
                                "Payments.TaxCode, Payments.BasisNonCumulative, Payments.PayId, " &
                                "Payments.NonTaxOrNICPmt, Payments.PayAfterStatDedns, Payments.DednsFromNetPay, " &
                                "Payments.UCFPLSTot, Payments.UCFPLSNonTax " &
                               "FROM (Payments INNER JOIN employees ON Payments.employeeID = employees.employeeID) INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " &
                               "WHERE (((Payments.paymentID)=?));", DB)
            command.Parameters.AddWithValue("[paymentID]", ppID)
            PayslipRec = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns payslip rows, with the same columns and joins as PayslipRec, for each unprinted
    ''' payment in the payroll. Unprinted means Printed is Null or 0, and the rows come in no set
    ''' order.
    ''' </summary>
    Private ReadOnly Property PayslipRecs(ByVal DB As OleDbConnection, ByVal prID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT employees.employeeID, employees.PaymentToNonInd, employees.Ttl, employees.Fore1, employees.Fore2, employees.Initials, employees.Sur, employees.Address1, employees.Address2, employees.Address3, employees.Address4, employees.UKPostcode, employees.ForeignCountry, " &
                                "Payrolls.payrollName, Payments.PayFreq, Payments.GrossPay, Payments.TaxDeductedOrRefunded, " &
                                "Payments.FTDGrossPay, Payments.TaxablePay, Payments.FTDTaxablePay, Payments.FTDTotalTax, " &
                                "employees.NINO, Payments.WeekNo, Payments.MonthNo, Payments.PmtDate, " &
                                "Payments.TaxCode, Payments.BasisNonCumulative, Payments.PayId, " &
                                "Payments.NonTaxOrNICPmt, Payments.PayAfterStatDedns, Payments.DednsFromNetPay, " &
                                "Payments.UCFPLSTot, Payments.UCFPLSNonTax " &
                                "FROM (Payments INNER JOIN employees ON Payments.employeeID = employees.employeeID) INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " &
                                "WHERE (((Payrolls.payrollID)=?) AND (((Payments.Printed) Is Null) OR ((Payments.Printed)=0)));", DB)
            command.Parameters.AddWithValue("[payrollID]", prID)
            PayslipRecs = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns every column of one employee's payments, oldest first, using paymentID as the
    ''' tie-break.
    ''' </summary>
    Private ReadOnly Property EmploymentsRec(ByVal DB As OleDbConnection, ByVal eID As Long) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT payments.* FROM payments " &
                                    "WHERE payments.employeeID=? " &
                                    "ORDER BY payments.PmtDate, payments.paymentID;", DB)
            command.Parameters.AddWithValue("[employeeID]", eID)
            EmploymentsRec = command.ExecuteReader()
        End Get
    End Property

    ''' <summary>
    ''' Returns one employee's payments dated SD to ED, oldest first.
    ''' </summary>
    Private ReadOnly Property P11EmploymentsRec(ByVal DB As OleDbConnection, ByVal eID As Long, ByVal SD As Date, ByVal ED As Date) As OleDbDataReader
        Get
            ' Gross is GrossPay minus NonTaxOrNICPmt, and PayTD adds FTDTaxablePay to TaxablePay.
            ' Example: FTDTaxablePay 1000 and TaxablePay 250 give PayTD 1250. A Null in either
            ' operand makes the computed column Null.
            Dim command As New OleDbCommand("SELECT payments.PmtDate, payments.WeekNo, payments.MonthNo, payments.GrossPay - payments.NonTaxOrNICPmt AS Gross, [payments]![FTDTaxablePay]+[payments]![TaxablePay] AS PayTD, payments.TaxDeductedOrRefunded " &
                                    "FROM payments " &
                                    "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=? And (payments.PmtDate)<=?)) " &
                                    "ORDER BY payments.PmtDate ASC, Payments.paymentID ASC;", DB)
            ' SD and ED are bound as Date values, not through GlobalProcs.FormatXD, and both
            ' bounds are inclusive.
            command.Parameters.AddWithValue("[employeeID]", eID)
            command.Parameters.AddWithValue("[StartDate]", SD)
            command.Parameters.AddWithValue("[endDate]", ED)
            P11EmploymentsRec = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Returns date, week and month numbers, taxable pay and tax for one employee's payments from
    ''' SD onward. There is no end bound, and rows come oldest first with paymentID as the
    ''' tie-break.
    ''' </summary>
    Private ReadOnly Property PaymentSummary(ByVal DB As OleDbConnection, ByVal eID As Long, ByVal SD As Date) As OleDbDataReader
        Get
            Dim command As New OleDbCommand("SELECT payments.PmtDate, payments.MonthNo, payments.WeekNo, payments.TaxablePay, payments.TaxDeductedOrRefunded " &
                                    "FROM payments " &
                                    "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?)) " &
                                    "ORDER BY payments.PmtDate, payments.paymentID;", DB)
            command.Parameters.AddWithValue("[employeeID]", eID)
            command.Parameters.AddWithValue("[StartDate]", SD)
            PaymentSummary = command.ExecuteReader()
        End Get
    End Property
    ''' <summary>
    ''' Counts one employee's payments dated SD to ED inclusive. COUNT returns 0 when nothing
    ''' matches, and any error also returns 0.
    ''' </summary>
    Private ReadOnly Property NoPayments(ByVal DB As OleDbConnection, ByVal employeeID As Long, ByVal SD As Date, ByVal ED As Date) As Long
        Get
            NoPayments = 0
            Dim command As New OleDbCommand("SELECT COUNT(paymentID) AS NoPayments " &
                                    "FROM payments " &
                                    "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?));", DB)
            command.Parameters.AddWithValue("[employeeID]", employeeID)
            command.Parameters.AddWithValue("[SD]", GlobalProcs.FormatXD(SD))
            command.Parameters.AddWithValue("[ED]", GlobalProcs.FormatXD(ED))
            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    NoPayments = GlobalProcs.CLongS(GetData(DBRead, "NoPayments"))
                End If
                DBRead.Close()
            Catch ex As Exception
                NoPayments = 0
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Works like NoPayments but counts only payments not flagged Refunded. The Refunded=0 and
    ''' Refunded=False tests coincide, since False is stored as 0. The IS NULL test is still needed
    ''' because a Null fails both comparisons.
    ''' </summary>
    Private ReadOnly Property NoPaymentsNR(ByVal DB As OleDbConnection, ByVal employeeID As Long, ByVal SD As Date, ByVal ED As Date) As Long
        Get
            NoPaymentsNR = 0
            Dim command As New OleDbCommand("SELECT COUNT(paymentID) AS NoPayments " &
                                    "FROM payments " &
                                    "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?)) AND " &
                                    "((payments.Refunded IS NULL) OR (payments.Refunded=0) OR (payments.Refunded=False));", DB)
            command.Parameters.AddWithValue("[employeeID]", employeeID)
            command.Parameters.AddWithValue("[SD]", GlobalProcs.FormatXD(SD))
            command.Parameters.AddWithValue("[ED]", GlobalProcs.FormatXD(ED))
            Try
                Dim DBRead As OleDbDataReader = command.ExecuteReader()
                If DBRead.Read() Then
                    NoPaymentsNR = GlobalProcs.CLongS(GetData(DBRead, "NoPayments"))
                End If
                DBRead.Close()
            Catch ex As Exception
                NoPaymentsNR = 0
            End Try
        End Get
    End Property
End Class
