''' <summary>
''' Holds the Access SQL text for a payroll database as string constants, and every member is a
''' Public Const, so a caller passes one to a command and supplies parameter values in the order the
''' markers appear. Markers are written as ?, as [?], or as an unresolved bracketed name such as
''' [prID] or [EmpID], which the engine also treats as a parameter. The FPS queries find pending
''' leave dates and payments, INSERTSUB and GETIDENTITY create a submission, the SET...SUB queries
''' stamp its id on pending rows, and the CLEAR...SUB queries reset only rows carrying it.
''' </summary>
Module Queries

#Region "SQL"

#Region "P45 data"

    ''' <summary>
    ''' Returns the P45 figures for one employee only when both dates fall inside their ranges. The
    ''' parameters are employee id, earliest and latest StartDate, then earliest and latest
    ''' P45LeavingDate, all inclusive. A Null StartDate or P45LeavingDate fails the comparisons, so
    ''' that employee returns no row.
    ''' </summary>
    Public Const GETP45AMOUNTS As String = "SELECT employees.StartDate, employees.P45LeavingDate, employees.P45TotalTax, " & _
        "employees.P45TotalPay FROM employees WHERE employees.employeeID=? AND " & _
        "employees.StartDate>=? And employees.StartDate<=? AND " & _
        "employees.P45LeavingDate>=? And employees.P45LeavingDate<=?;"

#End Region
#Region "FPSs - create"

    ''' <summary>
    ''' Lists each payroll id that has work pending. AND binds tighter than OR, so a row qualifies
    ''' in either of two cases: it has a leave date whose leaveDateSubmitted is Null or 0, or any of
    ''' its payments has FPSSubmitted Null or 0. DISTINCT collapses the many qualifying employees of
    ''' one payroll to a single id. The query takes no parameters.
    ''' </summary>
    Public Const FPSPAYROLLS As String = "SELECT DISTINCT payrollID " & _
            "FROM Employees WHERE ((Not (Employees.leaveDate) Is Null) AND " & _
            "((Employees.leaveDateSubmitted) Is Null Or (Employees.leaveDateSubmitted)=0)) OR " & _
            "(((Employees.employeeID) In (SELECT employeeID FROM Payments WHERE payments.FPSSubmitted " & _
            "Is Null Or payments.FPSSubmitted=0)));"
    ''' <summary>
    ''' Uses the same pending filter as FPSPAYROLLS but returns the distinct CurrTaxYrEndDate values
    ''' of the payrolls involved. The inner join drops employees whose payrollID has no payrolls
    ''' row. More than one row back means the pending work spans payrolls holding different dates.
    ''' </summary>
    Public Const FPSPAYROLLSTAXYEAR As String = "SELECT DISTINCT Payrolls.CurrTaxYrEndDate FROM Employees " & _
            "INNER JOIN Payrolls ON Employees.PayrollID=Payrolls.PayrollID " & _
            "WHERE ((Not (Employees.leaveDate) Is Null) AND " & _
            "((Employees.leaveDateSubmitted) Is Null Or (Employees.leaveDateSubmitted)=0)) OR " & _
            "(((Employees.employeeID) In (SELECT employeeID FROM Payments WHERE payments.FPSSubmitted " & _
            "Is Null Or payments.FPSSubmitted=0)));"
#End Region
#Region "Payrolls - Add/Update, Delete etc."
    ''' <summary>
    ''' Counts payroll rows whose payRollID is not Null, with no filter, under the column name
    ''' NoPayrolls.
    ''' </summary>
    Public Const NO_PAYROLLS As String = "SELECT COUNT(payRollID) AS NoPayrolls FROM payrolls "
    ''' <summary>
    ''' Lists every payroll sorted by name and then by HMRCOfficeRef. The filtered variants below
    ''' return the same four columns in the same order, so code that reads by column works on any of
    ''' them.
    ''' </summary>
    Public Const LISTPAYROLLS As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef"
    ''' <summary>
    ''' Filters by LIKE on payrollName and then on HMRCOfficeRef, in that parameter order. The
    ''' caller supplies any wildcard, and a value without one must match exactly.
    ''' </summary>
    Public Const LISTPAYROLLS_NR As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "WHERE payrolls.payrollName LIKE ? AND payrolls.HMRCOfficeRef LIKE ? " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef"
    ''' <summary>
    ''' Filters on payrollName alone with one LIKE parameter.
    ''' </summary>
    Public Const LISTPAYROLLS_N As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "WHERE payrolls.payrollName LIKE ? " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef"
    ''' <summary>
    ''' Filters on HMRCOfficeRef alone with one LIKE parameter.
    ''' </summary>
    Public Const LISTPAYROLLS_R As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "WHERE payrolls.HMRCOfficeRef LIKE ? " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef"
    ''' <summary>
    ''' Leaves out ceased payrolls. Ceased counts as not ceased when it is Null or 0, so rows
    ''' without the flag set still show.
    ''' </summary>
    Public Const LISTPAYROLLS_E As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "WHERE (payrolls.Ceased Is Null OR payrolls.Ceased=0) " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef"
    ''' <summary>
    ''' Combines the not-ceased test with LIKE on name and then on HMRCOfficeRef, taking two
    ''' parameters in that order.
    ''' </summary>
    Public Const LISTPAYROLLS_ENR As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "WHERE (payrolls.Ceased Is Null OR payrolls.Ceased=0) " & _
            "AND payrolls.payrollName LIKE ? AND payrolls.HMRCOfficeRef LIKE ? " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef"
    ''' <summary>
    ''' Returns not-ceased payrolls filtered by name only.
    ''' </summary>
    Public Const LISTPAYROLLS_EN As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "WHERE (payrolls.Ceased Is Null OR payrolls.Ceased=0) " & _
            "AND payrolls.payrollName LIKE ? " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef"
    ''' <summary>
    ''' Returns not-ceased payrolls filtered by HMRCOfficeRef only.
    ''' </summary>
    Public Const LISTPAYROLLS_ER As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "WHERE (payrolls.Ceased Is Null OR payrolls.Ceased=0) " & _
            "AND payrolls.HMRCOfficeRef LIKE ? " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef"
    ''' <summary>
    ''' Reads all columns of one payroll by id, and no row comes back for an unknown id.
    ''' </summary>
    Public Const GETPAYROLL As String = "SELECT payrolls.* FROM payrolls " & _
            "WHERE (((payrolls.payrollID)=?));"
    ''' <summary>
    ''' Removes only the payrolls row. The employees, payments and P32s of that payroll have their
    ''' own delete queries in this module.
    ''' </summary>
    Public Const DELETEPAYROLL As String = "DELETE * FROM payrolls " & _
            "WHERE (((payrolls.payrollID)=?));"
#End Region

#Region "Default/current pay date"
    ''' <summary>
    ''' Sets defDate of one payroll, chosen by id, to Null.
    ''' </summary>
    Public Const CLEARDEFDATE As String = "UPDATE payrolls SET defDate = NULL " & _
            "WHERE (((payrolls.payrollID)=?));"
    ''' <summary>
    ''' Clears defDate for every payroll whose office number and reference, joined by a slash, equal
    ''' the parameter. For HMRCOfficeNo 123 and HMRCOfficeRef AB456, the value to pass is 123/AB456.
    ''' If several payrolls share that pair, all of them are cleared.
    ''' </summary>
    Public Const CLEARDEFDATEPR As String = "UPDATE payrolls " & _
            "SET payrolls.defDate = Null " & _
            "WHERE [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?];"
    ''' <summary>
    ''' The parameters are the new date first and the payroll id second, matching the order of the
    ''' markers.
    ''' </summary>
    Public Const UPDATEDEFDATE As String = "UPDATE payrolls SET defDate = ? " & _
            "WHERE (((payrolls.payrollID)=?));"
#End Region

#Region "NEST employers"
    ''' <summary>
    ''' Reads one NEST employer row by id.
    ''' </summary>
    Public Const GETNESTEMPLOYERS As String = "SELECT NESTEmployers.* FROM NESTEmployers " & _
            "WHERE (((NESTEmployers.NESTEmployerID)=?));"
    ''' <summary>
    ''' Deletes one NEST employer row by id.
    ''' </summary>
    Public Const DELETENESTEMPLOYER As String = "DELETE * FROM NESTEmployers " & _
            "WHERE (((NESTEmployers.NESTEmployerID)=?));"
    ''' <summary>
    ''' Filters by LIKE on organization name and then on reference number. There is no ORDER BY, so
    ''' the row order is left to the engine.
    ''' </summary>
    Public Const LISTNESTEMPLOYERS As String = "SELECT NESTEmployers.NESTEmployerID, " & _
            "NESTEmployers.OrganizationName, NESTEmployers.NESTEmployerReferenceNumber " & _
            "FROM NESTEmployers WHERE NESTEmployers.OrganizationName Like ? " & _
            "AND NESTEmployers.NESTEmployerReferenceNumber Like ?;"
    ''' <summary>
    ''' Returns every NEST employer ordered by id, including the user id and password columns, with
    ''' no parameter.
    ''' </summary>
    Public Const LISTNESTEMPREF As String = "SELECT NESTEmployers.NESTEmployerID, " & _
            "NESTEmployers.OrganizationName, NESTEmployers.NESTEmployerReferenceNumber, " & _
            "NESTEmployers.NESTUserID, NESTEmployers.NESTPassword " & _
            "FROM NESTEmployers ORDER BY NESTEmployers.NESTEmployerID;"
#End Region

#Region "Payment Update"

    ''' <summary>
    ''' Reads CurrTaxYrEndDate for one payroll.
    ''' </summary>
    Public Const GETTAXYEAR As String = "SELECT payrolls.CurrTaxYrEndDate FROM payrolls " & _
        "WHERE (((payrolls.payrollID)=?));"
    ''' <summary>
    ''' The parameters are the new tax year end date first and the payroll id second.
    ''' </summary>
    Public Const SETTAXYEAR As String = "UPDATE payrolls SET CurrTaxYrEndDate = ? " & _
        "WHERE (((payrolls.payrollID)=?));"

#End Region

#Region "Submitted payment counts"
    ''' <summary>
    ''' Counts all payments of a payroll's employees dated on or after the given date. There is no
    ''' test on FPSSubmitted, so submitted and unsubmitted payments are both counted. The parameters
    ''' are payroll id, then date.
    ''' </summary>
    Public Const GONOOFSUBMITTEDPAYMENTS As String = "SELECT Count(payments.paymentID) AS NoOfSub " & _
        "FROM payments INNER JOIN employees ON payments.employeeID = employees.employeeID " & _
        "WHERE (((employees.payrollID)=?) AND ((payments.PmtDate)>=?));"

    ''' <summary>
    ''' Counts one employee's payments dated on or after the given date, whatever their submitted or
    ''' refunded state.
    ''' </summary>
    Public Const GONOOFPAYMENTS As String = "SELECT Count(payments.paymentID) AS NoOfSub " & _
            "FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?));"
    ''' <summary>
    ''' Gives the same filter and result as GONOOFPAYMENTS: one employee's payments on or after the
    ''' date, with no submitted test.
    ''' </summary>
    Public Const GONOOFSUBMITTEDPAYMENTSFOREMP As String = "SELECT Count(payments.paymentID) AS NoOfSub " & _
        "FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?));"
    ''' <summary>
    ''' Counts an employee's payments with FPSSubmitted equal to 0. A payment whose FPSSubmitted is
    ''' Null fails the comparison and is not counted, unlike under the Is Null tests used by the FPS
    ''' queries.
    ''' </summary>
    Public Const GETNOOFNONSUBMITTEDPAYMENTSFOREMP As String = "SELECT Count(payments.paymentID) AS NoOfSub " & _
        "FROM payments WHERE (((payments.employeeID)=?) AND ((payments.FPSSubmitted)=0));"
    ''' <summary>
    ''' Adds a refund test to the previous count, treating a Null Refunded as not refunded. For
    ''' example, three payments with FPSSubmitted 0, one of them refunded, give 2.
    ''' </summary>
    Public Const GETNOOFNONSUBMITTEDPAYMENTSFOREMPNR As String = "SELECT Count(payments.paymentID) AS NoOfSub " & _
        "FROM payments " & _
        "WHERE (((payments.employeeID)=?) AND ((payments.FPSSubmitted)=0) AND ((payments.REfunded Is Null) OR (payments.REfunded=0)));"
#End Region

#Region "Employee editing"
    ''' <summary>
    ''' Returns the list columns for one payroll's employees, sorted by surname and then by
    ''' forenames. It includes leaveDate and leaveDateSubmitted, so a pending leave can be seen from
    ''' the list alone.
    ''' </summary>
    Public Const LISTEMPLOYEES As String = "SELECT employees.employeeID, " & _
            "employees.PaymentToNonInd, " & _
            "employees.Fore1, employees.Fore2, employees.Sur, employees.Initials AS Initials, " & _
            "employees.leaveDate, employees.leaveDateSubmitted, employees.PayId " & _
            "FROM employees WHERE (((employees.payrollID)=?)) " & _
            "ORDER BY employees.Sur ASC, employees.Fore1 ASC, employees.Fore2 ASC;"
    ''' <summary>
    ''' Returns all employee columns for one payroll, with no ORDER BY.
    ''' </summary>
    Public Const LISTFULLEMPLOYEES As String = "SELECT employees.* FROM employees " & _
            "WHERE (((employees.payrollID)=?));"

    ''' <summary>
    ''' Lists a payroll's employees that have an unsubmitted leave date or any unsubmitted payment.
    ''' Both halves use the name [prID], which the engine treats as one parameter, so a single
    ''' payroll id filters both. UNION drops duplicate rows, so an employee matched by both halves,
    ''' or by several pending payments, appears once.
    ''' </summary>
    Public Const NOSUBEMPLOYEESLIST As String = "SELECT employees.* " & _
        "FROM employees WHERE (((employees.payrollID)=[prID]) AND (Not (employees.leaveDate) " & _
        "Is Null) AND ((employees.leaveDateSubmitted) Is Null Or (employees.leaveDateSubmitted)=0)) " & _
        "UNION SELECT employees.* FROM employees INNER JOIN payments ON employees.employeeID = payments.employeeID " & _
        "WHERE (((payments.FPSSubmitted) Is Null Or (payments.FPSSubmitted)=0) " & _
        "AND ((employees.payrollID)=[prID]));"
    ''' <summary>
    ''' Reads one employee by id.
    ''' </summary>
    Public Const GETEMPLOYEE As String = "SELECT employees.* FROM employees " & _
            "WHERE (((employees.employeeID)=?));"
    ''' <summary>
    ''' Removes only the employees row. Its payments stay unless DELETEEMPLOYMENT or
    ''' DELETEEMPLOYMENTS is run for them.
    ''' </summary>
    Public Const DELETEEMPLOYEE As String = "DELETE * FROM employees " & _
            "WHERE (((employees.employeeID)=?));"

