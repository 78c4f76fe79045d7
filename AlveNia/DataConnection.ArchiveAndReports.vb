' Adds DataConnection routines that fill ListViews from OleDb readers, resolve employee IDs, copy
' a payroll's rows into archive tables, read P45 totals for a tax year and replace stored
' contribution schedules. Each public routine gets its own connection, or two of them, from
' Connection. It runs parameterised commands, closes the connection on both the normal and the
' exception path, and shows any exception in MsgBox instead of rethrowing it. OleDb binds ?
' placeholders by position, so the order of the AddWithValue calls decides which value fills which
' placeholder, whatever name is given. CreateArchiveRec yields the yearEnds ID that the Archive
' routines then write into every copied row.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports VELROLIXDataClasses
Partial Public Class DataConnection
#Region "OfficeStuff"
    ''' <summary>
    ''' Clears lv and fills it with one item per EmployeesToExport row. The item text joins
    ''' HMRCOfficeNo and HMRCOfficeRef with "/", and 18 subitems follow in a fixed order. Any column
    ''' layout that relies on position must keep that order.
    ''' </summary>
    Public Sub PopulateEmpToExpLv(
                            ByRef lv As ListView,
                            ByVal all As Boolean,
                            ByVal Sur As Boolean,
                            ByVal prID As Long)
        Dim Con As OleDbConnection = Nothing
        Dim DR As OleDbDataReader = Nothing
        Try
            Con = Connection
            ' The list is cleared before the connection check, so a missing connection leaves lv
            ' empty rather than stale.
            lv.Items.Clear()
            If Not Con Is Nothing Then
                DR = EmployeesToExport(Con, all, Sur, prID)
                If Not DR Is Nothing AndAlso Not DR.IsClosed Then
                    ' Items are gathered first and added in one AddRange after reading, so lv is
                    ' updated once rather than once per row.
                    Dim lst As New List(Of ListViewItem)
                    Dim LI As ListViewItem
                    Do While DR.Read
                        LI = New ListViewItem
                        LI.Text = AddStrings(GetText(DR, "HMRCOfficeNo"), GetText(DR, "HMRCOfficeRef"), "/")
                        ' Concatenating with "" turns each field into a string, so a DBNull value
                        ' shows as a blank cell instead of throwing.
                        LI.SubItems.Add("" & DR("PayId"))
                        LI.SubItems.Add("" & DR("Ttl"))
                        LI.SubItems.Add("" & DR("Initials"))
                        LI.SubItems.Add("" & DR("Fore1"))
                        LI.SubItems.Add("" & DR("Fore2"))
                        LI.SubItems.Add("" & DR("Sur"))
                        LI.SubItems.Add("" & DR("Gender"))
                        LI.SubItems.Add(GetDate(DR, "BirthDate"))
                        LI.SubItems.Add("" & DR("TaxCode"))
                        LI.SubItems.Add(GetTaxCode(DR, "BasisNonCumulative"))
                        LI.SubItems.Add("" & DR("NINO"))
                        LI.SubItems.Add("" & DR("passportNumber"))
                        LI.SubItems.Add("" & DR("Address1"))
                        LI.SubItems.Add("" & DR("Address2"))
                        LI.SubItems.Add("" & DR("Address3"))
                        LI.SubItems.Add("" & DR("Address4"))
                        LI.SubItems.Add("" & DR("UKPostCode"))
                        LI.SubItems.Add("" & DR("ForeignCountry"))
                        LI.Name = CStr(LI.Tag)
                        lst.Add(LI)
                    Loop
                    ' The reader is closed before the items are shown. The check below closes it
                    ' only when this block was skipped.
                    DR.Close()
                    lv.Items.AddRange(lst.ToArray)
                End If
                If Not DR Is Nothing AndAlso Not DR.IsClosed Then
                    DR.Close()
                End If
                If Not Con Is Nothing Then
                    Con.Close()
                End If
            End If
        Catch ex As Exception
            ' On any failure the reader and connection are released before the message, and lv
            ' keeps whatever it held at that point, which is normally empty.
            If Not DR Is Nothing AndAlso Not DR.IsClosed Then
                DR.Close()
            End If
            If Not Con Is Nothing Then
                Con.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
#Region "GetTaxSchedule"
    ''' <summary>
    ''' Reads column N by name and returns "" for DBNull, otherwise the value converted with CStr.
    ''' GetOrdinal throws if no column has that name.
    ''' </summary>
    Private Function GetData(ByVal DR As OleDbDataReader, ByVal N As String) As String
        Dim Ord As Integer = DR.GetOrdinal(N)
        If DR.IsDBNull(Ord) Then
            GetData = ""
        Else
            GetData = CStr(DR.GetValue(Ord))
        End If
    End Function
#End Region
#Region "GetEmployeeID"
    ''' <summary>
    ''' Looks up the employee by works number first and falls back to NINO only when that gives no
    ''' positive ID. An empty string skips its lookup. Returns 0 when neither matches, when no
    ''' connection is available, or after an error. For example, with WkNo "" and a NINO given, only
    ''' the NINO lookup runs.
    ''' </summary>
    Public Function GetEmployeeID(ByVal PRID As Long, ByVal WkNo As String, ByVal NINO As String) As Long
        Dim retval As Long = 0
        Dim Con As OleDbConnection = Nothing
        Try
            Con = Connection
            If Not Con Is Nothing Then
                If WkNo <> "" Then
                    retval = GetEIDForWkNo(Con, PRID, WkNo)
                End If
                If retval <= 0 AndAlso (NINO <> "") Then
                    retval = GetEIDForNINO(Con, PRID, NINO)
                End If
                If Not Con Is Nothing Then
                    Con.Close()
                End If
            End If
        Catch ex As Exception
            If Not Con Is Nothing Then
                Con.Close()
            End If
            MsgBox(ex.Message)
        End Try
        GetEmployeeID = retval
    End Function

    ''' <summary>
    ''' Resolves an employee with a lookup order that depends on PTNI, and stops at the first
    ''' positive ID. It tries WkNo, then, when PTNI is True, only OldWkNo. When PTNI is False it
    ''' tries NINO and then OldWkNo. OldWkNo is used only when Changed is True and it is not empty.
    ''' For example, WkNo "12" not found, PTNI False, NINO "", Changed True and OldWkNo "9" ends
    ''' with the lookup of "9".
    ''' </summary>
    Public Function GetEmployeeID(ByVal PRID As Long, ByVal WkNo As String, ByVal Changed As Boolean, ByVal OldWkNo As String, ByVal PTNI As Boolean, ByVal NINO As String) As Long
        Dim RetVal As Long = 0
        Dim Con As OleDbConnection = Nothing
        Try
            Con = Connection
            If Not Con Is Nothing Then
                If WkNo <> "" Then
                    RetVal = GetEIDForWkNo(Con, PRID, WkNo)
                End If
                ' Not RetVal > 0 treats 0 and negative results alike as "not found".
                If Not RetVal > 0 Then
                    If PTNI Then
                        If (Changed And OldWkNo <> "") Then
                            RetVal = GetEIDForWkNo(Con, PRID, OldWkNo)
                        End If
                    Else
                        If NINO <> "" Then
                            RetVal = GetEIDForNINO(Con, PRID, NINO)
                        End If
                        If (Not RetVal > 0) AndAlso (Changed And OldWkNo <> "") Then
                            RetVal = GetEIDForWkNo(Con, PRID, OldWkNo)
                        End If
                    End If
                End If
                ' Con is known to be non-null here, so it is closed without the extra check used
                ' in the first overload.
                Con.Close()
            End If
        Catch ex As Exception
            If Not Con Is Nothing Then
                Con.Close()
            End If
            MsgBox(ex.Message)
        End Try
        GetEmployeeID = RetVal
    End Function
