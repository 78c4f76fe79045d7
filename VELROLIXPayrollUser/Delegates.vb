''' <summary>
''' The call-backs the Payrolls form makes into the program that opens it.
''' </summary>
Public Class Delegates
    ''' <summary>Opens the program's payroll import; True when payrolls were imported and the list needs reloading.</summary>
    Public Delegate Function ImportPayrolls() As Boolean
End Class