#End Region
#Region "P45 Pay Ids"
    ''' <summary>
    ''' Clears all P45 fields of a payroll's employees whose P45LeavingDate is earlier than the
    ''' given date. Rows with a Null leaving date fail the comparison and keep their values. The
    ''' parameters are payroll id, then cut-off date.
    ''' </summary>
    Public Const CLEARP45 As String = "UPDATE employees SET P45TaxCode=NULL, P45BasisNonCumulative=NULL, " & _
            "P45TotalPay=NULL, P45TotalTax=NULL, P45LeavingDate=NULL WHERE payrollID=? AND P45LeavingDate<?;"
    ''' <summary>
    ''' The parameters are the leave date first, then the employee id. Passing a Null value as the
    ''' date sets leaveDate to Null.
    ''' </summary>
    Public Const UPDATELEAVINGDATE As String = "UPDATE employees SET leaveDate=? WHERE employeeID=?;"
#End Region

#Region "P60s"

    ''' <summary>
    ''' Reads one P60 row by id.
    ''' </summary>
    Public Const GETP60 As String = "SELECT * FROM p60s WHERE (((p60s.p60ID)=?));"
    ''' <summary>
    ''' Lists the P60s of one payroll for one tax year by joining to yearEnds. The parameters are
    ''' payroll id, then tax year end date, which must equal the stored date exactly.
    ''' </summary>
    Public Const LISTP60S As String = "SELECT p60s.p60ID, p60s.PayID, p60s.ForenamesOrInitials, p60s.Surname " & _
            "FROM p60s INNER JOIN yearEnds ON p60s.yearEndID = yearEnds.YearEndID " & _
            "WHERE (((yearEnds.payrollID)=?) AND ((yearEnds.taxYearEndDate)=?));"

#End Region


#Region "Counts of payments"
    ''' <summary>
    ''' Counts a payroll's payments whose FPSSubmitted is False. Grouping by payroll and flag, with
    ''' the filter in HAVING, leaves at most one row. When nothing matches, the query returns no row
    ''' rather than a count of 0. A payment whose flag is Null fails the comparison and is not
    ''' counted.
    ''' </summary>
    Public Const GETNOTOBESUB As String = "SELECT Count(payments.paymentID) AS NoRec " & _
            "FROM employees INNER JOIN payments ON employees.employeeID = payments.employeeID " & _
            "GROUP BY employees.payrollID, payments.FPSSubmitted " & _
            "HAVING (((employees.payrollID)=[?]) AND ((payments.FPSSubmitted)=False));"
    ''' <summary>
    ''' Groups by payroll and FPSSubmitted, so it returns one count per distinct flag value of that
    ''' payroll, with Null as its own group, rather than one total. For 5 submitted and 2
    ''' unsubmitted payments, the rows hold 5 and 2.
    ''' </summary>
    Public Const GETNOPYMTS As String = "SELECT Count(payments.paymentID) AS NoRec " & _
            "FROM employees INNER JOIN payments ON employees.employeeID = payments.employeeID " & _
            "GROUP BY employees.payrollID, payments.FPSSubmitted " & _
            "HAVING ((employees.payrollID)=?);"
#End Region
#Region "P32s"
    ''' <summary>
    ''' Returns all P32 rows of one payroll, unordered.
    ''' </summary>
    Public Const LISTP32S As String = "SELECT P32s.* FROM P32s " & _
            "WHERE (((P32s.payrollID)=?));"
    ''' <summary>
    ''' Finds the P32 row for a payroll, tax year start date and month number, taking the parameters
    ''' in that order.
    ''' </summary>
    Public Const GETP32REC As String = "SELECT P32s.* FROM P32s " & _
        "WHERE (((P32s.payrollID)=?) AND ((P32s.TYStartDate)=?) AND ((P32s.MonthNo)=?));"
    ''' <summary>
    ''' Removes every P32 row of a payroll.
    ''' </summary>
    Public Const DELETEP32S As String = "DELETE * FROM P32s " & _
            "WHERE (((P32s.payrollID)=?));"
    ''' <summary>
    ''' Removes one P32 row by its id.
    ''' </summary>
    Public Const DELETEP32 As String = "DELETE * FROM P32s " & _
            "WHERE (((P32s.P32ID)=?));"
#End Region

