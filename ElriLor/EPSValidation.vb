''' <summary>
''' Validates one imported Employer Payment Summary row and records every rule it breaks, rather
''' than stopping at the first failure. EPSValidate2013 runs the checks in a fixed order and returns
''' False if any of them fails. Each failure goes through AddExc, which either appends to the
''' caller's array and counter or passes the message to the supplied delegate. GetID builds the row
''' label that each message carries. SetDates and the two tax-month properties derive the tax-year
''' and tax-month boundaries from the row and from the system clock. The IsOpt helpers use the row's
''' tax year end date to switch on the fields that apply only from certain years.
''' </summary>
Module EPSValidation

    ''' <summary>
    ''' Signature a caller can supply to take over error recording. E, EC, the row label and the
    ''' message are all passed ByRef, so the handler may grow the array and advance the counter
    ''' itself.
    ''' </summary>
    Public Delegate Sub dlg_AddExc(ByRef E() As VELROLIXBase.Exceptions, ByRef EC As Integer, ByRef R As String, ByRef M As String)

    ''' <summary>
    ''' Gives the 5th that closes the tax month containing today. The 5th of this month is used
    ''' while today is on or before it, otherwise the 5th of next month. For example, on the 3rd it
    ''' returns the 5th of this month, and on the 20th it returns the 5th of next month.
    ''' </summary>
    Private ReadOnly Property CurrentTaxMonthEnd As Date
        Get
            Dim Tdy As Date = Now.Date
            Dim E As Date = New Date(Tdy.Year, Tdy.Month, 5)
            If E < Tdy Then E = E.AddMonths(1)
            Return E
        End Get
    End Property

    ''' <summary>
    ''' Gives the 6th that opens the next tax month. Because the test uses &lt;=, a call made on the
    ''' 6th itself already returns the 6th of the following month. On the 2nd it returns the 6th of
    ''' this month.
    ''' </summary>
    Public ReadOnly Property NextTaxMonth2 As Date '0:00 6th
        Get
            Dim Tdy As Date = Now.Date
            Dim S As Date = New Date(Tdy.Year, Tdy.Month, 6)
            If S <= Tdy Then S = S.AddMonths(1)
            Return S
        End Get
    End Property

    ''' <summary>
    ''' Returns True only if no check added a message. All messages for the row are added to E/EC or
    ''' sent through dlg, so a single call can report many problems. SF and Ri only shape the row
    ''' label produced by GetID, and a non-blank ApprLevyLimitORide replaces the computed
    ''' apprenticeship levy allowance ceiling.
    ''' </summary>
    Function EPSValidate2013(ByRef R As cEPSBulkImport.EPSRow,
                             ByRef Ri As Integer, ByRef E() As VELROLIXBase.Exceptions, ByRef EC As Integer, SF As Boolean,
                             SkipVal As Boolean, ApprLevyLimitORide As String, dlg As dlg_AddExc) As Boolean
        'dated date in EPS 2013
        EPSValidate2013 = True
        ' With SkipVal set, the row is accepted without running any check and no message is
        ' recorded.
        If SkipVal Then Return True
        EPSValidate2013 = True
        ' A blank PRID with a PayeRef present means the reference matched no stored one. The
        ' PayeRef <> "" guard stops a blank reference from also producing the mismatch message.
        If R.PayeRef = "" Then AddExc(E, EC, GetID(SF, R, Ri), "Missing [PAYE Ref] field.", dlg) : EPSValidate2013 = False
        If R.PRID = "" And R.PayeRef <> "" Then AddExc(E, EC, GetID(SF, R, Ri), "The supplied [PAYE Ref] field does not match with any of the stored PAYE refs.", dlg) : EPSValidate2013 = False

        'get tax year end
        Dim S As String = ""
        Dim ED As Date
        ' In this single-line If, everything after Else runs only when the string parses. That
        ' keeps CDate away from bad text, and a parsed date must be exactly 5 April, giving the
        ' same message as a missing one.
        If Not (Validation.ValidateDateString(R.TaxYearEndDate, True)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invaild or missing [Tax Year End Date] field.", dlg) : EPSValidate2013 = False Else ED = CDate(R.TaxYearEndDate) : If ED.Day <> 5 Or ED.Month <> 4 Then AddExc(E, EC, GetID(SF, R, Ri), "Invaild or missing [Tax Year End Date] field.", dlg) : EPSValidate2013 = False

        'EPS_SD EPS_ED EPS_TMSD EPS_TMED EPS_TYED 
        Dim EPS_SD As Date, EPS_ED As Date, EPS_TMSD As Date, EPS_TMED As Date
        ' Fills the tax-year start and end and the current tax-month bounds. Only EPS_TMED goes on
        ' to the tax-month check, while EPS_SD and EPS_ED bound the no-payment dates and the
        ' ceased date below.
        SetDates(R, EPS_SD, EPS_ED, EPS_TMSD, EPS_TMED)

        'tax month
        If R.TaxMonth = "" Or (CDecL(R.TaxMonth) >= 1 And CDecL(R.TaxMonth) <= 12) Then
            ' A blank month or a numeric month from 1 to 12 is passed to validTaxMonth, which
            ' writes its own message into S. Any other number is rejected in the Else branch.
            If Not (Validation.validTaxMonth(R.TaxMonth, S, EPS_TMED)) Then AddExc(E, EC, GetID(SF, R, Ri), S, dlg) : EPSValidate2013 = False
        Else
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Tax Month] field value.", dlg) : EPSValidate2013 = False
        End If

        'No Payment For Period
        If Not (Validation.validYesNo(R.NoPaymentForPeriod, False)) Then AddExc(E, EC, GetID(SF, R, Ri), "The [No Payment For Period] field must be yes, no, or blank.", dlg) : EPSValidate2013 = False
        ' The two dates are required only when the flag is set. In the Else branch, supplying
        ' either date without the flag is an error.
        If SToB(R.NoPaymentForPeriod) Then
            'present
            Dim NPD2 As Boolean = True, NPD3 As Boolean = True
            ' NPD2 and NPD3 record whether each date parsed. Every later CDate on these fields is
            ' guarded by them, so an unparseable date gives one message instead of a conversion
            ' error.
            If Not (Validation.ValidateDateString(R.NoPaymentDateFrom, True)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invaild or missing [No Payment Date From] field.", dlg) : EPSValidate2013 = False : NPD2 = False
            If Not (Validation.ValidateDateString(R.NoPaymentDateTo, True)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invaild or missing [No Payment Date To] field.", dlg) : EPSValidate2013 = False : NPD3 = False

            'day
            Dim dd As Date
            ' A no-payment period runs from a tax-month start (the 6th) to a tax-month end (the
            ' 5th).
            If NPD2 Then dd = CDate(R.NoPaymentDateFrom) : If dd.Day <> 6 Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date From] should be the 6th of the month.", dlg) : EPSValidate2013 = False
            If NPD3 Then dd = CDate(R.NoPaymentDateTo) : If dd.Day <> 5 Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date To] should be the 5th of the month.", dlg) : EPSValidate2013 = False

            'ranges
            If NPD2 Then
                ' The order check needs both dates. Each bound check below needs only its own
                ' date, so a valid From is still range-checked when To is bad.
                If NPD3 Then
                    'range agreement
                    If CDate(R.NoPaymentDateTo) < CDate(R.NoPaymentDateFrom) Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date From] should be before the [No Payment Date To].", dlg) : EPSValidate2013 = False
                End If
                ' Both dates must lie within the tax year from SetDates. For a year ending 5 April
                ' Y, EPS_SD is 6 April Y-1, and the message quotes 5 April of Y-1.
                If CDate(R.NoPaymentDateFrom) < EPS_SD Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date From] should be after 5th April " & Year(EPS_SD) & ".", dlg) : EPSValidate2013 = False
            End If
            If NPD3 Then
                If CDate(R.NoPaymentDateTo) < EPS_SD Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date To] should be after 5th April " & Year(EPS_SD) & ".", dlg) : EPSValidate2013 = False
            End If
            If NPD2 Then
                'max range
                If CDate(R.NoPaymentDateFrom) > EPS_ED Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date From] should be on or before 5th April " & Year(EPS_ED) & ".", dlg) : EPSValidate2013 = False
            End If
            If NPD3 Then
                If CDate(R.NoPaymentDateTo) > EPS_ED Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date To] should be on or before 5th April " & Year(EPS_ED) & ".", dlg) : EPSValidate2013 = False
            End If

            'end of the current tax month validations
            If NPD2 Then
                ' Neither date may be later than the end of the tax month that today falls in.
                ' Both checks read the clock-based property.
                If CDate(R.NoPaymentDateFrom) > CurrentTaxMonthEnd Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date From] should be before the end of the current tax month.", dlg) : EPSValidate2013 = False
            End If
            If NPD3 Then
                If CDate(R.NoPaymentDateTo) > CurrentTaxMonthEnd Then AddExc(E, EC, GetID(SF, R, Ri), "[No Payment Date To] should be no later the end of the current tax month.", dlg) : EPSValidate2013 = False
            End If
        Else
            'not present
            If R.NoPaymentDateFrom <> "" Or R.NoPaymentDateTo <> "" Then AddExc(E, EC, GetID(SF, R, Ri), "Only include [No Payment Date From] and [No Payment Date To] if [No Payment For Period] Is yes.", dlg) : EPSValidate2013 = False
        End If

        'Period Of Inactivity
        If R.PeriodOfInactivityFrom <> "" Or R.PeriodOfInactivityTo <> "" Then
            ' The block runs if either inactivity date is filled. IPD2 and IPD3 play the same
            ' guarding role as NPD2 and NPD3 above.
            Dim IPD2 As Boolean = True, IPD3 As Boolean = True
            If Not Validation.ValidateDateString(R.PeriodOfInactivityFrom, True) Then AddExc(E, EC, GetID(SF, R, Ri), "Invaild or missing [Period Of Inactivity From] field.", dlg) : EPSValidate2013 = False : IPD2 = False
            If Not Validation.ValidateDateString(R.PeriodOfInactivityTo, True) Then AddExc(E, EC, GetID(SF, R, Ri), "Invaild or missing [Period Of Inactivity To] field.", dlg) : EPSValidate2013 = False : IPD3 = False

            ' When only one date is given, the blank one has already failed ValidateDateString and
            ' had its flag cleared. This line adds the pairing message on top of that.
            If R.PeriodOfInactivityFrom = "" Or R.PeriodOfInactivityTo = "" Then AddExc(E, EC, GetID(SF, R, Ri), "Both [Period Of Inactivity From] and [Period Of Inactivity To] must be present if the other field is present.", dlg)

            'day
            If IPD2 Then
                ' Both dates are compared against a fixed earliest date written in the code, not
                ' against the row's tax year.
                If CDate(R.PeriodOfInactivityFrom) < #4/6/2013# Then AddExc(E, EC, GetID(SF, R, Ri), "[Period Of Inactivity From] should be after 6th April 2013.", dlg) : EPSValidate2013 = False
            End If
            If IPD3 Then
                If CDate(R.PeriodOfInactivityTo) < #4/6/2013# Then AddExc(E, EC, GetID(SF, R, Ri), "[Period Of Inactivity To] should be after 6th April 2013.", dlg) : EPSValidate2013 = False
            End If

            If IPD2 Then
                ' From must equal exactly the next tax-month start from NextTaxMonth2. For
                ' example, a row validated on the 10th needs From to be the 6th of next month, so
                ' the same file can pass on one day and fail on another.
                If CDate(R.PeriodOfInactivityFrom) <> NextTaxMonth2 Then AddExc(E, EC, GetID(SF, R, Ri), "The [Period Of Inactivity From] should be the start of the next tax month.", dlg) : EPSValidate2013 = False
            End If
            If IPD2 Then
                If IPD3 Then
                    'range agreement
                    If CDate(R.PeriodOfInactivityTo) < CDate(R.PeriodOfInactivityFrom) Then AddExc(E, EC, GetID(SF, R, Ri), "[Period Of Inactivity From] should be before the [Period Of Inactivity To].", dlg) : EPSValidate2013 = False : IPD3 = False
                End If
            End If
            If IPD2 Then
                Dim dd As Date = CDate(R.PeriodOfInactivityFrom)
                If dd.Day <> 6 Then AddExc(E, EC, GetID(SF, R, Ri), "[Period Of Inactivity From] should be the 6th of the month.", dlg) : EPSValidate2013 = False
            End If
            If IPD3 Then
                Dim dd As Date = CDate(R.PeriodOfInactivityTo)
                If dd.Day <> 5 Then AddExc(E, EC, GetID(SF, R, Ri), "[Period Of Inactivity To] should be the 5th of the month.", dlg) : EPSValidate2013 = False
            End If
            If IPD2 Then
                If IPD3 Then
                    'max range
                    Dim dd As Date = CDate(R.PeriodOfInactivityTo)
                    ' Rejects a period longer than 12 months. For From on 6 May and To on 5 May of
                    ' the next year, To minus 12 months is 5 May of the From year, which is
                    ' earlier than From, so it passes. For To on 5 June of the next year, the
                    ' result is 5 June, which is later than From, so it fails.
                    If dd.AddMonths(-12) > CDate(R.PeriodOfInactivityFrom) Then AddExc(E, EC, GetID(SF, R, Ri), "[Period of Inactivity] must be less than or equal to 12 months.", dlg) : EPSValidate2013 = False
                End If
            End If
        End If

        ' YesNoVal2 only confirms the text is a recognised yes/no token or blank. Whether the
        ' value means yes is read later through SToB.
        If Not (YesNoVal2(R.EmpAllceInd)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Employment Allowance Indicator] field value.", dlg) : EPSValidate2013 = False


        'De minimis State Aid 
        If IsOpt2021Onwards(R) Then
            ' These flags apply only when IsOpt2021Onwards holds, which includes an unparseable
            ' tax year end date. The amount is checked only for years before the IsOpt2022Onwards
            ' threshold.
            If Not (YesNoVal2(R.DMSAAgri)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Employer is in the agriculuture sector] field value.", dlg) : EPSValidate2013 = False
            If Not (YesNoVal2(R.DMSAFish)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Employer is in the fisheries and aquaculture sector] field value.", dlg) : EPSValidate2013 = False
            If Not (YesNoVal2(R.DMSARoadT)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Employer is in the road transport sector] field value.", dlg) : EPSValidate2013 = False
            If Not (YesNoVal2(R.DMSAInd)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Employer is in the industrial sector] field value.", dlg) : EPSValidate2013 = False
            If Not (YesNoVal2(R.DMSANonApp)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [State aid rules do not apply to Employer] field value.", dlg) : EPSValidate2013 = False
            If Not (IsOpt2022Onwards(R)) Then
                If Not (ValidAmtPence(R.DMSAAmt, 6)) Then AddExc(E, EC, GetID(SF, R, Ri), "If present, De minimis state aid amount must be between 0 and 999999.99", dlg) : EPSValidate2013 = False
            End If

            ' The nested Ifs add the message only when none of the five options is set. The Else
            ' branch is the reverse rule: with the indicator not set, setting any of the options
            ' is an error.
            If SToB(R.EmpAllceInd) Then
                If Not (SToB(R.DMSAAgri)) Then
                    If Not (SToB(R.DMSAFish)) Then
                        If Not (SToB(R.DMSARoadT)) Then
                            If Not (SToB(R.DMSAInd)) Then
                                If Not (SToB(R.DMSANonApp)) Then
                                    AddExc(E, EC, GetID(SF, R, Ri), "If Employment Allowance Indicator is set to ‘yes’ at least one of the De minimis state aid options must be selected.", dlg) : EPSValidate2013 = False
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                If SToB(R.DMSAAgri) OrElse SToB(R.DMSAFish) OrElse SToB(R.DMSARoadT) OrElse SToB(R.DMSAInd) OrElse SToB(R.DMSANonApp) Then
                    AddExc(E, EC, GetID(SF, R, Ri), "[Employment Allowance Indicator] should be set to 'yes' if one of [Agriculture Sector], [Fisheries and aquaculture sector], [Road transport sector], [Industrial sector] or [State aid rules do not apply to Employer] has been selected.", dlg) : EPSValidate2013 = False
                End If
            End If

            ' The not-applicable option excludes the four sector options. Any sector flag combined
            ' with it is an error.
            If SToB(R.DMSAAgri) OrElse SToB(R.DMSAFish) OrElse SToB(R.DMSARoadT) OrElse SToB(R.DMSAInd) Then
                If SToB(R.DMSANonApp) Then
                    AddExc(E, EC, GetID(SF, R, Ri), "[State aid rules do not apply] should not be selected if one of [Agriculture Sector], [Fisheries and aquaculture sector], [Road transport sector], or [Industrial sector] has been selected.", dlg) : EPSValidate2013 = False
                End If
            End If

            If Not (IsOpt2022Onwards(R)) AndAlso SToB(R.DMSANonApp) And R.DMSAAmt <> "" Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Amount of De minimis State aid in Euros] can not be supplied if [State aid rules do not apply to Employer] has been be set.", dlg) : EPSValidate2013 = False
            End If

        End If

        'SMPRecoveredYTD
        If Not (ValidAmtPence(R.SMPRecoveredYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of SMP Recovered] figure.", dlg) : EPSValidate2013 = False
        'SPPRecoveredYTD
        If Not (ValidAmtPence(R.SPPRecoveredYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of SPP Recovered] figure.", dlg) : EPSValidate2013 = False
        'SAPRecoveredYTD
        If Not (ValidAmtPence(R.SAPRecoveredYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of SAP Recovered] figure.", dlg) : EPSValidate2013 = False
        'ShPPRecoveredYTD
        If Not (ValidAmtPence(R.ShPPRecoveredYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of ShPP Recovered] figure.", dlg) : EPSValidate2013 = False
        'SPBPRecoveredYTD
        If IsOpt2021Onwards(R) Then
            ' The SPBP recovered amount applies only from the IsOpt2021Onwards threshold, and the
            ' SNCP amount only from the IsOpt2526Onwards threshold. Before those years the fields
            ' are not validated here, but ValidPFP still counts them as content.
            If Not (ValidAmtPence(R.SPBPRecoveredYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of SPBP Recovered] figure.", dlg) : EPSValidate2013 = False
        End If
        'SNCPRecoveredYTD
        If IsOpt2526Onwards(R) Then
            If Not (ValidAmtPence(R.SNCPRecoveredYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of SNCP Recovered] figure.", dlg) : EPSValidate2013 = False
        End If
        'NICCompensationOnSMPYTD
        If Not (ValidAmtPence(R.NICCompensationOnSMPYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of NIC Compensation On SMP] figure.", dlg) : EPSValidate2013 = False
        'NICCompensationOnSPPYTD
        If Not (ValidAmtPence(R.NICCompensationOnSPPYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of NIC Compensation On SPP] figure.", dlg) : EPSValidate2013 = False
        'NICCompensationOnSAPYTD
        If Not (ValidAmtPence(R.NICCompensationOnSAPYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of NIC Compensation On SAP] figure.", dlg) : EPSValidate2013 = False
        'NICCompensationOnShPPYTD
        If Not (ValidAmtPence(R.NICCompensationOnShPPYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of NIC Compensation On ShPP] figure.", dlg) : EPSValidate2013 = False
        'NICCompensationOnSPBPYTD
        If IsOpt2021Onwards(R) Then
            ' The NIC compensation amounts follow the same year gates as the recovered amounts
            ' above.
            If Not (ValidAmtPence(R.NICCompensationOnSPBPYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of NIC Compensation On SPBP] figure.", dlg) : EPSValidate2013 = False
        End If
        'NICCompensationOnSNCPYTD
        If IsOpt2526Onwards(R) Then
            If Not (ValidAmtPence(R.NICCompensationOnSNCPYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of NIC Compensation On SNCP] figure.", dlg) : EPSValidate2013 = False
        End If
        'CISDeductionsSufferedYTD
        If Not (ValidAmtPence(R.CISDeductionsSufferedYTD, 10)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Value of CIS Deductions suffered] figure.", dlg) : EPSValidate2013 = False
        ' From the IsOpt2023Onwards threshold, any positive CIS deduction needs COTaxRef on the
        ' row. A zero or blank amount passes without it.
        If IsOpt2023Onwards(R) Then
            ' From Apr 2023, [Value of CIS Deductions suffered] must not be >0 if the user has not yet added CoTaxRef to the payroll record 
            If (CDecS(R.CISDeductionsSufferedYTD) > 0) And R.COTaxRef = "" Then AddExc(E, EC, GetID(SF, R, Ri), "The corporation tax reference must be added to the payroll record before CIS deductions can be included on an Employer Payment Summary.", dlg) : EPSValidate2013 = False
        End If

        'at least one of [No Payment For Period], [Period Of Inactivity], [Account Information], [Recoverable Amounts Year to Date], [Apprenticeship Levy] or [Employment Allowance Indicator] must be submitted.
        If Not (ValidPFP(R)) Then AddExc(E, EC, GetID(SF, R, Ri), "On an EPS, at least one of [No Payment For Period], [Period Of Inactivity], [Account Information], [Recoverable Amounts Year to Date], [Apprenticeship Levy] or [Employment Allowance Indicator] must be submitted.", dlg) : EPSValidate2013 = False

        'Account Information
        If Not (Validation.ValidBSNR(R.SortCode, 6, True)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Sort Code] value.", dlg) : EPSValidate2013 = False
        ' Sort code and account number are checked with their own lengths (6 and 8).
        ' MissingBankAccDets then rejects any partial set of account details.
        If Not (Validation.ValidBSNR(R.AccountNo, 8, True)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Account Number] value.", dlg) : EPSValidate2013 = False

        'Account Holder's name
        If MissingBankAccDets(R) Then AddExc(E, EC, GetID(SF, R, Ri), "Please make sure that all the bank account details have been entered.", dlg) : EPSValidate2013 = False

        ' Blank is accepted alongside yes and no for both submission flags.
        If Not (Validation.validYesNo(R.FinalSubmission, False)) Then AddExc(E, EC, GetID(SF, R, Ri), "The [Final Submission] field must be yes, no, or blank.", dlg) : EPSValidate2013 = False
        If Not (Validation.validYesNo(R.SchemeCeased, False)) Then AddExc(E, EC, GetID(SF, R, Ri), "The [Scheme Ceased Final Submission] field must be yes, no, or blank.", dlg) : EPSValidate2013 = False

        Dim CeasedDateGiven As Boolean = (R.CeasedDate <> ""), CSD As Date
        ' A ceased date that fails parsing clears CeasedDateGiven, so the CDate below never sees
        ' bad text. Blank is tolerated by this call, which passes False where the required dates
        ' above pass True. The next two lines tie the date to the ceased flag in both directions.
        If Not (Validation.ValidateDateString(R.CeasedDate, False)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Date Scheme Ceased] field.", dlg) : EPSValidate2013 = False : CeasedDateGiven = False
        If SToB(R.SchemeCeased) And R.CeasedDate = "" Then AddExc(E, EC, GetID(SF, R, Ri), "The [Date Scheme Ceased] field must be present if [Scheme Ceased Final Submission] is yes.", dlg) : EPSValidate2013 = False
        If Not (SToB(R.SchemeCeased)) And R.CeasedDate <> "" Then AddExc(E, EC, GetID(SF, R, Ri), "The [Scheme Ceased Final Submission] field must be yes if [Date Scheme Ceased] is present.", dlg) : EPSValidate2013 = False
        If CeasedDateGiven Then
            CSD = CDate(R.CeasedDate)
            ' The comparison is against the date part of the clock, so today itself passes.
            If CSD > Now.Date Then AddExc(E, EC, GetID(SF, R, Ri), "The [Date Scheme Ceased] must be today or earlier.", dlg) : EPSValidate2013 = False
        End If
        'not ceased in selected tax year
        If Not (ValidCeasedInTaxYear(R.CeasedDate, EPS_SD, EPS_ED)) Then AddExc(E, EC, GetID(SF, R, Ri), "The [Date Scheme Ceased] must be within the selected tax year.", dlg) : EPSValidate2013 = False

        'Apprenticeship Levy
        If IsOpt1718Onward(R) Then
            ' The ceiling comes from ALAllowance for the tax year end, unless the caller passes a
            ' non-blank override string, which is converted with CDecS and used instead.
            Dim ALAmntLim As Decimal = ALAllowance(EPS_ED)
            If ApprLevyLimitORide <> "" Then ALAmntLim = CDecS(ApprLevyLimitORide)

            'amounts
            If Not (ValidAmtPence(R.ALLevyDueYTD, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Apprenticeship Levy Due YTD] figure.", dlg) : EPSValidate2013 = False
            If Not (ValidAmtPence(R.ALAnnualAllce, 8)) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Apprenticeship Levy Annual Allowance] figure.", dlg) : EPSValidate2013 = False

            ' The allowance is compared with the ceiling only after it is known to be non-blank
            ' and well formed. Otherwise CDecS would be handed text that ValidAmtPence has already
            ' rejected, which would add a second message.
            If R.ALAnnualAllce <> "" Then
                If ValidAmtPence(R.ALAnnualAllce, 8) Then
                    If CDecS(R.ALAnnualAllce) > ALAmntLim Then
                        'more than prior tax year limit
                        AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Apprenticeship Levy Annual Allowance] figure.", dlg) : EPSValidate2013 = False
                    End If
                End If
            End If
            If R.ALTaxMonth <> "" Then
                ' Only a non-blank levy month is range-checked. Month 0 or 13 fails.
                If (CDecL(R.ALTaxMonth) < 1 OrElse CDecL(R.ALTaxMonth) > 12) Then
                    AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Apprenticeship Levy Tax Month] field value.", dlg) : EPSValidate2013 = False
                End If
            End If
            ' The three levy fields are all-or-none. For example, a due amount and a month with no
            ' allowance gives this message.
            If Not ((R.ALAnnualAllce = "" And R.ALLevyDueYTD = "" And R.ALTaxMonth = "") Or (R.ALAnnualAllce <> "" And R.ALLevyDueYTD <> "" And R.ALTaxMonth <> "")) Then
                AddExc(E, EC, GetID(SF, R, Ri), "If one of [Apprenticeship Levy Due YTD], [Apprenticeship Levy Annual Allowance] or [Apprenticeship Levy Tax Month] has been entered then all are required.", dlg) : EPSValidate2013 = False
            End If
        End If

    End Function

    ''' <summary>
    ''' With no delegate, E is grown to EC+1 slots with Preserve, the new exception goes in slot EC,
    ''' and EC is then incremented. Starting from EC=0, E ends with one element and EC becomes 1.
    ''' With a delegate, only the delegate runs, so any growing of E and EC is up to it.
    ''' </summary>
    Sub AddExc(ByRef E() As VELROLIXBase.Exceptions, ByRef EC As Integer, ByRef R As String, ByRef M As String, dlg As dlg_AddExc)
        If dlg Is Nothing Then
            ReDim Preserve E(EC)
            E(EC) = New VELROLIXBase.Exceptions
            E(EC).R = R
            E(EC).Msg = M
            EC += 1
        Else
            dlg(E, EC, R, M)
        End If

    End Sub

    ''' <summary>
    ''' The label is the row index, followed by a dash and the PAYE reference when one is present.
    ''' Row 12 with reference 123/AB gives "12-123/AB", and row 12 with no reference gives "12".
    ''' </summary>
    Function GetID(SF As Boolean, R As cEPSBulkImport.EPSRow, Ri As Integer) As String
        GetID = CStr(Ri)
        If R.PayeRef <> "" Then
            GetID = GetID & "-" & R.PayeRef
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive check that the text is a recognised true/false token or blank. Every
    ''' accepted form returns True and anything else returns False, so the result says whether the
    ''' text is valid, not whether it means yes.
    ''' </summary>
    Function YesNoVal2(ByRef S As String) As Boolean
        YesNoVal2 = False
        Select Case UCase(S)
            Case "TRUE", "YES", "T", "Y", "1"
                YesNoVal2 = True
            Case "FALSE", "NO", "F", "N", "0"
                YesNoVal2 = True
            Case ""
                YesNoVal2 = True
        End Select
    End Function

    ''' <summary>
    ''' Returns False when all four details are blank, and also when holder name, account number and
    ''' sort code are all present, whatever the building society reference holds. Any other mix
    ''' returns True. For example, only a building society reference, or only a sort code, counts as
    ''' missing details.
    ''' </summary>
    Public Function MissingBankAccDets(R As cEPSBulkImport.EPSRow) As Boolean
        MissingBankAccDets = False
        If R.AccountHoldersName = "" And
                R.AccountNo = "" And
                R.SortCode = "" And
                R.BuildingSocRef = "" Then
            'exit if all missing - not an error
        ElseIf R.AccountHoldersName <> "" And
                R.AccountNo <> "" And
                R.SortCode <> "" Then
            'exit if all present - not an error
        Else
            MissingBankAccDets = True
        End If
    End Function

    ''' <summary>
    ''' EPS_ED falls back to a fixed date written in the code when the row's tax year end is not a
    ''' date. EPS_SD is one year earlier plus one day, so 5 April Y gives 6 April Y-1. The tax month
    ''' starts on the 6th on or before today and ends the day before the same day next month. For
    ''' example, on the 3rd the start is the 6th of last month and the end is the 5th of this month.
    ''' </summary>
    Private Sub SetDates(R As cEPSBulkImport.EPSRow, ByRef EPS_SD As Date, ByRef EPS_ED As Date, ByRef EPS_TMSD As Date, ByRef EPS_TMED As Date)
        'https://www.gov.uk/deadlines-for-reporting-expenses-benefits-andor-pay-through-the-payroll
        'the tax month end is 5th of the next month
        'The tax month start is 6th of the current month

        EPS_ED = #4/5/2016# 'EPS date - end of year
        If IsDate(R.TaxYearEndDate) Then
            EPS_ED = CDate(R.TaxYearEndDate)
        End If
        EPS_SD = DateAdd(DateInterval.Year, -1, EPS_ED) 'EPS start of year
        EPS_SD = DateAdd(DateInterval.Day, 1, EPS_SD)

        'date ranges
        EPS_TMSD = New Date(Now.Year, Now.Month, 6)
        If EPS_TMSD > Now.Date Then
            EPS_TMSD = DateAdd(DateInterval.Month, -1, EPS_TMSD)
        End If
        EPS_TMED = DateAdd(DateInterval.Month, 1, EPS_TMSD)
        EPS_TMED = DateAdd(DateInterval.Day, -1, EPS_TMED)
    End Sub

    ''' <summary>
    ''' A blank or unparseable ceased date passes here because the format was already reported
    ''' above. A parsed date must fall inclusively between EPS_SD and EPS_ED.
    ''' </summary>
    Private Function ValidCeasedInTaxYear(ceasedDate As String, ByRef EPS_SD As Date, ByRef EPS_ED As Date) As Boolean
        Dim CSD As Date
        ValidCeasedInTaxYear = True
        If IsDate(ceasedDate) Then
            CSD = CDate(ceasedDate)
            If CSD < EPS_SD Or CSD > EPS_ED Then ValidCeasedInTaxYear = False
        End If
    End Function
    ''' <summary>
    ''' Fails only when the row carries no content at all. Yes on Final Submission, Scheme Ceased or
    ''' No Payment For Period counts as content, and so does any filled inactivity, amount, bank or
    ''' allowance-indicator field. From the IsOpt1718Onward threshold, any filled levy field also
    ''' counts, while for earlier years the levy fields are not considered.
    ''' </summary>
    Private Function ValidPFP(R As cEPSBulkImport.EPSRow) As Boolean
        ValidPFP = True
        If Not (SToB(R.FinalSubmission)) AndAlso
                Not (SToB(R.SchemeCeased)) AndAlso
                    Not (SToB(R.NoPaymentForPeriod)) AndAlso
                        R.PeriodOfInactivityFrom = "" AndAlso
                            R.PeriodOfInactivityTo = "" AndAlso
                                R.SMPRecoveredYTD = "" AndAlso
                                    R.SAPRecoveredYTD = "" AndAlso
                                        R.ShPPRecoveredYTD = "" AndAlso
                                            R.SPPRecoveredYTD = "" AndAlso
                                                R.SPBPRecoveredYTD = "" AndAlso
                                                    R.SNCPRecoveredYTD = "" AndAlso
                                                        R.NICCompensationOnSAPYTD = "" AndAlso
                                                            R.NICCompensationOnSMPYTD = "" AndAlso
                                                                R.NICCompensationOnShPPYTD = "" AndAlso
                                                                    R.NICCompensationOnSPPYTD = "" AndAlso
                                                                        R.NICCompensationOnSPBPYTD = "" AndAlso
                                                                            R.NICCompensationOnSNCPYTD = "" AndAlso
                                                                                R.CISDeductionsSufferedYTD = "" AndAlso
                                                                                    R.AccountHoldersName = "" AndAlso
                                                                                        R.AccountNo = "" AndAlso
                                                                                            R.SortCode = "" AndAlso
                                                                                                R.BuildingSocRef = "" AndAlso
                                                                                                    R.EmpAllceInd = "" Then
            If IsOpt1718Onward(R) Then
                If R.ALAnnualAllce = "" AndAlso R.ALTaxMonth = "" AndAlso R.ALLevyDueYTD = "" Then
                    ValidPFP = False
                End If
            Else
                ValidPFP = False
            End If
        End If
    End Function


    ''' <summary>
    ''' Each IsOpt helper compares the row's tax year end with the literal bounds in its own If.
    ''' When CDate throws on a blank or bad date, the Catch returns True, so such a row is treated
    ''' as falling in the range and gets the later-year checks.
    ''' </summary>
    Private Function IsOpt1415(R As cEPSBulkImport.EPSRow) As Boolean
        Try
            'opt  6th April 2014 - 5th April 2015
            If CDate(R.TaxYearEndDate) >= #4/6/2014# And CDate(R.TaxYearEndDate) <= #4/5/2015# Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    Private Function IsOpt1617(R As cEPSBulkImport.EPSRow) As Boolean
        Try
            'opt  6th April 2016 - 5th April 2017
            If CDate(R.TaxYearEndDate) >= #4/6/2016# And CDate(R.TaxYearEndDate) <= #4/5/2017# Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    Private Function IsOpt1718(R As cEPSBulkImport.EPSRow) As Boolean
        Try
            'opt  6th April 2017 - 5th April 2018
            If CDate(R.TaxYearEndDate) >= #4/6/2017# And CDate(R.TaxYearEndDate) <= #4/5/2018# Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' This is an open-ended lower bound, so it enables the apprenticeship levy checks and the levy
    ''' part of ValidPFP for every later tax year end.
    ''' </summary>
    Private Function IsOpt1718Onward(R As cEPSBulkImport.EPSRow) As Boolean
        Try
            'opt  6th April 2017 onwards
            If CDate(R.TaxYearEndDate) >= #4/6/2017# Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    Private Function IsOpt2526Onwards(R As cEPSBulkImport.EPSRow) As Boolean
        Try
            '6th April 2025 onwards
            If CDate(R.TaxYearEndDate) >= #4/6/2025# Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' The threshold compared here is the literal date in the If. The De minimis flags, the SPBP
    ''' amounts and the CIS reference gate each depend on one of these helpers.
    ''' </summary>
    Private Function IsOpt2021Onwards(R As cEPSBulkImport.EPSRow) As Boolean
        Try
            '6th April 2020 onwards
            If CDate(R.TaxYearEndDate) >= #4/6/2020# Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    Private Function IsOpt2022Onwards(R As cEPSBulkImport.EPSRow) As Boolean
        Try
            '6th April 2021 onwards
            If CDate(R.TaxYearEndDate) >= #4/6/2021# Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    Private Function IsOpt2023Onwards(R As cEPSBulkImport.EPSRow) As Boolean
        Try
            '6th April 2022 onwards
            If CDate(R.TaxYearEndDate) >= #4/6/2022# Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function


End Module