#End Region
#Region "AllConnectionEnds"
    ''' <summary>
    ''' Returns the yearEnds ID for this payroll and tax-year end date. An existing row is reused
    ''' when GetYearEndID gives a positive ID. Otherwise a new row is inserted. Returns 0 after an
    ''' error.
    ''' </summary>
    Public Function CreateArchiveRec(ByVal prID As Long, ByVal TaxYrEndDate As String) As Long
        Dim Con As OleDbConnection = Nothing
        Dim retVal As Long = 0
        Try
            Con = Connection
            If Not Con Is Nothing Then
                retVal = GetYearEndID(Con, prID, TaxYrEndDate)
                ' A non-positive result means no matching year end exists, so one is inserted and
                ' its ID read back on the same connection.
                If retVal <= 0 Then
                    Dim Cmd As New OleDbCommand("INSERT INTO yearEnds ( payrollID, taxYearEndDate ) VALUES(?, ?);", Con)
                    ' The bracketed names are only labels: prID fills the first ? and the
                    ' formatted date the second.
                    Cmd.Parameters.AddWithValue("[prID]", prID)
                    Cmd.Parameters.AddWithValue("[TYED]", FormatXD(TaxYrEndDate))
                    Cmd.ExecuteNonQuery()
                    retVal = CLng(Me(Con))
                End If
            End If
            Con.Close()
        Catch myEx As Exception
            If Not Con Is Nothing Then
                Con.Close()
            End If
            MsgBox(myEx.Message)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Copies every P32s row of payroll prID into ArcP32s in a single INSERT ... SELECT. arcID is
    ''' put in the ArcID column of each copy, and the other columns are taken over unchanged.
    ''' </summary>
    Public Sub ArchiveP32s(ByVal prID As Long, ByVal arcID As Long)
        Dim Con As OleDbConnection = Nothing
        Dim Cmd As OleDbCommand
        Try
            Con = Connection
            If Not Con Is Nothing Then
                Cmd = New OleDbCommand("INSERT INTO ArcP32s(" &
                    "ArcID,payrollID,MonthNo,TYStartDate,PymtFromDt,PymtToDt,PAYEIncTax,StudLoanDeds,GrossNICs,IncTaxSubCont,SSPRec,SMPRec,SMPNIComp,OSPPRec,OSPPNIComp," &
                    "ASPPRec,ASPPNIComp,SAPRec,SAPNIComp,TotDedsFromNICs,NetNICs,AmountDue)" &
                    " SELECT ? AS Expr1, P32s.payrollID, P32s.MonthNo, P32s.TYStartDate, P32s.PymtFromDt, P32s.PymtToDt, " &
                    "P32s.PAYEIncTax, P32s.StudLoanDeds, P32s.GrossNICs, P32s.IncTaxSubCont, P32s.SSPRec, P32s.SMPRec, P32s.SMPNIComp, P32s.OSPPRec, P32s.OSPPNIComp, " &
                    "P32s.ASPPRec, P32s.ASPPNIComp, P32s.SAPRec, P32s.SAPNIComp, P32s.TotDedsFromNICs, P32s.NetNICs, P32s.AmountDue " &
                    "FROM P32s WHERE (((P32s.payrollID)=[?]));", Con)
                ' arcID is added first because the SELECT-list placeholder comes before the one in
                ' the WHERE clause.
                Cmd.Parameters.AddWithValue("[arcID]", arcID)
                Cmd.Parameters.AddWithValue("[prID]", prID)
                Cmd.ExecuteNonQuery()
            End If
            Con.Close()
        Catch ex As Exception
            If Not Con Is Nothing Then
                Con.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Copies every Employees row of payroll prID into ArcEmployees, stamping each copy with arcID.
    ''' The INSERT and SELECT column lists pair up by position, so a new column must be added to
    ''' both lists at the same place.
    ''' </summary>
    Public Sub ArchiveEmployees(ByVal prID As Long, ByVal arcID As Long)
        Dim Con As OleDbConnection = Nothing
        Dim Cmd As OleDbCommand
        Try
            Con = Connection
            If Not Con Is Nothing Then
                Cmd = New OleDbCommand("INSERT INTO ArcEmployees(" &
                                       "ArcID,employeeID,payrollID,Ttl,Fore1,Fore2,Initials,Sur,Gender,BirthDate,NINO,passportNumber,PaymentToNonInd,irregularEmployment,PayId,TaxCode,BasisNonCumulative,PayFreq,HoursWorked,StartDate," &
                                       "OccPensionBereaved,OccPensionAmount,startDateSubmitted,OccPenInd,Address1,Address2,Address3,Address4,UKPostcode,ForeignCountry,P45TaxCode,P45BasisNonCumulative,P45TotalPay,P45TotalTax,P45LeavingDate," &
                                       "StartingForm,regPayAmount,leaveDate,leaveDateSubmitted,Notes,IncBHC,OrigSortCode,RecSortCode,FlexiblyAccPensRight)" &
                                       " SELECT ? AS ArcID,Employees.employeeID, Employees.payrollID, Employees.Ttl, Employees.Fore1, Employees.Fore2, Employees.Initials, Employees.Sur, Employees.Gender, Employees.BirthDate, Employees.NINO, Employees.passportNumber, Employees.PaymentToNonInd," &
                                       "Employees.irregularEmployment, Employees.PayId, Employees.TaxCode, Employees.BasisNonCumulative, Employees.PayFreq, Employees.HoursWorked, Employees.StartDate, Employees.OccPensionBereaved, Employees.OccPensionAmount, Employees.startDateSubmitted, Employees.OccPenInd," &
                                       "Employees.Address1, Employees.Address2, Employees.Address3, Employees.Address4, Employees.UKPostcode, Employees.ForeignCountry, Employees.P45TaxCode, Employees.P45BasisNonCumulative, Employees.P45TotalPay, Employees.P45TotalTax, Employees.P45LeavingDate," &
                                       "Employees.StartingForm, Employees.regPayAmount, Employees.leaveDate, Employees.leaveDateSubmitted, Employees.Notes, Employees.IncBHC, Employees.OrigSortCode, Employees.RecSortCode, Employees.FlexiblyAccPensRight" &
                                       " FROM Employees" &
                                       " WHERE (((Employees.payrollID)=?));", Con)
                ' Same positional binding as the other archive routines: archive ID for the SELECT
                ' placeholder, payroll ID for the WHERE.
                Cmd.Parameters.AddWithValue("[arcID]", arcID)
                Cmd.Parameters.AddWithValue("[prID]", prID)
                Cmd.ExecuteNonQuery()
            End If
            Con.Close()
        Catch ex As Exception
            If Not Con Is Nothing Then
                Con.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the payments of payroll prID into ArcPayments, stamping each with arcID. Payments are
    ''' selected through an inner join with employees on employeeID, filtered on
    ''' employees.payrollID, so a payment whose employeeID has no employees row is not copied.
    ''' </summary>
    Public Sub ArchivePayments(ByVal prID As Long, ByVal arcID As Long)
        Dim Con As OleDbConnection = Nothing
        Dim Cmd As OleDbCommand
        Try
            Con = Connection
            If Not Con Is Nothing Then
                Cmd = New OleDbCommand("INSERT INTO ArcPayments(" &
                                       "ArcID, paymentID, employeeID, PayId, payIDChanged, OldPayID, FTDGrossPay, FTDTaxablePay, FTDTotalTax, TaxCode, BasisNonCumulative, IncBHC, OrigSortCode, RecSortCode, BACSRndStr, PayFreq, PmtDate, lateReportingReason," &
                                       " MonthNo, WeekNo, PeriodsCovered, HoursWorked, GrossPay, GrossPayExcTCP, TaxablePay, DednsFromNetPay, PayAfterStatDedns, TaxDeductedOrRefunded, TCPType, TCPAmount, paymentAfterLeaving, FPSSubmitted, Printed," &
                                       " SubID, Refunded, RefundID, NonTaxOrNICPmt, FlexiblyAccPensRight, UCFPLSTot, UCFPLSNonTax )" &
                                       " SELECT ? AS Expr1, Payments.paymentID, Payments.employeeID, Payments.PayId, Payments.payIDChanged, Payments.OldPayID, Payments.FTDGrossPay, Payments.FTDTaxablePay, Payments.FTDTotalTax," &
                                       " Payments.TaxCode, Payments.BasisNonCumulative, Payments.IncBHC, Payments.OrigSortCode, Payments.RecSortCode, Payments.BACSRndStr, Payments.PayFreq, Payments.PmtDate, Payments.lateReportingReason," &
                                       " Payments.MonthNo, Payments.WeekNo, Payments.PeriodsCovered, Payments.HoursWorked, Payments.GrossPay, Payments.GrossPayExcTCP, Payments.TaxablePay, Payments.DednsFromNetPay, Payments.PayAfterStatDedns," &
                                       " Payments.TaxDeductedOrRefunded, Payments.TCPType, Payments.TCPAmount, Payments.paymentAfterLeaving, Payments.FPSSubmitted, Payments.Printed, Payments.SubID, Payments.Refunded, Payments.RefundID," &
                                       " Payments.NonTaxOrNICPmt, Payments.FlexiblyAccPensRight, Payments.UCFPLSTot, Payments.UCFPLSNonTax" &
                                       " FROM Payments INNER JOIN employees ON Payments.employeeID = employees.employeeID" &
                                       " WHERE (((employees.payrollID)=[?]));", Con)
                ' Order matters: the first value feeds the ArcID column and the second the payroll
                ' filter in the join.
                Cmd.Parameters.AddWithValue("[arcID]", arcID)
                Cmd.Parameters.AddWithValue("[prID]", prID)
                Cmd.ExecuteNonQuery()
            End If
            Con.Close()
        Catch ex As Exception
            If Not Con Is Nothing Then
                Con.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
#Region "GetP45Info"
    ''' <summary>
    ''' Returns P45TotalPay and P45TotalTax for the employee only when both StartDate and
    ''' P45LeavingDate lie within TYSD to TYED inclusive. Otherwise both stay 0. It uses the
    ''' caller's connection and leaves it open. Errors are swallowed after closing the reader.
    ''' </summary>
    Private Sub GetP45AmountInfo(ByVal Con As OleDbConnection,
                                 ByVal empID As Long,
                                 ByVal TYSD As String,
                                 ByVal TYED As String,
                                 ByRef P45Pay As Decimal,
                                 ByRef P45Tax As Decimal)
        ' Outputs are zeroed first, so a missing row or an early failure reports 0 rather than the
        ' caller's old values.
        P45Tax = 0
        P45Pay = 0
        Dim dr As OleDbDataReader = Nothing
        Try
            Dim Cmd As New OleDbCommand("SELECT employees.StartDate, employees.P45LeavingDate, employees.P45TotalTax, employees.P45TotalPay" &
                                  " FROM employees" &
                                  " WHERE employees.employeeID=? AND employees.StartDate>=? And employees.StartDate<=? AND employees.P45LeavingDate>=? And employees.P45LeavingDate<=?;", Con)
            Cmd.Parameters.AddWithValue("[empID]", empID)
            ' Each ? is used once, so the start and end strings are bound twice, in the order the
            ' four date comparisons appear.
            Cmd.Parameters.AddWithValue("[TYSD1]", TYSD)
            Cmd.Parameters.AddWithValue("[TYED1]", TYED)
            Cmd.Parameters.AddWithValue("[TYSD2]", TYSD)
            Cmd.Parameters.AddWithValue("[TYED2]", TYED)
            dr = Cmd.ExecuteReader
            If dr.Read Then
                P45Tax = GetDec(dr, "P45TotalTax")
                P45Pay = GetDec(dr, "P45TotalPay")
            End If
            dr.Close()
        Catch ex As Exception
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Works out the tax year containing PaymentDate, running from 6 April to 5 April, then queries
    ''' on the caller's connection. For example, a payment on 10 March of year Y gives 6 April Y-1
    ''' to 5 April Y, and a payment on 6 April Y gives 6 April Y to 5 April Y+1.
    ''' </summary>
    Private Sub GetP45AmountInfo(ByVal Con As OleDbConnection,
                                 ByVal empID As Long,
                                 ByVal PaymentDate As Date,
                                 ByRef P45Pay As Decimal,
                                 ByRef P45Tax As Decimal)
        Dim TDOY As New Date(PaymentDate.Year, 4, 6)
        ' Comparing with PaymentDate.Date ignores the time, so any payment on 6 April itself
        ' starts the new tax year.
        If TDOY > PaymentDate.Date Then TDOY = TDOY.AddYears(-1)
        Dim TDOYED As Date = TDOY.AddYears(1).AddDays(-1)
        GetP45AmountInfo(Con, empID, FormatXD(TDOY), FormatXD(TDOYED), P45Pay, P45Tax)
    End Sub
    ''' <summary>
    ''' Same query as the connection overload, but it gets its own connection and closes it
    ''' afterwards. Outputs are 0 if anything fails.
    ''' </summary>
    Private Sub GetP45AmountInfo(ByVal empID As Long,
                                 ByVal TYSD As String,
                                 ByVal TYED As String,
                                 ByRef P45Pay As Decimal,
                                 ByRef P45Tax As Decimal)
        P45Tax = 0
        P45Pay = 0
        Dim Con As New OleDbConnection
        Try
            Con = Connection
            GetP45AmountInfo(Con, empID, TYSD, TYED, P45Pay, P45Tax)
            Con.Close()
        Catch ex As Exception
            If Not Con Is Nothing Then
                Con.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Derives the 6 April to 5 April tax year from PaymentDate as in the connection overload, then
    ''' uses the overload that opens its own connection.
    ''' </summary>
    Private Sub GetP45AmountInfo(ByVal empID As Long,
                                 ByVal PaymentDate As Date,
                                 ByRef P45Pay As Decimal,
                                 ByRef P45Tax As Decimal)
        Dim TDOY As New Date(PaymentDate.Year, 4, 6)
        If TDOY > PaymentDate.Date Then TDOY = TDOY.AddYears(-1)
        Dim TDOYED As Date = TDOY.AddYears(1).AddDays(-1)
        GetP45AmountInfo(empID, FormatXD(TDOY), FormatXD(TDOYED), P45Pay, P45Tax)
    End Sub
#End Region
#Region "AnnualEmployerStuff"
    ''' <summary>
    ''' Lists the non-ceased payrolls in the period for which neither HasSubPaymentsInTaxMonth nor
    ''' HasSubInTaxMonth returns True. Con1 carries the NonCeasedPR reader while the per-payroll
    ''' checks run on Con2, so the open reader never shares a connection with another command.
    ''' </summary>
    Public Sub PeriodOfInActivityReport(ByVal lv As ListView,
                                        ByVal StartDate As Date,
                                        ByVal EndDate As Date)
        Dim Con1 As OleDbConnection = Nothing
        Dim Con2 As OleDbConnection = Nothing
        Dim dr As OleDbDataReader = Nothing
        Try
            Con1 = Connection
            Con2 = Connection
            lv.Items.Clear()
            ' Uses non-short-circuit And, so both connections are tested, and both must exist for
            ' anything to be listed.
            If Not Con1 Is Nothing And Not Con2 Is Nothing Then
                dr = NonCeasedPR(Con1, StartDate, EndDate)
                If Not dr.IsClosed Then
                    ' Widens the range to whole days. For example, an EndDate of 14:00 becomes
                    ' 23:59:59.999 that day and a StartDate of 09:30 becomes midnight, so anything
                    ' on the boundary days counts. Only the second check gets the widened values.
                    Dim EndDateEOD As New Date(EndDate.Year, EndDate.Month, EndDate.Day, 23, 59, 59, 999)
                    Dim StartDateBOD As New Date(StartDate.Year, StartDate.Month, StartDate.Day, 0, 0, 0, 0)
                    Dim lst As New List(Of ListViewItem)
                    Dim prid As Long
                    Dim LI As ListViewItem
                    Dim prRef, prNo As String
                    Do While dr.Read
                        prid = CLongS(GetText(dr, "payrollID"))
                        If Not HasSubPaymentsInTaxMonth(Con2, prid, StartDate, EndDate) AndAlso Not HasSubInTaxMonth(Con2, prid, StartDateBOD, EndDateEOD) Then
                            LI = New ListViewItem()
                            prRef = GetTextTest(dr, "HMRCOfficeRef")
                            prNo = GetTextTest(dr, "HMRCOfficeNo")
                            ' Tag holds the payroll ID and Name its string form, so callers can
                            ' find an item by key through lv.Items.
                            LI.Tag = prid
                            ' Text shows the office number before the reference, separated by "/".
                            LI.Text = prNo & "/" & prRef
                            LI.SubItems.Add(GetTextTest(dr, "payrollName"))
                            LI.Name = CStr(LI.Tag)
                            lst.Add(LI)
                        End If
                    Loop
                    dr.Close()
                    lv.Items.AddRange(lst.ToArray)
                End If
                If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                    dr.Close()
                End If
                If Not Con2 Is Nothing Then
                    Con2.Close()
                End If
                If Not Con1 Is Nothing Then
                    Con1.Close()
                End If
            End If
        Catch ex As Exception
            If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
            If Not Con2 Is Nothing Then
                Con2.Close()
            End If
            If Not Con1 Is Nothing Then
                Con1.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Lists every payroll returned by AnnNicEAPR for App and Clm with no further filtering. It
    ''' uses the same item layout as the inactivity report: office number/reference as text, payroll
    ''' name as a subitem, and the payroll ID in Tag and Name.
    ''' </summary>
    Public Sub AnnNICSEA(ByVal lv As ListView, ByVal App As String, ByVal Clm As String)
        Dim Con1 As OleDbConnection = Nothing
        Dim Con2 As OleDbConnection = Nothing
        Dim dr As OleDbDataReader = Nothing
        Try
            Con1 = Connection
            Con2 = Connection
            lv.Items.Clear()
            If Not Con1 Is Nothing And Not Con2 Is Nothing Then
                dr = AnnNicEAPR(Con1, App, Clm)
                If Not dr.IsClosed Then
                    Dim lst As New List(Of ListViewItem)
                    Dim prid As Long
                    Dim LI As ListViewItem
                    Dim prRef, prNo As String
                    Do While dr.Read
                        prid = CLongS(GetText(dr, "payrollID"))
                        LI = New ListViewItem()
                        prRef = GetTextTest(dr, "HMRCOfficeRef")
                        prNo = GetTextTest(dr, "HMRCOfficeNo")
                        LI.Tag = prid
                        LI.Text = prNo & "/" & prRef
                        LI.SubItems.Add(GetTextTest(dr, "payrollName"))
                        LI.Name = CStr(LI.Tag)
                        lst.Add(LI)
                    Loop
                    dr.Close()
                    lv.Items.AddRange(lst.ToArray)
                End If
                If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                    dr.Close()
                End If
                If Not Con2 Is Nothing Then
                    Con2.Close()
                End If
                If Not Con1 Is Nothing Then
                    Con1.Close()
                End If
            End If
        Catch ex As Exception
            If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
            If Not Con2 Is Nothing Then
                Con2.Close()
            End If
            If Not Con1 Is Nothing Then
                Con1.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region
#Region "NEST"
    ''' <summary>
    ''' Stores one contribution schedule for the employer found by GetNestEmpID. Any existing rows
    ''' with the same employer ID and ContRef are deleted, then a single row is inserted. Saving the
    ''' same schedule again therefore replaces it instead of adding another copy. Nothing is written
    ''' when the employer ID is not positive.
    ''' </summary>
    Public Sub SaveContSchedule(ByVal EmpRef As String,
                                ByVal SchRef As String,
                                ByVal AMOUNT As Decimal,
                                ByVal Stat As String,
                                ByVal EPED As String,
                                ByVal EPSD As String,
                                ByVal DueDate As String,
                                ByVal PaymentSource As String,
                                ByVal Frequency As String)
        Dim Con As New OleDbConnection
        Dim cmd As OleDbCommand
        Dim nestEmpID As Long
        Try
            Con = Connection
            nestEmpID = GetNestEmpID(Con, EmpRef, True)
            If nestEmpID > 0 Then
                ' Deleting by NESTEmployerID and ContRef first is what keeps one row per employer
                ' and schedule reference.
                cmd = New OleDbCommand("DELETE * FROM  NESTContributionSchedules WHERE NESTEmployerID=? AND ContRef=?", Con)
                cmd.Parameters.AddWithValue("NESTEmployerID", nestEmpID)
                cmd.Parameters.AddWithValue("ContRef", SchRef)
                cmd.ExecuteNonQuery()
                cmd = New OleDbCommand("INSERT INTO NESTContributionSchedules(NESTEmployerID, ContRef, TotalAmount, Status, EPED, EPSD, DueDate, PaymentSource, Frequency) VALUES(?, ?, ?, ?, ?, ?, ?, ?, ?);", Con)
                cmd.Parameters.AddWithValue("NESTEmployerID", nestEmpID)
                cmd.Parameters.AddWithValue("ContRef", SchRef)
                cmd.Parameters.AddWithValue("contAmount", AMOUNT)
                cmd.Parameters.AddWithValue("ContStatus", Stat)
                ' Date strings that IsDate accepts are converted with CDate under the current
                ' culture. Anything else, including "", is stored as DBNull rather than failing
                ' the insert.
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
                ' The last two values fill the final two placeholders, matching the column order
                ' of the INSERT.
                cmd.Parameters.AddWithValue("PaymentSource", PaymentSource)
                cmd.Parameters.AddWithValue("Frequency", Frequency)
                cmd.ExecuteNonQuery()
            End If

            ' Reached also when the employer is not found, so the connection is closed on every
            ' normal path.
            Con.Close()
        Catch ex As Exception
            If Not Con Is Nothing Then
                Con.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
End Class