#Region "Payments"
    ''' <summary>
    ''' Reads one payment by its id.
    ''' </summary>
    Public Const GETEMPLOYMENT As String = "SELECT payments.* FROM payments " & _
            "WHERE (((payments.paymentID)=?));"
    ''' <summary>
    ''' Returns all payments of one employee, oldest first. paymentID breaks ties between payments
    ''' on the same date, so the order is stable.
    ''' </summary>
    Public Const GETEMPLOYMENTS As String = "SELECT payments.* FROM payments " & _
            "WHERE payments.employeeID=? ORDER BY payments.PmtDate, payments.paymentID;"
    ''' <summary>
    ''' Builds per-payment lines for one employee. Gross is GrossPay less NonTaxOrNICPmt, and PayTD
    ''' adds FTDTaxablePay to TaxablePay. With GrossPay 1000 and NonTaxOrNICPmt 50, Gross is 950; if
    ''' either operand is Null, the result is Null.
    ''' </summary>
    Public Const P11EMPLOYMENTS As String = "SELECT payments.PmtDate, payments.WeekNo, " & _
            "payments.MonthNo, payments.GrossPay - payments.NonTaxOrNICPmt AS Gross, " & _
            "[payments]![FTDTaxablePay]+[payments]![TaxablePay] AS PayTD, " & _
            "payments.TaxDeductedOrRefunded " & _
            "FROM payments WHERE (((payments.employeeID)=?)) " & _
            "ORDER BY payments.PmtDate ASC, Payments.paymentID ASC;"
    ''' <summary>
    ''' Returns the latest payment of an employee. paymentID is a second sort key because TOP 1 in
    ''' Access returns every row tied on the sort keys. The parameter is named [EmpID] and takes the
    ''' employee id.
    ''' </summary>
    Public Const LASTTEMPLOYMENT As String = "SELECT TOP 1 payments.* FROM payments " & _
            "WHERE (((payments.employeeID)=[EmpID])) ORDER BY payments.PmtDate DESC , " & _
            "payments.paymentID DESC;"
    ''' <summary>
    ''' Returns the latest submitted payment of an employee, other than the given payment id. Iif
    ''' maps a Null FPSSubmitted to 0, so rows without the flag count as not submitted. The
    ''' parameters are employee id, then the payment id to skip.
    ''' </summary>
    Public Const LASTSUBTEMPLOYMENT As String = "SELECT TOP 1 payments.* FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.paymentID)<>?) AND " & _
            "(Iif(ISNULL(payments.FPSSubmitted),0,payments.FPSSubmitted)<>0)) " & _
            "ORDER BY payments.PmtDate DESC, payments.paymentID DESC;"
    ''' <summary>
    ''' Works like LASTSUBTEMPLOYMENT but skips no payment, taking only the employee id.
    ''' </summary>
    Public Const LASTSUBTEMPLOYMENTNOID As String = "SELECT TOP 1 payments.* FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND (Iif(ISNULL(payments.FPSSubmitted),0,payments.FPSSubmitted)<>0)) " & _
            "ORDER BY payments.PmtDate DESC , payments.paymentID DESC;"
    ''' <summary>
    ''' Returns only the PmtDate of the latest submitted payment other than the given one. No row
    ''' comes back when none exists.
    ''' </summary>
    Public Const LASTSUBTEMPLOYMENTDATE As String = "SELECT TOP 1 payments.PmtDate FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.paymentID)<>?) AND " & _
            "(Iif(ISNULL(payments.FPSSubmitted),0,payments.FPSSubmitted)<>0)) " & _
            "ORDER BY payments.PmtDate DESC, payments.paymentID DESC;"
    ''' <summary>
    ''' Returns the PmtDate of the employee's latest submitted payment, with no payment left out.
    ''' </summary>
    Public Const LASTSUBTEMPLOYMENTDATENOID As String = "SELECT TOP 1 payments.PmtDate FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND (Iif(ISNULL(payments.FPSSubmitted),0,payments.FPSSubmitted)<>0)) " & _
            "ORDER BY payments.PmtDate DESC , payments.paymentID DESC;"
    ''' <summary>
    ''' Removes one payment by id.
    ''' </summary>
    Public Const DELETEEMPLOYMENT As String = "DELETE * FROM payments " & _
            "WHERE (((payments.paymentID)=?));"
    ''' <summary>
    ''' Removes all payments of a payroll's employees through a subquery on Employees, so it has to
    ''' run before those employees are deleted. Run afterwards, the subquery finds nobody and the
    ''' payments stay. The parameter is named [prID].
    ''' </summary>
    Public Const DELETEEMPLOYMENTS As String = "DELETE payments.* FROM payments WHERE payments.employeeID " & _
            "IN (SELECT employeeID FROM Employees WHERE payrollID=[prID])"
#End Region

#Region "Pink form stuff"
    ''' <summary>
    ''' Returns one employee's payment history, newest first. There is no paymentID tiebreak, so
    ''' payments on the same date come in no fixed order.
    ''' </summary>
    Public Const LISTPAYMENTHIST As String = "SELECT payments.paymentID, payments.PmtDate, payments.PayFreq, " & _
        "payments.GrossPay, payments.TaxDeductedOrRefunded, payments.PayAfterStatDedns, payments.employeeID, " & _
        "Payments.TaxablePay, Payments.NonTaxOrNICPmt, payments.DednsFromNetPay, payments.UCFPLSNonTax " & _
        "FROM payments WHERE payments.employeeID=? ORDER BY payments.PmtDate DESC"
#End Region

#Region "submissions"
    ''' <summary>
    ''' Returns the last autonumber value generated on the same connection. After INSERTSUB, it
    ''' yields the new submission key only if it runs on that connection with no other insert in
    ''' between.
    ''' </summary>
    Public Const GETIDENTITY As String = "SELECT @@IDENTITY AS ID"
    ''' <summary>
    ''' Takes seven parameters, bound in the column order listed: SenderID, SubmissionType,
    ''' TimeStamp, xmlFile, RecFile, documentRef, status.
    ''' </summary>
    Public Const INSERTSUB As String = "INSERT INTO submissions([SenderID], [SubmissionType], [TimeStamp], " & _
            "[xmlFile], [RecFile], [documentRef], [status]) VALUES (?, ?, ?, ?, ?, ?, ?);"
    ''' <summary>
    ''' Looks up a submission by type, sender and the full xmlFile text, in that parameter order.
    ''' The same file stored twice returns more than one subID.
    ''' </summary>
    Public Const GETSUBID As String = "SELECT submissions.subID FROM submissions " & _
            "WHERE submissions.SubmissionType=? AND submissions.SenderID=? " & _
            "AND submissions.xmlFile=?;"
    ''' <summary>
    ''' Links one payment to a submission. The parameters are the submission id first, then the
    ''' payment id.
    ''' </summary>
    Public Const SETSUB As String = "UPDATE Payments SET SubID=? WHERE paymentID=?;"

#End Region

#Region "Payment summaries for employees"
    ''' <summary>
    ''' Returns one employee's payments from the given date onward, in date order, with period
    ''' numbers, TaxablePay and tax for each.
    ''' </summary>
    Public Const PAYMTSUMM As String = "SELECT payments.PmtDate, payments.MonthNo, payments.WeekNo, " & _
            "payments.TaxablePay, payments.TaxDeductedOrRefunded FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?)) " & _
            "ORDER BY payments.PmtDate, payments.paymentID;"
#End Region

#Region "Print stuff"
    ''' <summary>
    ''' Marks one payment as printed. The parameter is named [prID] but is matched against
    ''' paymentID, so the value passed is a payment id.
    ''' </summary>
    Public Const SETPAYSLIPPRINTED As String = "UPDATE payments SET payments.Printed = 1 " & _
        "WHERE (((payments.paymentID)=[prID]));"
    ''' <summary>
    ''' Sums TaxDeductedOrRefunded for a payroll's payments between two dates inclusive, and SLR and
    ''' TEMIP are fixed at 0. With no payments in range, the sum is Null, not 0. The parameters are
    ''' payroll id, start date, end date.
    ''' </summary>
    Public Const P32DETAILS As String = "SELECT Sum(payments.TaxDeductedOrRefunded) AS TDOR, " & _
            "0 AS SLR, 0 AS TEMIP FROM employees INNER JOIN payments ON " & _
            "employees.employeeID = payments.employeeID WHERE (((employees.payrollID)=?) " & _
            "AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?));"
#End Region

#Region "Payments exist?"
    ''' <summary>
    ''' Counts an employee's payments in an inclusive date range, refunded or not. The parameters
    ''' are employee id, from date, to date.
    ''' </summary>
    Public Const HASPAYMENTS As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?));"
    ''' <summary>
    ''' Gives the same count but leaves out refunded payments. Refunded Null, 0 or False all count
    ''' as not refunded, since False is 0 in Access.
    ''' </summary>
    Public Const HASPAYMENTSNR As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?)) " & _
            "AND ((payments.Refunded IS NULL) OR (payments.Refunded=0) OR (payments.Refunded=False));"
    ''' <summary>
    ''' Counts an employee's payments for one PayFreq and WeekNo. The parameters are employee id,
    ''' PayFreq, WeekNo.
    ''' </summary>
    Public Const HASPAYMENTSW As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PayFreq)=?) " & _
            "AND ((payments.WeekNo)=?));"
    ''' <summary>
    ''' Works like HASPAYMENTSW but matches MonthNo.
    ''' </summary>
    Public Const HASPAYMENTSM As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PayFreq)=?) " & _
            "AND ((payments.MonthNo)=?));"
    ''' <summary>
    ''' Counts only refunded payments for the frequency and week. Refunded must equal 1 or True, and
    ''' True is stored as -1 in Access, so both values are tested.
    ''' </summary>
    Public Const HASPAYMENTSWR As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PayFreq)=?) " & _
            "AND ((payments.WeekNo)=?) AND ((payments.Refunded=1) OR (payments.Refunded=True));"
    ''' <summary>
    ''' Works like HASPAYMENTSWR but matches MonthNo.
    ''' </summary>
    Public Const HASPAYMENTSMR As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PayFreq)=?) " & _
            "AND ((payments.MonthNo)=?) AND ((payments.Refunded=1) OR (payments.Refunded=True));"

    ''' <summary>
    ''' Counts payments in an inclusive date range with the given PayFreq and a WeekNo at or above
    ''' the given one. It takes five parameters: employee, from date, to date, PayFreq, lowest week.
    ''' For week 10, payments in weeks 10, 11 and 12 count and week 9 does not.
    ''' </summary>
    Public Const NUMPAYMENTSW As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) " & _
            "AND ((payments.PayFreq)=?) AND ((payments.WeekNo)>=?));"
    ''' <summary>
    ''' Works like NUMPAYMENTSW, with MonthNo as the lower bound.
    ''' </summary>
    Public Const NUMPAYMENTSM As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) " & _
            "AND ((payments.PayFreq)=?) AND ((payments.MonthNo)>=?));"
    ''' <summary>
    ''' Works like NUMPAYMENTSW but leaves out refunded payments, counting a Null Refunded as not
    ''' refunded.
    ''' </summary>
    Public Const NUMPAYMENTSWNR As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) " & _
            "AND ((payments.PayFreq)=?) AND ((payments.WeekNo)>=?)) AND " & _
            "((payments.Refunded IS NULL) OR (payments.Refunded=0) OR (payments.Refunded=False));"
    ''' <summary>
    ''' Works like NUMPAYMENTSM but leaves out refunded payments, counting a Null Refunded as not
    ''' refunded.
    ''' </summary>
    Public Const NUMPAYMENTSMNR As String = "SELECT COUNT(paymentID) AS NoPayments FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) " & _
            "AND ((payments.PayFreq)=?) AND ((payments.MonthNo)>=?)) AND " & _
            "((payments.Refunded IS NULL) OR (payments.Refunded=0) OR (payments.Refunded=False));"
