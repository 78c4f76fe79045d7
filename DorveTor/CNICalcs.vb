' Splits a pay figure into earnings bands (LEL, PT, ST, UEL, UAP for the oldest rules, and FUST
' from the 2022 rules) and prices each band with percentage rates read from a CNIRates object
' loaded from an XML rates file. The public entry points choose a dated variant by pay date.
' NICalcs handles a single pay figure, NICalcsPostDeferment re-prices band amounts already worked
' out, and NICalcsDirectorSecondaryCategory handles cumulative director pay. InitXML must run
' first, because every calculation reads oRts. Each variant copies ProRata and TW2 into oRts
' before asking it for thresholds and rates. Band amounts and contributions are returned through
' ByRef arguments, not return values.
#Region "Imports statements"

Imports DorveTor.Constants_Renamed
Imports System.Math
Imports System.Convert

#End Region

''' <summary>
''' Keeps no results between calls; the only state is the rates object, its path and the two
''' settings passed on to it.
''' </summary>
Public Class CNICalcs
#Region "Private variables"

    ''' <summary>
    ''' Path last given to InitXML; it is used only for the LoadData call there.
    ''' </summary>
    Private XMLPath As String
    ''' <summary>
    ''' Rates source for every calculation; it is Nothing until InitXML runs, so a calculation made
    ''' before that fails with a NullReferenceException.
    ''' </summary>
    Private oRts As CNIRates

#End Region
#Region "Class properties"
    ''' <summary>
    ''' Copied into oRts.ProRata at the start of every calculation, so a change takes effect on the
    ''' next call.
    ''' </summary>
    Public ProRata As Boolean
    ''' <summary>
    ''' Copied into oRts.TW2 alongside ProRata before each calculation; this class does not read it
    ''' otherwise.
    ''' </summary>
    Public TW2 As Int16
#End Region
#Region "Private methods"

    ''' <summary>
    ''' Counts completed seven-day blocks since the 6 April start of the tax year and adds one: 6
    ''' April gives 0 days and week 1, 13 April gives 7 days and week 2, and the following 5 April
    ''' (364 or 365 days) gives week 53.
    ''' </summary>
    Private Function GetTaxWeek(ByVal dtTaxDate As Date) As Int16

        Dim T As Int16, S As Int16
        Dim dtTaxYearStart As Date
        dtTaxYearStart = GetTaxYearStartDate(dtTaxDate)
        S = DateDiff(DateInterval.Day, dtTaxYearStart, dtTaxDate)
        T = Int(S / 7) + 1
        Return T

    End Function

    Private Function GetTaxMonth(ByVal dtTaxDate As Date) As Int16

        Dim iMonth As Int16, iDay As Int16

        ' Tax month 1 runs from 6 April to 5 May: 5 May gives 5 - 4 = 1, 6 May gives 5 - 3 = 2,
        ' and 3 January gives 1 + 8 = 9.
        iMonth = Month(dtTaxDate)
        iDay = Day(dtTaxDate)
        ' Days 1 to 5 still belong to the previous tax month, hence the offset of 4 instead of 3
        ' and the wrap at May instead of April; 1 to 5 April give 4 + 8 = 12.
        If iDay < 6 Then
            If iMonth < 5 Then
                GetTaxMonth = iMonth + 8
            Else
                GetTaxMonth = iMonth - 4
            End If
        Else
            If iMonth < 4 Then
                GetTaxMonth = iMonth + 9
            Else
                GetTaxMonth = iMonth - 3
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns 6 April of the date's own year, or of the year before when the date falls earlier; 1
    ''' March gives the previous year's 6 April, while 6 April gives itself.
    ''' </summary>
    Private Function GetTaxYearStartDate(ByVal dtTaxDate As Date) As Date

        Dim dtTaxYearStart As Date

        dtTaxYearStart = DateSerial(Year(dtTaxDate), 4, 6)
        If dtTaxYearStart > dtTaxDate Then
            dtTaxYearStart = DateAdd(DateInterval.Year, -1, dtTaxYearStart)
        End If
        Return dtTaxYearStart

    End Function

    ''' <summary>
    ''' Ceiling to a whole unit for any value with a fraction: 12.3 + 0.5 = 12.8 rounds to 13, and
    ''' 12.5 + 0.5 = 13.0 stays 13. Whole values skip the addition because 12 + 0.5 would hit
    ''' Math.Round's default round-to-even rule and come back as 12.
    ''' </summary>
    Private Function RoundUp(ByRef x As Decimal) As Decimal

        If x = Math.Round(x, 0) Then
            RoundUp = x
        Else
            RoundUp = Math.Round(x + 0.5, 0)
        End If

    End Function

    ''Revise rounding function for percentage rates August 2005

    Private Function NIroundP5(ByRef x As Decimal) As Decimal

        ' Rounds to pence, going up when the fraction of a penny is half or more: 12.345 gives y
        ' 1234.5, w 1234 and z 0.5, so 12.35, while 12.344 gives 12.34. Int floors, so -0.014
        ' gives w -2 and z 0.6, and rounds to -0.01.
        Dim y As Decimal
        Dim z As Decimal
        Dim w As Integer
        y = x * 100
        w = Int(y)
        z = y - w
        If z >= 0.5 Then w = w + 1
        NIroundP5 = w / 100

    End Function
    ''' <summary>
    ''' Same half-up rule as NIroundP5 but to whole pounds. The 2022 variants use it for
    ''' single-period thresholds: 1430 / 52 = 27.5 becomes 28, where NIroundPounds would give 27.
    ''' </summary>
    Public Function NIroundPoundsP5(ByRef x As Decimal) As Decimal

        Dim y As Decimal
        Dim z As Decimal
        Dim w As Integer
        y = x
        w = Int(y)
        z = y - w
        If z >= 0.5 Then w = w + 1
        NIroundPoundsP5 = w

    End Function

    ''' <summary>
    ''' Rounds to pence, but goes up only when the fraction of a penny is 0.6 or more: 12.345 and
    ''' 12.3459 give 12.34, and 12.346 gives 12.35. Every contribution term uses it except two
    ''' employer terms in NICalcsPostDeferment2022.
    ''' </summary>
    Private Function NIround(ByRef x As Decimal) As Decimal

        Dim y As Decimal
        Dim z As Decimal
        Dim w As Integer
        y = x * 100
        w = Int(y)
        z = y - w
        If z >= 0.6 Then w = w + 1
        NIround = w / 100

    End Function
    ''' <summary>
    ''' Whole-pound form of NIround, used by the 2016 and 2020 variants for thresholds when Periods
    ''' is 1: 27.5 gives 27 and 27.6 gives 28.
    ''' </summary>
    Public Function NIroundPounds(ByRef x As Decimal) As Decimal

        Dim y As Decimal
        Dim z As Decimal
        Dim w As Integer
        y = x
        w = Int(y)
        z = y - w
        If z >= 0.6 Then w = w + 1
        NIroundPounds = w

    End Function
    ''' <summary>
    ''' Fetches all ten rates for the date and letter in one go. Only the eme rates receive IsDir,
    ''' and every caller except the two 2022 variants passes False. The rates are percentages, so
    ''' callers divide by 100 when applying them.
    ''' </summary>
    Private Sub SetBands(ByRef Dt As Date, ByVal NILetter As String, ByRef emeBandB As Decimal, ByRef emeBandC As Decimal, ByRef emeBandD As Decimal, _
    ByRef emeBandE As Decimal, ByRef emeBandF As Decimal, ByRef emrBandB As Decimal, ByRef emrBandC As Decimal, ByRef emrBandD As Decimal,
     ByRef emrBandE As Decimal, ByRef emrBandF As Decimal, ByVal IsDir As Boolean)

        emeBandB = oRts.emeBandB(Dt, NILetter, IsDir)
        emeBandC = oRts.emeBandC(Dt, NILetter, IsDir)
        emeBandD = oRts.emeBandD(Dt, NILetter, IsDir)
        emeBandE = oRts.emeBandE(Dt, NILetter, IsDir)
        emeBandF = oRts.emeBandF(Dt, NILetter, IsDir)
        emrBandB = oRts.emrBandB(Dt, NILetter)
        emrBandC = oRts.emrBandC(Dt, NILetter)
        emrBandD = oRts.emrBandD(Dt, NILetter)
        emrBandE = oRts.emrBandE(Dt, NILetter)
        emrBandF = oRts.emrBandF(Dt, NILetter)

    End Sub
    ''' <summary>
    ''' A threshold from oRts is scaled to the pay period as threshold × Periods / Divisor: Four
    ''' Weekly gives × 4 / 52 and Three Monthly gives × 3 / 12. Callers then multiply Periods by the
    ''' period count.
    ''' </summary>
    Private Sub GetPeriodsAndDivisor(ByVal strFrequency As String, ByRef intPeriods As Int16, ByRef intDivisor As Int16)

        'any unknown frequency falls
        'over to the daily case of 1 and 365
        If strFrequency = "Weekly" Then
            intPeriods = 1
            intDivisor = 52
        ElseIf strFrequency = "Two Weekly" Then
            intPeriods = 2
            intDivisor = 52
        ElseIf strFrequency = "Four Weekly" Then
            intPeriods = 4
            intDivisor = 52
        ElseIf strFrequency = "Monthly" Then
            intPeriods = 1
            intDivisor = 12
        ElseIf strFrequency = "Three Monthly" Then
            intPeriods = 3
            intDivisor = 12
        ElseIf strFrequency = "Six Monthly" Then
            intPeriods = 6
            intDivisor = 12
        ElseIf strFrequency = "Annually" Then
            intPeriods = 1
            intDivisor = 1
        Else
            intPeriods = 1
            intDivisor = 365
        End If

    End Sub

    ''' <summary>
    ''' Chooses the band rules by pay date. From the 2022 cut-off it uses the FUST variant, from the
    ''' 2020 cut-off the variant with ST below PT, and otherwise the variant with PT below ST. The
    ''' two earlier variants have no FUST bands, so those outputs are zeroed here.
    ''' </summary>
    Public Sub NICalcs(ByRef Dt As Date, ByVal curPay As Decimal, ByVal NILetter As String, ByVal strFrequency As String, ByRef LEL As Decimal, _
    ByRef LELtoST As Decimal, ByRef LELtoPT As Decimal, ByRef PTtoUEL As Decimal, ByRef curPTtoFUST As Decimal,
           ByRef curFUSTtoUEL As Decimal, ByRef OverUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal, ByRef PC As Int16, ByVal IsDirCum As Boolean)


        If Dt >= #4/6/2022# Then
            NICalcs2022(Dt, curPay, NILetter, strFrequency, LEL, LELtoST, LELtoPT, PTtoUEL, curPTtoFUST, curFUSTtoUEL, OverUEL, EmrConts, EmeConts, PC, IsDirCum)
        ElseIf Dt >= #4/6/2020# Then
            curPTtoFUST = 0
            curFUSTtoUEL = 0
            NICalcs2020(Dt, curPay, NILetter, strFrequency, LEL, LELtoST, LELtoPT, PTtoUEL, OverUEL, EmrConts, EmeConts, PC)
        Else
            curPTtoFUST = 0
            curFUSTtoUEL = 0
            ' NICalcs2016 names these slots differently: LELtoST receives its PT-to-ST amount, and
            ' PTtoUEL receives its ST-to-UEL amount.
            NICalcs2016(Dt, curPay, NILetter, strFrequency, LEL, LELtoST, LELtoPT, PTtoUEL, OverUEL, EmrConts, EmeConts, PC)
        End If

    End Sub

    ''' <summary>
    ''' Band order here is LEL, PT, ST, UEL. Each "above" figure is pay minus a scaled threshold,
    ''' clamped at zero, and each band is the difference between two neighbouring "above" figures.
    ''' EE pays rate C on PT to ST, D on ST to UEL and E above UEL; ER pays D on ST to UEL and E
    ''' above UEL. Each term is rounded to pence on its own before adding.
    ''' </summary>
    Private Sub NICalcs2016(ByRef Dt As Date, ByVal curPay As Decimal, ByVal NILetter As String, ByVal strFrequency As String, ByRef LEL As Decimal, _
    ByRef PTtoST As Decimal, ByRef LELtoPT As Decimal, ByRef STtoUEL As Decimal, ByRef OverUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal, Optional ByRef PC As Int16 = Nothing)

        Dim Periods As Int16, Divisor As Int16, LowerPayMark As Decimal
        Dim curAboveLEL As Decimal, curAbovePT As Decimal, curAboveST As Decimal, curAboveUEL As Decimal
        Dim curLELtoPT As Decimal, curPTtoST As Decimal, curLELtoST As Decimal, curSTtoUEL As Decimal, curOverUEL As Decimal
        Dim curEmrConts As Decimal, curEmeConts As Decimal, curTotConts As Decimal
        Dim emeBandB As Decimal, emeBandC As Decimal, emeBandD As Decimal, emeBandE As Decimal, emeBandF As Decimal
        Dim emrBandB As Decimal, emrBandC As Decimal, emrBandD As Decimal, emrBandE As Decimal, emrBandF As Decimal

        Dim DefPC As Int16, NoXMLErr As Srcs

        ' Missing rates for the date are reported through NoXMLErr with Srcs.NI. This method does
        ' not return early, so the calculation carries on with whatever oRts returns.
        If oRts.HasNIRates(Dt) = 0 Then
            NoXMLErr = Srcs.NI
            Call Constants_Renamed.NoXMLErr(NoXMLErr)
        End If
        ' A PC of zero or less, including the omitted default, counts as one period. For example,
        ' Weekly with PC 3 gives Periods 3 and Divisor 52, so thresholds are scaled to three
        ' weeks.
        DefPC = IIf(PC > 0, PC, 1)
        oRts.ProRata = ProRata      '' Pass this back to the rates
        oRts.TW2 = TW2
        'get the cumulative periods and cumulative divisor
        GetPeriodsAndDivisor(strFrequency, Periods, Divisor)
        'get the cumulative periods
        Periods = Periods * DefPC

        ' IsDir is False here, so the eme rates are looked up without the director flag.
        SetBands(Dt, NILetter, emeBandB, emeBandC, emeBandD, emeBandE, emeBandF, emrBandB, emrBandC, emrBandD, emrBandE, emrBandF, False)

        'find earnings at the bottom of the band that represents the lower
        'earnings limit.
        LowerPayMark = RoundUp(oRts.BandLEL(Dt) * Periods / Divisor)
        ' The LEL mark is always rounded up, whatever the period count: 6240 / 52 = 120 exactly
        ' stays 120, and 6250 / 52 ≈ 120.19 becomes 121.
        curAboveLEL = curPay - LowerPayMark
        ' Pay below the mark leaves every band and both contributions at zero and reports LEL as
        ' 0. Pay exactly on the mark passes this test but then gives a zero LEL-to-PT band below.
        If curAboveLEL < 0 Then
            '' earnings are below the LEL
            curAboveLEL = 0
            LowerPayMark = 0
        Else
            ' earnings above the primary threshold
            If Periods > 1 Then
                ' With more than one period the threshold is rounded up; with one period
                ' NIroundPounds applies its 0.6 cut-off. A scaled value of 155.55 therefore
                ' becomes 156 here but 155 in the branch below.
                curAbovePT = curPay - RoundUp(oRts.BandPT(Dt, False) * Periods / Divisor)
            Else
                curAbovePT = curPay - NIroundPounds(oRts.BandPT(Dt, False) * Periods / Divisor)
            End If
            If curAbovePT < 0 Then
                curAbovePT = 0
            End If
            ' With pay between the LEL mark and PT, curAbovePT is 0 and this band is all of
            ' curAboveLEL. It is 0 when, for example, pay sits exactly on the mark, and then both
            ' contributions stay zero.
            curLELtoPT = curAboveLEL - curAbovePT
            If curLELtoPT = 0 Then
                curLELtoST = 0
            Else
                ' earnings above the secondary threshold
                If Periods > 1 Then
                    curAboveST = curPay - RoundUp(oRts.BandST(Dt) * Periods / Divisor)
                Else
                    curAboveST = curPay - NIroundPounds(oRts.BandST(Dt) * Periods / Divisor)
                End If
                If curAboveST < 0 Then
                    curAboveST = 0
                End If
                curPTtoST = curAbovePT - curAboveST
                If curPTtoST = 0 Then
                    curLELtoST = curLELtoPT
                Else
                    curLELtoST = curLELtoPT + curPTtoST
                End If
                ' earnings above the upper earnings limit
                If (Dt >= #4/6/2017# And strFrequency = "Weekly") Or (Dt >= #4/6/2018# And strFrequency = "Monthly") Then
                    '' BUG 3990
                    curAboveUEL = curPay - RoundUp(oRts.BandUEL(Dt) * Periods / Divisor)
                Else
                    ' The branch above rounds the UEL up for weekly and monthly pay from their
                    ' cut-off dates even when Periods is 1; every other case follows the same
                    ' Periods rule as PT and ST.
                    If Periods > 1 Then
                        curAboveUEL = curPay - RoundUp(oRts.BandUEL(Dt) * Periods / Divisor)
                    Else
                        curAboveUEL = curPay - NIroundPounds(oRts.BandUEL(Dt) * Periods / Divisor)
                    End If
                End If
                If curAboveUEL < 0 Then
                    curAboveUEL = 0
                End If
                ' Example with weekly pay 500, LEL mark 120, PT 160, ST 170 and UEL 900: above LEL
                ' is 380, above PT 340, LEL to PT 40, above ST 330, PT to ST 10, above UEL 0, and
                ' ST to UEL 330.
                curSTtoUEL = curAboveST - curAboveUEL
                ' Over-UEL is just the clamped excess, so pay at or under the UEL gives 0 and the
                ' E rates add nothing.
                curOverUEL = curAboveUEL
                ' Calculate EEs NICs
                curEmeConts = NIround(curPTtoST * emeBandC / 100) + _
                NIround(curSTtoUEL * emeBandD / 100) + _
                NIround(curOverUEL * emeBandE / 100)
                ' Calculate ERs NICs
                curEmrConts = NIround(curSTtoUEL * emrBandD / 100) + _
                NIround(curOverUEL * emrBandE / 100)
                curTotConts = curEmeConts + curEmrConts
            End If
        End If

        ' Outputs are written even when the calculation stopped early; locals that were never
        ' reached are still 0, so the caller gets zeros for those bands.
        LEL = LowerPayMark
        LELtoPT = curLELtoPT
        PTtoST = curPTtoST
        STtoUEL = curSTtoUEL
        OverUEL = curOverUEL
        EmrConts = curEmrConts
        EmeConts = curEmeConts

    End Sub

    ''' <summary>
    ''' Band order here is LEL, ST, PT, UEL, so ST is tested first and PT sits above it. EE pays
    ''' rate D on PT to UEL and E above UEL. ER pays D on everything from ST to UEL, summed as
    ''' ST-to-PT plus PT-to-UEL before rounding, and E above UEL.
    ''' </summary>
    Private Sub NICalcs2020(ByRef Dt As Date, ByVal curPay As Decimal, ByVal NILetter As String, ByVal strFrequency As String, ByRef LEL As Decimal, _
ByRef LELtoST As Decimal, ByRef LELtoPT As Decimal, ByRef PTtoUEL As Decimal, ByRef OverUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal, Optional ByRef PC As Int16 = Nothing)

        Dim Periods As Int16, Divisor As Int16, LowerPayMark As Decimal
        Dim curAboveLEL As Decimal, curAboveST As Decimal, curAbovePT As Decimal, curAboveUEL As Decimal
        Dim curLELtoST As Decimal, curSTtoPT As Decimal, curLELtoPT As Decimal, curPTtoUEL As Decimal, curOverUEL As Decimal
        Dim curEmrConts As Decimal, curEmeConts As Decimal, curTotConts As Decimal
        Dim emeBandB As Decimal, emeBandC As Decimal, emeBandD As Decimal, emeBandE As Decimal, emeBandF As Decimal
        Dim emrBandB As Decimal, emrBandC As Decimal, emrBandD As Decimal, emrBandE As Decimal, emrBandF As Decimal

        Dim DefPC As Int16, NoXMLErr As Srcs

        If oRts.HasNIRates(Dt) = 0 Then
            NoXMLErr = Srcs.NI
            Call Constants_Renamed.NoXMLErr(NoXMLErr)
        End If
        DefPC = IIf(PC > 0, PC, 1)
        oRts.ProRata = ProRata      '' Pass this back to the rates
        oRts.TW2 = TW2
        'get the cumulative periods and cumulative divisor
        GetPeriodsAndDivisor(strFrequency, Periods, Divisor)
        'get the cumulative periods
        Periods = Periods * DefPC

        SetBands(Dt, NILetter, emeBandB, emeBandC, emeBandD, emeBandE, emeBandF, emrBandB, emrBandC, emrBandD, emrBandE, emrBandF, False)

        'find earnings at the bottom of the band that represents the lower
        'earnings limit.
        LowerPayMark = RoundUp(oRts.BandLEL(Dt) * Periods / Divisor)
        curAboveLEL = curPay - LowerPayMark
        If curAboveLEL < 0 Then
            '' earnings are below the LEL
            curAboveLEL = 0
            LowerPayMark = 0
        Else
            ' earnings above the secondary threshold
            If Periods > 1 Then
                curAboveST = curPay - RoundUp(oRts.BandST(Dt) * Periods / Divisor)
            Else
                curAboveST = curPay - NIroundPounds(oRts.BandST(Dt) * Periods / Divisor)
            End If
            If curAboveST < 0 Then
                curAboveST = 0
            End If
            ' LEL to ST is 0 when, for example, pay sits exactly on the LEL mark. In that case PT
            ' and UEL are never tested and both contributions stay 0.
            curLELtoST = curAboveLEL - curAboveST
            If curLELtoST = 0 Then
                curLELtoPT = 0
            Else
                ' earnings above the primary threshold
                If Periods > 1 Then
                    curAbovePT = curPay - RoundUp(oRts.BandPT(Dt, False) * Periods / Divisor)
                Else
                    curAbovePT = curPay - NIroundPounds(oRts.BandPT(Dt, False) * Periods / Divisor)
                End If
                If curAbovePT < 0 Then
                    curAbovePT = 0
                End If
                curSTtoPT = curAboveST - curAbovePT
                If curSTtoPT = 0 Then
                    curLELtoPT = curLELtoST
                Else
                    ' Adding ST-to-PT back gives the full LEL-to-PT width. With LEL mark 120, ST
                    ' 170, PT 190 and pay 500: LEL to ST is 50, ST to PT 20, and LEL to PT 70.
                    curLELtoPT = curLELtoST + curSTtoPT
                End If
                ' earnings above the upper earnings limit
                If Periods > 1 Then
                    curAboveUEL = curPay - RoundUp(oRts.BandUEL(Dt) * Periods / Divisor)
                Else
                    curAboveUEL = curPay - NIroundPounds(oRts.BandUEL(Dt) * Periods / Divisor)
                End If
                If curAboveUEL < 0 Then
                    curAboveUEL = 0
                End If
                ' Continuing with UEL 900, PT to UEL is 310 and is the EE main-rate band, while ER
                ' rate D covers 20 + 310 = 330.
                curPTtoUEL = curAbovePT - curAboveUEL
                curOverUEL = curAboveUEL
                ' Calculate EEs NICs
                curEmeConts = NIround(curPTtoUEL * emeBandD / 100) + _
                NIround(curOverUEL * emeBandE / 100)
                ' Calculate ERs NICs
                curEmrConts = NIround((curSTtoPT + curPTtoUEL) * emrBandD / 100) + _
                NIround(curOverUEL * emrBandE / 100)
                curTotConts = curEmeConts + curEmrConts
            End If
        End If

        LEL = LowerPayMark
        LELtoST = curLELtoST
        LELtoPT = curLELtoPT
        PTtoUEL = curPTtoUEL
        OverUEL = curOverUEL
        EmrConts = curEmrConts
        EmeConts = curEmeConts

    End Sub

    ''' <summary>
    ''' Band order is LEL, ST, PT, FUST, UEL, and single-period thresholds are rounded half up by
    ''' NIroundPoundsP5 instead of NIroundPounds. IsDirCum reaches both the eme rate lookup and
    ''' BandPT. EE pays rate E on PT to UEL as one rounded term and F above UEL. ER pays D on ST to
    ''' FUST and E on FUST to UEL, added before one rounding, plus F above UEL.
    ''' </summary>
    Private Sub NICalcs2022(ByRef Dt As Date, ByVal curPay As Decimal, ByVal NILetter As String, ByVal strFrequency As String, ByRef LEL As Decimal, _
       ByRef LELtoST As Decimal, ByRef LELtoPT As Decimal, ByRef PTtoUEL As Decimal, ByRef PTtoFUST As Decimal, ByRef FUSTtoUEL As Decimal, ByRef OverUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal, ByRef PC As Int16, ByVal IsDirCum As Boolean)

        Dim Periods As Int16, Divisor As Int16, LowerPayMark As Decimal
        Dim curAboveLEL As Decimal, curAboveST As Decimal, curAbovePT As Decimal, curAboveFUST As Decimal, curAboveUEL As Decimal
        Dim curLELtoST As Decimal, curSTtoPT As Decimal, curLELtoPT As Decimal, curPTtoFUST As Decimal, curFUSTtoUEL As Decimal
        Dim curPTtoUEL As Decimal, curOverUEL As Decimal
        Dim curEmrConts As Decimal, curEmeConts As Decimal, curTotConts As Decimal
        Dim emeBandB As Decimal, emeBandC As Decimal, emeBandD As Decimal, emeBandE As Decimal, emeBandF As Decimal
        Dim emrBandB As Decimal, emrBandC As Decimal, emrBandD As Decimal, emrBandE As Decimal, emrBandF As Decimal

        Dim DefPC As Int16, NoXMLErr As Srcs

        If oRts.HasNIRates(Dt) = 0 Then
            NoXMLErr = Srcs.NI
            Call Constants_Renamed.NoXMLErr(NoXMLErr)
        End If
        ' PC is ByRef and not optional here, but the same zero-means-one rule applies.
        DefPC = IIf(PC > 0, PC, 1)
        oRts.ProRata = ProRata      '' Pass this back to the rates
        oRts.TW2 = TW2
        'get the cumulative periods and cumulative divisor
        GetPeriodsAndDivisor(strFrequency, Periods, Divisor)
        'get the cumulative periods
        Periods = Periods * DefPC

        SetBands(Dt, NILetter, emeBandB, emeBandC, emeBandD, emeBandE, emeBandF, emrBandB, emrBandC, emrBandD, emrBandE, emrBandF, IsDirCum)

        'find earnings at the bottom of the band that represents the lower
        'earnings limit.
        LowerPayMark = RoundUp(oRts.BandLEL(Dt) * Periods / Divisor)
        curAboveLEL = curPay - LowerPayMark
        If curAboveLEL < 0 Then
            '' earnings are below the LEL
            curAboveLEL = 0
            LowerPayMark = 0
        Else
            ' earnings above the secondary threshold
            If Periods > 1 Then
                curAboveST = curPay - RoundUp(oRts.BandST(Dt) * Periods / Divisor)
            Else
                curAboveST = curPay - NIroundPoundsP5(oRts.BandST(Dt) * Periods / Divisor)
            End If
            If curAboveST < 0 Then
                curAboveST = 0
            End If
            curLELtoST = curAboveLEL - curAboveST
            If curLELtoST = 0 Then
                curLELtoPT = 0
            Else
                ' earnings above the primary threshold
                If Periods > 1 Then
                    ' Only the 2022 rules pass IsDirCum to BandPT; the earlier variants always
                    ' pass False.
                    curAbovePT = curPay - RoundUp(oRts.BandPT(Dt, IsDirCum) * Periods / Divisor)
                Else
                    curAbovePT = curPay - NIroundPoundsP5(oRts.BandPT(Dt, IsDirCum) * Periods / Divisor)
                End If
                If curAbovePT < 0 Then
                    curAbovePT = 0
                End If
                curSTtoPT = curAboveST - curAbovePT
                If curSTtoPT = 0 Then
                    curLELtoPT = curLELtoST
                Else
                    curLELtoPT = curLELtoST + curSTtoPT
                End If
                ' earnings above the FUST
                If Periods > 1 Then
                    curAboveFUST = curPay - RoundUp(oRts.BandFUST(Dt) * Periods / Divisor)
                Else
                    curAboveFUST = curPay - NIroundPoundsP5(oRts.BandFUST(Dt) * Periods / Divisor)
                End If
                If curAboveFUST < 0 Then
                    curAboveFUST = 0
                End If
                ' PT to FUST is the part of pay above PT but not above FUST. With pay 1000, PT 190
                ' and FUST 200: above PT is 810, above FUST 800, and PT to FUST 10.
                curPTtoFUST = curAbovePT - curAboveFUST
                ' earnings above the upper earnings limit
                If Periods > 1 Then
                    curAboveUEL = curPay - RoundUp(oRts.BandUEL(Dt) * Periods / Divisor)
                Else
                    curAboveUEL = curPay - NIroundPoundsP5(oRts.BandUEL(Dt) * Periods / Divisor)
                End If
                If curAboveUEL < 0 Then
                    curAboveUEL = 0
                End If
                ' Continuing with UEL 900: above UEL is 100, FUST to UEL 700, PT to UEL 710 and
                ' over UEL 100. The EE main band, 10 + 700, equals PT to UEL.
                curFUSTtoUEL = curAboveFUST - curAboveUEL
                curPTtoUEL = curAbovePT - curAboveUEL
                curOverUEL = curAboveUEL
                ' Calculate EEs NICs
                curEmeConts = NIround((curPTtoFUST + curFUSTtoUEL) * emeBandE / 100) + _
                NIround(curOverUEL * emeBandF / 100)
                ' Calculate ERs NICs
                curEmrConts = NIround((curSTtoPT + curPTtoFUST) * emrBandD / 100 + curFUSTtoUEL * emrBandE / 100) + _
                NIround(curOverUEL * emrBandF / 100)
                curTotConts = curEmeConts + curEmrConts
            End If
        End If

        ' Both the PT-to-FUST and FUST-to-UEL split and the combined PT-to-UEL figure are
        ' returned.
        LEL = LowerPayMark
        LELtoST = curLELtoST
        LELtoPT = curLELtoPT
        PTtoUEL = curPTtoUEL
        OverUEL = curOverUEL
        PTtoFUST = curPTtoFUST
        FUSTtoUEL = curFUSTtoUEL
        EmrConts = curEmrConts
        EmeConts = curEmeConts

    End Sub

    ''' <summary>
    ''' Re-prices band amounts from an earlier calculation without recomputing thresholds, choosing
    ''' the rules by pay date like NICalcs. Dates before the 2016 cut-off match no branch, so
    ''' EmrConts and EmeConts keep whatever the caller passed in. The 2016 variant does not receive
    ''' curSTtoPT, and the 2022 variant does not receive curPTtoUEL.
    ''' </summary>
    Public Sub NICalcsPostDeferment(ByRef Dt As Date, ByVal curPay As Decimal, ByVal NILetter As String, ByVal curLEL As Decimal,
     ByVal curLELtoPT As Decimal, ByVal curSTtoPT As Decimal, ByVal curPTtoUEL As Decimal, ByVal curPTtoFUST As Decimal,
      ByVal curFUSTtoUEL As Decimal, ByRef curAboveUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal, ByVal IsDirCum As Boolean)

        If Dt >= #4/6/2022# Then
            NICalcsPostDeferment2022(Dt, curPay, NILetter, curLEL, curLELtoPT, curSTtoPT, curPTtoFUST, curFUSTtoUEL, curAboveUEL, EmrConts, EmeConts, IsDirCum)
        ElseIf Dt >= #4/6/2020# Then
            NICalcsPostDeferment2020(Dt, curPay, NILetter, curLEL, curLELtoPT, curSTtoPT, curPTtoUEL, curAboveUEL, EmrConts, EmeConts)
        ElseIf Dt >= #4/6/2016# Then
            NICalcsPostDeferment2016(Dt, curPay, NILetter, curLEL, curLELtoPT, curPTtoUEL, curAboveUEL, EmrConts, EmeConts)
        End If

    End Sub

    ''' <summary>
    ''' Both EE and ER pay rate D on PT to UEL and E above it, each term rounded to pence
    ''' separately; curPay is not read.
    ''' </summary>
    Private Sub NICalcsPostDeferment2016(ByRef Dt As Date, ByVal curPay As Decimal, ByVal NILetter As String, ByVal curLEL As Decimal, ByVal curLELtoPT As Decimal, ByVal curPTtoUEL As Decimal, ByRef curAboveUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal)

        Dim cumEme As Decimal, cumEmr As Decimal
        Dim curTotPay As Decimal

        Dim emeBandB As Decimal, emeBandC As Decimal, emeBandD As Decimal, emeBandE As Decimal, emeBandF As Decimal
        Dim emrBandB As Decimal, emrBandC As Decimal, emrBandD As Decimal, emrBandE As Decimal, emrBandF As Decimal
        Dim NoXMLErr As Srcs

        If oRts.HasNIRates(Dt) = 0 Then
            NoXMLErr = Srcs.NI
            Call Constants_Renamed.NoXMLErr(NoXMLErr)
        End If
        oRts.ProRata = ProRata
        oRts.TW2 = TW2
        SetBands(Dt, NILetter, emeBandB, emeBandC, emeBandD, emeBandE, emeBandF, emrBandB, emrBandC, emrBandD, emrBandE, emrBandF, False)

        ' curLEL is ByVal, so this reset affects only this call. The path skips pricing, and both
        ' contributions come back 0 because cumEme and cumEmr are still at their defaults.
        If curLEL < 0 Then
            curLEL = 0
        Else
            If curLELtoPT = 0 Then
                GoTo 1250 '' Flag that no var information exists, so calc occurred in payroll
            End If
            cumEme = NIround(curPTtoUEL * emeBandD / 100) + _
            NIround(curAboveUEL * emeBandE / 100)
            cumEmr = NIround(curPTtoUEL * emrBandD / 100) + _
            NIround(curAboveUEL * emrBandE / 100)
            curTotPay = cumEme + cumEmr
        End If
