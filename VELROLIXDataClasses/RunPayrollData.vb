''' <summary>
''' One employee's line of the run-payroll export: the regular pay, or the first unsubmitted payment
''' when there is one (Created is then True and PaymentID names it).
''' </summary>
Public Class RunPayrollData

    Public EmployeeID As Integer
    Public Name, NINO, WorksNo, LeavingDate, GrossAmount, PayPeriodRef, Taxable, NonTaxable As String
    Public TaxDeducted, EmployeeNI, NetPayment As String
    Public Created As Boolean
    Public PaymentID, LastPaymentDate As String

End Class
