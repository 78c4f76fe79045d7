Imports System.Text.RegularExpressions

''' <summary>Checks the importers share for company car and late-reporting fields.</summary>
Public Module Misc

    ''' <summary>
    ''' Fills in the car number of a message about car fields. Car 1's headings carry no number,
    ''' so for car 1 " {0}" is dropped: "[CO2 emissions {0}]" gives "[CO2 emissions]" for car 1
    ''' and "[CO2 emissions 2]" for car 2.
    ''' </summary>
    Public Function PrepCarBenMsg(M As String, CNo As Integer) As String
        Return M.Replace(" {0}", If(CNo > 1, " " & CNo, ""))
    End Function

    ''' <summary>Required: "X" (no CO2 figure) or a whole number of grams from 0 to 999.</summary>
    Public Function ValidCO2(S As String) As Boolean
        S = Trim(S)
        Return UCase(S) = "X" OrElse (Regex.IsMatch(S, "^[0-9]{1,3}$"))
    End Function

    ''' <summary>May be blank, or a whole number of miles from 0 to 9999.</summary>
    Public Function Valid0EmissMil(S As String) As Boolean
        S = Trim(S)
        Return S = "" OrElse Regex.IsMatch(S, "^[0-9]{1,4}$")
    End Function

    ''' <summary>Required: "D" (diesel) or "A" (any other), and from 2019-20 also "F".</summary>
    Public Function ValidFuel(TaxYearEnd As Integer, S As String) As Boolean
        Select Case UCase(Trim(S))
            Case "D", "A" : Return True
            Case "F" : Return TaxYearEnd >= 2020
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' An amount between Min and Max; Req says whether a blank is refused, and Pence whether
    ''' up to two decimal places are allowed rather than whole pounds only.
    ''' </summary>
    Public Function ValidCarAmount(S As String, Req As Boolean, Pence As Boolean, Min As Decimal, Max As Decimal) As Boolean
        S = Trim(S)
        If S = "" Then Return Not Req
        If Not Regex.IsMatch(S, If(Pence, "^-?[0-9]+(\.[0-9]{1,2})?$", "^-?[0-9]+$")) Then Return False
        Dim V As Decimal = CDec(Val(S))
        Return V >= Min AndAlso V <= Max
    End Function

    ''' <summary>
    ''' D lies in the tax year ending 5 April TaxYearEnd (6 April of the year before to 5 April)
    ''' and, when NotBefore is given, is not before it.
    ''' </summary>
    Public Function ValidateDateInTaxYear(D As Date, TaxYearEnd As Integer, Optional NotBefore As Date = Nothing) As Boolean
        If D.Date < New Date(TaxYearEnd - 1, 4, 6) OrElse D.Date > New Date(TaxYearEnd, 4, 5) Then Return False
        Return NotBefore = Nothing OrElse D.Date >= NotBefore.Date
    End Function

    ''' <summary>True for a date before today, one that is late to report now; False for blank text or text that is no date.</summary>
    Public Function IsBefore(S As String) As Boolean
        Return IsDate(S) AndAlso CDate(S).Date < Now.Date
    End Function

    ''' <summary>True when PRIDs is Nothing (all payrolls) or holds PRID.</summary>
    Public Function IsSelectedPR(PRIDs() As String, PRID As String) As Boolean
        Return PRIDs Is Nothing OrElse Array.IndexOf(PRIDs, PRID) >= 0
    End Function

End Module