1250:
        EmrConts = cumEmr
        EmeConts = cumEme

    End Sub
    ''' <summary>
    ''' Same steps as the 2016 variant, except that ER rate D covers ST to PT plus PT to UEL, added
    ''' before rounding, matching the split in NICalcs2020.
    ''' </summary>
    Private Sub NICalcsPostDeferment2020(ByRef Dt As Date, ByVal curPay As Decimal, ByVal NILetter As String, ByVal curLEL As Decimal, ByVal curLELtoPT As Decimal, ByVal curSTtoPT As Decimal, ByVal curPTtoUEL As Decimal, ByRef curAboveUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal)

        Dim cumEme As Decimal, cumEmr As Decimal
        Dim curTotPay As Decimal

        Dim emeBandB As Decimal, emeBandC As Decimal, emeBandD As Decimal, emeBandE As Decimal, emeBandF As Decimal
        Dim emrBandB As Decimal, emrBandC As Decimal, emrBandD As Decimal, emrBandE As Decimal, emrBandF As Decimal
        Dim NoXMLErr As Srcs

        If oRts.HasNIRates(Dt) = 0 Then
            NoXMLErr = Srcs.NI
            Call Constants_Renamed.NoXMLErr(NoXMLErr)
        End If
        oRts.ProRata = ProRata
        oRts.TW2 = TW2
        SetBands(Dt, NILetter, emeBandB, emeBandC, emeBandD, emeBandE, emeBandF, emrBandB, emrBandC, emrBandD, emrBandE, emrBandF, False)

        If curLEL < 0 Then
            curLEL = 0
        Else
            If curLELtoPT = 0 Then
                GoTo 1250 '' Flag that no var information exists, so calc occurred in payroll
            End If
            cumEme = NIround(curPTtoUEL * emeBandD / 100) + _
            NIround(curAboveUEL * emeBandE / 100)
            cumEmr = NIround((curSTtoPT + curPTtoUEL) * emrBandD / 100) + _
            NIround(curAboveUEL * emrBandE / 100)
            curTotPay = cumEme + cumEmr
        End If
