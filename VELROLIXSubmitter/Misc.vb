''' <summary>The call-backs a submission makes, and the product details the importers hand on.</summary>
Public Class Misc
    Public Delegate Function SubmitStatistics(ByVal DataAcc As VELROLIXSubmissions.cDataAccess, ByRef Typ As String, ByRef Success As Boolean, ByVal SurFix As String, ByVal CorrID As String, ByVal Status As String, ByVal Stats As SubmitterStats) As Boolean
    Public Delegate Sub MoveReceipt(ByVal Typ As String)
    Public Delegate Function UpdateSubmitStatistics(ByVal CorrID As String, ByVal Status As String, ByVal ErrMsg As String) As Boolean
    Public Delegate Sub SetSubmitted(ByVal CorrID As String, ByVal ID As String)
    Public Delegate Sub ClearSubmitted(ByVal CorrID As String, ByVal ID As String)
    Public Delegate Sub SetSubmittedPR(ByVal CorrID As String, ByVal ID As String, ByVal PAYERef As String)
    Public Delegate Sub ClearSubmittedPR(ByVal CorrID As String, ByVal ID As String, ByVal PAYERef As String)

    ''' <summary>The product name and version the importers hand on.</summary>
    Public Class Properties
        Public Shared Property PRODNM As String = ""
        Public Shared Property PRODVER As String = ""
    End Class
End Class
