Partial Public Class CNICalcs

    ''' <summary>
    ''' Student loan deduction for one payment: the plan's rate on the earnings above the plan's
    ''' threshold for the periods paid, rounded down to the whole pound. The annual threshold is
    ''' shared out as NI thresholds are (Weekly 1/52, Monthly 1/12, ...), cut to the penny, times
    ''' the periods covered. A blank plan type counts as plan 1.
    ''' </summary>
    Public Function SLCalcs(ByVal Dt As Date, ByVal SLEarnings As Decimal, ByVal strFrequency As String, ByVal PC As Integer, ByVal PlanType As String) As Decimal
        Dim Periods As Int16, Divisor As Int16
        Dim Plan As Integer = CInt(Val(PlanType))
        If Plan = 0 Then Plan = 1
        Dim SL As Xml.XmlElement = oRts.GetNode("StudentLoan", Dt, "[@Plan='" & Plan & "']")
        If SL Is Nothing Then Call Constants_Renamed.NoXMLErr(Srcs.SL)

        GetPeriodsAndDivisor(strFrequency, Periods, Divisor)
        Dim Threshold As Decimal = Int(oRts.GetValue(SL, "Threshold") / Divisor * 100) / 100 * Periods * IIf(PC > 0, PC, 1)
        If SLEarnings <= Threshold Then Return 0
        Return Int((SLEarnings - Threshold) * oRts.GetValue(SL, "Rate") / 100)
    End Function

End Class
