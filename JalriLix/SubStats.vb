''' <summary>
''' One tax office's figures for the submission test (SubmitStats.PeformTest).
''' </summary>
Public Structure SubStats
    Public OffNo As String
    Public OffRef As String
    Public Recs As String
    Public ErrMsg As String
    Public Headers As String
End Structure