#End Region

#Region "Employee TDs"
    ''' <summary>
    ''' Totals GrossPay, TaxablePay and tax for one employee from a date onward. With no payments,
    ''' every sum is Null rather than 0.
    ''' </summary>
    Public Const CALCTD As String = "SELECT Sum([GrossPay]) AS GPTD, " & _
            "Sum([TaxablePay]) AS TPTD, Sum([TaxDeductedOrRefunded]) AS TDORTD " & _
            "FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?));"
    ''' <summary>
    ''' Totals all of an employee's payments with no date filter, plus the latest PmtDate. Without
    ''' GROUP BY, one row always comes back, all Null when the employee has no payments.
    ''' </summary>
    Public Const CALCTD2 As String = "SELECT Max([PmtDate]) AS MaxDate, Sum([GrossPay]) AS GPTD, " & _
            "Sum([TaxablePay]) AS TPTD, Sum([TaxDeductedOrRefunded]) AS TDORTD " & _
            "FROM payments " & _
            "WHERE ((payments.employeeID)=?);"
    ''' <summary>
    ''' Sums NonTaxOrNICPmt for one employee over an inclusive date range, giving Null when nothing
    ''' is in range.
    ''' </summary>
    Public Const CALCNTONP As String = "SELECT Sum(NonTaxOrNICPmt) AS SumNonTaxOrNICPmt " & _
            "FROM payments WHERE payments.employeeID=? AND payments.PmtDate>=? And payments.PmtDate<=?;"
    ''' <summary>
    ''' Has the same shape as CALCNTONP, summing UCFPLSNonTax instead.
    ''' </summary>
    Public Const CALCUCFPLSNonTax As String = "SELECT Sum(UCFPLSNonTax) AS SumUCFPLSNonTax " & _
           "FROM payments WHERE payments.employeeID=? AND payments.PmtDate>=? And payments.PmtDate<=?;"
#End Region

#Region "Previous Pay Dates"
    ''' <summary>
    ''' Returns the latest payment date of an employee within an inclusive range, as one row that is
    ''' Null when there is none.
    ''' </summary>
    Public Const PREVPMTDATA As String = "SELECT Max([PmtDate]) AS MaxDate FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?));"
    ''' <summary>
    ''' Works like PREVPMTDATA but ignores one payment id, so that payment's own date is never
    ''' returned. It takes four parameters, ending with that id.
    ''' </summary>
    Public Const PREVPMTDATAEXP As String = "SELECT Max([PmtDate]) AS MaxDate FROM payments " & _
            "WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND ((payments.PmtDate)<=?) AND " & _
            "((payments.paymentID)<>?));"
#End Region

#Region "Payslip data"
    ''' <summary>
    ''' Gathers everything for one payslip by payment id: employee name and address, payroll name,
    ''' and the payment's figures. The joins are nested in parentheses because Access requires this
    ''' when more than one join is chained.
    ''' </summary>
    Public Const PAYSLIPDATA As String = "SELECT employees.employeeID, " & _
            "employees.PaymentToNonInd, employees.Ttl, employees.Fore1, employees.Fore2, " & _
            "employees.Initials, employees.Sur, employees.Address1, " & _
            "employees.Address2, employees.Address3, employees.Address4, " & _
            "employees.UKPostcode, employees.ForeignCountry, Payrolls.payrollName, " & _
            "Payments.PayFreq, Payments.GrossPay, Payments.TaxDeductedOrRefunded, " & _
            "Payments.FTDGrossPay, Payments.TaxablePay, Payments.FTDTaxablePay, " & _
            "Payments.FTDTotalTax, employees.NINO, Payments.WeekNo, " & _
            "Payments.MonthNo, Payments.PmtDate, Payments.TaxCode, " & _
            "Payments.BasisNonCumulative, Payments.PayId, Payments.NonTaxOrNICPmt, " & _
            "Payments.PayAfterStatDedns, Payments.DednsFromNetPay, Payments.UCFPLSTot, Payments.UCFPLSNonTax " & _
            "FROM (Payments " & _
            "INNER JOIN employees ON Payments.employeeID = employees.employeeID) " & _
            "INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " & _
            "WHERE (((Payments.paymentID)=?));"
    ''' <summary>
    ''' Returns the same columns as PAYSLIPDATA for every payment of one payroll whose Printed is
    ''' Null or 0. SETPAYSLIPSPRINTED uses the same filter to mark those rows.
    ''' </summary>
    Public Const PAYSLIPSDATA As String = "SELECT employees.employeeID, " & _
            "employees.PaymentToNonInd, employees.Ttl, employees.Fore1, employees.Fore2, " & _
            "employees.Initials, employees.Sur, employees.Address1, " & _
            "employees.Address2, employees.Address3, employees.Address4, " & _
            "employees.UKPostcode, employees.ForeignCountry, Payrolls.payrollName, " & _
            "Payments.PayFreq, Payments.GrossPay, Payments.TaxDeductedOrRefunded, " & _
            "Payments.FTDGrossPay, Payments.TaxablePay, Payments.FTDTaxablePay, " & _
            "Payments.FTDTotalTax, employees.NINO, Payments.WeekNo, " & _
            "Payments.MonthNo, Payments.PmtDate, Payments.TaxCode, " & _
            "Payments.BasisNonCumulative, Payments.PayId, Payments.NonTaxOrNICPmt, " & _
            "Payments.PayAfterStatDedns, Payments.DednsFromNetPay, Payments.UCFPLSTot, Payments.UCFPLSNonTax " & _
            "FROM (Payments " & _
            "INNER JOIN employees ON Payments.employeeID = employees.employeeID) " & _
            "INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " & _
            "WHERE (((Payrolls.payrollID)=?) AND " & _
            "(((Payments.Printed) Is Null) OR ((Payments.Printed)=0)));"
