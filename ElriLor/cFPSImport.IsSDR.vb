' Returns False for a PDETS record with an empty start date, a seconded case or a paid
' occupational pension, and True otherwise.
Imports DorveTor
Imports VELROLIXBase.Logging
Imports VELROLIXSubmissions
Imports VELROLIXXmlViewer
Imports HmrcRtiXml

Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport

    Public Function IsSDR(P As PDETS) As Boolean
        Dim RetVal As Boolean = True

        If P.EtStrStartDate = "" Then

            RetVal = False
        ElseIf (Validation.IsSeconded(P.EtStrSecondedStayOver6Months, P.EtStrSecondedStayLessThan6Months, P.EtStrSecondedInOutUK)) Then
            RetVal = False
        ElseIf (P.EtStrOccPensionAmount <> "" And P.EtOccPenInd <> "" And CDecS(P.EtStrOccPensionAmount) > 0) Then

            RetVal = False
        Else
            RetVal = True
        End If
        Return RetVal
    End Function

End Class
