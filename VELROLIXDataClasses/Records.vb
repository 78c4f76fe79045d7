''' <summary>
''' The employer's NEST login for one NEST employer reference, as the lookup of stored NEST employers
''' holds it (keyed on the upper-cased reference). UserID and UserPass are the stored, encrypted text.
''' </summary>
Public Class NestEmpRef

    Public ID As Long
    Public EmployerRef, UserID, UserPass, OrganisationName As String

    Public Sub New(ByVal ID As Long, ByVal EmployerRef As String, ByVal UserID As String, ByVal UserPass As String, ByVal OrganisationName As String)
        Me.ID = ID
        Me.EmployerRef = EmployerRef
        Me.UserID = UserID
        Me.UserPass = UserPass
        Me.OrganisationName = OrganisationName
    End Sub

End Class

''' <summary>
''' A list or combo box entry that shows its text and carries a record ID.
''' </summary>
Public Class LstItem

    Public ID As Long
    Public Text As String

    Public Sub New(ByVal Text As String, ByVal ID As Long)
        Me.Text = Text
        Me.ID = ID
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function

End Class

''' <summary>
''' An employee's figures to date, recalculated from the payments. Values holds them in the order
''' AddValues takes them (gross pay, taxable pay and tax first); P45Pay and P45Tax the previous
''' employment's pay and tax when they count in the same tax year.
''' </summary>
Public Class FiguresTodDate

    Public Values() As String
    Public P45Pay As String = ""
    Public P45Tax As String = ""

    Public Sub AddValues(ByVal ParamArray V() As String)
        Values = V
    End Sub

    Public Sub AddP45Vals(ByVal Pay As String, ByVal Tax As String)
        P45Pay = Pay
        P45Tax = Tax
    End Sub

End Class

''' <summary>
''' A company car made available to an employee, to be reported on the FPS, every value as text.
''' </summary>
Public Class PayrolledCar

    Public ID, Make, CO2, Fuel, Amendment, Price, AvailFrom, AvailTo, CashEquiv As String
    Public FreeFuelProvided, FreeFuelCashEquiv, FreeFuelWithdrawn, Date1stReg, ZeroEmissionsMiles As String

End Class

' The statutory payment, NI and rate records below are passed between the database layer and its
' callers by type only; no caller reads or sets a member of them.
Public Class SMPRec
End Class
Public Class OSPPRec
End Class
Public Class ASPPRec
End Class
Public Class SAPRec
End Class
Public Class SchedRec
End Class
Public Class StatPaytsAmt
End Class
Public Class NITotal
End Class
Public Class UpdateRate
End Class
Public Class EtNIliab
End Class
Public Class currPerNICalcs
End Class
Public Class currPerStudLoans
End Class
Public Class currPerDEACalcs
End Class
