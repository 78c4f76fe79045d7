' Computes payroll figures for the first payment of an FPSRow. The figures are tax-year month and
' week numbers, period counts, NIC bands, student loan and DEA deductions. NICalc, SLCalc and
' DEACalc each check that the payment date parses and the pay frequency is valid. Each then passes
' per-period values to NIObj or DEAObj and writes formatted current and year-to-date strings back
' onto R.Payts(0), adding the matching Prev figures. DEACalc reads the employee contributions in
' NI slots 1 to 4, so NICalc must have filled those slots first for net pay to include them.
Imports System.Text
Imports VELROLIXBase
Imports VELROLIXDataClasses
Imports AlveNia
Imports VELROLIXSubmissions
Imports DorveTor
Imports HmrcRtiXml
Imports VELROLIXSubmitter
Imports VELROLIXXmlViewer

Partial Public Class cFPSImport : Inherits _IImport
    ''' <summary>
    ''' Returns the tax month of Dt, where each month runs from the 6th, rounded up to a multiple of
    ''' P. For example, 10 May gives 5-3=2, and with P=3 that becomes 3. 3 January gives 1-4=-3,
    ''' then +12=9.
    ''' </summary>
    Private Function CalcMonthNo(ByVal Dt As Date, ByVal P As Integer) As Integer
        Dim MonthNo As Integer = Dt.Month
        ' Days 1 to 5 still belong to the previous tax month, so they are moved back one extra
        ' month.
        If Dt.Day < 6 Then
            MonthNo -= 4
        Else
            MonthNo -= 3
        End If
        If MonthNo < 1 Then
            MonthNo += 12
        End If
        ' Rounds up to the next multiple of P; with P=1 the value is unchanged, and with P=2 month
        ' 5 becomes 6.
        MonthNo = P * ((MonthNo + P - 1) \ P)
        Return MonthNo
    End Function
    Private Function CalcWeekNo(ByVal Dt As Date, ByVal P As Integer) As Integer
        Dim TYStartDate As Date = GetTaxYrStartDate(Dt)
        ' Day 0 to 6 after the tax-year start gives week 1 ((0+7)\7 and (6+7)\7), and day 7 gives
        ' week 2. The result is then rounded up to a multiple of P like the month number.
        Dim WeekNo = (CInt(DateDiff(DateInterval.Day, TYStartDate, Dt, , FirstWeekOfYear.Jan1)) + 7) \ 7
        WeekNo = P * ((WeekNo + P - 1) \ P)
        Return WeekNo
    End Function
    ''' <summary>
    ''' Gives the number of monthly periods from the employment start date to the pay date, or to
    ''' the leaving date when one is set, as a string that is never below "1". A start date outside
    ''' that date's tax year leaves StartMonthNo at 0, so the result is the end month number itself.
    ''' </summary>
    Private ReadOnly Property MonthNoOverride(ByVal R As FPSRow) As String
        Get
            Dim PayDate As Date = CDate(R.Payts(0).EtPymtPmtDate)
            Dim LeaveDate As String = R.Payts(0).EtLeavingDate
            Dim MCDate As Date = PayDate
            ' A leaving date replaces the payment date as the end of the count, and also chooses
            ' which tax year is checked.
            If LeaveDate <> "" Then
                MCDate = CDate(LeaveDate)
            End If
            Dim StartMonthNo As Integer = 0
            Dim EndMonthNo As Integer = CalcPerNoOld("M1", MCDate)
            Dim EarliestDate As String = R.Payts(0).EtStrStartDate
            If EarliestDate <> "" Then
                Dim EDate As Date = CDate(EarliestDate)
                Dim SD As Date = Nothing, ED As Date = Nothing
                GetTaxYrDate(MCDate, SD, ED)
                ' Only a start date inside the same 6 April to 5 April year as the end date moves
                ' the start of the count.
                If EDate >= SD And EDate <= ED Then
                    StartMonthNo = CalcPerNoOld("M1", EDate)
                End If
            End If
            ' A start in the same period as the end, or a later one, gives zero or less and falls
            ' back to "1".
            If EndMonthNo > StartMonthNo Then
                Return CStr(EndMonthNo - StartMonthNo)
            End If
            Return "1"

        End Get
    End Property

    ''' <summary>
    ''' Sets SD to the 6 April on or before Dt and ED to the 5 April on or after Dt. For 1 February
    ''' 2024, SD moves back to 6 April 2023 and ED stays 5 April 2024. For 6 April 2024, SD stays
    ''' and ED moves on to 5 April 2025.
    ''' </summary>
    Private Sub GetTaxYrDate(ByVal Dt As Date, ByRef SD As Date, ByRef ED As Date)
        SD = New Date(Dt.Year, 4, 6)
        ED = New Date(Dt.Year, 4, 5)
        If SD > Dt Then SD = SD.AddYears(-1)
        If ED < Dt Then ED = ED.AddYears(1)
    End Sub
    ''' <summary>
    ''' Same count as MonthNoOverride, but it always ends at the payment date and ignores any
    ''' leaving date. A previous payment date, when present, is used instead of the employment start
    ''' date as the start.
    ''' </summary>
    Private ReadOnly Property MonthNoOverridePP(ByVal R As FPSRow) As String
        Get
            Dim PayDate As Date = CDate(R.Payts(0).EtPymtPmtDate)
            Dim StartMonthNo As Integer = 0
            Dim EndMonthNo As Integer = CalcPerNoOld("M1", PayDate)
            Dim EarliestDate As String = R.Payts(0).EtStrStartDate
            Dim PPD As String = R.Payts(0).PrevPaymentDate
            If PPD <> "" Then
                EarliestDate = PPD
            End If
            If EarliestDate <> "" Then
                Dim EDate As Date = CDate(EarliestDate)
                Dim SD As Date = Nothing, ED As Date = Nothing
                GetTaxYrDate(PayDate, SD, ED)
                If EDate >= SD And EDate <= ED Then
                    StartMonthNo = CalcPerNoOld("M1", EDate)
                End If
            End If
            If EndMonthNo > StartMonthNo Then
                Return CStr(EndMonthNo - StartMonthNo)
            End If
            Return "1"
        End Get
    End Property

    ''' <summary>
    ''' Weekly counterpart of MonthNoOverride, using "W1" periods and the same start, end and
    ''' minimum-of-"1" rules.
    ''' </summary>
    Private ReadOnly Property WeekNoOverride(ByVal R As FPSRow) As String
        Get
            Dim PayDate As Date = CDate(R.Payts(0).EtPymtPmtDate)
            Dim LeaveDate As String = R.Payts(0).EtLeavingDate
            Dim MCDate As Date = PayDate
            If LeaveDate <> "" Then
                MCDate = CDate(LeaveDate)
            End If
            Dim StartWeekNo As Integer = 0
            Dim EndWeekNo As Integer = CalcPerNoOld("W1", MCDate)
            Dim EarliestDate As String = R.Payts(0).EtStrStartDate
            If EarliestDate <> "" Then
                Dim EDate As Date = CDate(EarliestDate)
                Dim SD As Date = Nothing, ED As Date = Nothing
                GetTaxYrDate(MCDate, SD, ED)
                If EDate >= SD And EDate <= ED Then
                    StartWeekNo = CalcPerNoOld("W1", EDate)
                End If
            End If
            If EndWeekNo > StartWeekNo Then
                Return CStr(EndWeekNo - StartWeekNo)
            End If
            Return "1"
        End Get
    End Property
    ''' <summary>
    ''' Weekly counterpart of MonthNoOverridePP: it ends at the payment date and prefers the
    ''' previous payment date over the start date.
    ''' </summary>
    Private ReadOnly Property WeekNoOverridePP(ByVal R As FPSRow) As String
        Get
            Dim PayDate As Date = CDate(R.Payts(0).EtPymtPmtDate)
            Dim StartWeekNo As Integer = 0
            Dim EndWeekNo As Integer = CalcPerNoOld("W1", PayDate)
            Dim EarliestDate As String = R.Payts(0).EtStrStartDate
            Dim PPD As String = R.Payts(0).PrevPaymentDate
            If PPD <> "" Then
                EarliestDate = PPD
            End If
            If EarliestDate <> "" Then
                Dim EDate As Date = CDate(EarliestDate)
                Dim SD As Date = Nothing, ED As Date = Nothing
                GetTaxYrDate(PayDate, SD, ED)
                If EDate >= SD And EDate <= ED Then
                    StartWeekNo = CalcPerNoOld("W1", EDate)
                End If
            End If
            If EndWeekNo > StartWeekNo Then
                Return CStr(EndWeekNo - StartWeekNo)
            End If
            Return "1"
        End Get
    End Property
    ''' <summary>
    ''' Runs the NIC calculation for NI line n and fills that line's period and year-to-date fields;
    ''' it returns False without changing the row if the date or frequency is invalid.
    ''' </summary>
    Private Function NICalc(ByRef R As FPSRow, ByVal n As Integer)
        Dim Perform As Boolean = False
        If IsDate(R.Payts(0).EtPymtPmtDate) AndAlso ValidPayFreq(R.Payts(0).EtPymtPayFreq) Then
            Dim PayDate As Date = CDate(R.Payts(0).EtPymtPmtDate)
            Dim NILetter As String = R.Payts(0).EtNILnVNIletter(n)
            Dim GPSNIC As Decimal = CDecS(R.Payts(0).EtNILnVPaySubjectToNIC(n))
            Dim NIPer As String = GetPeriod(R.Payts(0).EtPymtPayFreq)
            Dim NoPC As Short = CInt(R.Payts(0).EtPymtPeriodsCovered)
            Dim TotalLEL As Decimal = 0, EmployeeNICDue As Decimal = 0,
            TotLELToPTtD As Decimal = 0, PTtoUELtD As Decimal = 0,
            BffRndIn As Decimal = 0, TotGEforNICcs As Decimal = 0
            Dim TotalEmployerNIC As Decimal = 0, TotalEmployeeNIC As Decimal = 0
            ' New fields for calc to P/H EI UEL update
            Dim PTtoUELtDEI As Decimal = 0, PTtoUELtDPH As Decimal = 0

            Dim ProcPer As String = NIPer
            Dim ProcPC As Short = NoPC
            ' For Irregular and One-off pay, the periods covered become a day count from CalcNoPC;
            ' other frequencies keep the submitted value.
            ProcPC = CalcNoPC(NoPC, ProcPer, CStr(PayDate), R.Payts(0).EtLeavingDate, R.Payts(0).PrevPaymentDate, R.Payts(0).EtStrStartDate)
            If (ProcPer = "Irregular") Or ProcPer = "One-off" Then
                ' Fewer than 7 days is treated as a single weekly period. For example, 4 days
                ' becomes Weekly with 1 period, while 10 days stays Irregular with 10.
                If ProcPC < 7 Then
                    ProcPC = 1
                    ProcPer = "Weekly"
                End If
            End If
            ' The zeroed totals declared above go into this call and are then read below to build
            ' the row's figures.
            NIObj.NICalcs(PayDate, GPSNIC, NILetter, ProcPer, TotalLEL, EmployeeNICDue,
                                    TotLELToPTtD, BffRndIn, PTtoUELtDEI, PTtoUELtDPH,
                                    TotGEforNICcs, TotalEmployerNIC, TotalEmployeeNIC, ProcPC, False)

            ' Each year-to-date value is the previous year-to-date figure for line n plus this
            ' period's amount, formatted to two places.
            R.Payts(0).EtNILnVGEForNICsYTD(n) = (FormatC2(CDecS(R.Payts(0).PrevGrossEarningsForNICsYTD(n)) + CDecS(R.Payts(0).EtNILnVPaySubjectToNIC(n))))
            R.Payts(0).EtNILnVAtLEL(n) = FormatC2(CDecS(R.Payts(0).PrevLELYTD(n)) + TotalLEL)
            R.Payts(0).EtNILnVLELtoPT(n) = FormatC2(CDecS(R.Payts(0).PrevLELtoPTYTD(n)) + TotLELToPTtD)
            ' From 6 April 2022 the PT-to-UEL figure is the sum of the two separate band totals;
            ' earlier pay dates use the older sum of employee NIC due, PT-to-UEL and the rounding
            ' amount.
            If PayDate >= #4/6/2022# Then
                R.Payts(0).EtNILnVPTtoUEL(n) = FormatC2(CDecS(R.Payts(0).PrevPTtoUELYTD(n)) + PTtoUELtDEI + PTtoUELtDPH)
            Else
                R.Payts(0).EtNILnVPTtoUEL(n) = FormatC2(CDecS(R.Payts(0).PrevPTtoUELYTD(n)) + EmployeeNICDue + PTtoUELtD + BffRndIn)
            End If
            R.Payts(0).EtNILnVTotalEmpNIC(n) = FormatC2(TotalEmployerNIC)
            R.Payts(0).EtNILnVTotalEmpNICYTD(n) = FormatC2(CDecS(R.Payts(0).PrevEmployerNICToDate(n)) + TotalEmployerNIC)
            R.Payts(0).EtNILnVEmpeeContribns(n) = FormatC2(TotalEmployeeNIC)
            R.Payts(0).EtNILnVEmpeeContribnsYTD(n) = FormatC2(CDecS(R.Payts(0).PrevEmployeeNICToDate(n)) + TotalEmployeeNIC)
            Perform = True

        End If
        Return Perform
    End Function
    ''' <summary>
    ''' Works out the student loan recovered this period and the total to date; it returns False and
    ''' leaves the row alone if the date or frequency is invalid.
    ''' </summary>
    Private Function SLCalc(ByRef R As FPSRow)
        Dim Perform As Boolean = False
        If IsDate(R.Payts(0).EtPymtPmtDate) AndAlso ValidPayFreq(R.Payts(0).EtPymtPayFreq) Then
            Dim PayDate As Date = CDate(R.Payts(0).EtPymtPmtDate)
            Dim EtPymtTaxablePay As Decimal = CDecS(R.Payts(0).EtPymtTaxablePay)
            Dim EtPymtBenefitsTaxedViaPayroll As Decimal = CDecS(R.Payts(0).EtPymtBenefitsTaxedViaPayroll)
            Dim EtPymtEmpeePenContribnsPaid As Decimal = CDecS(R.Payts(0).EtPymtEmpeePenContribnsPaid)
            Dim EtPymtItemsSubjectToClass1NIC As Decimal = CDecS(R.Payts(0).EtPymtItemsSubjectToClass1NIC)
            ' Earnings for the loan start from taxable pay, remove payrolled benefits and add back
            ' employee pension contributions and other Class 1 items. For example, 2000 - 100 + 80
            ' + 50 gives 2030.
            Dim SLEP As Decimal = EtPymtTaxablePay - EtPymtBenefitsTaxedViaPayroll + EtPymtEmpeePenContribnsPaid + EtPymtItemsSubjectToClass1NIC
            Dim SLPer As String = GetPeriod(R.Payts(0).EtPymtPayFreq)
            ' The submitted periods covered are used as they stand, without the day recount NICalc
            ' applies.
            Dim SLNoPC As Integer = CDecI(R.Payts(0).EtPymtPeriodsCovered)
            Dim StudLoan As Decimal = NIObj.SLCalcs(PayDate, SLEP, SLPer, SLNoPC, R.Payts(0).EtPymtStudentLoanPlanType)
            R.Payts(0).EtPymtStudentLoanRecovered = FormatC2(StudLoan)
            R.Payts(0).EtFTDStudentLoansTD = FormatC2(CDecS(R.Payts(0).PrevStudLoanRec) + StudLoan)
            Perform = True
        End If

        Return Perform
    End Function

    ''' <summary>
    ''' Only Irregular and One-off pay is recounted; any other type returns PC unchanged.
    ''' </summary>
    Private Function CalcNoPC(ByVal PC As Short, ByVal PayPerType As String, ByVal PaytDt As String, ByVal EmpLvDt As String, ByVal PPD As String, ByVal ESD As String) As Short
        Dim NewPC As Short = PC
        ' Calculate the number of periods covered for irregular pay periods
        If PayPerType = "Irregular" Or PayPerType = "One-off" Then
            ' For One-off pay with a valid leaving date, the count ends at the leaving date
            ' instead of the payment date.
            Dim EndDate As Date = CDate(PaytDt)
            If PayPerType = "One-off" AndAlso IsDate(EmpLvDt) Then
                EndDate = CDate(EmpLvDt) 'v3.0.0.47
            End If
            Dim NewTD As Date = GetTaxYrStartDate(EndDate)
            Dim StatStartDate As String
            If PayPerType = "Irregular" Then
                StatStartDate = PPD
                ' The count starts at the latest of the tax-year start, the previous payment date
                ' (Irregular only) and the employment start date.
                If StatStartDate <> "" AndAlso CDate(StatStartDate) > NewTD Then NewTD = CDate(StatStartDate)
            End If
            StatStartDate = ESD
            If StatStartDate <> "" AndAlso CDate(StatStartDate) > NewTD Then NewTD = CDate(StatStartDate)

            ' The count is inclusive of both ends, so a start of 10 May and an end of 16 May gives
            ' 6+1=7 days.
            Dim tC As Integer = CInt(DateDiff(DateInterval.Day, NewTD, EndDate, , FirstWeekOfYear.Jan1)) + 1
            ' A start date after the end date would give zero or a negative count, so the minimum
            ' is 1.
            If tC < 1 Then tC = 1
            NewPC = tC
        End If
        Return NewPC
    End Function
    ''' <summary>
    ''' Takes the DEA deduction from net pay and applies it to the row's totals; it returns False
    ''' without changes if the date or frequency is invalid.
    ''' </summary>
    Private Function DEACalc(ByRef R As FPSRow)
        Dim Perform As Boolean = False
        If IsDate(R.Payts(0).EtPymtPmtDate) AndAlso ValidPayFreq(R.Payts(0).EtPymtPayFreq) Then
            Dim TotEmployeeNIC As Decimal = 0
            ' Adds the employee contributions stored in NI slots 1 to 4, the same strings NICalc
            ' writes per line.
            For i As Integer = 1 To 4
                TotEmployeeNIC += CDecS(R.Payts(0).EtNILnVEmpeeContribns(i))
            Next
            ' Net pay is DEA gross minus tax minus employee NIC minus pension contributions paid
            ' and not paid. For example, 1500 - 150 - 60 - 40 - 0 gives 1250.
            Dim CalcNetPay As Decimal = CDecS(R.Payts(0).GrossEarningsforDEA) - CDecS(R.Payts(0).EtPymtTaxDeductedOrRefunded) -
                TotEmployeeNIC - CDecS(R.Payts(0).EtPymtEmpeePenContribnsPaid) - CDecS(R.Payts(0).EtPymtEmpeePenContribnsNotPaid)
            ' Following converts terms for PParser
            Dim DEAFreq As String = PeriodToDEAFreq(R.Payts(0).EtPymtPayFreq)
            Dim DEANoPC As Integer = CDecI(R.Payts(0).EtPymtPeriodsCovered)
            ' A missing or zero periods-covered value is treated as one period.
            If DEANoPC = 0 Then DEANoPC = 1
            Dim DEARate As String = RateToDEARate(R.Payts(0).DEARate)
            Dim DEADeductions As Decimal = DEAObj.CalcDEADeds(CDate(R.Payts(0).EtPymtPmtDate), CalcNetPay, DEAFreq, DEANoPC, DEARate)
            R.Payts(0).DEADeductions = FormatC2(DEADeductions)
            ' The deduction is added to the existing deductions and taken off pay after statutory
            ' deductions, so each further call on the same row applies it again.
            R.Payts(0).EtPymtDednsFromNetPay = FormatC2(CDecS(R.Payts(0).EtPymtDednsFromNetPay) + DEADeductions)
            R.Payts(0).EtPymtPayAfterStatDedns = FormatC2(CDecS(R.Payts(0).EtPymtPayAfterStatDedns) - DEADeductions)
            Perform = True
        End If
        Return Perform
    End Function

    ''' <summary>
    ''' Maps a pay frequency or its short code, in any case, to a DEA frequency word. Irregular and
    ''' one-off pay become DAILY, and anything unrecognised becomes MONTHLY.
    ''' </summary>
    Private Function PeriodToDEAFreq(ByVal Tmp As String) As String
        Dim Ret As String
        Select Case UCase(Tmp)
            Case "WEEKLY", "W1", "W"
                Ret = "WEEKLY"
            Case "MONTHLY", "M1", "M"
                Ret = "MONTHLY"
            Case "FORTNIGHTLY", "TWO WEEKLY", "2 WEEKLY", "W2", "TW"
                Ret = "FORTNIGHTLY"
            Case "4 WEEKLY", "FOUR WEEKLY", "W4", "FW"
                Ret = "4 WEEKLY"
            Case "QUARTERLY", "M3", "Q"
                Ret = "QUARTERLY"
            Case "6 MONTHLY", "SIX MONTHLY", "M6", "S"
                Ret = "6 MONTHLY"
            Case "ANNUALLY", "MA", "A"
                Ret = "ANNUALLY"
            Case "IRREGULAR", "IR", "IO", "ONE OFF", "ONE-OFF"
                Ret = "DAILY"
            Case Else
                Ret = "MONTHLY"
        End Select
        Return Ret
    End Function

    Private Function RateToDEARate(ByVal tmp As String) As String
        Dim Ret As String
        ' Upper-casing and removing spaces lets "Standard Rate" and "standardrate" match the same
        ' case; an unmatched rate gives an empty string.
        Select Case UCase(tmp).Replace(" ", "")
            Case "STANDARDRATE", "NORMALRATE", "L", "LOWER"
                Ret = "NormalRate"
            Case "HIGHERRATE", "H", "HIGHER"
                Ret = "HigherRate"
            Case Else
                Ret = ""
        End Select
        Return Ret
    End Function

    ''' <summary>
    ''' Shows the first EC entries of Es either in a modal list dialog or, when exceptions go to
    ''' file, as a message pointing to that file. The message appears only when Verbose is set, and
    ''' EC must not exceed the array's length.
    ''' </summary>
    Public Sub DispExceptions(ByVal Es() As VELROLIXBase.Exceptions, ByVal EC As Long)
        Dim ES1 As New frmExc
        If FPS_ExceptionsToFile = False Then
            ES1.Text = "   Full Payment Submission Exceptions"
            Dim LI As ListViewItem
            ES1.lvExcs.Items.Clear()
            For i As Integer = 0 To CInt(EC - 1)
                LI = ES1.lvExcs.Items.Add(Es(i).R)
                LI.Text = Es(i).R
                LI.SubItems.Add(Es(i).Msg)
            Next
            ES1.ShowDialog()
        Else
            If Verbose = True Then
                Dim Msg As New Text.StringBuilder
                ' The plural suffix is added unless EC is exactly 1, giving "1 Exception" but "0
                ' Exceptions" and "3 Exceptions".
                Msg.AppendFormat("{0} Exception{1} have been found.  Please see ""{2}"" for details.", EC, IIf(EC <> 1, "s", ""), FPS_ExceptionsFile)
                MsgBox(Msg.ToString, vbExclamation + vbOKOnly, "   Exceptions Have Occurred")
            End If
        End If
        ' The form is created in both branches, so it is disposed here whether or not it was
        ' shown.
        ES1.Dispose()
    End Sub
End Class
