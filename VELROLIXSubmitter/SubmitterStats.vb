''' <summary>
''' What one submitted file holds, for the usage statistics: tax office number and reference, the
''' record count and the count per pay frequency (W1, W2, W4, M1, M3, M6, MA, IO, IR).
''' </summary>
Public Class SubmitterStats
    Public TON As String, TOR As String, ErrMsg As String = ""
    Public RC, W1C, W2C, W4C, M1C, M3C, M6C, MAC, IOC, IRC As Long

    Public Sub New(ByVal OffRef As String, ByVal OffNo As String)
        TOR = OffRef
        TON = OffNo
    End Sub

    Public Sub Inc(ByVal PayFreq As String)
        RC += 1
        Select Case UCase(Trim(PayFreq))
            Case "W1" : W1C += 1
            Case "W2" : W2C += 1
            Case "W4" : W4C += 1
            Case "M1" : M1C += 1
            Case "M3" : M3C += 1
            Case "M6" : M6C += 1
            Case "MA" : MAC += 1
            Case "IO" : IOC += 1
            Case "IR" : IRC += 1
        End Select
    End Sub
End Class
