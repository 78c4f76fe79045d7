' Reads and updates employee and payment rows in an OleDb database for one payroll, and feeds that
' data to the export screens. It sets tax codes on matched employees. It stamps or clears
' submission flags under a submission id. It reads start, leave and previous payment dates, builds
' RunPayrollData entries for a payroll run, and fills export ListViews with payment or
' year-to-date rows. Each public method takes a connection from Connection and closes it on both
' the success and catch paths. Errors are shown with MsgBox instead of being raised, so callers
' get no failure signal beyond empty or partial results. SetEmployeeSubmitted and ClearSubmitted
' mirror each other through the SubID columns they write and then match.
Imports System.Windows.Forms
Imports VELROLIXDataClasses

Partial Public Class DataConnection
    ''' <summary>
    ''' Writes TaxCode and the BasisNonCumulative flag to every employee id that TaxcodeMatchs
    ''' returns for this payroll, NINO and PayID. When it returns Nothing, no row is changed.
    ''' </summary>
    Public Sub UpdateTaxCode(prID As Long, NINO As String, PayID As String, TaxCode As String, W1M1 As Boolean)
        Dim dbConnection As OleDb.OleDbConnection = Nothing
        Try
            dbConnection = Connection
            If dbConnection IsNot Nothing Then
                Dim id = TaxcodeMatchs(dbConnection, prID, NINO, PayID)
                If id IsNot Nothing Then
                    Dim selectcmdUpdate As OleDb.OleDbCommand = Nothing
                    ' id is indexed from 0 to UBound, so a one-element result updates exactly one
                    ' employee row.
                    For j = 0 To UBound(id)
                        ' OleDb binds ? placeholders by position, not by the bracketed names, so
                        ' the AddWithValue calls must stay in the order tax code, basis flag,
                        ' employee id.
                        selectcmdUpdate = New OleDb.OleDbCommand("UPDATE employees SET employees.TaxCode = ?, employees.BasisNonCumulative = ? WHERE employeeID=?;", dbConnection)
                        selectcmdUpdate.Parameters.AddWithValue("[TC]", TaxCode)
                        ' The basis flag is stored as 1 when W1M1 is true and as 0 otherwise.
                        If W1M1 Then
                            selectcmdUpdate.Parameters.AddWithValue("[BNC]", 1)
                        Else
                            selectcmdUpdate.Parameters.AddWithValue("[BNC]", 0)
                        End If
                        selectcmdUpdate.Parameters.AddWithValue("[ID]", id(j))
                        selectcmdUpdate.ExecuteNonQuery()
                    Next
                End If
                dbConnection.Close()
            End If
        Catch ex As Exception
            If dbConnection IsNot Nothing Then dbConnection.Close()
            ' Failures are only displayed here, so the caller cannot tell whether any row was
            ' updated.
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Stamps submission id SI onto three kinds of record in the payroll found from SI: start
    ''' dates, leave dates and payments. Only rows whose flag is Null or 0 are touched, so rows
    ''' stamped by an earlier submission keep their id, and a second call with the same SI changes
    ''' nothing. Any SI of 0 or below does nothing.
    ''' </summary>
    Public Sub SetEmployeeSubmitted(SI As Long)
        If SI > 0 Then
            Dim dbConnection As OleDb.OleDbConnection = Nothing
            Try
                dbConnection = Connection
                If dbConnection IsNot Nothing Then
                    ' The payroll is looked up from the submission rather than passed in, so all
                    ' three updates target the payroll that SI belongs to.
                    Dim prID = SenderIDForSub(dbConnection, SI)
                    Dim selectcmdUpdate As New OleDb.OleDbCommand("UPDATE employees SET employees.startDateSubmitted = 1, employees.startDateSubID=? WHERE (((employees.payrollID)=?) AND ((employees.startDateSubmitted) Is Null Or (employees.startDateSubmitted)=0));", dbConnection)
                    selectcmdUpdate.Parameters.AddWithValue("[SubID]", SI)
                    selectcmdUpdate.Parameters.AddWithValue("[prID]", prID)
                    selectcmdUpdate.ExecuteNonQuery()

                    ' Only employees with a leave date are flagged, so an employee who leaves
                    ' later still has an unflagged leave date for a future submission.
                    Dim selectcmdUpdateB As New OleDb.OleDbCommand("UPDATE employees SET employees.leaveDateSubmitted = 1, employees.leaveDateSubID=? WHERE (((employees.payrollID)=?) AND (NOT (employees.leaveDate IS NULL)) AND ((employees.leaveDateSubmitted) Is Null Or (employees.leaveDateSubmitted)=0));", dbConnection)
                    selectcmdUpdateB.Parameters.AddWithValue("[SubID]", SI)
                    selectcmdUpdateB.Parameters.AddWithValue("[prID]", prID)
                    selectcmdUpdateB.ExecuteNonQuery()

                    ' The join limits payments to employees of this payroll, and every unsubmitted
                    ' payment for them is stamped, whatever its date.
                    Dim selectcmdUpdatePay As New OleDb.OleDbCommand("UPDATE employees INNER JOIN payments ON employees.employeeID = payments.employeeID SET payments.FPSSubmitted = 1, payments.SubID=? WHERE (((payments.FPSSubmitted) Is Null Or (payments.FPSSubmitted)=0) AND ((employees.payrollID)=?));", dbConnection)
                    selectcmdUpdatePay.Parameters.AddWithValue("[SubID]", SI)
                    selectcmdUpdatePay.Parameters.AddWithValue("[prID]", prID)
                    selectcmdUpdatePay.ExecuteNonQuery()

                    If dbConnection IsNot Nothing Then dbConnection.Close()
                End If
            Catch ex As Exception
                If dbConnection IsNot Nothing Then dbConnection.Close()
                MsgBox(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Undoes SetEmployeeSubmitted for one submission by setting flags back to 0 and SubIDs to Null
    ''' on payments, leave dates and start dates. Only rows carrying this RecID within its payroll
    ''' change, so rows from other submissions are left alone. CLng runs before the Try, so a RecID
    ''' that cannot convert raises to the caller instead of reaching the MsgBox handler.
    ''' </summary>
    Public Sub ClearSubmitted(RecID As String)
        If CLng(RecID) > 0 Then
            Dim dbConnection As OleDb.OleDbConnection = Nothing
            Try
                dbConnection = Connection
                If dbConnection IsNot Nothing Then
                    ' The payroll comes from the submission record, so rows with the same SubID in
                    ' another payroll are not matched.
                    Dim prID = SenderIDForSub(dbConnection, RecID)
                    Dim selectcmdUpdate As New OleDb.OleDbCommand("UPDATE employees INNER JOIN payments ON employees.employeeID = payments.employeeID SET payments.FPSSubmitted = 0, payments.SubID = Null WHERE (((employees.payrollID)=?) AND ((payments.SubID)=?));", dbConnection)
                    selectcmdUpdate.Parameters.AddWithValue("[prID]", prID)
                    selectcmdUpdate.Parameters.AddWithValue("[SubID]", RecID)
                    selectcmdUpdate.ExecuteNonQuery()

                    Dim selectcmdUpdateB As New OleDb.OleDbCommand("UPDATE employees SET employees.leaveDateSubmitted = 0, employees.leaveDateSubID=Null WHERE (((employees.payrollID)=?) AND ((employees.leaveDateSubID) = ?));", dbConnection)
                    selectcmdUpdateB.Parameters.AddWithValue("[prID]", prID)
                    selectcmdUpdateB.Parameters.AddWithValue("[SubID]", RecID)
                    selectcmdUpdateB.ExecuteNonQuery()

                    Dim selectcmdUpdateC As New OleDb.OleDbCommand("UPDATE employees SET employees.startDateSubmitted = 0, employees.startDateSubID=Null WHERE (((employees.payrollID)=?) AND ((employees.startDateSubID) = ?));", dbConnection)
                    selectcmdUpdateC.Parameters.AddWithValue("[prID]", prID)
                    selectcmdUpdateC.Parameters.AddWithValue("[SubID]", RecID)
                    selectcmdUpdateC.ExecuteNonQuery()

                    If dbConnection IsNot Nothing Then dbConnection.Close()
                End If
            Catch ex As Exception
                If dbConnection IsNot Nothing Then dbConnection.Close()
                MsgBox(ex.Message)
            End Try
        End If
    End Sub
    'Tax code functions.
    Public Sub GetTCData(pr As Long, emp As Long, payt As Long, PD As String, ByRef ESD As String, ByRef EED As String, ByRef PPD As String)
        ' Returns the employee's start date in ESD, leave date in EED and a previous payment date
        ' in PPD. All three are reset to empty first, so callers see empty strings when emp is 0
        ' or less, no record is found, or an error occurs.
        ESD = "" : EED = "" : PPD = ""
        If emp > 0 Then
            Dim paydate As Date
            ' A PD that is not a date falls back to today for the tax-year start. pdate then stays
            ' empty, so the previous payment lookup below is skipped. For example, PD "abc" leaves
            ' PPD empty.
            If IsDate(PD) Then paydate = CDate(PD) Else paydate = Now.Date
            ' stdate is the start of the tax year containing the pay date, and it is only used as
            ' a bound for PrevPaymenttDate.
            Dim stdate = FormatXD(GetTaxYrStartDate(paydate))
            Dim pdate = "" : If IsDate(PD) Then pdate = FormatXD(PD)
            Dim dbConnection As OleDb.OleDbConnection = Nothing
            Dim Rd As OleDb.OleDbDataReader = Nothing
            Try
                dbConnection = Connection
                If dbConnection IsNot Nothing Then
                    Rd = EmployeeRec(dbConnection, emp)
                    ' Only the first employee row is read. The reader is closed before the next
                    ' query is issued on the same connection.
                    If Rd.Read() Then
                        ESD = GetText(Rd, "StartDate") : EED = GetText(Rd, "LeaveDate")
                    End If
                    Rd.Close()
                    ' payt is passed straight through to PrevPaymenttDate along with the tax-year
                    ' start and the pay date.
                    If pdate <> "" Then
                        'Need to get back paydate (from payments of previous date (P+/- taxyear).
                        PPD = PrevPaymenttDate(dbConnection, emp, stdate, pdate, payt)
                    End If
                    If dbConnection IsNot Nothing Then dbConnection.Close()
                End If
            Catch ex As Exception
                ' The reader is closed in the catch too, because the exception may occur while it
                ' is still open.
                If Rd IsNot Nothing Then Rd.Close()
                If dbConnection IsNot Nothing Then dbConnection.Close()
                MsgBox(ex.Message)
            End Try
        End If
    End Sub
    'Run payroll function(s) on export.
    Public Function GetRunPayrollData(prID As Long) As VELROLIXDataClasses.RunPayrollData()
        ' Builds one RunPayrollData for each employee row from FullEmployeesList that
        ' IsValidLeaver accepts. Each entry is filled first from the employee's regular amounts,
        ' then overwritten by an unsubmitted payment if one exists. The result is Nothing when
        ' prID is 0 or less, no row is accepted, or an error occurs before the first entry.
        Dim RPD As VELROLIXDataClasses.RunPayrollData() = Nothing
        ' -1 means empty. Each accepted row grows the array by one with ReDim Preserve, so
        ' afterwards lastcount is the last index and the For loop from 0 To -1 runs zero times.
        Dim lastcount As Integer = -1
        Dim dbConnection As OleDb.OleDbConnection = Nothing
        Dim Rd As OleDb.OleDbDataReader = Nothing
        Dim Pby As String, Ttl As String, F1 As String, F2 As String, Int As String, Sur As String
        Try
            If prID > 0 Then
                dbConnection = Connection
                If dbConnection IsNot Nothing Then
                    Rd = FullEmployeesList(dbConnection, prID)
                    While Rd.Read
                        If IsValidLeaver(Rd, False) Then
                            lastcount += 1
                            ' ReDim Preserve keeps the existing elements, but each new slot is
                            ' Nothing until the next line creates the object.
                            ReDim Preserve RPD(lastcount)
                            RPD(lastcount) = New VELROLIXDataClasses.RunPayrollData
                            RPD(lastcount).EmployeeID = CIntS(GetText(Rd, "EmployeeID"))
                            Pby = GetText(Rd, "PaymentToNonInd")
                            Ttl = GetText(Rd, "Ttl")
                            F1 = GetText(Rd, "Fore1")
                            F2 = GetText(Rd, "Fore2")
                            Int = GetText(Rd, "Initials")
                            Sur = GetText(Rd, "Sur")
                            RPD(lastcount).Name = BuildFullName(Pby, Ttl, F1, F2, Int, Sur)
                            RPD(lastcount).NINO = GetText(Rd, "NINO")
                            RPD(lastcount).WorksNo = GetText(Rd, "PayId")
                            RPD(lastcount).LeavingDate = GetText(Rd, "leaveDate")
                            ' Gross starts as regular taxable plus regular non-taxable, combined
                            ' by AddVString. A payment found below replaces it with that payment's
                            ' GrossPay.
                            RPD(lastcount).GrossAmount = AddVString(GetText(Rd, "RegTxblAmt"), GetText(Rd, "RegNonTxblAmt"))
                            RPD(lastcount).PayPeriodRef = GetText(Rd, "PayFreq")
                            RPD(lastcount).Taxable = GetText(Rd, "RegTxblAmt")
                            RPD(lastcount).NonTaxable = GetText(Rd, "RegNonTxblAmt")
                            ' False marks entries whose figures come only from the employee
                            ' record. It becomes True below when an unsubmitted payment supplies
                            ' the amounts.
                            RPD(lastcount).Created = False
                        End If
                    End While
                    ' All employees are read before the per-employee queries start, because each
                    ' of those queries reuses Rd on the same connection.
                    Rd.Close()
                    Dim selectcmdUpdatePay, LastDateCmd As OleDb.OleDbCommand
                    For I = 0 To lastcount
                        ' Selects the latest PmtDate among this employee's submitted, non-refunded
                        ' payments. The HAVING clause leaves at most one group, so at most one row
                        ' comes back. With no such payment, LastPaymentDate stays unset.
                        LastDateCmd = New OleDb.OleDbCommand("SELECT Max(payments.PmtDate) AS MaxOfPmtDate FROM payments WHERE (Payments.Refunded IS NULL OR Payments.Refunded=0) GROUP BY payments.employeeID, payments.FPSSubmitted HAVING (((payments.employeeID)=?) AND ((payments.FPSSubmitted)=True));", dbConnection)
                        LastDateCmd.Parameters.AddWithValue("[EmployeeID]", RPD(I).EmployeeID)
                        Rd = LastDateCmd.ExecuteReader()
                        If Rd.Read() Then
                            RPD(I).LastPaymentDate = GetText(Rd, "MaxOfPmtDate")
                        End If
                        Rd.Close()
                        ' Only the first unsubmitted payment returned is read. With no ORDER BY,
                        ' the choice among several unsubmitted payments is left to the database.
                        selectcmdUpdatePay = New OleDb.OleDbCommand("SELECT payments.paymentID, payments.PayFreq, payments.GrossPay, payments.TaxablePay, payments.NonTaxOrNICPmt, payments.TaxDeductedOrRefunded, Payments.DednsFromNetPay, Payments.PayAfterStatDedns, Payments.UCFPLSTot, Payments.UCFPLSNonTax FROM payments WHERE (((payments.employeeID)=?) AND ((payments.FPSSubmitted) Is Null Or (payments.FPSSubmitted)=False));", dbConnection)
                        selectcmdUpdatePay.Parameters.AddWithValue("[EmployeeID]", RPD(I).EmployeeID)
                        Rd = selectcmdUpdatePay.ExecuteReader()
                        If Rd.Read() Then
                            RPD(I).GrossAmount = GetText(Rd, "GrossPay")
                            RPD(I).Taxable = GetText(Rd, "TaxablePay")
                            RPD(I).NonTaxable = GetText(Rd, "NonTaxOrNICPmt")
                            RPD(I).TaxDeducted = GetText(Rd, "TaxDeductedOrRefunded")
                            RPD(I).PayPeriodRef = GetText(Rd, "PayFreq")
                            ' Employee NI is always reported as zero, formatted "0.00".
                            RPD(I).EmployeeNI = Format(0D, "0.00")
                            ' GetPay works out the net figure from the current payment row, which
                            ' is why the deduction and UCFPLS columns are included in the SELECT.
                            RPD(I).NetPayment = GetPay(Rd)
                            RPD(I).Created = True
                            ' PaymentID records which payment row supplied these figures.
                            RPD(I).PaymentID = GetText(Rd, "PaymentID")
                        End If
                        Rd.Close()
                    Next
                End If
                ' The reader is closed again only if still open, so the earlier Close calls do not
                ' conflict with this one.
                If Rd IsNot Nothing Then
                    If Not (Rd.IsClosed) Then
                        Rd.Close()
                    End If
                End If
                If dbConnection IsNot Nothing Then
                    dbConnection.Close()
                End If
            End If
        Catch ex As Exception
            If Rd IsNot Nothing Then
                If Not (Rd.IsClosed) Then
                    Rd.Close()
                End If
            End If
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
            End If
            MsgBox(ex.Message)
        End Try
        ' RPD is returned even after an exception, so the caller may get an array holding only the
        ' entries filled before the failure.
        Return RPD
    End Function
    ''' <summary>
    ''' Decides whether date Dt passes the filter. All, or both bounds blank, accepts everything,
    ''' including a blank Dt. Otherwise a blank Dt fails, and the bounds are inclusive and compared
    ''' with CDate on the FormatXD results. For example, FDt set, TDt blank and Dt blank gives
    ''' False. The same Dt equal to FDt gives True.
    ''' </summary>
    Private Function IsInDateRange(Dt As String, All As Boolean, FDt As String, TDt As String) As Boolean
        Dim pd = FormatXD(Dt)
        Dim FD = FormatXD(FDt), TD = FormatXD(TDt)
        If All Then
            Return True
        ElseIf FD = "" And TD = "" Then
            Return True
        ElseIf pd = "" Then
            Return False
        ElseIf FD <> "" And TD <> "" Then
            Return (CDate(pd) >= CDate(FD)) And (CDate(pd) <= CDate(TD))
        ElseIf FD <> "" Then
            Return (CDate(pd) >= CDate(FD))
        ElseIf TD <> "" Then
            Return (CDate(pd) <= CDate(TD))
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Clears lv and adds one row per PaymentsToExport row whose PmtDate passes IsInDateRange.
    ''' There are 14 columns: office number and reference, name, NINO, PayId, payment date, taxable,
    ''' non-taxable, tax, net pay, deductions, the BACS string, originating and receiving sort
    ''' codes, and ExtRef. lv is cleared even when no connection is available.
    ''' </summary>
    Public Sub PopulatePaymentToExpLv(ByRef lv As ListView, AllDates As Boolean, FromDate As String, ToDate As String, PRID As Integer)
        Dim dbConnection As OleDb.OleDbConnection = Nothing
        Dim Rd As OleDb.OleDbDataReader = Nothing
        Try
            dbConnection = Connection
            lv.Items.Clear()
            If dbConnection IsNot Nothing Then
                Rd = PaymentsToExport(dbConnection, PRID)
                ' Rows are gathered in a list and added with one AddRange, so the ListView is
                ' updated once instead of once per payment.
                If Not (Rd.IsClosed) Then
                    Dim ItemList As New List(Of ListViewItem)
                    While Rd.Read
                        If IsInDateRange(GetTextTest(Rd, "PmtDate"), AllDates, FromDate, ToDate) Then
                            Dim LItem As New ListViewItem
                            Dim Pby As String = GetText(Rd, "PaymentToNonInd")
                            Dim Ttl As String = GetText(Rd, "Ttl")
                            Dim F1 As String = GetText(Rd, "Fore1")
                            Dim F2 As String = GetText(Rd, "Fore2")
                            Dim Int As String = GetText(Rd, "Initials")
                            Dim Sur As String = GetText(Rd, "Sur")
                            Dim HO As String = GetText(Rd, "HMRCOfficeNo")
                            Dim HR As String = GetText(Rd, "HMRCOfficeRef")
                            ' The first column joins office number and office reference with "/"
                            ' through AddStrings.
                            LItem.Text = AddStrings(HO, HR, "/")
                            LItem.SubItems.Add(BuildFullName(Pby, Ttl, F1, F2, Int, Sur))
                            LItem.SubItems.Add(GetTextTest(Rd, "NINO"))
                            LItem.SubItems.Add(GetTextTest(Rd, "PayId"))
                            LItem.SubItems.Add(FormatD(GetTextTest(Rd, "PmtDate")))
                            LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "TaxablePay")))
                            LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "NonTaxOrNICPmt")))
                            LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "TaxDeductedOrRefunded")))
                            LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "NetPay")))
                            LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "DednsFromNetPay")))
                            ' SToB turns the stored IncBHC text into a flag that decides whether
                            ' the bank columns are filled.
                            Dim BHC As String = GetTextTest(Rd, "IncBHC")
                            Dim IncBHC As Boolean = SToB(BHC)
                            Dim OrigSortCode As String = "", RecSortCode As String = "", BACSRndStr As String = ""
                            ' Bank fields are filled only when IncBHC is set. Otherwise empty
                            ' strings are still added, so later columns such as ExtRef stay in
                            ' their usual positions.
                            If IncBHC Then
                                OrigSortCode = GetTextTest(Rd, "OrigSortCode")
                                RecSortCode = GetTextTest(Rd, "RecSortCode")
                                BACSRndStr = GetTextTest(Rd, "BACSRndStr")
                            End If
                            LItem.SubItems.Add(BACSRndStr)
                            LItem.SubItems.Add(OrigSortCode)
                            LItem.SubItems.Add(RecSortCode)
                            LItem.SubItems.Add(GetTextTest(Rd, "ExtRef"))
                            ItemList.Add(LItem)
                        End If
                    End While
                    Rd.Close()
                    ' The reader is closed before the rows are handed to the ListView.
                    lv.Items.AddRange(ItemList.ToArray())
                End If
                If Rd IsNot Nothing Then
                    If Not (Rd.IsClosed) Then
                        Rd.Close()
                    End If
                End If
                If dbConnection IsNot Nothing Then
                    dbConnection.Close()
                End If
            End If
        Catch ex As Exception
            If Rd IsNot Nothing Then
                If Not (Rd.IsClosed) Then
                    Rd.Close()
                End If
            End If
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fills lv with one row per YTDsToExport row, using the same 14-column layout as
    ''' PopulatePaymentToExpLv so both can share column headers. There is no date filter, and every
    ''' row is added.
    ''' </summary>
    Public Sub PopulateYTDToExpLv(ByRef lv As ListView, PRID As Integer)
        Dim dbConnection As OleDb.OleDbConnection = Nothing
        Dim Rd As OleDb.OleDbDataReader = Nothing
        Try
            dbConnection = Connection
            lv.Items.Clear()
            If dbConnection IsNot Nothing Then
                Rd = YTDsToExport(dbConnection, PRID)
                If Not (Rd.IsClosed) Then
                    Dim ItemList As New List(Of ListViewItem)
                    While Rd.Read
                        Dim LItem As New ListViewItem
                        Dim Pby As String = GetText(Rd, "PaymentToNonInd")
                        Dim Ttl As String = GetText(Rd, "Ttl")
                        Dim F1 As String = GetText(Rd, "Fore1")
                        Dim F2 As String = GetText(Rd, "Fore2")
                        Dim Int As String = GetText(Rd, "Initials")
                        Dim Sur As String = GetText(Rd, "Sur")
                        Dim HO As String = GetText(Rd, "HMRCOfficeNo")
                        Dim HR As String = GetText(Rd, "HMRCOfficeRef")
                        LItem.Text = AddStrings(HO, HR, "/")
                        LItem.SubItems.Add(BuildFullName(Pby, Ttl, F1, F2, Int, Sur))
                        LItem.SubItems.Add(GetTextTest(Rd, "NINO"))
                        LItem.SubItems.Add(GetTextTest(Rd, "PayId"))
                        ' The payment date column is left blank, because year-to-date rows carry
                        ' no single payment date.
                        LItem.SubItems.Add("")
                        LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "TaxablePay")))
                        LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "NonTaxOrNICPmt")))
                        LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "TaxDeductedOrRefunded")))
                        LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "NetPay")))
                        LItem.SubItems.Add(FormatC2(GetTextTest(Rd, "DednsFromNetPay")))
                        ' Bank columns are always empty here, but they are still added to keep
                        ' column positions aligned with the payment view.
                        Dim OrigSortCode As String = "", RecSortCode As String = "", BACSRndStr As String = ""
                        LItem.SubItems.Add(BACSRndStr)
                        LItem.SubItems.Add(OrigSortCode)
                        LItem.SubItems.Add(RecSortCode)
                        ' The ExtRef column is blank for year-to-date rows.
                        LItem.SubItems.Add("")
                        ItemList.Add(LItem)
                    End While
                    Rd.Close()
                    lv.Items.AddRange(ItemList.ToArray())
                End If
                If Rd IsNot Nothing Then
                    If Not (Rd.IsClosed) Then
                        Rd.Close()
                    End If
                End If
                If dbConnection IsNot Nothing Then
                    dbConnection.Close()
                End If
            End If

        Catch ex As Exception
            If Rd IsNot Nothing Then
                If Not (Rd.IsClosed) Then
                    Rd.Close()
                End If
            End If
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