#End Region
#Region "Set as ""Printed"""
    ''' <summary>
    ''' Sets Printed to 1 on the payroll's payments whose Printed is still Null or 0. These are the
    ''' rows PAYSLIPSDATA returned, provided no payment is added or changed between the two calls.
    ''' The join to Payrolls reaches each payment's payroll through its employee.
    ''' </summary>
    Public Const SETPAYSLIPSPRINTED As String = "UPDATE (Payments INNER JOIN employees ON Payments.employeeID = " & _
            "employees.employeeID) INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " & _
            "SET Payments.Printed = 1 WHERE ((([Payrolls].[payrollID])=?) " & _
            "AND (((Payments.Printed) Is Null OR (Payments.Printed)=0)));"
#End Region

#Region "Updating tax code + Basis"
    ''' <summary>
    ''' Counts employees in payrolls whose slash-joined office number and reference equal the first
    ''' parameter and whose NINO equals the second or PayId equals the third. A result above 1 means
    ''' UPDTAXCODE with the same values changes several rows.
    ''' </summary>
    Public Const NOUPDTAXCODE As String = "SELECT COUNT(employeeID) AS NoUpds " & _
        "FROM employees INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " & _
        "WHERE ((([payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef])=?) AND " & _
        "(((employees.NINO)=?) OR ((employees.PayId)=?)));"
    ''' <summary>
    ''' Uses the same NINO-or-PayId match across all payrolls, with no office test, taking two
    ''' parameters. The inner join still drops employees whose payroll row is missing.
    ''' </summary>
    Public Const NOUPDTAXCODETM As String = "SELECT COUNT(employeeID) AS NoUpds " & _
        "FROM employees INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " & _
        "WHERE (((employees.NINO)=?) OR ((employees.PayId)=?));"

    ''' <summary>
    ''' Sets TaxCode and BasisNonCumulative on the employees that NOUPDTAXCODE counts. It takes five
    ''' parameters: tax code, basis, an office string such as 123/AB456, NINO, PayId.
    ''' </summary>
    Public Const UPDTAXCODE As String = "UPDATE employees INNER JOIN Payrolls ON employees.payrollID = " & _
            "Payrolls.payrollID SET employees.TaxCode = ?, employees.BasisNonCumulative = ? " & _
            "WHERE ((([payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef])=?) " & _
            "AND (((employees.NINO)=?) OR ((employees.PayId)=?)));"
    ''' <summary>
    ''' Works like UPDTAXCODE with no office filter, so a NINO or PayId found in several payrolls
    ''' updates all of them. It takes four parameters.
    ''' </summary>
    Public Const UPDTAXCODETM As String = "UPDATE employees INNER JOIN Payrolls ON employees.payrollID = " & _
            "Payrolls.payrollID SET employees.TaxCode = ?, employees.BasisNonCumulative = ? " & _
            "WHERE (((employees.NINO)=?) OR ((employees.PayId)=?));"
    ''' <summary>
    ''' Updates one employee by id. The parameters are tax code, basis, employee id.
    ''' </summary>
    Public Const UPDTAXCODEID As String = "UPDATE employees SET employees.TaxCode = ?, " & _
            "employees.BasisNonCumulative = ? WHERE employeeID=?;"
#End Region

#Region "Set submitted status"
    'Single payroll
    Public Const SETSTARTERSUB As String = "UPDATE employees SET employees.startDateSubmitted = 1, " & _
            "employees.startDateSubID=? " & _
            "WHERE (((employees.payrollID)=?) AND ((employees.startDateSubmitted) Is Null " & _
            "Or (employees.startDateSubmitted)=0));"
    ''' <summary>
    ''' Marks every employee of a payroll with a leave date not yet submitted, storing the
    ''' submission id. The parameters are submission id, then payroll id. Employees without a leave
    ''' date are left alone.
    ''' </summary>
    Public Const SETLEAVESUB As String = "UPDATE employees SET employees.leaveDateSubmitted = 1, " & _
            "employees.leaveDateSubID=? " & _
            "WHERE (((employees.payrollID)=?) AND (NOT (employees.leaveDate IS NULL)) AND " & _
            "((employees.leaveDateSubmitted) Is Null Or (employees.leaveDateSubmitted)=0));"
    ''' <summary>
    ''' Sets FPSSubmitted to 1 and stores the submission id on every unsubmitted payment of a
    ''' payroll's employees, reaching the payroll through employees. The parameters are submission
    ''' id, then payroll id.
    ''' </summary>
    Public Const SETSUBMITTED As String = "UPDATE employees INNER JOIN payments ON employees.employeeID = " & _
            "payments.employeeID SET payments.FPSSubmitted = 1, payments.SubID=? " & _
            "WHERE (((payments.FPSSubmitted) Is Null Or (payments.FPSSubmitted)=0) " & _
            "AND ((employees.payrollID)=?));"
    'Multiple Payrolls
    Public Const SETSTARTERSUBPR As String = "UPDATE employees SET employees.startDateSubmitted = 1, " & _
            "employees.startDateSubID=? " & _
            "WHERE ((employees.payrollID IN (SELECT payrollID FROM Payrolls " & _
            "WHERE [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?])) " & _
            "AND ((employees.startDateSubmitted) Is Null" & _
            " Or (employees.startDateSubmitted)=0));"
    ''' <summary>
    ''' Works like SETLEAVESUB for every payroll matched by the slash-joined office string. The
    ''' parameters are submission id, then that string.
    ''' </summary>
    Public Const SETLEAVESUBPR As String = "UPDATE employees SET employees.leaveDateSubmitted = 1, " & _
            "employees.leaveDateSubID=? " & _
            "WHERE ((employees.payrollID IN (SELECT payrollID FROM Payrolls " & _
            "WHERE [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?])) " & _
            "AND (NOT (employees.leaveDate IS NULL)) AND " & _
            "((employees.leaveDateSubmitted) Is Null Or (employees.leaveDateSubmitted)=0))" & _
            ";"
    ''' <summary>
    ''' Works like SETSUBMITTED for every payroll matched by the office string. The parameters are
    ''' submission id, then office string.
    ''' </summary>
    Public Const SETSUBMITTEDPR As String = "UPDATE employees INNER JOIN payments ON employees.employeeID = " & _
            "payments.employeeID SET payments.FPSSubmitted = 1, payments.SubID=? " & _
            "WHERE (((payments.FPSSubmitted) Is Null Or (payments.FPSSubmitted)=0) " & _
            "AND (employees.payrollID IN (SELECT payrollID FROM Payrolls " & _
            "WHERE [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?])));"
#End Region

#Region "Clear Submitted Status"
    ' For single payroll
    Public Const CLEARSTARTERSUB As String = "UPDATE employees SET employees.startDateSubmitted = 0, " & _
            "employees.startDateSubID=Null " & _
            "WHERE (((employees.payrollID)=?) AND ((employees.startDateSubID) = ?));"
    ''' <summary>
    ''' Undoes SETLEAVESUB for one submission. Only the payroll's employees carrying that
    ''' leaveDateSubID are reset, so marks from other submissions stay. The parameters are payroll
    ''' id, then submission id.
    ''' </summary>
    Public Const CLEARLEAVESUB As String = "UPDATE employees SET employees.leaveDateSubmitted = 0, " & _
            "employees.leaveDateSubID=Null " & _
            "WHERE (((employees.payrollID)=?) AND ((employees.leaveDateSubID) = ?));"
    ''' <summary>
    ''' Resets FPSSubmitted and SubID on the payroll's payments tied to the given submission,
    ''' leaving payments linked to other submissions untouched. The parameters are payroll id, then
    ''' submission id.
    ''' </summary>
    Public Const CLEARSUB As String = "UPDATE employees INNER JOIN payments ON employees.employeeID = " & _
            "payments.employeeID SET payments.FPSSubmitted = 0, payments.SubID = Null " & _
            "WHERE (((employees.payrollID)=?) AND ((payments.SubID)=?));"
    ' For multiple payrolls
    Public Const CLEARSTARTERSUBPR As String = "UPDATE employees SET employees.startDateSubmitted = 0, " & _
            "employees.startDateSubID=Null " & _
            "WHERE ((employees.payrollID IN (SELECT payrollID FROM Payrolls " & _
            "WHERE [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?])) " & _
            "AND ((employees.startDateSubID) = ?));"
    ''' <summary>
    ''' Works like CLEARLEAVESUB for payrolls matched by the office string. The parameters are
    ''' office string, then submission id.
    ''' </summary>
    Public Const CLEARLEAVESUBPR As String = "UPDATE employees SET employees.leaveDateSubmitted = 0, " & _
            "employees.leaveDateSubID=Null " & _
            "WHERE ((employees.payrollID IN (SELECT payrollID FROM Payrolls " & _
            "WHERE [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?])) " & _
            "AND ((employees.leaveDateSubID) = ?));"
    ''' <summary>
    ''' Works like CLEARSUB for payrolls matched by the office string. The parameters are office
    ''' string, then submission id.
    ''' </summary>
    Public Const CLEARSUBPR As String = "UPDATE employees INNER JOIN payments ON employees.employeeID = " & _
            "payments.employeeID SET payments.FPSSubmitted = 0, payments.SubID = Null " & _
            "WHERE ((employees.payrollID IN (SELECT payrollID FROM Payrolls " & _
            "WHERE [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?])) " & _
            "AND ((payments.SubID)=?));"
#End Region

#Region "Sender from submission"
    ''' <summary>
    ''' Reads the SenderID stored on one submission.
    ''' </summary>
    Public Const SENDERIDFORSUB As String = "SELECT submissions.SenderID " & _
            "FROM submissions WHERE submissions.subID=?;"
#End Region

#Region "Prev Pmt Date for Emp"
    ''' <summary>
    ''' The latest PmtDate of the employee's unrefunded payments in the range, leaving out one
    ''' payment. The parameters are employee, earliest date, latest date, and the payment to leave
    ''' out.
    ''' </summary>
    Public Const PREVPAYTDATE As String = "SELECT Max(payments.PmtDate) AS PrevPmtDate " & _
            "FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) AND " & _
            "((payments.PmtDate)<=?) AND ((payments.paymentID)<>?)) AND (Payments.Refunded IS NULL OR Payments.Refunded=0);"
#End Region

#Region "Last Payment ID"
    ''' <summary>
    ''' Returns the latest payment id of an employee that is not submitted and not both refunded and
    ''' linked to a submission. Refunded and FPSSubmitted are tested against both 1 and YES because
    ''' Access stores Yes as -1. Ordering by date, then id, picks one row.
    ''' </summary>
    Public Const LASTPAYMENTIDNONSUB As String = "SELECT TOP 1 PaymentID FROM payments " &
        " WHERE employeeID=? AND NOT ((Refunded = 1 OR Refunded=YES) AND (SubID>0)) " &
        "AND NOT (FPSSubmitted = 1 OR FPSSubmitted=YES) ORDER BY PmtDate DESC, paymentID DESC;"
    ''' <summary>
    ''' Works like LASTPAYMENTIDNONSUB without the submitted test, so a submitted payment can be
    ''' returned.
    ''' </summary>
    Public Const LASTPAYMENTID As String = "SELECT TOP 1 PaymentID FROM payments " &
        " WHERE employeeID=? AND NOT ((Refunded = 1 OR Refunded=YES) AND (SubID>0)) " &
        "ORDER BY PmtDate DESC, paymentID DESC;"

#End Region

#Region "Highwater Marks"
    ''' <summary>
    ''' Reads the HighWaterMark value and its hwID for one payroll and type. The parameters are
    ''' payroll id, then type.
    ''' </summary>
    Public Const HIGHWATERMARK As String = "SELECT HighWaterMark.HighWaterMark, HighWaterMark.hwID FROM HighWaterMark " & _
            "WHERE (((HighWaterMark.payrollID)=?) AND ((HighWaterMark.Type)=?));"
#End Region

