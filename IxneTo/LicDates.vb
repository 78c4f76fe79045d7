''' <summary>
''' The next-test date packed into the full licence number, and the number conversion the key
''' check uses.
''' </summary>
Module LicDates

    Private Const PackChars As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

    ''' <summary>
    ''' Packs a date (yyyy-MM-dd) keyed by the PIN into six characters: the yyyyMMdd number plus the
    ''' PIN's number, in base 36.
    ''' </summary>
    Public Function PackDate(ByVal Pin As String, ByVal Dt As String) As String
        Dim N As Long = clngS(Format(CDate(Dt), "yyyyMMdd")) + clngS(Pin)
        Dim R As String = ""
        For A As Integer = 1 To 6
            R = Mid(PackChars, (N Mod 36) + 1, 1) & R
            N \= 36
        Next A
        Return R
    End Function

    ''' <summary>
    ''' The date PackDate packed with the same PIN. Text that is not such a date gives
    ''' Date.MinValue, a test date that has passed, so the online test is due.
    ''' </summary>
    Public Function UnPackDate(ByVal Pin As String, ByVal Packed As String) As Date
        Dim N As Long = 0
        Dim R As Date
        If Len(Packed) <> 6 Then Return Date.MinValue
        For Each C As Char In UCase(Packed)
            If InStr(PackChars, C) = 0 Then Return Date.MinValue
            N = N * 36 + InStr(PackChars, C) - 1
        Next
        If Date.TryParseExact(CStr(N - clngS(Pin)), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, R) Then Return R
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' A value that cannot be converted to a number counts as 0.
    ''' </summary>
    Public Function clngS(ByVal S As Object) As Long
        Try
            clngS = CLng(S)
        Catch ex As Exception
            clngS = 0
        End Try
    End Function

End Module
