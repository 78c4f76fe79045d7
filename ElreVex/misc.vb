''' <summary>
''' Holds a helper that rewrites a date-like string into year-month-day order, using a format
''' pattern to find each part.
''' </summary>
Module misc

    Public Function GenDateString(S As String, F As String) As String

        ' Blank or whitespace-only input comes back unchanged.
        If Trim(S) <> "" Then

            ' Each part is taken from S at the position where its token first appears in F,
            ' matched case-insensitively; for example F "ddmm" with S "0412" gives "YYYY-12-04".
            Dim YYYY As Integer = InStr(F, "yyyy", CompareMethod.Text)
            Dim Y As String = ""
            If YYYY > 0 Then
                Y = Mid(S, YYYY, 4)
            End If
            ' A missing token or non-digit text leaves the placeholder in that part's place.
            If Not Y Like "[0-9][0-9][0-9][0-9]" Then
                Y = "YYYY"
            End If

            Dim MM As Integer = InStr(F, "mm", CompareMethod.Text)
            Dim M As String = ""
            If MM > 0 Then
                M = Mid(S, MM, 2)
            End If
            If Not M Like "[0-9][0-9]" Then
                M = "MM"
            End If

            Dim DD As Integer = InStr(F, "dd", CompareMethod.Text)
            Dim D As String = ""
            If DD > 0 Then
                D = Mid(S, DD, 2)
            End If
            If Not D Like "[0-9][0-9]" Then
                D = "DD"
            End If

            GenDateString = Y & "-" & M & "-" & D
        Else
            GenDateString = S
        End If
    End Function

End Module