#Region "No of objects Emp, P32 and Payments"
    ''' <summary>
    ''' Counts employees in one payroll.
    ''' </summary>
    Public Const NOEMPS As String = "SELECT Count(employees.employeeID) AS NoRecs FROM employees " & _
            "WHERE  (((employees.payrollID)=?));"
    ''' <summary>
    ''' Counts P32 rows in one payroll.
    ''' </summary>
    Public Const NOP32S As String = "SELECT Count(P32s.P32ID) AS NoRecs FROM P32s " & _
            "WHERE  (((P32s.payrollID)=?));"

    ''' <summary>
    ''' Counts the payments reached through a payroll's employees. The parameter is named [prID].
    ''' </summary>
    Public Const NOPAYS As String = "SELECT Count(payments.paymentID) AS NoRecs FROM employees " & _
        "INNER JOIN payments ON employees.employeeID = payments.employeeID " & _
        "WHERE (((employees.payrollID)=[prID]));"

#End Region

#Region "Non Submitted Emps"
    ''' <summary>
    ''' Returns the latest submitted payment date of an employee, leaving out refunded payments.
    ''' Refunded is a grouping column, so Null and 0 form separate groups, and up to two rows can
    ''' come back, each with its own maximum. The result is empty when nothing qualifies.
    ''' </summary>
    Public Const LATPAYMENTDATE As String = _
        "SELECT Max(payments.PmtDate) AS MaxOfPmtDate FROM payments " & _
        "GROUP BY payments.employeeID, payments.FPSSubmitted, Payments.Refunded " & _
        "HAVING (((payments.employeeID)=?) AND ((payments.FPSSubmitted)=True)) AND (Payments.Refunded IS NULL OR Payments.Refunded=0);"
#End Region

#Region "Payment Details for payments selected in pay run"
    ''' <summary>
    ''' Returns the amounts of one employee's payments whose FPSSubmitted is Null or False.
    ''' </summary>
    Public Const PAYDETSFORPRUN As String = "SELECT payments.paymentID, payments.PayFreq, payments.GrossPay, " & _
       "payments.TaxablePay, payments.NonTaxOrNICPmt, payments.TaxDeductedOrRefunded, " & _
       "Payments.DednsFromNetPay, Payments.PayAfterStatDedns, Payments.UCFPLSTot, Payments.UCFPLSNonTax " & _
        "FROM payments " & _
        "WHERE (((payments.employeeID)=?) AND ((payments.FPSSubmitted) Is Null " & _
        "Or (payments.FPSSubmitted)=False));"
#End Region

#Region "Create Export data"
    'Payments to export for a payroll
    Public Const PYMTSTOEXP As String = "SELECT employees.payrollID, Payrolls.HMRCOfficeNo, " & _
            "Payrolls.HMRCOfficeRef, employees.Ttl, employees.Fore1, " & _
            "employees.Fore2, employees.Initials, employees.Sur, employees.NINO, " & _
            "payments.PayId, payments.PmtDate, payments.GrossPay, " & _
            "payments.TaxablePay, payments.NonTaxOrNICPmt, " & _
            "payments.TaxDeductedOrRefunded, " & _
            " payments.GrossPay - payments.TaxDeductedOrRefunded - Payments.DednsFromNetPay AS NetPay, " & _
            "payments.IncBHC, payments.OrigSortCode, " & _
            "payments.RecSortCode, payments.BACSRndStr, Payments.DednsFromNetPay, payments.ExtRef " & _
            "FROM (employees " & _
            "INNER JOIN payments ON employees.employeeID = payments.employeeID) " & _
            "INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " & _
            "WHERE Payrolls.payrollID=? ORDER BY PmtDate DESC;"
    ''' <summary>
    ''' Returns the same columns as PYMTSTOEXP for every payroll, newest payment first. NetPay is
    ''' GrossPay less TaxDeductedOrRefunded and DednsFromNetPay, so 2000, 300 and 50 give 1650.
    ''' </summary>
    Public Const ALLPYMTSTOEXP As String = "SELECT employees.payrollID, Payrolls.HMRCOfficeNo, " & _
            "Payrolls.HMRCOfficeRef, employees.Ttl, employees.Fore1, " & _
            "employees.Fore2, employees.Initials, employees.Sur, employees.NINO, " & _
            "payments.PayId, payments.PmtDate, payments.GrossPay, " & _
            "payments.TaxablePay, payments.NonTaxOrNICPmt, " & _
            "payments.TaxDeductedOrRefunded, " & _
            "payments.GrossPay - payments.TaxDeductedOrRefunded - Payments.DednsFromNetPay AS NetPay, " & _
            "payments.IncBHC, payments.OrigSortCode, " & _
            "payments.RecSortCode, payments.BACSRndStr, Payments.DednsFromNetPay, payments.ExtRef " & _
            "FROM (employees " & _
            "INNER JOIN payments ON employees.employeeID = payments.employeeID) " & _
            "INNER JOIN Payrolls ON employees.payrollID = Payrolls.payrollID " & _
            "ORDER BY payments.PmtDate DESC;"

#End Region

#Region "Ann Payroll List"
    ''' <summary>
    ''' Lists payrolls that are not ceased (Ceased 0 or Null) or that ceased after the given date. A
    ''' payroll ceased after that date still appears.
    ''' </summary>
    Public Const NONCEASEDPR As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " &
            "WHERE payrolls.Ceased=0 OR payrolls.Ceased IS Null OR payrolls.DateCeased>? " &
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef "
#End Region

#Region "Annual NIC Employment Allowance"
    ''' <summary>
    ''' Filters payrolls on EAApplicable and then EAClaimed, one parameter each. Null in either
    ''' column is turned into an empty string before comparing, because a direct comparison with
    ''' Null never matches.
    ''' </summary>
    Public Const ANNNICEA As String = "SELECT payrolls.payrollID, payrolls.payrollName, " & _
            "payrolls.HMRCOfficeRef, payrolls.HMRCOfficeNo FROM payrolls " & _
            "WHERE IIf(IsNull(EAApplicable),"""",EAapplicable)=? AND " & _
            "IIf(IsNull(EAClaimed),"""",EAClaimed)=? " & _
            "ORDER BY payrolls.payrollName, payrolls.HMRCOfficeRef;"
#End Region
#Region "Payment Submissions in time range for a PAYE scheme"
    ''' <summary>
    ''' Finds FPS submissions from one sender whose MinDate or MaxDate falls within a range. It
    ''' takes five parameters: sender, then the range start and end given twice, once for each
    ''' column.
    ''' </summary>
    Public Const SUBPAYTSINTM As String = "SELECT submissions.subID FROM submissions " & _
            "WHERE SubmissionType='FPS' AND submissions.SenderID=? AND " & _
            "((submissions.MinDate>=? And submissions.MinDate<=?) OR " & _
            "(submissions.MaxDate>=? And submissions.MaxDate<=?));"
    ''' <summary>
    ''' Finds FPS submissions from one sender with a TimeStamp inside an inclusive range and no
    ''' MinDate recorded. The parameters are sender, start, end.
    ''' </summary>
    Public Const SUBINTM As String = "SELECT submissions.subID FROM submissions " & _
            "WHERE SubmissionType='FPS' AND submissions.SenderID=? AND " & _
            "(submissions.TimeStamp>=? And submissions.TimeStamp<=?) AND submissions.minDate IS NULL;"
#End Region

#Region "EID for PayID, NIN and payroll ID"
    ''' <summary>
    ''' Returns the employee id for a PayId in one payroll. The parameters are PayId, then payroll
    ''' id.
    ''' </summary>
    Public Const EIDFORPAYID As String = "SELECT employees.employeeID FROM employees " & _
            "WHERE employees.PayId=? AND employees.payrollID=?;"
    ''' <summary>
    ''' Returns the employee id for a NINO in one payroll. The parameters are NINO, then payroll id.
    ''' </summary>
    Public Const EIDFORNI As String = "SELECT employees.employeeID FROM employees " & _
           "WHERE employees.NINO=? AND employees.payrollID=?;"

#End Region

