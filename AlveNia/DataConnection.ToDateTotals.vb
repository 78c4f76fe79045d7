' Reads and writes payroll and employee records over OleDb and works out year-to-date payment
' figures for employees. Most public methods take a fresh connection from Connection, run a query
' or call a shared helper, then close the connection on both the success and failure paths. The
' to-date methods that accept a connection argument use the caller's connection and leave it open
' on success. The caller owns that connection. GetPaySlipData and GetPay build a payslip from one
' payment row, then use GetP45AmountInfo to correct its to-date totals. Many NI and statutory-pay
' to-date members return fixed zero values for any input.
Imports VELROLIXDataClasses

Partial Public Class DataConnection
    ''' <summary>
    ''' Returns False for every node.
    ''' </summary>
    Private Function IsOverSER_SAP(ByVal Nd As Xml.XmlNode) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns False for every node.
    ''' </summary>
    Private Function IsUnderSER_SAP(ByVal Nd As Xml.XmlNode) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Writes Dt, passed through FormatXD, into the employee's leaveDate; PR is not used in the
    ''' update.
    ''' </summary>
    Public Sub UpdateLeavingDate(ByVal Dt As String, ByVal Emp As Long, ByVal PR As Long)
        Dim Con As OleDb.OleDbConnection = Nothing
        Dim Com As OleDb.OleDbCommand

        ' Errors are not swallowed here: the connection is closed and the exception is rethrown to
        ' the caller.
        Try
            Con = Connection
            If Con IsNot Nothing Then
                Com = New OleDb.OleDbCommand("UPDATE employees SET leaveDate=? WHERE employeeID=?;", Con)
                ' OleDb binds "?" placeholders by position, not by the names given here, so the
                ' leave date must be added before the employee ID to match the SQL order.
                Com.Parameters.AddWithValue("[LD]", FormatXD(Dt))
                Com.Parameters.AddWithValue("[eID]", Emp)
                Com.ExecuteNonQuery()
                ' The close sits inside the If because Connection may return Nothing, in which
                ' case no update runs and the method returns silently.
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the payroll's DefDate passed through FormatXD, or an empty string when there is no
    ''' connection, no matching payroll row, or any error.
    ''' </summary>
    Public Function GetPRDefDate(ByVal PR As Long) As String
        GetPRDefDate = ""
        Dim Con As OleDb.OleDbConnection = Nothing
        Dim DR As OleDb.OleDbDataReader = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                DR = PayrollRec(Con, PR)
                ' Only the first row from PayrollRec is used; if it returns no row the result
                ' stays empty.
                If DR.Read Then
                    GetPRDefDate = FormatXD(GetText(DR, "DefDate"))
                End If

                DR.Close()
                If DR IsNot Nothing Then DR.Close()
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            ' Any exception is swallowed after cleanup, so callers see "" rather than an error.
            If DR IsNot Nothing Then DR.Close()
            If Con IsNot Nothing Then Con.Close()
        End Try

    End Function

    ''' <summary>
    ''' Stores DD, passed through FormatXD, as the payroll's defDate; pID is bound as the payroll ID
    ''' and must come second to match the positional placeholders.
    ''' </summary>
    Public Sub SavePRDefDate(ByVal pID As String, ByVal DD As String)
        Dim Con As OleDb.OleDbConnection = Nothing
        Dim Com As OleDb.OleDbCommand

        Try
            Con = Connection
            If Con IsNot Nothing Then
                Com = New OleDb.OleDbCommand("UPDATE payrolls SET defDate = ? WHERE (((payrolls.payrollID)=?));", Con)
                Com.Parameters.AddWithValue("[DefDate]", FormatXD(DD))
                Com.Parameters.AddWithValue("[PRID]", pID)
                Com.ExecuteNonQuery()
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' True when NoPayments counts at least one payment for EmpID between SD and ED; errors and a
    ''' missing connection both give False.
    ''' </summary>
    Public Function HasPayments(ByVal PRID As Long, ByVal EmpID As Long, SD As Date, ED As Date) As Boolean
        HasPayments = False
        Dim Con As OleDb.OleDbConnection = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                HasPayments = NoPayments(Con, EmpID, SD, ED) > 0
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
        End Try

    End Function

    ''' <summary>
    ''' Passes the arguments to NoPayments in the order PF, Typ, No, which differs from this
    ''' method's own parameter order.
    ''' </summary>
    Public Function PayPeriodExists(ByVal PRID As Long, ByVal EmpID As Long, ByVal No As Integer, ByVal Typ As String, ByVal PF As String) As Boolean
        PayPeriodExists = False
        Dim Con As OleDb.OleDbConnection = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                PayPeriodExists = NoPayments(Con, EmpID, PF, Typ, No) > 0
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
        End Try

    End Function

    ''' <summary>
    ''' True only when the period has payments and not all of them are refunded; errors or no
    ''' connection give False.
    ''' </summary>
    Public Function NonRefPayPeriodExists(ByVal PRID As Long, ByVal EmpID As Long, ByVal No As Integer, ByVal Typ As String, ByVal PF As String) As Boolean
        NonRefPayPeriodExists = False
        Dim Con As OleDb.OleDbConnection = Nothing

        Try
            Dim Existing As Long = 0
            Dim ExistingR As Long = 0

            Con = Connection
            If Con IsNot Nothing Then
                Existing = NoPayments(Con, EmpID, PF, Typ, No)
                ExistingR = NoPaymentsRefunded(Con, EmpID, PF, Typ, No)
                ' Example: 3 payments with 1 refunded gives True; 2 payments with 2 refunded gives
                ' False; 0 payments gives False whatever the refund count.
                NonRefPayPeriodExists = Existing > 0 And Existing <> ExistingR
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
        End Try

    End Function

    ''' <summary>
    ''' Sums the figure keyed TPTD from the start of Dt's tax year; exceptions from FigToDate reach
    ''' the caller, and the caller's connection is left open.
    ''' </summary>
    Public Function GrossToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return FigToDate(con, empID, GetTaxYrStartDate(Dt), "TPTD")
    End Function

    ''' <summary>
    ''' Same tax-year window as GrossToDate but keyed GPTD; any exception is swallowed and zero is
    ''' returned.
    ''' </summary>
    Public Function GrossPayTD(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        GrossPayTD = CDec(0)

        Try
            GrossPayTD = FigToDate(con, empID, GetTaxYrStartDate(Dt), "GPTD")
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Keyed TDORTD over Dt's tax year; on failure it closes the caller-supplied connection and
    ''' returns zero, so a caller reusing that connection must reopen it.
    ''' </summary>
    Public Function TaxToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        TaxToDate = CDec(0)
        Try
            TaxToDate = FigToDate(con, empID, GetTaxYrStartDate(Dt), "TDORTD")
        Catch ex As Exception
            ' This closes a connection the method did not open.
            If con IsNot Nothing Then con.Close()
        End Try

    End Function

    ''' <summary>
    ''' This and each to-date function down to DRIncomeToDate return zero for every input and never
    ''' touch the connection.
    ''' </summary>
    Public Function PGLToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function SLToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function BTBPRToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function EPCPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function EmpeeContribnsYTD(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function GrossEarningsForNICsYTD(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function EPCNPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function SSPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function SAPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function SPBPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function SMPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function ASPPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function OSPPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function ShPPToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    Public Function DRIncomeToDate(ByVal prID As Long, ByVal empID As Long, ByVal Dt As Date, ByVal con As OleDb.OleDbConnection) As Decimal
        Return CDec(0)
    End Function

    ''' <summary>
    ''' Returns the date string PrevDate finds within Dt's tax year up to PD for period PP, or "" on
    ''' error or when there is no connection.
    ''' </summary>
    Public Function PrevPaytDate(ByVal pr As Integer, ByVal pe As Integer, ByVal PD As Date, ByVal PP As Integer) As String
        PrevPaytDate = ""
        Dim Con As OleDb.OleDbConnection = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                ' The search window runs from the start of PD's tax year to PD itself.
                PrevPaytDate = PrevDate(Con, pe, GetTaxYrStartDate(PD), PD, PP)
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
        End Try

    End Function

    ''' <summary>
    ''' Counts payments for pe between SD and ED via NoPaymentsNR; pr is not passed on. Any error
    ''' gives zero.
    ''' </summary>
    Public Function GetNoPaytsBetweenDates(ByVal pr As Integer, ByVal pe As Integer, ByVal SD As Date, ByVal ED As Date) As Integer
        GetNoPaytsBetweenDates = 0
        Dim Con As OleDb.OleDbConnection = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                ' CInt narrows the helper's result; a value outside Integer range throws and is
                ' caught, giving zero.
                GetNoPaytsBetweenDates = CInt(NoPaymentsNR(Con, pe, SD, ED))
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
        End Try

    End Function

    ''' <summary>
    ''' The same count, also filtered by pay frequency, period type and number; PN arrives as text
    ''' and is converted with CIntS before the query.
    ''' </summary>
    Public Function GetNoPaytsBetweenDates(ByVal pr As Integer, ByVal pe As Integer, ByVal SD As Date, ByVal ED As Date, ByVal PF As String, ByVal PT As String, ByVal PN As String) As Integer
        GetNoPaytsBetweenDates = 0
        Dim Con As OleDb.OleDbConnection = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                GetNoPaytsBetweenDates = CInt(NoPaymentsNR(Con, pe, SD, ED, PF, PT, CIntS(PN)))
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
        End Try

    End Function

    ''' <summary>
    ''' True when the employee has at least one record counted by EmpNumberOfNonSubmittedRecords.
    ''' </summary>
    Public Function HasNonSubmittedPayments(ByVal prID As Integer, ByVal empID As Integer) As Boolean
        Dim NoPayments As Integer = 0
        Dim Con As OleDb.OleDbConnection = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                NoPayments = EmpNumberOfNonSubmittedRecords(Con, empID)
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
            ' Failures are reported to the user in a message box and then treated as no records,
            ' so the method returns False.
            MsgBox(ex.Message)
        End Try

        ' Kept outside the Try so that the error path also returns a Boolean, computed from the
        ' count that stayed at zero.
        Return NoPayments > 0
    End Function

    ''' <summary>
    ''' Same as HasNonSubmittedPayments but counts only records from
    ''' EmpNumberOfNonSubmittedNonRefRecords; errors show a message and give False.
    ''' </summary>
    Public Function HasNonSubmittedNonRefPayments(ByVal prID As Integer, ByVal empID As Integer) As Boolean
        Dim NoPayments As Integer = 0
        Dim Con As OleDb.OleDbConnection = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                NoPayments = EmpNumberOfNonSubmittedNonRefRecords(Con, empID)
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            If Con IsNot Nothing Then Con.Close()
            MsgBox(ex.Message)
        End Try

        Return NoPayments > 0
    End Function

    ''' <summary>
    ''' Rebuilds figures-to-date from the payments table, then adds the P45 pay and tax only when
    ''' both the start date and the P45 leaving date fall in the tax year of the latest payment.
    ''' </summary>
    Public Function GetRecalculatedFTD(ByVal pID As Long, ByVal eID As Long, ByVal etID As Long) As FiguresTodDate
        GetRecalculatedFTD = New FiguresTodDate
        Dim DR As OleDb.OleDbDataReader = Nothing
        Dim Con As OleDb.OleDbConnection = Nothing
        Dim PmtDate As String = ""

        Try
            Con = Connection
            If Con IsNot Nothing Then
                ' The query has no date filter, so the sums cover every payment row stored for the
                ' employee, and MaxDate is the latest payment date.
                Dim Com As New OleDb.OleDbCommand("SELECT Max([PmtDate]) AS MaxDate, Sum([GrossPay]) AS GPTD, Sum([TaxablePay]) AS TPTD, Sum([TaxDeductedOrRefunded]) AS TDORTD FROM payments WHERE ((payments.employeeID)=?);", Con)
                Com.Parameters.AddWithValue("[employeeID]", eID)
                DR = Com.ExecuteReader
                ' An aggregate query without GROUP BY returns exactly one row, so Read succeeds
                ' even with no payments, and the sums and MaxDate then come back as NULL.
                If DR.Read Then
                    GetRecalculatedFTD.AddValues(GetText(DR, "GPTD"), GetText(DR, "TPTD"), GetText(DR, "TDORTD"), "", "", "", "", "", "", "", "", "", "", "", "")
                    ' The alias is MaxDate in the SQL; OleDb column lookup by name is
                    ' case-insensitive, so "maxDate" finds it.
                    PmtDate = FormatXD(GetText(DR, "maxDate"))
                End If
                ' The first reader must be closed before EmployeeRec opens a second reader on the
                ' same connection.
                DR.Close()
                DR = EmployeeRec(Con, eID)
                If DR.Read Then
                    ' PmtDate stays "" when the payments query gave no date, and
                    ' IsStartDateInTaxYear then returns False, so no P45 values are added.
                    If IsStartDateInTaxYear(GetText(DR, "StartDate"), PmtDate, GetText(DR, "P45LeavingDate")) Then
                        Dim PTD As String = GetText(DR, "P45DetailsTotalPay")
                        Dim TTD As String = GetText(DR, "P45DetailsTotalTax")

                        GetRecalculatedFTD.AddP45Vals(PTD, TTD)
                    End If
                End If
                DR.Close()
                If Con IsNot Nothing Then Con.Close()
            End If
        Catch ex As Exception
            ' On any error the partly filled result is still returned after a message box, since
            ' the function's return value was set at the start.
            If DR IsNot Nothing Then DR.Close()
            If Con IsNot Nothing Then Con.Close()
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' True only if PDt is non-empty, ESDt lies within PDt's tax year, and P45D is non-empty and
    ''' also lies within that same tax year.
    ''' </summary>
    Private ReadOnly Property IsStartDateInTaxYear(ByVal ESDt As String, ByVal PDt As String, ByVal P45D As String) As Boolean
        Get
            IsStartDateInTaxYear = False

            ' An empty payment date gives False at once. A non-empty date that CDate cannot parse
            ' throws to the caller.
            If PDt <> "" Then
                Dim TYSD, TYED As Date
                ' GetTaxYrDate fills TYSD and TYED by reference with the inclusive bounds of the
                ' tax year that contains the payment date.
                Call GetTaxYrDate(CDate(PDt), TYSD, TYED)

                If ESDt <> "" Then
                    Dim EmpStartDate As Date = CDate(ESDt)

                    If TYSD <= EmpStartDate And EmpStartDate <= TYED Then
                        IsStartDateInTaxYear = True
                    End If
                End If

                ' The second test overrides the first: the flag is reset and is raised again only
                ' if the P45 date is also in range.
                If IsStartDateInTaxYear Then
                    IsStartDateInTaxYear = False
                    If P45D <> "" Then
                        Dim P45Date As Date = CDate(P45D)
                        ' Example: a start date inside the tax year with an empty P45 date gives
                        ' False, and so does a P45 date from the year before.
                        If TYSD <= P45Date And P45Date <= TYED Then
                            IsStartDateInTaxYear = True
                        End If
                    End If
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing and leaves C, CE and RE as the caller passed them.
    ''' </summary>
    Public Function GetNILetters(ByVal Dt As Date, ByVal NIL As String, ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByRef C As Integer, ByRef CE As Integer, ByRef RE() As NILettersV) As NILettersV()
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets every ByRef output to zero, so callers always receive defined values whatever the
    ''' letter or dates.
    ''' </summary>
    Public Sub GrossPreValsForLtr(ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByVal SDt As Date, ByVal NIL As String, ByRef p_LEL As Decimal,
    ByRef p_LELtoST As Decimal, ByRef p_STtoPT As Decimal, ByRef p_LELtoPT As Decimal, ByRef p_UAP As Decimal, ByRef p_UEL As Decimal,
     ByRef p_OverUEL As Decimal, ByRef p_EmrConts As Decimal, ByRef p_EmeConts As Decimal)
        p_LEL = CDec(0)
        p_LELtoST = CDec(0)
        p_STtoPT = CDec(0)
        p_LELtoPT = CDec(0)
        p_UAP = CDec(0)
        p_UEL = CDec(0)
        p_OverUEL = CDec(0)
        p_EmrConts = CDec(0)
        p_EmeConts = CDec(0)
    End Sub

    ''' <summary>
    ''' Returns CurPay unchanged, adding no earlier pay.
    ''' </summary>
    Public Function GrossPlusCurrToDate(ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByVal SDt As Date, ByVal CurPay As Decimal, ByVal NIL As String) As Decimal
        Return CurPay
    End Function

    ''' <summary>
    ''' This overload and the gross overloads below return zero, or Nothing for GetPrev, for any
    ''' arguments.
    ''' </summary>
    Public Function GrossToDate(ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByVal SDt As Date) As Decimal
        Return CDec(0)
    End Function

    Public Function GrossToDateNoDed(ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByVal SDt As Date) As Decimal
        Return CDec(0)
    End Function

    Public Function GrossToDateForNILetter(ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByVal SDt As Date, ByVal NILetter As String) As Decimal
        Return CDec(0)
    End Function

    Public Function GrossToDateNoDed(ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByVal SDt As Date, ByVal Ltr As String) As Decimal
        Return CDec(0)
    End Function

    Public Function GetPrev(ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByVal SDt As Date) As NITotal()
        Return Nothing
    End Function

    ''' <summary>
    ''' Zeros every ByRef output, as GrossPreValsForLtr does but without a letter argument.
    ''' </summary>
    Public Sub GrossPreValsNoLtr(ByVal pr As Integer, ByVal pe As Integer, ByVal pp As Integer, ByVal SDt As Date, ByRef p_LEL As Decimal, ByRef p_LELtoST As Decimal,
    ByRef p_STtoPT As Decimal, ByRef p_LELtoPT As Decimal, ByRef p_UAP As Decimal, ByRef p_UEL As Decimal, ByRef p_OverUEL As Decimal, ByRef p_EmrConts As Decimal,
     ByRef p_EmeConts As Decimal)
        p_LEL = CDec(0)
        p_LELtoST = CDec(0)
        p_STtoPT = CDec(0)
        p_LELtoPT = CDec(0)
        p_UAP = CDec(0)
        p_UEL = CDec(0)
        p_OverUEL = CDec(0)
        p_EmrConts = CDec(0)
        p_EmeConts = CDec(0)
    End Sub

    ''' <summary>
    ''' Sums NonTaxOrNICPmt for the employee from the start of Dt's tax year through Dt, both ends
    ''' inclusive.
    ''' </summary>
    Private ReadOnly Property NonTaxOrNICPmtTD(ByVal empID As Long, ByVal Dt As Date) As Decimal
        Get
            ' Computed before the Try, so an exception from GetTaxYrStartDate is not caught here.
            Dim TaxYearStartDate As Date = GetTaxYrStartDate(Dt)

            NonTaxOrNICPmtTD = CDec(0)

            Dim Con As OleDb.OleDbConnection = Nothing

            Try
                Con = Connection

                ' When no rows match, SUM yields NULL, and that value is what GetDec receives.
                Dim Com As New OleDb.OleDbCommand("SELECT Sum(NonTaxOrNICPmt) AS SumNonTaxOrNICPmt FROM payments WHERE payments.employeeID=? AND payments.PmtDate>=? And payments.PmtDate<=?;",
                                                   Con)
                ' Bound by position: employee, then tax-year start, then end date, matching the
                ' three placeholders.
                Com.Parameters.AddWithValue("empID", empID)
                Com.Parameters.AddWithValue("TYSD", FormatXD(TaxYearStartDate))
                Com.Parameters.AddWithValue("PD", FormatXD(Dt))
                Dim DR As OleDb.OleDbDataReader = Com.ExecuteReader()

                If DR.Read Then
                    NonTaxOrNICPmtTD = GetDec(DR, "SumNonTaxOrNICPmt")
                End If

                DR.Close()
                Con.Close()
            Catch ex As Exception
                ' Any failure, including Connection returning Nothing, is swallowed and leaves the
                ' property at zero.
                If Con IsNot Nothing Then Con.Close()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same tax-year query as NonTaxOrNICPmtTD, but summing UCFPLSNonTax; errors give zero.
    ''' </summary>
    Private ReadOnly Property UCFPLSNonTaxTD(ByVal empID As Long, ByVal Dt As Date) As Decimal
        Get
            Dim TaxYearStartDate As Date = GetTaxYrStartDate(Dt)

            UCFPLSNonTaxTD = CDec(0)

            Dim Con As OleDb.OleDbConnection = Nothing

            Try
                Con = Connection

                Dim Com As New OleDb.OleDbCommand("SELECT Sum(UCFPLSNonTax) AS SumUCFPLSNonTax FROM payments WHERE payments.employeeID=? AND payments.PmtDate>=? And payments.PmtDate<=?;",
                                                   Con)
                Com.Parameters.AddWithValue("empID", empID)
                Com.Parameters.AddWithValue("TYSD", FormatXD(TaxYearStartDate))
                Com.Parameters.AddWithValue("PD", FormatXD(Dt))
                Dim DR As OleDb.OleDbDataReader = Com.ExecuteReader()

                If DR.Read Then
                    UCFPLSNonTaxTD = GetDec(DR, "SumUCFPLSNonTax")
                End If

                DR.Close()
                Con.Close()
            Catch ex As Exception
                If Con IsNot Nothing Then Con.Close()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Builds a PaySlipData from payment ppID. It returns Nothing when Connection is Nothing or on
    ''' any error. It returns an unfilled object when ppID is not positive or the row is missing.
    ''' </summary>
    Public Function GetPaySlipData(ByVal prID As Long, ByVal peID As Long, ByVal ppID As Long) As PaySlipData
        Dim Ps As New PaySlipData
        Dim Process As Boolean = False
        Dim Con As OleDb.OleDbConnection = Nothing
        Dim DR As OleDb.OleDbDataReader = Nothing

        Try
            Con = Connection
            If Con IsNot Nothing Then
                ' With ppID of zero or less, no record is read and Process stays False, so no P45
                ' adjustment runs.
                If ppID > 0 Then
                    DR = PayslipRec(Con, ppID)
                    If DR.Read Then
                        Ps.Add = BuildAddress(GetText(DR, "PaymentToNonInd"), GetText(DR, "Ttl"), GetText(DR, "Fore1"), GetText(DR, "Fore2"), GetText(DR, "Initials"),
                                            GetText(DR, "Sur"), GetText(DR, "Address1"), GetText(DR, "Address2"), GetText(DR, "Address3"), GetText(DR, "Address4"),
                                                GetText(DR, "UKPostcode"), GetText(DR, "ForeignCountry"))
                        Ps.PRName = GetText(DR, "PayrollName")
                        Ps.GPDesc = GetText(DR, "PayFreq")
                        ' The headline gross excludes non-taxable, non-NIC pay, e.g. GrossPay 1000
                        ' with NonTaxOrNICPmt 50 gives 950.
                        Ps.GPAmt = GetDec(DR, "GrossPay") - GetDec(DR, "NonTaxOrNICPmt")
                        Ps.Stat = CDec(0)
                        Ps.BenefitsTaxedViaPayroll = CDec(0)
                        Ps.NonTaxOrNICPmt = GetDec(DR, "NonTaxOrNICPmt")
                        Ps.TaxDeductedOrRefunded = GetDec(DR, "TaxDeductedOrRefunded")
                        Ps.EmpeeContribnsInPd = CDec(0)
                        Ps.StudentLoanRecovered = CDec(0)
                        Ps.EmpeeContribnsPaid = CDec(0)
                        Ps.EmpeeContribnsNotPaid = CDec(0)
                        Ps.DednsFromNetPay = GetDec(DR, "DednsFromNetPay")
                        Ps.ItemsSubjectToClass1NIC = CDec(0)
                        ' GetDec receives a pair of column names here, one from the payment and
                        ' one prefixed FTD, to give the to-date value.
                        Ps.GrossPayTDForPS = GetDec(DR, StrArr({"GrossPay", "FTDGrossPay"}))
                        Ps.TaxablePayTD = GetDec(DR, StrArr({"TaxablePay", "FTDTaxablePay"}))
                        Ps.TotalTaxTD = GetDec(DR, StrArr({"TaxDeductedOrRefunded", "FTDTotalTax"}))
                        Ps.EmpeeContribnsYTD = CDec(0)
                        Ps.StudentLoansTD = CDec(0)
                        Ps.EmpeeContribnsPaidYTD = CDec(0)
                        Ps.EmpeeContribnsNotPaidYTD = CDec(0)
                        Ps.TaxablePay = GetDec(DR, "TaxablePay")
                        Ps.GrossPayForPS = GetDec(DR, "GrossPay")
                        Ps.GrossEarningsForNICsInPd = CDec(0)
                        Ps.NINO = GetText(DR, "NINO")
                        ' The suffix defaults to week basis and switches to month basis only when
                        ' WeekNo is empty.
                        Dim s As String = " W1"
                        Ps.PerNo = GetText(DR, "WeekNo")
                        ' When both WeekNo and MonthNo are empty, PerNo ends up empty and the
                        ' suffix is still the month one.
                        If Ps.PerNo = "" Then
                            Ps.PerNo = GetText(DR, "MonthNo")
                            s = " M1"
                        End If
                        Ps.PmtDate = GetText(DR, "PmtDate")
                        Ps.TaxCode = GetText(DR, "TaxCode")
                        ' The suffix is appended only on a non-cumulative basis, e.g. a code read
                        ' as ABC with a month number becomes ABC M1.
                        If SToB(GetText(DR, "BasisNonCumulative")) Then Ps.TaxCode &= s
                        Ps.PayId = GetText(DR, "PayId")
                        Ps.Name = BuildName(GetText(DR, "PaymentToNonInd"), GetText(DR, "Ttl"), GetText(DR, "Fore1"), GetText(DR, "Fore2"), GetText(DR, "Initials"), GetText(DR, "Sur"), True)
                        ' GetPay returns formatted text, so it is converted back to Decimal with
                        ' CDecS.
                        Ps.NetPay = CDecS(GetPay(DR))
                        Process = True
                    End If
                End If
                ' The reader may be Nothing when ppID was not positive, or already closed, hence
                ' both checks.
                If DR IsNot Nothing AndAlso Not DR.IsClosed Then DR.Close()
                Dim P45Td As Decimal = CDec(0)
                Dim NonTxOrNICPmtTD As Decimal = CDec(0)
                ' Adjustments are applied only when a payslip row was actually read, since they
                ' need its payment date.
                If Process Then
                    ' NonTxOrNICPmtTD and P45Td are passed as arguments and are read back
                    ' afterwards as the amounts to subtract. CDate throws on an unparseable
                    ' PmtDate, and that error leads to the Catch.
                    GetP45AmountInfo(Con, peID, CDate(Ps.PmtDate), NonTxOrNICPmtTD, P45Td)
                    Ps.GrossPayTDForPS -= NonTxOrNICPmtTD
                    Ps.TaxablePayTD -= NonTxOrNICPmtTD
                    ' Example: TotalTaxTD 900 with P45Td 200 becomes 700; gross and taxable
                    ' to-date both drop by the same NonTxOrNICPmtTD amount.
                    Ps.TotalTaxTD -= P45Td
                End If
                If Con IsNot Nothing Then Con.Close()
                Return Ps
            End If

            ' Reached only when Connection returned Nothing.
            Return Nothing
        Catch ex As Exception
            If DR IsNot Nothing AndAlso Not DR.IsClosed Then DR.Close()
            If Con IsNot Nothing Then Con.Close()
            MsgBox(ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Net pay is pay after statutory deductions, less deductions from net pay, plus non-taxable
    ''' non-NIC pay, returned formatted by FormatC.
    ''' </summary>
    Protected Function GetPay(ByVal DR As OleDb.OleDbDataReader) As String
        Dim DednsCurrPd As Decimal = GetDec(DR, "DednsFromNetPay")
        Dim PayAftDedns As Decimal = GetDec(DR, "PayAfterStatDedns")
        Dim NonTaxOrNICPmt As Decimal = GetDec(DR, "NonTaxOrNICPmt")
        Dim tmpDec As Decimal = GetDec(DR, "UCFPLSNonTax")

        ' Example: 800 - 100 + 50 = 750. The UCFPLSNonTax value read above takes no part in the
        ' result.
        Return FormatC(PayAftDedns - DednsCurrPd + NonTaxOrNICPmt)
    End Function

End Class
