''' <summary>The call-backs the programs hand the response requests and the submission history.</summary>
Public Module CallBacks
    Public Delegate Sub MoveReceipt(ByVal Typ As String)
    Public Delegate Function NextFileName(ByVal Typ As String, ByVal PN As String, ByRef FN As String) As String
    Public Delegate Sub ClearSubmitted(ByVal RecID As String)
    Public Delegate Sub PopulatePRCB(ByRef cb As ComboBox, ByRef AutoSel As Boolean)
    Public Delegate Sub LoadPRDataForDPS(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef tr As String, ByRef HWM As Integer, ByRef Typ As String)
End Module