#Region "P60 data for employees in a payroll"

    ''' <summary>
    ''' Returns employees of a payroll whose StartDate is Null or on or before the second parameter,
    ''' and whose leaveDate is Null or after the third. With both dates the same, someone who left
    ''' on that date is excluded and someone leaving the next day is included.
    ''' </summary>
    Public Const P60DATAEMPS As String = "SELECT employees.employeeID, employees.NINO, " & _
                    "employees.Ttl, employees.Fore1, employees.Fore2, " & _
                    "employees.Initials, employees.Sur, employees.PayId, " & _
                    "employees.Address1, employees.Address2, employees.Address3, " & _
                    "employees.Address4, employees.UKPostcode, employees.ForeignCountry, " & _
                    "employees.P45LeavingDate, employees.P45TotalPay, " & _
                    "employees.P45TotalTax, employees.TaxCode, employees.BasisNonCumulative, " & _
                    "employees.PayFreq, employees.PFTDTaxYearEndDate, employees.PFTDGross, " & _
                    "employees.PFTDTax " & _
                    "FROM employees WHERE (employees.payrollID=?) AND ((employees.StartDate Is Null) " & _
                    "OR (employees.StartDate<=?)) AND ((employees.leaveDate Is Null) " & _
                    "OR (employees.leaveDate>?));"
    ''' <summary>
    ''' Sums TaxablePay and TaxDeductedOrRefunded for one employee over an inclusive date range.
    ''' Both sums are Null when nothing falls in the range.
    ''' </summary>
    Public Const P60DATAPYMTS As String = "SELECT Sum(payments.TaxablePay) AS SumOfTaxablePay, " & _
        "Sum(payments.TaxDeductedOrRefunded) AS " & _
        "SumOfTaxDeductedOrRefunded FROM payments WHERE (((payments.employeeID)=?) AND ((payments.PmtDate)>=?) " & _
        "AND ((payments.PmtDate)<=?))"

    ''' <summary>
    ''' Returns the yearEnds id for a payroll and tax year end date. No row means none exists yet,
    ''' and CREATEYEAREND adds it.
    ''' </summary>
    Public Const GETYEID As String = "SELECT yearEndID FROM yearEnds " & _
            "WHERE payrollID=? AND taxYearEndDate=?"
    ''' <summary>
    ''' Adds a yearEnds row. The parameters are payroll id, then tax year end date, and GETYEID then
    ''' finds the new row.
    ''' </summary>
    Public Const CREATEYEAREND As String = "INSERT INTO yearEnds ( payrollID, taxYearEndDate ) " & _
            "VALUES(?, ?);"
#End Region

#Region "Archiving"

    ''' <summary>
    ''' Copies a payroll's P32 rows into ArcP32s under an archive id. The first parameter becomes
    ''' ArcID and the second selects the payroll. INSERT ... SELECT pairs columns by position, so
    ''' both lists must change together. The source rows are left in place.
    ''' </summary>
    Public Const ARCHIVEP32S As String = "INSERT INTO ArcP32s( ArcID, payrollID, MonthNo, " & _
            "TYStartDate, PymtFromDt, PymtToDt, PAYEIncTax, StudLoanDeds, GrossNICs, " & _
            "IncTaxSubCont, SSPRec, SMPRec, SMPNIComp, OSPPRec, OSPPNIComp, ASPPRec, " & _
            "ASPPNIComp, SAPRec, SAPNIComp, TotDedsFromNICs, NetNICs, AmountDue ) " & _
            "SELECT ? AS Expr1, P32s.payrollID, P32s.MonthNo, P32s.TYStartDate, " & _
            "P32s.PymtFromDt, P32s.PymtToDt, P32s.PAYEIncTax, P32s.StudLoanDeds, " & _
            "P32s.GrossNICs, P32s.IncTaxSubCont, P32s.SSPRec, P32s.SMPRec, " & _
            "P32s.SMPNIComp, P32s.OSPPRec, P32s.OSPPNIComp, P32s.ASPPRec, " & _
            "P32s.ASPPNIComp, P32s.SAPRec, P32s.SAPNIComp, P32s.TotDedsFromNICs, " & _
            "P32s.NetNICs, P32s.AmountDue " & _
            "FROM P32s WHERE (((P32s.payrollID)=[?]));"
    ''' <summary>
    ''' Copies a payroll's employees into ArcEmployees under the given ArcID. The parameters are
    ''' archive id, then payroll id. The insert column list and the SELECT list are matched by
    ''' position.
    ''' </summary>
    Public Const ARCHIVEEMPLOYEES As String = "INSERT INTO ArcEmployees(ArcID, employeeID, payrollID, " & _
            "Ttl, Fore1, Fore2, Initials, Sur, Gender, BirthDate, NINO, " & _
            "passportNumber, PaymentToNonInd, irregularEmployment, PayId, TaxCode, " & _
            "BasisNonCumulative, PayFreq, HoursWorked, StartDate, OccPensionBereaved, " & _
            "OccPensionAmount, startDateSubmitted, OccPenInd, Address1, Address2, " & _
            "Address3, Address4, UKPostcode, ForeignCountry, P45TaxCode, " & _
            "P45BasisNonCumulative, P45TotalPay, P45TotalTax, P45LeavingDate, " & _
            "StartingForm, regPayAmount, leaveDate, leaveDateSubmitted, Notes, " & _
            "IncBHC, OrigSortCode, RecSortCode, FlexiblyAccPensRight) " & _
            "SELECT ? AS ArcID, Employees.employeeID, Employees.payrollID, Employees.Ttl, Employees.Fore1, " & _
            "Employees.Fore2, Employees.Initials, Employees.Sur, Employees.Gender, Employees.BirthDate, " & _
            "Employees.NINO, Employees.passportNumber, Employees.PaymentToNonInd, Employees.irregularEmployment, " & _
            "Employees.PayId, Employees.TaxCode, Employees.BasisNonCumulative, Employees.PayFreq, Employees.HoursWorked, " & _
            "Employees.StartDate, Employees.OccPensionBereaved, Employees.OccPensionAmount, Employees.startDateSubmitted, " & _
            "Employees.OccPenInd, Employees.Address1, Employees.Address2, Employees.Address3, Employees.Address4, " & _
            "Employees.UKPostcode, Employees.ForeignCountry, Employees.P45TaxCode, Employees.P45BasisNonCumulative, " & _
            "Employees.P45TotalPay, Employees.P45TotalTax, Employees.P45LeavingDate, Employees.StartingForm, " & _
            "Employees.regPayAmount, Employees.leaveDate, Employees.leaveDateSubmitted, Employees.Notes, " & _
            "Employees.IncBHC, Employees.OrigSortCode, Employees.RecSortCode, Employees.FlexiblyAccPensRight " & _
            "FROM Employees WHERE (((Employees.payrollID)=?));"
    ''' <summary>
    ''' Copies the payments of a payroll's employees into ArcPayments under ArcID, reaching the
    ''' payroll through employees. It has to run before DELETEEMPLOYMENTS or the employee delete,
    ''' since either removes rows this join needs.
    ''' </summary>
    Public Const ARCHIVEPAYMENTS As String = "INSERT INTO ArcPayments(ArcID, paymentID, employeeID, " & _
           "PayId, payIDChanged, OldPayID, FTDGrossPay, FTDTaxablePay, FTDTotalTax, TaxCode, " & _
           "BasisNonCumulative, IncBHC, OrigSortCode, RecSortCode, BACSRndStr, PayFreq, " & _
           "PmtDate, lateReportingReason, MonthNo, WeekNo, PeriodsCovered, HoursWorked, " & _
           "GrossPay, GrossPayExcTCP, TaxablePay, DednsFromNetPay, PayAfterStatDedns, TaxDeductedOrRefunded, " & _
           "TCPType, TCPAmount, paymentAfterLeaving, FPSSubmitted, Printed, SubID, Refunded, RefundID, NonTaxOrNICPmt, " & _
            "FlexiblyAccPensRight, UCFPLSTot, UCFPLSNonTax ) " & _
           "SELECT ? AS Expr1, Payments.paymentID, Payments.employeeID, Payments.PayId, Payments.payIDChanged, " & _
           "Payments.OldPayID, Payments.FTDGrossPay, Payments.FTDTaxablePay, Payments.FTDTotalTax, " & _
           "Payments.TaxCode, Payments.BasisNonCumulative, Payments.IncBHC, Payments.OrigSortCode, " & _
           "Payments.RecSortCode, Payments.BACSRndStr, Payments.PayFreq, Payments.PmtDate, " & _
           "Payments.lateReportingReason, Payments.MonthNo, Payments.WeekNo, Payments.PeriodsCovered, " & _
           "Payments.HoursWorked, Payments.GrossPay, Payments.GrossPayExcTCP, Payments.TaxablePay, " & _
            "Payments.DednsFromNetPay, Payments.PayAfterStatDedns, " & _
           "Payments.TaxDeductedOrRefunded, Payments.TCPType, Payments.TCPAmount, " & _
           "Payments.paymentAfterLeaving, Payments.FPSSubmitted, Payments.Printed, " & _
            "Payments.SubID, Payments.Refunded, Payments.RefundID, Payments.NonTaxOrNICPmt, " & _
            "Payments.FlexiblyAccPensRight, Payments.UCFPLSTot, Payments.UCFPLSNonTax " & _
            "FROM Payments INNER JOIN employees ON Payments.employeeID = employees.employeeID " & _
           "WHERE (((employees.payrollID)=[?]));"

#End Region

