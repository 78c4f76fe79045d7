''' <summary>
''' One employee's P60 end of year certificate, every figure as text. Week1 and Month1 hold "True" or
''' "" for a non-cumulative tax code.
''' </summary>
Public Class P60Rec

    Public EmployeeID, NINO, ForenamesOrInitials, Surname, PayID, Line1, Line2, Line3, Line4 As String
    Public UKPostcode, ForeignCountry, PayinPrevEmployment, TaxInPrevEmployment, PayInThisEmployment As String
    Public TaxinThisEmployment, TotalPayForYear, TotalTaxForYear, FinalTaxCode, Week1, Month1 As String
    Public StudentLoanDeductions, SSPYTD, SMPYTD, OSPPYTD, SAPYTD, ASPPYTD As String

End Class