1250:
        EmrConts = cumEmr
        EmeConts = cumEme

    End Sub
    ''' <summary>
    ''' Each band is rounded separately. EE pays D on PT to FUST, E on FUST to UEL and F above UEL.
    ''' ER pays C on ST to PT, D on PT to FUST, E on FUST to UEL and F above UEL. The ER terms at D
    ''' and F use NIroundP5, so 1.235 gives 1.24 where NIround would give 1.23.
    ''' </summary>
    Private Sub NICalcsPostDeferment2022(ByRef Dt As Date, ByVal curPay As Decimal, ByVal NILetter As String, ByVal curLEL As Decimal, ByVal curLELtoPT As Decimal, ByVal curSTtoPT As Decimal, ByVal curPTtoFUST As Decimal, ByVal curFUSTtoUEL As Decimal, ByRef curAboveUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal, ByVal IsDirCum As Boolean)

        Dim cumEme As Decimal, cumEmr As Decimal
        Dim curTotPay As Decimal

        Dim emeBandB As Decimal, emeBandC As Decimal, emeBandD As Decimal, emeBandE As Decimal, emeBandF As Decimal
        Dim emrBandB As Decimal, emrBandC As Decimal, emrBandD As Decimal, emrBandE As Decimal, emrBandF As Decimal
        Dim NoXMLErr As Srcs

        If oRts.HasNIRates(Dt) = 0 Then
            NoXMLErr = Srcs.NI
            Call Constants_Renamed.NoXMLErr(NoXMLErr)
        End If
        oRts.ProRata = ProRata
        oRts.TW2 = TW2
        SetBands(Dt, NILetter, emeBandB, emeBandC, emeBandD, emeBandE, emeBandF, emrBandB, emrBandC, emrBandD, emrBandE, emrBandF, IsDirCum)

        If curLEL < 0 Then
            curLEL = 0
        Else
            If curLELtoPT = 0 Then
                GoTo 1250 '' Flag that no var information exists, so calc occurred in payroll
            End If
            cumEme = NIround(curPTtoFUST * emeBandD / 100) + _
            NIround(curFUSTtoUEL * emeBandE / 100) + _
            NIround(curAboveUEL * emeBandF / 100)
            cumEmr = NIround(curSTtoPT * emrBandC / 100) + _
            NIroundP5(curPTtoFUST * emrBandD / 100) + _
            NIround(curFUSTtoUEL * emrBandE / 100) + _
            NIroundP5(curAboveUEL * emrBandF / 100)
            curTotPay = cumEme + cumEmr
        End If
1250:
        EmrConts = cumEmr
        EmeConts = cumEme

    End Sub

    ''' <summary>
    ''' Dates up to the end of the 2015 tax year go to the older cumulative calculation with a UAP
    ''' band. Later dates reuse NICalcs with curPayTotal as the pay, curPayPrev in the strFrequency
    ''' position and PC 0. On that path ST receives NICalcs' LELtoST output, PT its LELtoPT and UEL
    ''' its PTtoUEL, and UAP is not written.
    ''' </summary>
    Public Sub NICalcsDirectorSecondaryCategory(ByRef Dt As Date, ByVal curPayTotal As Decimal, ByVal NILetter As String, ByVal curPayPrev As Object, ByRef LEL As Decimal, ByRef ST As Decimal, ByRef PT As Decimal, ByRef UAP As Decimal, ByRef UEL As Decimal, ByRef PTtoFUST As Decimal, ByRef FUSTtoUEL As Decimal, ByRef OverUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal, ByVal IsDirCum As Boolean)
        If Dt <= #4/5/2016# Then
            PTtoFUST = 0
            FUSTtoUEL = 0
            NICalcsDirectorSecondaryCategory2015orBefore(Dt, curPayTotal, NILetter, curPayPrev, LEL, ST, PT, UAP, UEL, OverUEL, EmrConts, EmeConts)
        ElseIf Dt >= #4/6/2016# Then
            NICalcs(Dt, curPayTotal, NILetter, curPayPrev, LEL, ST, PT, UEL, PTtoFUST, FUSTtoUEL, OverUEL, EmrConts, EmeConts, 0, IsDirCum)
        End If

    End Sub

    ''' <summary>
    ''' Works on year-to-date figures: curPayTotal includes this period and curPayPrev is the total
    ''' before it, so only the slice of this period's pay that falls in each band is counted.
    ''' Thresholds are used straight from oRts without period scaling. If curPayPrev has already
    ''' passed a band's lower threshold, all of curPayLatest is measured against the upper one;
    ''' otherwise the band is the drop between two "above" figures.
    ''' </summary>
    Private Sub NICalcsDirectorSecondaryCategory2015orBefore(ByRef Dt As Date, ByVal curPayTotal As Decimal, ByVal NILetter As String, ByVal curPayPrev As Object, ByRef LEL As Decimal, ByRef ST As Decimal, ByRef PT As Decimal, ByRef UAP As Decimal, ByRef UEL As Decimal, ByRef OverUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal)

        Dim curPayLatest As Decimal, curEarnAbLEL As Decimal, curEarnAbLELLatest As Decimal
        Dim curEarnAbPT As Decimal, curEarnAbST As Decimal, curEarnAbUAP As Decimal, curEarnAbUEL As Decimal
        Dim curLELtoPT As Decimal, curLELtoST As Decimal, curPTtoST As Decimal, curSTtoUAP As Decimal, curUAPtoUEL As Decimal, curAboveUEL As Decimal
        Dim cumEmeGross As Decimal, cumEmeRebate As Decimal, cumEmeConts As Decimal
        Dim cumEmrGross As Decimal, cumEmrRebate As Decimal, cumEmrConts As Decimal, cumTotConts As Decimal
        Dim emeBandB As Decimal, emeBandC As Decimal, emeBandD As Decimal, emeBandE As Decimal, emeBandF As Decimal
        Dim emrBandB As Decimal, emrBandC As Decimal, emrBandD As Decimal, emrBandE As Decimal, emrBandF As Decimal
        Dim NoXMLErr As Srcs

        If oRts.HasNIRates(Dt) = 0 Then
            NoXMLErr = Srcs.NI
            Call Constants_Renamed.NoXMLErr(NoXMLErr)
        End If
        oRts.ProRata = ProRata      '' Pass this back to the rates
        oRts.TW2 = TW2
        SetBands(Dt, NILetter, emeBandB, emeBandC, emeBandD, emeBandE, emeBandF, emrBandB, emrBandC, emrBandD, emrBandE, emrBandF, False)

        ' curPayPrev is an Object, so this subtraction and the comparisons below convert it at run
        ' time. A total lower than the previous one counts as no new pay.
        curPayLatest = curPayTotal - curPayPrev
        If curPayLatest < 0 Then
            curPayLatest = 0
        End If
        If curPayPrev < oRts.BandLEL(Dt) Then     '' earnings before this pay period were below the LEL
            ' curEarnAbLEL is the part of this period's pay needed to reach the LEL and is
            ' returned as LEL. If this period's pay does not reach the LEL, nothing else is worked
            ' out and every output is 0.
            curEarnAbLEL = oRts.BandLEL(Dt) - curPayPrev
            curEarnAbLELLatest = curPayLatest - curEarnAbLEL
            If curEarnAbLELLatest < 0 Then
                curEarnAbLELLatest = 0
                curEarnAbLEL = 0
                GoTo 2000
            End If
        Else
            curEarnAbLEL = 0
        End If
        If curPayPrev < oRts.BandPT(Dt, False) Then
            'Calculate the amount by which the total earnings exceed the PT
            curEarnAbPT = curPayTotal - oRts.BandPT(Dt, False)
            If curEarnAbPT < 0 Then
                curEarnAbPT = 0
            End If
            If curPayPrev < oRts.BandLEL(Dt) Then
                ' Example with LEL 6000, PT 8000, ST 8100, UAP 40000, UEL 42000, previous pay 5000
                ' and total 12000: latest pay is 7000, the gap to the LEL 1000, latest above LEL
                ' 6000, above PT 4000, so LEL to PT is 2000.
                curLELtoPT = curEarnAbLELLatest - curEarnAbPT
            Else
                curLELtoPT = curPayLatest - curEarnAbPT
            End If
            ' This check runs only when curPayPrev was below PT; when earlier pay had already
            ' passed PT, the band stays 0 and the calculation goes on.
            If curLELtoPT = 0 Then
                curLELtoST = 0
                GoTo 2000
            End If
        End If
        'Calculate the earnings between the PT and the ST
        If curPayPrev < oRts.BandST(Dt) Then
            curEarnAbST = curPayTotal - oRts.BandST(Dt)
            If curEarnAbST < 0 Then
                curEarnAbST = 0
            End If
            If curPayPrev < oRts.BandPT(Dt, False) Then
                ' Continuing the example, above ST is 3900 and PT to ST is 100; above UAP is 0, so
                ' ST to UAP is 3900 and UAP to UEL is 0.
                curPTtoST = curEarnAbPT - curEarnAbST
            Else
                curPTtoST = curPayLatest - curEarnAbST
            End If
            If curPTtoST = 0 Then
                curLELtoST = curLELtoPT
            Else
                curLELtoST = curLELtoPT + curPTtoST
            End If
        End If
        'Calculate the earnings between the ST and the UAP
        If curPayPrev < oRts.BandUAP(Dt) Then
            curEarnAbUAP = curPayTotal - oRts.BandUAP(Dt)
            If curEarnAbUAP < 0 Then
                curEarnAbUAP = 0
            End If
            If curPayPrev < oRts.BandST(Dt) Then
                curSTtoUAP = curEarnAbST - curEarnAbUAP
            Else
                curSTtoUAP = curPayLatest - curEarnAbUAP
            End If
            ' When none of this period's pay falls between ST and UAP, the contribution steps are
            ' skipped and both contributions come back 0, though the LEL, PT and ST bands already
            ' found are still returned. If curPayPrev had already passed UAP, this block is
            ' skipped and pricing goes on.
            If curSTtoUAP <= 0 Then
                curSTtoUAP = 0
                GoTo 2000
            End If
        End If
        'Calculate the earnings between the UAP and the UEL
        If curPayPrev < oRts.BandUEL(Dt) Then
            curEarnAbUEL = curPayTotal - oRts.BandUEL(Dt)
            If curEarnAbUEL < 0 Then
                curEarnAbUEL = 0
            End If
            If curPayPrev < oRts.BandUAP(Dt) Then
                curUAPtoUEL = curEarnAbUAP - curEarnAbUEL
            Else
                curUAPtoUEL = curPayLatest - curEarnAbUEL
            End If
            If curUAPtoUEL <= 0 Then
                curUAPtoUEL = 0
            End If
        End If
        curAboveUEL = curEarnAbUEL
        'Calculate elements of liability for EEs
        cumEmeGross = NIround(curPTtoST * emeBandC / 100) + _
        NIround(curSTtoUAP * emeBandD / 100) + _
        NIround(curUAPtoUEL * emeBandE / 100) + _
        NIround(curAboveUEL * emeBandF / 100)
        'Calculate elements of liability for ERs
        If NILetter Like "[IK]" Then
            cumEmrGross = NIround(curUAPtoUEL * emrBandE / 100) + _
            NIround(curAboveUEL * emrBandF / 100)
        Else
            cumEmrGross = NIround(curSTtoUAP * emrBandD / 100) + _
            NIround(curUAPtoUEL * emrBandE / 100) + _
            NIround(curAboveUEL * emrBandF / 100)
        End If
        cumEmeRebate = NIround(curLELtoPT * emeBandB / 100)
        If NILetter Like "[IK]" Then
            cumEmrRebate = NIround(curLELtoPT * emrBandB / 100) + _
            NIround(curPTtoST * emrBandC / 100) + _
            NIround(curSTtoUAP * emrBandD / 100)
        Else
            cumEmrRebate = NIround(curLELtoPT * emrBandB / 100) + _
            NIround(curPTtoST * emrBandC / 100)
        End If
        ' No floor is applied, so a rebate larger than the gross gives a negative contribution.
        cumEmeConts = cumEmeGross - cumEmeRebate
        cumEmrConts = cumEmrGross - cumEmrRebate
        cumTotConts = cumEmeConts + cumEmrConts