#Region "To do on import"
    ''' <summary>
    ''' Counts a payroll's employees that have an unsubmitted leave date or any unsubmitted payment.
    ''' The outer parentheses keep the payroll test applied to both branches, and each employee
    ''' counts once however many payments are pending. The parameter is named [prID].
    ''' </summary>
    Public Const COUNTNONSUBEMPLOYEEPERPR As String = "SELECT COUNT(*) AS NoRecsPerPR FROM Employees WHERE employees.payrollID=[prID] AND (" & _
            "(Not employees.leaveDate Is Null AND (employees.leaveDateSubmitted Is Null Or employees.leaveDateSubmitted=0)) OR " & _
            "(employeeID IN (SELECT employeeID FROM Payments WHERE payments.FPSSubmitted Is Null Or payments.FPSSubmitted=0)));"
    ''' <summary>
    ''' Applies the same filter as FPSPAYROLLS over all payrolls, counting employees rather than
    ''' listing payroll ids. A result of 0 means no employee has pending leave or payments.
    ''' </summary>
    Public Const COUNTNONSUBEMPLOYEEPERTOTAL As String = "SELECT Count(*) AS NoRecs " & _
            "FROM Employees WHERE ((Not (Employees.leaveDate) Is Null) AND ((Employees.leaveDateSubmitted) Is Null Or " & _
            "(Employees.leaveDateSubmitted)=0)) OR (((Employees.employeeID) In (SELECT employeeID FROM Payments WHERE payments.FPSSubmitted " & _
            "Is Null Or payments.FPSSubmitted=0)));"

#End Region
#Region "Pension Advice report query"
    ''' <summary>
    ''' Returns employee details with their office number and reference, with no filter or order.
    ''' The LEFT JOIN keeps employees whose payroll row is missing, with those two columns Null.
    ''' </summary>
    Public Const PENRPT_SELECTVALS As String = "SELECT PR.HMRCOfficeNo, PR.HMRCOfficeRef, E.PayId, " & _
        "E.Ttl, E.Initials, E.Fore1, E.Fore2, E.Sur, E.Gender, E.BirthDate, E.TaxCode, " & _
        "E.BasisNonCumulative, E.NINO, E.passportNumber, E.Address1, E.Address2, " & _
        "E.Address3, E.Address4, E.UKPostCode, E.ForeignCountry, E.RegPaytTyp " & _
        "FROM employees AS E LEFT JOIN Payrolls PR ON E.payrollID=PR.payrollID"
#End Region

#Region "YTD data"
    ''' <summary>
    ''' Returns per-employee totals over all their payments, grouped on the identity columns; the
    ''' text is ALLYTDTOEXP without the closing semicolon. The inner join leaves out employees with
    ''' no payments.
    ''' </summary>
    Public Const YTDEXP_SELECT As String = "SELECT E.payrollID, E.employeeID, PR.HMRCOfficeNo, PR.HMRCOfficeRef, " &
            "E.Ttl, E.Fore1, E.Fore2, E.Initials, E.Sur, E.NINO, E.PayId, " &
            "Sum(PY.GrossPay) AS SumOfGrossPay, " &
            "Sum(PY.TaxablePay) AS TaxablePay, Sum(PY.NonTaxOrNICPmt) AS NonTaxOrNICPmt, " &
            "Sum(PY.TaxDeductedOrRefunded) AS TaxDeductedOrRefunded, " &
            "Sum(PY.GrossPay-PY.TaxDeductedOrRefunded-PY.DednsFromNetPay) AS NetPay, " &
            "Sum(PY.DednsFromNetPay) AS DednsFromNetPay " &
            "FROM (employees AS E INNER JOIN payments AS PY ON E.employeeID = PY.employeeID) " &
            "INNER JOIN Payrolls AS PR ON E.payrollID = PR.payrollID " &
            "GROUP BY E.payrollID, E.employeeID, PR.HMRCOfficeNo, PR.HMRCOfficeRef, " &
            "E.Ttl, E.Fore1, E.Fore2, E.Initials, E.Sur, E.NINO, E.PayId"
    ''' <summary>
    ''' Returns the same totals, restricted by HAVING to one payroll, whose id is passed as [?]. The
    ''' filter applies to the grouped rows.
    ''' </summary>
    Public Const YTDTOEXP As String = "SELECT E.payrollID, E.employeeID, PR.HMRCOfficeNo, " & _
            "PR.HMRCOfficeRef, E.Ttl, E.Fore1, E.Fore2, E.Initials, E.Sur, E.NINO, E.PayId, " & _
            "Sum(PY.GrossPay) AS SumOfGrossPay, " & _
            "Sum(PY.TaxablePay) AS TaxablePay, Sum(PY.NonTaxOrNICPmt) AS NonTaxOrNICPmt, " & _
            "Sum(PY.TaxDeductedOrRefunded) AS TaxDeductedOrRefunded, " & _
            "Sum(PY.GrossPay-PY.TaxDeductedOrRefunded-PY.DednsFromNetPay) AS NetPay, " & _
            "Sum(PY.DednsFromNetPay) AS DednsFromNetPay " & _
            "FROM (employees AS E INNER JOIN payments AS PY ON E.employeeID = PY.employeeID) " & _
            "INNER JOIN Payrolls AS PR ON E.payrollID = PR.payrollID " & _
            "GROUP BY E.payrollID, E.employeeID, PR.HMRCOfficeNo, PR.HMRCOfficeRef, " & _
            "E.Ttl, E.Fore1, E.Fore2, E.Initials, E.Sur, E.NINO, E.PayId HAVING E.payrollID=[?];"
    ''' <summary>
    ''' Returns the totals for every payroll. NetPay sums GrossPay less tax and DednsFromNetPay per
    ''' payment, so two payments netting 800 and 900 give 1700.
    ''' </summary>
    Public Const ALLYTDTOEXP As String = "SELECT E.payrollID, E.employeeID, PR.HMRCOfficeNo, " & _
            "PR.HMRCOfficeRef, E.Ttl, E.Fore1, E.Fore2, E.Initials, E.Sur, E.NINO, E.PayId, " & _
            "Sum(PY.GrossPay) AS SumOfGrossPay, " & _
            "Sum(PY.TaxablePay) AS TaxablePay, Sum(PY.NonTaxOrNICPmt) AS NonTaxOrNICPmt, " & _
            "Sum(PY.TaxDeductedOrRefunded) AS TaxDeductedOrRefunded, " & _
            "Sum(PY.GrossPay-PY.TaxDeductedOrRefunded-PY.DednsFromNetPay) AS NetPay, " & _
            "Sum(PY.DednsFromNetPay) AS DednsFromNetPay " & _
            "FROM (employees AS E INNER JOIN payments AS PY ON E.employeeID = PY.employeeID) " & _
            "INNER JOIN Payrolls AS PR ON E.payrollID = PR.payrollID " & _
            "GROUP BY E.payrollID, E.employeeID, PR.HMRCOfficeNo, PR.HMRCOfficeRef, " & _
            "E.Ttl, E.Fore1, E.Fore2, E.Initials, E.Sur, E.NINO, E.PayId;"

    ''' <summary>
    ''' Returns one row per employee of a payroll, with totals over all their payments of gross,
    ''' taxable pay and tax, alongside employee, P45 and PFTD columns. The LEFT JOIN keeps employees
    ''' without payments, whose sums come out Null. Every non-summed column must also appear in
    ''' GROUP BY, so adding a column means adding it to both lists.
    ''' </summary>
    Public Const FULLDATAEXP As String = "SELECT employees.PayId, employees.TaxCode, " & _
        "employees.BasisNonCumulative, Sum(payments.GrossPay) AS Gross, " & _
        "Sum(payments.TaxablePay) AS Taxable, Sum(payments.TaxDeductedOrRefunded) " & _
        "AS Tax, employees.P45LeavingDate, employees.P45TotalPay, " & _
        "employees.P45TotalTax, employees.PayFreq, employees.Ttl, " & _
        "employees.Fore1, employees.Fore2, employees.Sur, employees.Gender, " & _
        "employees.BirthDate, employees.NINO, employees.Address1, " & _
        "employees.Address2, employees.Address3, employees.Address4, " & _
        "employees.UKPostcode, employees.ForeignCountry, " & _
        "employees.PaymentToNonInd, employees.StartDate, employees.leaveDate, " & _
        "employees.OccPenInd, payrolls.CurrTaxYrEndDate, " & _
        "employees.PFTDTaxYearEndDate, employees.PFTDGross, employees.PFTDTax, " & _
        "payrolls.HMRCOfficeNo, payrolls.HMRCOfficeRef, employees.RegPaytTyp, " & _
        "employees.OccPensionAmount " & _
        "FROM (employees LEFT JOIN payments " & _
        "ON employees.employeeID = payments.employeeID) INNER JOIN payrolls " & _
        "ON employees.payrollID = payrolls.payrollID " & _
        "WHERE (((employees.payrollID)=[?])) " & _
        "GROUP BY employees.PayId, employees.TaxCode, employees.BasisNonCumulative, " & _
        "employees.P45LeavingDate, employees.P45TotalPay, employees.P45TotalTax, " & _
        "employees.PayFreq, employees.Ttl, employees.Fore1, employees.Fore2, " & _
        "employees.Sur, employees.Gender, employees.BirthDate, employees.NINO, " & _
        "employees.Address1, employees.Address2, employees.Address3, " & _
        "employees.Address4, employees.UKPostcode, employees.ForeignCountry, " & _
        "employees.PaymentToNonInd, employees.StartDate, employees.leaveDate, " & _
        "employees.OccPenInd, payrolls.CurrTaxYrEndDate, " & _
        "employees.PFTDTaxYearEndDate, employees.PFTDGross, employees.PFTDTax, " & _
        "payrolls.HMRCOfficeNo, payrolls.HMRCOfficeRef, employees.RegPaytTyp, " & _
        "employees.OccPensionAmount;"

    ''' <summary>
    ''' Runs the same export for every payroll: the text differs from FULLDATAEXP only by lacking
    ''' its WHERE clause.
    ''' </summary>
    Public Const FULLDATAEXPALL As String = "SELECT employees.PayId, employees.TaxCode, " & _
        "employees.BasisNonCumulative, Sum(payments.GrossPay) AS Gross, " & _
        "Sum(payments.TaxablePay) AS Taxable, Sum(payments.TaxDeductedOrRefunded) " & _
        "AS Tax, employees.P45LeavingDate, employees.P45TotalPay, " & _
        "employees.P45TotalTax, employees.PayFreq, employees.Ttl, " & _
        "employees.Fore1, employees.Fore2, employees.Sur, employees.Gender, " & _
        "employees.BirthDate, employees.NINO, employees.Address1, " & _
        "employees.Address2, employees.Address3, employees.Address4, " & _
        "employees.UKPostcode, employees.ForeignCountry, " & _
        "employees.PaymentToNonInd, employees.StartDate, employees.leaveDate, " & _
        "employees.OccPenInd, payrolls.CurrTaxYrEndDate, " & _
        "employees.PFTDTaxYearEndDate, employees.PFTDGross, employees.PFTDTax, " & _
        "payrolls.HMRCOfficeNo, payrolls.HMRCOfficeRef, employees.RegPaytTyp, " & _
        "employees.OccPensionAmount " & _
        "FROM (employees LEFT JOIN payments " & _
        "ON employees.employeeID = payments.employeeID) INNER JOIN payrolls " & _
        "ON employees.payrollID = payrolls.payrollID " & _
        "GROUP BY employees.PayId, employees.TaxCode, employees.BasisNonCumulative, " & _
        "employees.P45LeavingDate, employees.P45TotalPay, employees.P45TotalTax, " & _
        "employees.PayFreq, employees.Ttl, employees.Fore1, employees.Fore2, " & _
        "employees.Sur, employees.Gender, employees.BirthDate, employees.NINO, " & _
        "employees.Address1, employees.Address2, employees.Address3, " & _
        "employees.Address4, employees.UKPostcode, employees.ForeignCountry, " & _
        "employees.PaymentToNonInd, employees.StartDate, employees.leaveDate, " & _
        "employees.OccPenInd, payrolls.CurrTaxYrEndDate, " & _
        "employees.PFTDTaxYearEndDate, employees.PFTDGross, employees.PFTDTax, " & _
        "payrolls.HMRCOfficeNo, payrolls.HMRCOfficeRef, employees.RegPaytTyp, " & _
        "employees.OccPensionAmount;"
#End Region

#End Region

End Module
