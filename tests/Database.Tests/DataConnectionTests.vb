Imports VELROLIXDataClasses
Imports Xunit

Public Class DataConnectionTests

    <Fact>
    Public Sub SavesAndReadsBackPayrollEmployeePaymentAndSubmission()
        ' Each test opens a new, freshly upgraded database, so IDs and counts start from an empty
        ' state.
        Dim DC As New AlveNia.DataConnection(PayrollDb.Upgraded(), "secret")
        ' Within runs the job on a task with a two-minute limit, so a message box raised by an
        ' error fails the test instead of leaving it waiting.
        PayrollDb.Within(
            Sub()
                Dim PR As New Payroll
                PR.InitNew(False)
                ' TaxRef is one of the details that the version 15 step moved into Enc columns, so
                ' reading it back checks the round trip through that storage.
                PR.payrollName = "Acme Ltd" : PR.HMRCOfficeNo = "123" : PR.HMRCOfficeRef = "AB456" : PR.TaxRef = "123PA00045678"
                DC.SavePayroll(PR)
                ' SavePayroll writes the new ID back onto the object it was given.
                Assert.True(PR.ID > 0)
                Dim PR2 As Payroll = DC.GetPayroll(PR.ID)
                Assert.Equal("Acme Ltd", PR2.payrollName)
                Assert.Equal("123PA00045678", PR2.TaxRef)

                Dim E As New Employee
                E.InitNew()
                E.Sur = "Smith" : E.NINO = "AB123456C" : E.StartDate = "2024-04-06"
                DC.SaveEmployee(E, PR.ID)
                Dim P1 As New Employment, P2 As New Employment
                ' GrossPay and PmtDate are set as text; the asserts below read them back as 1000.5
                ' and as a real date.
                P1.InitNew() : P1.PmtDate = "2024-04-26" : P1.GrossPay = "1000.50"
                P2.InitNew() : P2.PmtDate = "2024-05-31" : P2.GrossPay = "1200"
                DC.SaveEmployment(P1, PR.ID, E.ID)
                DC.SaveEmployment(P2, PR.ID, E.ID)
                ' IDs rise in the order the payments were saved.
                Assert.True(P2.ID > P1.ID AndAlso P1.ID > 0)
                Assert.Equal("AB123456C", DC.GetEmployee(PR.ID, E.ID).NINO)
                Dim R As Employment = DC.GetEmployment(PR.ID, E.ID, P1.ID)
                Assert.Equal(E.ID, R.EmpID)
                Assert.Equal(1000.5D, CDec(R.GrossPay))
                Assert.Equal(#4/26/2024#, CDate(R.PmtDate))

                ' AddSubToPR returns the submission record's ID.
                Dim S As Integer = DC.AddSubToPR(PR.ID, "FPS", "C:\Data\FPS\fps1.xml", "C:\Data\FPS\rec1.xml")
                Assert.True(S > 0)
                ' The same file filed again finds its record.
                Assert.Equal(S, DC.AddSubToPR(PR.ID, "FPS", "C:\Data\FPS\fps1.xml", "C:\Data\FPS\rec1.xml"))
                ' A different file gets a new record with the next ID, S + 1, and an empty receipt
                ' path is accepted.
                Assert.Equal(S + 1, DC.AddSubToPR(PR.ID, "FPS", "C:\Data\FPS\fps2.xml", ""))
            End Sub)
    End Sub

    <Fact>
    Public Sub PaymentQueriesTakeEveryGroupOfPaymentsAndTheP11ItsTaxYear()
        Dim Db As String = PayrollDb.Upgraded()
        Dim DC As New AlveNia.DataConnection(Db, "secret")
        ' PR and E are declared outside the lambdas so their IDs carry across both Within blocks
        ' and the direct inserts between them.
        Dim PR As New Payroll, E As New Employee
        PayrollDb.Within(
            Sub()
                PR.InitNew(False)
                PR.payrollName = "Acme Ltd" : PR.HMRCOfficeNo = "123" : PR.HMRCOfficeRef = "AB456"
                DC.SavePayroll(PR)
                E.InitNew()
                E.Sur = "Smith" : E.NINO = "AB123456C"
                DC.SaveEmployee(E, PR.ID)
            End Sub)
        ' Two payments sent on FPS in two tax years, not refunded (the flag empty, then zero), and one not yet sent.
        For Each P As String In {"'2024-05-31', 1, NULL", "'2025-05-30', 1, 0", "'2025-06-30', 0, NULL"}
            ' The raw insert sets FPSSubmitted and Refunded directly, including NULL, which
            ' DataConnection's save methods would not be used for here.
            PayrollDb.Exec(Db, "INSERT INTO payments(employeeID, PmtDate, FPSSubmitted, Refunded, TaxablePay) VALUES(" & E.ID & ", " & P & ", 100)")
        Next
        PayrollDb.Within(
            Sub()
                ' 2025-05-30 is the newest sent payment. The later 2025-06-30 payment is unsent,
                ' so it is not taken as the last payment date.
                Assert.Equal(#5/30/2025#, CDate(DC.GetRunPayrollData(PR.ID).Single().LastPaymentDate))
                Dim P11 As P11Employment() = DC.GetP11Employments(PR.ID, E.ID, #4/6/2025#, #4/5/2026#)
                ' The P11 range covers the 2025-26 tax year only. It returns both 2025 payments,
                ' sent or not, in date order, and leaves out the 2024 one.
                Assert.Equal({#5/30/2025#, #6/30/2025#}, P11.Select(Function(P) CDate(P.PmtDate)).ToArray())
                ' NoOfPayments counts all three payments, whatever their year or sent flag.
                Assert.Equal(3L, DC.NoOfPayments(PR.ID))
            End Sub)
    End Sub

    <Fact>
    Public Sub FailedP60SavesAreReportedAsFailed()
        Dim Db As String = PayrollDb.Upgraded()
        ' Without the p60s table every P60 save below fails.
        PayrollDb.Exec(Db, "DROP TABLE p60s")
        Dim DC As New AlveNia.DataConnection(Db, "secret")
        Dim R As New P60Rec With {.EmployeeID = "1", .NINO = "AB123456C"}
        Dim IDV As String = ""
        ' Messages runs the calls on this thread and counts each message box it closes, so three
        ' boxes means each failing call reported once.
        Dim Shown As Integer = PayrollDb.Messages(
            Sub()
                Assert.False(DC.CreateP60Recs(1, #4/5/2025#, {R}))
                Assert.False(DC.CreateP60Recs(1, #4/5/2025#, {R}, IDV))
                ' SaveNewP60Rec also reports its failure by returning False.
                Assert.False(DC.SaveNewP60Rec(R, CLng(IDV)))
            End Sub)
        Assert.Equal(3, Shown)
    End Sub

End Class