2000:
        ' Output names differ from the locals: PT receives LEL to PT, ST receives PT to ST, UAP
        ' receives ST to UAP and UEL receives UAP to UEL.
        LEL = curEarnAbLEL
        PT = curLELtoPT
        ST = curPTtoST
        UAP = curSTtoUAP
        UEL = curUAPtoUEL
        OverUEL = curAboveUEL
        EmrConts = cumEmrConts
        EmeConts = cumEmeConts

    End Sub

    ''' <summary>
    ''' Same year-to-date slicing as the older routine, with bands LEL to PT, PT to ST, ST to UEL
    ''' and above UEL. EE pays C, D and E on the last three; ER pays D and E on the last two, with
    ''' no rebates.
    ''' </summary>
    Private Sub NICalcsDirectorSecondaryCategory2016(ByRef Dt As Date, ByVal curPayTotal As Decimal, ByVal NILetter As String, ByVal curPayPrev As Object, ByRef LEL As Decimal, ByRef ST As Decimal, ByRef PT As Decimal, ByRef UEL As Decimal, ByRef OverUEL As Decimal, ByRef EmrConts As Decimal, ByRef EmeConts As Decimal)

        Dim curPayLatest As Decimal, curEarnAbLEL As Decimal, curEarnAbLELLatest As Decimal
        Dim curEarnAbPT As Decimal, curEarnAbST As Decimal, curEarnAbUEL As Decimal
        Dim curLELtoPT As Decimal, curLELtoST As Decimal, curPTtoST As Decimal, curSTtoUEL As Decimal, curAboveUEL As Decimal
        Dim cumEmeConts As Decimal, cumEmrConts As Decimal, cumTotConts As Decimal
        Dim emeBandB As Decimal, emeBandC As Decimal, emeBandD As Decimal, emeBandE As Decimal, emeBandF As Decimal
        Dim emrBandB As Decimal, emrBandC As Decimal, emrBandD As Decimal, emrBandE As Decimal, emrBandF As Decimal
        Dim NoXMLErr As Srcs

        If oRts.HasNIRates(Dt) = 0 Then
            NoXMLErr = Srcs.NI
            Call Constants_Renamed.NoXMLErr(NoXMLErr)
        End If
        oRts.ProRata = ProRata      '' Pass this back to the rates
        oRts.TW2 = TW2
        SetBands(Dt, NILetter, emeBandB, emeBandC, emeBandD, emeBandE, emeBandF, emrBandB, emrBandC, emrBandD, emrBandE, emrBandF, False)

        curPayLatest = curPayTotal - curPayPrev
        If curPayLatest < 0 Then
            curPayLatest = 0
        End If
        If curPayPrev < oRts.BandLEL(Dt) Then     '' earnings before this pay period were below the LEL
            curEarnAbLEL = oRts.BandLEL(Dt) - curPayPrev
            curEarnAbLELLatest = curPayLatest - curEarnAbLEL
            If curEarnAbLELLatest < 0 Then
                curEarnAbLELLatest = 0
                curEarnAbLEL = 0
                GoTo 2000
            End If
        Else
            curEarnAbLEL = 0
        End If
        If curPayPrev < oRts.BandPT(Dt, False) Then
            'Calculate the amount by which the total earnings exceed the PT
            curEarnAbPT = curPayTotal - oRts.BandPT(Dt, False)
            If curEarnAbPT < 0 Then
                curEarnAbPT = 0
            End If
            If curPayPrev < oRts.BandLEL(Dt) Then
                curLELtoPT = curEarnAbLELLatest - curEarnAbPT
            Else
                curLELtoPT = curPayLatest - curEarnAbPT
            End If
            If curLELtoPT = 0 Then
                curLELtoST = 0
                GoTo 2000
            End If
        End If
        'Calculate the earnings between the PT and the ST
        If curPayPrev < oRts.BandST(Dt) Then
            curEarnAbST = curPayTotal - oRts.BandST(Dt)
            If curEarnAbST < 0 Then
                curEarnAbST = 0
            End If
            If curPayPrev < oRts.BandPT(Dt, False) Then
                curPTtoST = curEarnAbPT - curEarnAbST
            Else
                curPTtoST = curPayLatest - curEarnAbST
            End If
            If curPTtoST = 0 Then
                curLELtoST = curLELtoPT
            Else
                curLELtoST = curLELtoPT + curPTtoST
            End If
        End If
        'Calculate the earnings between the ST and the UEL
        If curPayPrev < oRts.BandUEL(Dt) Then
            curEarnAbUEL = curPayTotal - oRts.BandUEL(Dt)
            If curEarnAbUEL < 0 Then
                curEarnAbUEL = 0
            End If
            ' If curPayPrev has passed UAP, the band is all of this period's pay less the part
            ' above UEL; otherwise it is above ST minus above UEL.
            If curPayPrev < oRts.BandUAP(Dt) Then
                curSTtoUEL = curEarnAbST - curEarnAbUEL
            Else
                curSTtoUEL = curPayLatest - curEarnAbUEL
            End If
            If curSTtoUEL <= 0 Then
                curSTtoUEL = 0
            End If
        End If
        curAboveUEL = curEarnAbUEL
        'Calculate EEs NICs
        cumEmeConts = NIround(curPTtoST * emeBandC / 100) + _
        NIround(curSTtoUEL * emeBandD / 100) + _
        NIround(curAboveUEL * emeBandE / 100)
        'Calculate ERs NICs
        cumEmrConts = NIround(curSTtoUEL * emrBandD / 100) + _
        NIround(curAboveUEL * emrBandE / 100)
        cumTotConts = cumEmeConts + cumEmrConts
2000:
        ' Outputs follow the same renaming as the older routine: PT gets LEL to PT, ST gets PT to
        ' ST and UEL gets ST to UEL.
        LEL = curEarnAbLEL
        PT = curLELtoPT
        ST = curPTtoST
        UEL = curSTtoUEL
        OverUEL = curAboveUEL
        EmrConts = cumEmrConts
        EmeConts = cumEmeConts

    End Sub
#End Region
#Region "Public methods"

    ''' <summary>
    ''' Must run before any calculation. An empty or omitted path falls back to TaxRates.xml in the
    ''' application's folder, joined by XMLData.CombinePaths. Each call replaces any earlier
    ''' CNIRates, and LoadData's result is returned as is, so a False return still leaves oRts set.
    ''' </summary>
    Public Function InitXML(Optional ByRef P As String = "") As Boolean
        Dim strPath As String = P
        If strPath = "" Then
            strPath = XMLData.CombinePaths(My.Application.Info.DirectoryPath, "TaxRates.xml")
        End If
        XMLPath = strPath

        oRts = New CNIRates
        Return oRts.LoadData(XMLPath)

    End Function

#End Region
End Class
