Imports VELROLIXDataClasses
Imports Xunit

''' <summary>
''' The Jet forms of the program's SQL give Jet's results on the SQLite file, through the
''' DataConnection jobs that use them.
''' </summary>
Public Class JetSqlTests

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test works on its own
    ''' upgraded database.
    ''' </summary>
    Private ReadOnly DC As New AlveNia.DataConnection(PayrollDb.Upgraded(), "secret")

    ''' <summary>
    ''' The payroll name is built from Ref so payrolls sharing an office number stay distinct. EA is
    ''' saved as given, so an empty string stays unset.
    ''' </summary>
    Private Function NewPayroll(ByVal No As String, ByVal Ref As String, ByVal EA As String) As Payroll
        Dim PR As New Payroll
        PR.InitNew(False)
        PR.payrollName = "Payroll " & Ref : PR.HMRCOfficeNo = No : PR.HMRCOfficeRef = Ref : PR.EAApplicable = EA
        DC.SavePayroll(PR)
        Return PR
    End Function

    ''' <summary>
    ''' Every payment is a monthly M1, month 1, gross of 100; only the date and the FPS flag vary
    ''' between calls.
    ''' </summary>
    Private Function NewPayment(ByVal PR As Payroll, ByVal E As Employee, ByVal Dt As String, ByVal Submitted As Boolean) As Employment
        Dim P As New Employment
        P.InitNew()
        P.PmtDate = Dt : P.PayFreq = "M1" : P.MonthNo = "1" : P.GrossPay = "100" : P.FPSSubmitted = Submitted
        DC.SaveEmployment(P, PR.ID, E.ID)
        Return P
    End Function

    Private Function NewEmployee(ByVal PR As Payroll) As Employee
        Dim E As New Employee
        E.InitNew()
        E.Sur = "Smith"
        DC.SaveEmployee(E, PR.ID)
        Return E
    End Function

    ' [payrolls]![HMRCOfficeNo] & '/' & [payrolls]![HMRCOfficeRef]=[?], SET payrolls.defDate, text without case
    <Fact>
    Public Sub ClearsDefaultDateOfPayrollByJoinedReference()
        PayrollDb.Within(
            Sub()
                ' Both payrolls share office number 123, so only the reference tells their joined
                ' "123/AB45x" apart.
                Dim A As Payroll = NewPayroll("123", "AB456", ""), B As Payroll = NewPayroll("123", "AB457", "")
                DC.SavePRDefDate(A.ID, "2024-05-01")
                DC.SavePRDefDate(B.ID, "2024-05-01")
                ' The lower-case "ab456" still matches A's "123/AB456", because the joined
                ' reference is compared without case. B's default date is left alone.
                Assert.True(DC.ClearDefDatePR("123/ab456"))
                Assert.Equal("", DC.GetPRDefDate(A.ID))
                Assert.Equal("2024-05-01", DC.GetPRDefDate(B.ID))
            End Sub)
    End Sub

    ' SELECT TOP 1, =YES and =False, dates bound as text and as Date, DELETE *, UPDATE of a join
    <Fact>
    Public Sub PaymentQueries()
        PayrollDb.Within(
            Sub()
                Dim A As Payroll = NewPayroll("123", "AB456", ""), B As Payroll = NewPayroll("123", "AB457", "")
                Dim E As Employee = NewEmployee(A), EB As Employee = NewEmployee(B)
                Dim P1 As Employment = NewPayment(A, E, "2024-04-26", False)
                Dim P2 As Employment = NewPayment(A, E, "2024-05-31", True)
                Dim PB As Employment = NewPayment(B, EB, "2024-04-26", False)
                ' The newest payment not yet sent.
                Assert.Equal(P1.ID, DC.LastPPID(A.ID, E.ID))
                ' Both ends of the range equal P1's date and P1 is found, so the bounds are
                ' inclusive. The frequency arguments narrow the match further.
                Assert.Equal(1, DC.GetNoPaytsBetweenDates(A.ID, E.ID, #4/26/2024#, #4/26/2024#, "M1", "M", "1"))
                ' Without the frequency arguments, the range from 4/1 to 5/31 takes both of A's
                ' payments and none of B's.
                Assert.Equal(2, DC.GetNoPaytsBetweenDates(A.ID, E.ID, #4/1/2024#, #5/31/2024#))

                Dim S As Integer = DC.AddSubToPR(A.ID, "FPS", "C:\Data\FPS\fps1.xml", "")
                ' Marking the submission as sent reaches P1 in payroll A but not PB in payroll B,
                ' as the next three asserts check.
                DC.SetEmployeeSubmitted(S)
                Assert.True(DC.GetEmployment(A.ID, E.ID, P1.ID).FPSSubmitted)
                Assert.False(DC.HasNonSubmittedPayments(A.ID, E.ID))
                Assert.True(DC.HasNonSubmittedPayments(B.ID, EB.ID))

                DC.DeleteEmployment(P1, A.ID, E.ID)
                ' Only P2 is left after P1 is deleted.
                Assert.Equal(1, DC.GetEmployments(A.ID, E.ID).Length)
            End Sub)
    End Sub

    ' ISNULL(EAApplicable)
    <Fact>
    Public Sub EmploymentAllowanceListTakesUnsetAsNull()
        PayrollDb.Within(
            Sub()
                Dim A As Payroll = NewPayroll("123", "AB456", ""), B As Payroll = NewPayroll("123", "AB457", "Y")
                Dim LV As New ListView
                ' The list takes only payrolls whose EA flag is unset. A was saved with an empty
                ' flag and B with "Y", so only A's ID appears as an item name.
                DC.AnnNICSEA(LV, "", "")
                Assert.Equal({CStr(A.ID)}, LV.Items.Cast(Of ListViewItem).Select(Function(I) I.Name).ToArray())
            End Sub)
    End Sub

End Class
