Imports VELROLIXDataClasses
Imports Xunit

Public Class DataConnectionTests

    <Fact>
    Public Sub SavesAndReadsBackPayrollEmployeePaymentAndSubmission()
        Dim DC As New AlveNia.DataConnection(PayrollDb.Upgraded(), "secret")
        PayrollDb.Within(
            Sub()
                Dim PR As New Payroll
                PR.InitNew(False)
                PR.payrollName = "Acme Ltd" : PR.HMRCOfficeNo = "123" : PR.HMRCOfficeRef = "AB456" : PR.TaxRef = "123PA00045678"
                DC.SavePayroll(PR)
                Assert.True(PR.ID > 0)
                Dim PR2 As Payroll = DC.GetPayroll(PR.ID)
                Assert.Equal("Acme Ltd", PR2.payrollName)
                Assert.Equal("123PA00045678", PR2.TaxRef)

                Dim E As New Employee
                E.InitNew()
                E.Sur = "Smith" : E.NINO = "AB123456C" : E.StartDate = "2024-04-06"
                DC.SaveEmployee(E, PR.ID)
                Dim P1 As New Employment, P2 As New Employment
                P1.InitNew() : P1.PmtDate = "2024-04-26" : P1.GrossPay = "1000.50"
                P2.InitNew() : P2.PmtDate = "2024-05-31" : P2.GrossPay = "1200"
                DC.SaveEmployment(P1, PR.ID, E.ID)
                DC.SaveEmployment(P2, PR.ID, E.ID)
                Assert.True(P2.ID > P1.ID AndAlso P1.ID > 0)
                Assert.Equal("AB123456C", DC.GetEmployee(PR.ID, E.ID).NINO)
                Dim R As Employment = DC.GetEmployment(PR.ID, E.ID, P1.ID)
                Assert.Equal(E.ID, R.EmpID)
                Assert.Equal(1000.5D, CDec(R.GrossPay))
                Assert.Equal(#4/26/2024#, CDate(R.PmtDate))

                Dim S As Integer = DC.AddSubToPR(PR.ID, "FPS", "C:\Data\FPS\fps1.xml", "C:\Data\FPS\rec1.xml")
                Assert.True(S > 0)
                ' The same file filed again finds its record.
                Assert.Equal(S, DC.AddSubToPR(PR.ID, "FPS", "C:\Data\FPS\fps1.xml", "C:\Data\FPS\rec1.xml"))
                Assert.Equal(S + 1, DC.AddSubToPR(PR.ID, "FPS", "C:\Data\FPS\fps2.xml", ""))
            End Sub)
    End Sub

End Class
