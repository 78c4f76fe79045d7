Imports VELROLIXBase
Imports VELROLIXBase.Misc

Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport
    ''' <summary>
    ''' Checks one imported row R against its field rules and cross-field rules, using the tax year
    ''' end held in UseTaxYearEnd, and returns the outcome. E and EC arrive ByRef and are handed to
    ''' AddExc with every message, so whatever AddExc records reaches the caller through them. Ri
    ''' and SF are used only as arguments to GetID, together with R and, inside the employment loop,
    ''' the index j. GetID's result is what each message is filed under.
    ''' </summary>
    Private Function Validate2013(ByRef R As FPSRow, ByRef Ri As Integer, ByRef E() As Exceptions, ByRef EC As Integer, Optional ByVal SF As Boolean = False) As Boolean
        ' With SkipVal set, the row passes at once and nothing is recorded against it.
        If SkipVal = True Then Return True
        ' The result starts True and is only ever cleared, never set back. Every later check still
        ' runs after a failure, so all the problems for the row are recorded in one pass.
        Validate2013 = True


        ' Header and Payroll Data
        If UsePR = True Then
            ' Both PAYE reference checks sit inside UsePR. When UsePR is False, the header
            ' reference is neither required nor matched against the stored refs. In VB a string
            ' that is Nothing compares equal to "", so an unset PAYEREF counts as missing here in
            ' the same way as an empty one.
            If R.PAYEREF = "" Then AddExc(E, EC, GetID(SF, R, Ri), "Missing [PAYE Ref] field.") : Validate2013 = False
            ' PRID stays blank when the supplied ref matched no stored ref. Requiring PAYEREF here
            ' keeps a missing ref from being reported a second time, since the line above already
            ' covers that case.
            If R.PRID = "" And R.PAYEREF <> "" Then AddExc(E, EC, GetID(SF, R, Ri), "The supplied [PAYE Ref] field does not match with any of the stored PAYE refs.") : Validate2013 = False
        End If

        'Employee NI Details
        If Not ValidNINO(R.EDNINO) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [NI Number] field.") : Validate2013 = False
        ' The pattern passed here needs an ASCII letter as its first character, so a title such as
        ' "1st", or one with a leading space, cannot match it. After the first letter the pattern
        ' allows anything. Title is the only field given the "H" code.
        If Not ValidString(R.EDTtl, 0, 35, "H", "^[A-Za-z].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Title] field.") : Validate2013 = False
        ' Neither forename is tested for presence on its own here. Presence is checked jointly
        ' with Initials a few lines down, so any one of the three can carry the name.
        If Not ValidString(R.EDFore1, 0, 35, "D", "^[A-Za-z].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Forename 1] field.") : Validate2013 = False
        If Not ValidString(R.EDFore2, 0, 35, "D", "^[A-Za-z].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Forename 2] field.") : Validate2013 = False
        ' The initials pattern allows only letters and spaces after a leading letter, so "J A"
        ' matches but "J.A" and "J-A" do not. Its limit argument is 5, not the 35 used for the
        ' other name fields, and no code letter is passed (an empty string).
        If Not ValidString(R.EDInitials, 0, 5, "", "^[A-Za-z][A-Za-z ]*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Initials] field.") : Validate2013 = False
        ' Surname is the only employee name field given 1 rather than 0 as its second argument.
        ' Periods Covered uses 1 in the same position, and the existing comment there describes
        ' that as making the field required.
        If Not ValidString(R.EDSur, 1, 35, "D", "^[A-Za-z].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Surname] field.") : Validate2013 = False
        ' At least one of these three must be present; a surname alone is not enough.
        If R.EDFore1 = "" And R.EDFore2 = "" And R.EDInitials = "" Then AddExc(E, EC, GetID(SF, R, Ri), "Either employee [Forename] or [Initials] are required.") : Validate2013 = False

        ' All four address lines share one pattern, which lets a letter or a digit start the line,
        ' so "12 High Street" matches. The name fields would not allow this, since their pattern
        ' needs a letter first.
        If Not ValidString(R.EDAddLine1, 0, 35, "G", "^[A-Za-z0-9].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 1] field.") : Validate2013 = False
        If Not ValidString(R.EDAddLine2, 0, 35, "G", "^[A-Za-z0-9].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 2] field.") : Validate2013 = False
        If Not ValidString(R.EDAddLine3, 0, 35, "G", "^[A-Za-z0-9].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 3] field.") : Validate2013 = False
        If Not ValidString(R.EDAddLine4, 0, 35, "G", "^[A-Za-z0-9].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 4] field.") : Validate2013 = False
        ' The postcode pattern only rules out a leading space. "AB1 2CD" matches and " AB1 2CD"
        ' does not, but the pattern says nothing about the shape of the postcode itself. The limit
        ' passed is 10 and the code is "B".
        If Not ValidString(R.EDAddUKPostcode, 0, 10, "B", "^[^ ].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Postcode] field.") : Validate2013 = False
        ' The foreign country uses the letter-first pattern, so a country name starting with a
        ' digit cannot match. It is also the trigger value passed to ValidateFCAL a few lines
        ' down.
        If Not ValidString(R.EDAddForeignCountry, 0, 35, "G", "^[A-Za-z].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Country] field.") : Validate2013 = False


        ' A UK postcode and a foreign country cannot both be given. Supplying neither passes this
        ' check.
        If R.EDAddUKPostcode <> "" And R.EDAddForeignCountry <> "" Then AddExc(E, EC, GetID(SF, R, Ri), "Please only supply one of [UK Post Code] or [Non UK Country].") : Validate2013 = False
        ' The three ValidateAdd calls that follow each take all four address lines plus one
        ' trigger value: the country here, then the NI number, then the start date. Each has its
        ' own message, so a row with a country, no NI number and a start date can collect all
        ' three address messages.
        If Not ValidateFCAL(R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, R.EDAddForeignCountry) Then AddExc(E, EC, GetID(SF, R, Ri), "At least 2 address lines are required if [Country] is supplied.") : Validate2013 = False
        ' Two address lines are needed when the NI number is blank. The last argument is that
        ' minimum.
        If Not ValidateAddNINO(R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, R.EDNINO, 2) Then AddExc(E, EC, GetID(SF, R, Ri), "At least 2 address lines are required if [NI Number] is not supplied.") : Validate2013 = False
        ' The start date comes from the employments in R.Payts, so a start date there demands two
        ' address lines.
        If Not ValidateAddSD(R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, GetStartDate(R.Payts)) Then AddExc(E, EC, GetID(SF, R, Ri), "At least 2 address lines are required if [Start Date] is supplied.") : Validate2013 = False

        ' Both branches run the same checks. Only the second argument to ValidateDate differs:
        ' False when PToNI(R) holds, True otherwise.
        If PToNI(R) = True Then
            ' The format check comes first and the value checks sit in its Else branch. A badly
            ' formatted birth date therefore yields only the format message, and ValidateDate
            ' never receives text that ValidateDateString refused.
            If Not ValidateDateString(R.EDBirthDate, False) Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Birth Date] is not in correct date format") : Validate2013 = False
            Else
                If Not ValidateDate(R.EDBirthDate, False) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.") : Validate2013 = False
                ' Now is passed as the reference point for the 130-year range, so the outcome for
                ' a birth date close to that edge can depend on the day the file is validated.
                If Not ValidateDateRngV2(R.EDBirthDate, Now, 130) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.") : Validate2013 = False
            End If
        Else
            If Not ValidateDateString(R.EDBirthDate, False) Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Birth Date] is not in correct date format") : Validate2013 = False
            Else
                If Not ValidateDate(R.EDBirthDate, True) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.") : Validate2013 = False
                If Not ValidateDateRngV2(R.EDBirthDate, Now, 130) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.") : Validate2013 = False
            End If
        End If

        ' EDGender is read again inside the employment loop, by GetGender for the SMP rule and by
        ' ValidMaleNIL for each NI letter, so the value checked here feeds both of those rules as
        ' well.
        If Not ValidateGender(R.EDGender) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Gender] value.") : Validate2013 = False
        ' The pattern ^.*$ places no restriction on which characters are used. The passport number
        ' is therefore limited only by the other arguments given to ValidString.
        If Not ValidString(R.EDPassportNumber, 0, 35, "G", "^.*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Passport Number] field.") : Validate2013 = False

        ' The partner NI number goes through the same ValidNINO call as the employee's. It is
        ' passed again later to ValidatePDForASPP along with the partner names.
        If Not ValidNINO(R.EDPtnrNINO) Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner NI Number] field.") : Validate2013 = False
        If Not ValidString(R.EDPtnrFore1, 0, 35, "D", "^[A-Za-z].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner Forename 1] field.") : Validate2013 = False
        If Not ValidString(R.EDPtnrFore2, 0, 35, "D", "^[A-Za-z].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner Forename 2] field.") : Validate2013 = False
        If Not ValidString(R.EDPtnrInitials, 0, 5, "", "^[A-Za-z][A-Za-z ]*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner Initials] field.") : Validate2013 = False
        ' The partner surname passes 0 in the second argument where the employee surname passes 1.
        ' Whether the partner surname is needed is decided only by the two pairing rules that
        ' follow.
        If Not ValidString(R.EDPtnrSur, 0, 35, "D", "^[A-Za-z].*$") Then AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner Surname] field.") : Validate2013 = False
        ' The partner name rule runs both ways. A surname needs a forename or initials (this
        ' line), and a forename or initials need a surname (next line). All four blank passes
        ' both.
        If R.EDPtnrFore1 = "" And R.EDPtnrFore2 = "" And R.EDPtnrInitials = "" And R.EDPtnrSur <> "" Then AddExc(E, EC, GetID(SF, R, Ri), "Either the [Partner Forename] or [Partner Initials] are required.") : Validate2013 = False
        ' Partner initials "J" with a blank surname fail this line, while "J" with surname "Smith"
        ' passes both pairing rules. A surname with no forename or initials is caught by the line
        ' above instead.
        If (R.EDPtnrFore1 <> "" Or R.EDPtnrFore2 <> "" Or R.EDPtnrInitials <> "") And R.EDPtnrSur = "" Then AddExc(E, EC, GetID(SF, R, Ri), "The [Partner Surname] is required.") : Validate2013 = False


        'EmployeePayrollDetails 
        If R.Payts Is Nothing OrElse R.Payts.Length = 0 Then
            ' Is Nothing is tested first, and OrElse keeps .Length from being read on a Nothing
            ' array. Either a missing or an empty Payts list therefore gives this single message,
            ' and no employment is checked.
            AddExc(E, EC, GetID(SF, R, Ri), "There are no employment details on the file.") : Validate2013 = False
        ElseIf R.Payts.Length > 15 Then
            ' Above 15 employments, none of them is checked, because the loop runs only in the
            ' Else branch.
            AddExc(E, EC, GetID(SF, R, Ri), "The maximum number of employment details has been exceeded.") : Validate2013 = False
        Else
            ' From here on GetID receives j, so each exception points at the individual
            ' employment.
            For j = 0 To R.Payts.Length - 1

                ' Throughout this loop, validYesNo gets False for fields whose message allows a
                ' blank. The car amendment indicator, whose message speaks of a missing value, is
                ' the one call that passes True.
                If Not validYesNo(R.Payts(j).EtOccPenInd, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Occ Pen Indicator] field must be yes, no, or blank.") : Validate2013 = False
                ' Fields introduced in later years are checked only once UseTaxYearEnd reaches
                ' that year. For earlier year ends, whatever they hold goes unchecked.
                If UseTaxYearEnd >= 2021 AndAlso Not validYesNo(R.Payts(j).EtOffPayrollWorker, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Off Payroll Worker] field must be yes, no, or blank.") : Validate2013 = False
                ' The workplace postcode is checked only from the 2026 year end. In that same year
                ' range it also becomes required for certain NI letters through ValidReqPC in the
                ' NI letter loop.
                If UseTaxYearEnd >= 2026 AndAlso Not ValidatePostCode(R.Payts(j).WorkplacePostcode) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Workplace Postcode] field.") : Validate2013 = False

                'Starting details
                If Not ValidateDateString(R.Payts(j).EtStrStartDate, False) Then
                    AddExc(E, EC, GetID(SF, R, Ri), "[Start Date] is not in correct date format") : Validate2013 = False
                Else
                    ' As with the birth date, ValidateDate and ValidSLDate run only on a start
                    ' date that passed the format check. ValidateDateString gets False here, as
                    ' for the leaving and payment dates, whereas the car dates whose messages
                    ' speak of a missing value pass True.
                    If Not ValidateDate(R.Payts(j).EtStrStartDate, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invaild [Start Date] field.") : Validate2013 = False
                    ' The same ValidSLDate call is used for the leaving date further down, where
                    ' it produces the same 30-day-in-the-future message.
                    If Not ValidSLDate(R.Payts(j).EtStrStartDate) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The value of the [Start Date] field cannot be more than 30 days in the future.") : Validate2013 = False
                End If
                ' ValidateStartDec checks only the declaration's own value. The rules tying the
                ' declaration to the start date, the seconded options and the occupational pension
                ' come after it.
                If Not ValidateStartDec(R.Payts(j).EtStrStartDec) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Start Dec] field.  The starting declaration must be A, B, C, or blank.") : Validate2013 = False
                ' IsSDR receives the whole employment and decides whether the start-date rule
                ' applies. Because of the And with a blank EtStrStartDec, any non-blank
                ' declaration clears this rule, whatever IsSDR returns.
                If IsSDR(R.Payts(j)) And R.Payts(j).EtStrStartDec = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "If the [Start Date] field is present, either the starting declaration, one of the seconded fields, or both the [Occ Pen Indicator] and [Occ Pen Amount] fields must be entered.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtStrStudentLoan, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Has Student Loan] field must be yes, no, or blank.") : Validate2013 = False
                ' The postgraduate loan flag is checked from the 2020 year end, the same year in
                ' which the postgraduate loan amounts are checked further down.
                If UseTaxYearEnd >= 2020 AndAlso Not validYesNo(R.Payts(j).HasPostGrad, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Has Post Graduate Loan] field must be yes, no, or blank.") : Validate2013 = False

                'Seconded Options
                If Not validYesNo(R.Payts(j).EtStrSecondedStayOver6Months, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Seconded (183 days or more)] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtStrSecondedStayLessThan6Months, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Seconded (less than 183 days)] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtStrSecondedInOutUK, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Seconded (In Out)] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtStrSecondedEEACommCit, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [EEA Citizen] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtStrSecondedEPM6, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [EPM6] field.") : Validate2013 = False

                ' ValidSecOpt and IsSeconded both take only the three seconded stay fields. The
                ' EEA and EPM6 flags are not part of the combination check; they are tied to the
                ' seconded options through IS_S instead.
                If Not ValidSecOpt(R.Payts(j).EtStrSecondedStayOver6Months, R.Payts(j).EtStrSecondedStayLessThan6Months, R.Payts(j).EtStrSecondedInOutUK) Then AddExc(E, EC, GetID(SF, R, Ri, j), "An invalid combination of seconded options has been selected.") : Validate2013 = False
                ' Computed once and reused by the EEA, EPM6 and starting declaration rules below.
                Dim IS_S = IsSeconded(R.Payts(j).EtStrSecondedStayOver6Months, R.Payts(j).EtStrSecondedStayLessThan6Months, R.Payts(j).EtStrSecondedInOutUK)
                ' With IS_S False, an EEA flag that SToB reads as True fails this line. The same
                ' EEA flag passes once any seconded option makes IsSeconded True. The EPM6 flag on
                ' the next line follows the same pattern.
                If IS_S = False And SToB(R.Payts(j).EtStrSecondedEEACommCit) = True Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [EEA Citizen] field can only be set if one of the seconded fields has been entered.") : Validate2013 = False
                If IS_S = False And SToB(R.Payts(j).EtStrSecondedEPM6) = True Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [EPM6] field can only be set if one of the seconded fields has been entered.") : Validate2013 = False

                ' Seconded options and a starting declaration cannot both be given.
                If IS_S = True AndAlso R.Payts(j).EtStrStartDec <> "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Start Dec] field must be blank if one of the seconded fields has been entered.") : Validate2013 = False
                ' With a starting declaration present, this line fails only when the indicator
                ' reads as yes and an amount is also given. A declaration with the indicator set
                ' to yes but no amount passes this rule.
                If R.Payts(j).EtStrStartDec <> "" And SToB(R.Payts(j).EtOccPenInd) = True And R.Payts(j).EtStrOccPensionAmount <> "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Start Dec] field must be blank if [Occ Pen Indicator] and [Occ Pen Amount] field are present.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtStrOccPensionBereaved, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Occ Pen Bereaved] field must be yes, no, or blank.") : Validate2013 = False
                ' The amount check runs even when the indicator is not set. The requirement that
                ' links the amount to the indicator comes two lines down, so a bad amount with no
                ' indicator can raise both messages.
                If Not ValidAmtPence(R.Payts(j).EtStrOccPensionAmount, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Occ Pen Amount] value.") : Validate2013 = False
                ' These rules form a chain: a Bereaved value needs an amount, and the amount needs
                ' the indicator set to yes (next line).
                If R.Payts(j).EtStrOccPensionAmount = "" And R.Payts(j).EtStrOccPensionBereaved <> "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "An [Occ Pen Amount] value is required if the [Occ Pen Bereaved] field is present.") : Validate2013 = False
                ' An amount with the indicator blank or no fails here. The indicator set to yes
                ' with no amount is not refused by this line.
                If R.Payts(j).EtStrOccPensionAmount <> "" And SToB(R.Payts(j).EtOccPenInd) = False Then AddExc(E, EC, GetID(SF, R, Ri, j), "[Occ Pen Indicator] is required if the [Occ Pen Amount] field is present.") : Validate2013 = False

                ' The Pay ID and the old Pay ID use a pattern that only forbids a leading space.
                ' The code "G" and the limit of 35 match those used for the address lines.
                If Not ValidString(R.Payts(j).EtPayId, 0, 35, "G", "^[^ ].*$") Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Pay ID] field.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtPayIdChgdPayrollIdChangedIndicator, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Pay ID Changed] field must be yes, no, or blank.") : Validate2013 = False
                If Not ValidString(R.Payts(j).EtPayIdChgdOldPayrollId, 0, 35, "G", "^[^ ].*$") Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Old Pay ID] field.") : Validate2013 = False
                ' A changed indicator of yes needs the current Pay ID. The old Pay ID is not
                ' required by this rule.
                If SToB(R.Payts(j).EtPayIdChgdPayrollIdChangedIndicator) = True And R.Payts(j).EtPayId = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Pay ID] field is required if the [Pay ID Changed] field is present.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtPaymentToANonIndividual, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Payment to a Non Individual] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtIrrEmp, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Irregular Employment] field must be yes, no, or blank.") : Validate2013 = False

                'Leaving Details
                If Not ValidateDateString(R.Payts(j).EtLeavingDate, False) Then
                    AddExc(E, EC, GetID(SF, R, Ri), "[Leaving Date] is not in correct date format") : Validate2013 = False
                Else
                    If Not ValidateDate(R.Payts(j).EtLeavingDate, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Leaving Date] value.") : Validate2013 = False
                    ' The leaving date is measured against UseTaxYearEnd rather than today, while
                    ' the next line limits it to 30 days ahead of today.
                    If Not ValidSLDateV2(R.Payts(j).EtLeavingDate, UseTaxYearEnd) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Leaving Date] field must be within the previous 6 tax years.") : Validate2013 = False
                    If Not ValidSLDate(R.Payts(j).EtLeavingDate) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Leaving Date] field cannot be more than 30 days in the future.") : Validate2013 = False
                End If

                'Finalised Section
                If Not ValidAmtPenceR(R.Payts(j).EtFTDTaxablePay, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Taxable Pay To Date] value.") : Validate2013 = False
                If Not ValidAmtPenceRN(R.Payts(j).EtFTDTotalTax, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Total Tax To Date] value.") : Validate2013 = False
                If Not ValidAmtPound(R.Payts(j).EtFTDStudentLoansTD, 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Student Loan To Date] value.  This must be in whole pounds only.") : Validate2013 = False
                If Not ValidAmtPence(R.Payts(j).EtFTDBenefitsTaxedViaPayrollYTD, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Benefits Taxed Via Payroll To Date].") : Validate2013 = False
                If Not ValidAmtPence(R.Payts(j).EtFTDEmpeePenContribnsPaidYTD, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employee Pension Contributions Paid To Date] value.") : Validate2013 = False
                If Not ValidAmtPence(R.Payts(j).EtFTDEmpeePenContribnsNotPaidYTD, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employee Pension Contributions Not Paid To Date] value.") : Validate2013 = False

                'Payments
                If R.Payts(j).EtPymtBacsString <> "" Or R.Payts(j).EtPymtBacsOrigSortCode <> "" Or R.Payts(j).EtPymtBacsRecSortCode <> "" Or R.Payts(j).EtPymtBacsAmountInPence <> "" Then
                    ' The BACS group is entered only when any of its four fields is non-blank.
                    ' Once one is filled, all four are checked and each message covers a missing
                    ' value as well as an invalid one. The random string passes 4 and False, while
                    ' both sort codes pass 6 and True.
                    If Not ValidBS(R.Payts(j).EtPymtBacsString, 4, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid or missing [BACS Random String] field.") : Validate2013 = False
                    If Not ValidBS(R.Payts(j).EtPymtBacsOrigSortCode, 6, True) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid or missing [Originator's Sort Code] field.") : Validate2013 = False
                    If Not ValidBS(R.Payts(j).EtPymtBacsRecSortCode, 6, True) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid or missing [Recipient's Sort Code] field.") : Validate2013 = False
                    If Not ValidBSAmt(R.Payts(j).EtPymtBacsAmountInPence, 11) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid or missing [Amount in Pence] value.") : Validate2013 = False
                End If
                ' The BACS hash lies outside the group above, so it is checked for every
                ' employment whether or not any of the four BACS fields were supplied.
                If Not ValidBHS(R.Payts(j).HashedBacsHashCode) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [BACS Hash] value.") : Validate2013 = False
                ' The payment frequency is checked on its own. No rule here ties it to the week
                ' number or month number fields.
                If Not ValidPayFreq(R.Payts(j).EtPymtPayFreq) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Payment Frequency] value.") : Validate2013 = False

                If Not ValidateDateString(R.Payts(j).EtPymtPmtDate, False) Then
                    AddExc(E, EC, GetID(SF, R, Ri), "[Payment Date] is not in correct date format") : Validate2013 = False
                Else
                    ' The year used here is clamped to 2019..2026. A year end of 2016 is checked
                    ' as 2019 and one of 2030 as 2026, and the message then names the clamped year
                    ' rather than UseTaxYearEnd. ValidateTYDate is given TY - 1, so a TY of 2024
                    ' passes 2023.
                    Dim TY = UseTaxYearEnd
                    If TY < 2019 Then TY = 2019
                    If TY > 2026 Then TY = 2026
                    If Not ValidateTYDate(R.Payts(j).EtPymtPmtDate, TY - 1, True) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Payment Date] value.  The [Payment Date] should be within the " & GetTaxYrString(TY) & " tax year.") : Validate2013 = False
                End If
                ' The late reason is checked against the unclamped UseTaxYearEnd, unlike the
                ' payment date above, which uses the clamped TY.
                If Not ValidateLateReason(R.Payts(j).EtPymtLateReason, UseTaxYearEnd) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Late Reason] value.") : Validate2013 = False

                ' Week No and Month No use the four-argument form of ValidString with the class
                ' patterns RE_WeekNo and RE_MonthNo, so no code letter is passed. RE_WeekNo is
                ' reused later for the director's week of appointment.
                If Not ValidString(R.Payts(j).EtPymtWeekNo, 0, 2, RE_WeekNo) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Week No] value.") : Validate2013 = False
                If Not ValidString(R.Payts(j).EtPymtMonthNo, 0, 2, RE_MonthNo) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Month No] value.") : Validate2013 = False

                ' Xor means this passes only when exactly one of the two fields is filled. Both
                ' blank gives True Xor False, and both filled gives False Xor True, so either way
                ' an exception is raised. Week "12" with a blank month passes.
                If R.Payts(j).EtPymtWeekNo = "" Xor R.Payts(j).EtPymtMonthNo <> "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "One of the [Week No] or [Month No] fields must be populated.") : Validate2013 = False

                ' A minimum length of 1 makes Periods Covered required, unlike Week No and Month
                ' No.
                If Not ValidString(R.Payts(j).EtPymtPeriodsCovered, 1, 2, RE_PerCov) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Periods Covered] value.") : Validate2013 = False

                If Not validYesNo(R.Payts(j).EtPymtAggregatedEarnings, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Aggregated Earnings] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtPymtPmtAfterLeaving, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Payment After Leaving] field must be yes, no, or blank.") : Validate2013 = False
                ' A payment-after-leaving flag read as yes with a blank leaving date fails here.
                ' Apart from this rule, nothing in this method requires the leaving date.
                If SToB(R.Payts(j).EtPymtPmtAfterLeaving) And R.Payts(j).EtLeavingDate = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Leaving Date] field must be populated if the [Payment after leaving] field is present.") : Validate2013 = False

                ' The second argument is True only for year ends from 2015.
                If Not ValidateHoursWorked(R.Payts(j).EtPymtHoursWorked, UseTaxYearEnd >= 2015) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Hours Worked] value.") : Validate2013 = False
                ' ValidTaxCode receives the raw EtPymtTaxRegime together with the year. The
                ' trimmed, upper-cased regime in C is used only for the separate regime check
                ' below.
                If Not ValidTaxCode(R.Payts(j).EtPymtTaxCode, UseTaxYearEnd, R.Payts(j).EtPymtTaxRegime) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Tax Code] field.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtPymtTaxCodeBasisNonCumulative, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Week1/Month1] field must be yes, no, or blank.") : Validate2013 = False
                ' Tax Regime is not checked before 2017. Trim and UCase let values such as " s" or
                ' "c" pass. From 2017 only S or blank is accepted, and from 2020 C is accepted as
                ' well.
                If UseTaxYearEnd >= 2017 Then
                    Dim C = Trim(UCase(R.Payts(j).EtPymtTaxRegime))
                    If UseTaxYearEnd >= 2020 Then
                        If C <> "S" And C <> "C" And C <> "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Tax Regime] field.  This must be either 'C' or 'S' if present.") : Validate2013 = False
                    Else
                        If C <> "S" And C <> "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Tax Regime] field.  This must be 'S' if present.") : Validate2013 = False
                    End If
                End If
                If Not ValidAmtPenceRN(R.Payts(j).EtPymtTaxablePay, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Taxable Pay] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(j).EtPymtNonTaxOrNICPmt, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Non Tax or NI Payments] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(j).EtPymtDednsFromNetPay, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Deductions from Net Pay] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(j).EtPymtPayAfterStatDedns, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Pay after Deductions] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(j).EtPymtBenefitsTaxedViaPayroll, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Benefits Taxed via Payroll] value.") : Validate2013 = False
                ' The Class 1A NICs YTD amount is checked only from the 2021 year end. For earlier
                ' year ends its content is not examined.
                If UseTaxYearEnd >= 2021 AndAlso Not ValidAmtPence(R.Payts(j).EtPymtClass1ANICsYTD, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Termination Class 1A NICs YTD] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(j).EtPymtEmpeePenContribnsPaid, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employee Pen Cont Paid] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(j).EtPymtItemsSubjectToClass1NIC, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Items Subject to Class 1 NIC] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(j).EtPymtEmpeePenContribnsNotPaid, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employee Pen Cont Not Paid] value.") : Validate2013 = False
                If Not ValidAmtPoundN(R.Payts(j).EtPymtStudentLoanRecovered, 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Student Loan Recovered] value.  This must be in whole pounds only.") : Validate2013 = False

                If UseTaxYearEnd >= 2019 Then
                    Dim X As Decimal = 0
                    ' IsY is True only when the amount parses as a Decimal and equals zero, so "0"
                    ' and "0.00" give True, while "" and "abc" give False. Decimal.TryParse uses
                    ' the current culture, so the separators it accepts depend on the machine's
                    ' settings.
                    Dim IsY = Decimal.TryParse(R.Payts(j).EtPymtStudentLoanRecovered, X) AndAlso X = 0
                    ' The pattern is an optional leading zero followed by the plan digit. "1" and
                    ' "02" pass, while "3" and "12" fail. From 2022 the digit 4 is also accepted.
                    Dim Reg = "^[0]{0,1}[12]$"
                    If UseTaxYearEnd >= 2022 Then Reg = "^[0]{0,1}[124]$"
                    ' A plan type is demanded for any non-blank amount that is not a parseable
                    ' zero. "0.00" needs no plan type, but "12" does, and so does text that does
                    ' not parse at all.
                    If R.Payts(j).EtPymtStudentLoanRecovered <> "" AndAlso IsY = False Then
                        ' The ElseIf means a blank plan type gets only the required message and is
                        ' never matched against Reg. Before the 2022 year end, a plan type of "4"
                        ' reaches the regex and fails.
                        If R.Payts(j).EtPymtStudentLoanPlanType = "" Then
                            AddExc(E, EC, GetID(SF, R, Ri, j), "[Student Loan Plan Type] is required if [Student Loan Recovered] has been entered.") : Validate2013 = False
                        ElseIf System.Text.RegularExpressions.Regex.IsMatch(R.Payts(j).EtPymtStudentLoanPlanType, Reg) = False Then
                            AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Student Loan Plan Type] value.") : Validate2013 = False
                        End If
                    End If

                End If

                If Not ValidAmtPenceRN(R.Payts(j).EtPymtTaxDeductedOrRefunded, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Tax Deducted or Refunded] value.") : Validate2013 = False

                If Not validYesNo(R.Payts(j).EtPymtOnStrike, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [On Strike] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(j).EtPymtUnpaidAbsence, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Unpaid Absence] field must be yes, no, or blank.") : Validate2013 = False

                ' The SMP amount passes 6 to ValidAmtPence. The statutory payment amounts below
                ' also pass 6, where most other pence amounts pass 9.
                If Not ValidAmtPence(R.Payts(j).EtPymtSMPYTD, 6) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [SMP] value.") : Validate2013 = False
                Dim X1 As Decimal
                ' This runs only for year ends before 2025. A non-numeric SMP makes TryParse fail
                ' and skips the check, leaving that error to the line above. A zero SMP passes
                ' whatever the gender.
                If UseTaxYearEnd < 2025 AndAlso Decimal.TryParse(R.Payts(j).EtPymtSMPYTD, X1) AndAlso GetGender(R.EDGender) <> "F" AndAlso X1 <> 0 Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Gender] for [SMP].") : Validate2013 = False

                If Not ValidAmtPence(R.Payts(j).EtPymtOSPPYTD, 6) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [OSPP] value.") : Validate2013 = False
                If Not ValidAmtPence(R.Payts(j).EtPymtSAPYTD, 6) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [SAP] value.") : Validate2013 = False
                If Not ValidAmtPence(R.Payts(j).EtPymtASPPYTD, 6) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [ShPP] value.") : Validate2013 = False
                ' This is the only employment-level check that reads the partner fields. It passes
                ' the partner NI number and all four partner name fields along with the ShPP
                ' amount.
                If Not ValidatePDForASPP(R.Payts(j).EtPymtASPPYTD, R.Payts(j).EtPymtASPPYTD, R.EDPtnrNINO, R.EDPtnrFore1, R.EDPtnrFore2, R.EDPtnrInitials, R.EDPtnrSur) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [ShPP] amount should be entered if partner details are present.") : Validate2013 = False

                ' SPBP is checked from the 2021 year end and SNCP from 2026. For earlier year ends
                ' neither value is examined.
                If UseTaxYearEnd >= 2021 AndAlso Not ValidAmtPence(R.Payts(j).EtPymtSPBPYTD, 6) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [SPBP] value.") : Validate2013 = False
                If UseTaxYearEnd >= 2026 AndAlso Not ValidAmtPence(R.Payts(j).SNCPYTD, 6) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [SNCP] value.") : Validate2013 = False

                If Not ValidAmtPoundN(R.Payts(j).EtPymtTrivialCommutationPayment1, 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Trivial Commutation Payment Amount] value.  This must be in whole pounds only.") : Validate2013 = False
                ' ValidTCPTyp receives both the amount and the type of the same slot, and the
                ' presence rule on the next line is separate. A bad amount with a blank type can
                ' therefore raise messages from all three lines.
                If Not ValidTCPTyp(R.Payts(j).EtPymtTrivialCommutationPayment1, R.Payts(j).EtPymtTrivialCommutationPaymentType1) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Trivial Commutation Payment Type] field.") : Validate2013 = False
                ' Each of the three commutation slots has the same rule: an amount requires its
                ' type. The type check above receives the amount too.
                If R.Payts(j).EtPymtTrivialCommutationPayment1 <> "" And R.Payts(j).EtPymtTrivialCommutationPaymentType1 = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Trivial Commutation Payment Type] field is required if the [Trivial Commutation Payment Amount] field is present.") : Validate2013 = False

                If Not ValidAmtPoundN(R.Payts(j).EtPymtTrivialCommutationPayment2, 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Trivial Commutation Payment Amount] value.  This must be in whole pounds only.") : Validate2013 = False
                If Not ValidTCPTyp(R.Payts(j).EtPymtTrivialCommutationPayment2, R.Payts(j).EtPymtTrivialCommutationPaymentType2) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Trivial Commutation Payment Type] field.") : Validate2013 = False
                If R.Payts(j).EtPymtTrivialCommutationPayment2 <> "" And R.Payts(j).EtPymtTrivialCommutationPaymentType2 = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Trivial Commutation Payment Type] field is required if the [Trivial Commutation Payment Amount] field is present.") : Validate2013 = False

                If Not ValidAmtPoundN(R.Payts(j).EtPymtTrivialCommutationPayment3, 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Trivial Commutation Payment Amount] value.  This must be in whole pounds only.") : Validate2013 = False
                If Not ValidTCPTyp(R.Payts(j).EtPymtTrivialCommutationPayment3, R.Payts(j).EtPymtTrivialCommutationPaymentType3) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Trivial Commutation Payment Type] field.") : Validate2013 = False
                If R.Payts(j).EtPymtTrivialCommutationPayment3 <> "" And R.Payts(j).EtPymtTrivialCommutationPaymentType3 = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Trivial Commutation Payment Type] field is required if the [Trivial Commutation Payment Amount] field is present.") : Validate2013 = False

                ' The flexibly-accessing flag is format-checked for every year end. The other
                ' pension flags are checked only inside the year branches below, and those
                ' branches also decide which flags require a drawdown amount.
                If Not validYesNo(R.Payts(j).FlexiblyAccessingPensionRights, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Flexibly accessing pension rights] field must be yes, no, or blank.") : Validate2013 = False

                ' The ElseIf order matters here. The >= 2026 branch must come before >= 2018, or
                ' it would never run. A year end of exactly 2017 has its own branch, and year ends
                ' of 2016 or earlier check none of these pension fields.
                If UseTaxYearEnd = 2017 Then
                    If Not validYesNo(R.Payts(j).PensionDeathBenefit, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Pension Death Benefit] field must be yes, no, or blank.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(j).FlexibleDrawDownTaxablePayment, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Flexible drawdown taxable payment] value.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(j).FlexibleDrawDownNonTaxablePayment, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Flexible drawdown non-taxable payment] value.") : Validate2013 = False
                    ' For 2017, only flexibly accessing and death benefit trigger the drawdown
                    ' requirement. For example, flexibly accessing set to yes with both drawdown
                    ' amounts blank fails. This branch has neither the at-most-one count nor the
                    ' reverse rule found in the 2026 branch.
                    If (SToB(R.Payts(j).FlexiblyAccessingPensionRights) = True Or SToB(R.Payts(j).PensionDeathBenefit) = True) AndAlso R.Payts(j).FlexibleDrawDownTaxablePayment = "" And R.Payts(j).FlexibleDrawDownNonTaxablePayment = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "[Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied if either [Flexibly accessing pension rights] or [Pension Death Benefit] is yes.") : Validate2013 = False
                ElseIf UseTaxYearEnd >= 2026 Then
                    If Not validYesNo(R.Payts(j).PensionDeathBenefit, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Pension Death Benefit] field must be yes, no, or blank.") : Validate2013 = False
                    If Not validYesNo(R.Payts(j).SerIllHlthLS, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Serious ill health lump sum] field must be yes, no, or blank.") : Validate2013 = False
                    If Not validYesNo(R.Payts(j).PCELS, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [PCELS] field must be yes, no, or blank.") : Validate2013 = False
                    If Not validYesNo(R.Payts(j).SALS, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [SALS] field must be yes, no, or blank.") : Validate2013 = False
                    ' Counts the yes flags so that at most one of the five can be set. None set
                    ' passes this check.
                    Dim Cnt = 0
                    If SToB(R.Payts(j).FlexiblyAccessingPensionRights) Then Cnt += 1
                    If SToB(R.Payts(j).PensionDeathBenefit) Then Cnt += 1
                    If SToB(R.Payts(j).SerIllHlthLS) Then Cnt += 1
                    If SToB(R.Payts(j).PCELS) Then Cnt += 1
                    If SToB(R.Payts(j).SALS) Then Cnt += 1
                    ' For example, flexibly accessing yes together with PCELS yes gives Cnt = 2
                    ' and fails. A single yes, or none, gives 0 or 1 and passes.
                    If Cnt > 1 Then AddExc(E, EC, GetID(SF, R, Ri, j), "Only 1 of [Flexibly accessing pension rights], [Pension Death Benefit], [Serious ill health lump sum], [PCELS] or [SALS] can be yes.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(j).FlexibleDrawDownTaxablePayment, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Flexible drawdown taxable payment] value.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(j).FlexibleDrawDownNonTaxablePayment, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Flexible drawdown non-taxable payment] value.") : Validate2013 = False
                    If (SToB(R.Payts(j).FlexiblyAccessingPensionRights) = True Or SToB(R.Payts(j).PensionDeathBenefit) = True Or SToB(R.Payts(j).SerIllHlthLS) = True Or SToB(R.Payts(j).PCELS) = True Or SToB(R.Payts(j).SALS) = True) AndAlso R.Payts(j).FlexibleDrawDownTaxablePayment = "" And R.Payts(j).FlexibleDrawDownNonTaxablePayment = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "[Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied if either [Flexibly accessing pension rights], [Pension Death Benefit], [Serious ill health lump sum], [PCELS] or [SALS] is yes.") : Validate2013 = False
                    ' This is the reverse of the rule above: a drawdown amount needs at least one
                    ' of the five flags to be yes.
                    If (R.Payts(j).FlexibleDrawDownTaxablePayment <> "" Or R.Payts(j).FlexibleDrawDownNonTaxablePayment <> "") AndAlso SToB(R.Payts(j).FlexiblyAccessingPensionRights) = False AndAlso SToB(R.Payts(j).PensionDeathBenefit) = False AndAlso SToB(R.Payts(j).SerIllHlthLS) = False AndAlso SToB(R.Payts(j).PCELS) = False AndAlso SToB(R.Payts(j).SALS) = False Then AddExc(E, EC, GetID(SF, R, Ri, j), "[Flexibly accessing pension rights], [Pension Death Benefit], [Serious ill health lump sum], [PCELS] of [SALS] must be yes if either [Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] has been supplied.") : Validate2013 = False
                ElseIf UseTaxYearEnd >= 2018 Then
                    ' The 2018 to 2025 branch checks three flags for the drawdown requirement. It
                    ' has no limit on how many may be yes and no rule that a drawdown amount needs
                    ' a flag.
                    If Not validYesNo(R.Payts(j).PensionDeathBenefit, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Pension Death Benefit] field must be yes, no, or blank.") : Validate2013 = False
                    If Not validYesNo(R.Payts(j).SerIllHlthLS, False) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Serious ill health lump sum] field must be yes, no, or blank.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(j).FlexibleDrawDownTaxablePayment, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Flexible drawdown taxable payment] value.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(j).FlexibleDrawDownNonTaxablePayment, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Flexible drawdown non-taxable payment] value.") : Validate2013 = False
                    If (SToB(R.Payts(j).FlexiblyAccessingPensionRights) = True Or SToB(R.Payts(j).PensionDeathBenefit) = True Or SToB(R.Payts(j).SerIllHlthLS) = True) AndAlso R.Payts(j).FlexibleDrawDownTaxablePayment = "" And R.Payts(j).FlexibleDrawDownNonTaxablePayment = "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "[Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied if either [Flexibly accessing pension rights], [Pension Death Benefit] or [Serious ill health lump sum] is yes.") : Validate2013 = False
                End If

                ' #3/6/2019# is a month-first VB date literal, meaning 6 March 2019. Before that
                ' date, for year ends before 2020, any DR income is refused outright rather than
                ' format-checked.
                If UseTaxYearEnd >= 2020 OrElse Now.Date >= #3/6/2019# Then
                    ' From this branch, a blank DR income is passed to ValidAmtPence like any
                    ' other optional amount. The other branch refuses any non-blank value,
                    ' whatever it contains.
                    If Not ValidAmtPence(R.Payts(j).DRincome, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Disguised Remuneration Income] value") : Validate2013 = False
                Else
                    If R.Payts(j).DRincome <> "" Then AddExc(E, EC, GetID(SF, R, Ri, j), "[Disguised Remuneration Income] cannot be submitted before 6th March 2019") : Validate2013 = False
                End If

                If UseTaxYearEnd >= 2020 Then
                    ' The to-date postgraduate figure uses ValidAmtPound and the recovered amount
                    ' uses ValidAmtPoundN. Both messages state whole pounds.
                    If Not ValidAmtPound(R.Payts(j).PostGradTD, 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Postgraduate Loan To Date] value.  This must be in whole pounds only.") : Validate2013 = False
                    If Not ValidAmtPoundN(R.Payts(j).PostGrad, 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Postgraduate Loan Recovered] value.  This must be in whole pounds only.") : Validate2013 = False
                End If

                'NILetters
                For nv = 1 To 4
                    ' The four NI slots are indexed 1 to 4 in each NILnV array. IsNILReqExc is
                    ' given the literal 2013 rather than UseTaxYearEnd, so its decision does not
                    ' vary with the year end.
                    If IsNILReqExc(R.Payts(j), nv, 2013) = True Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [NI Letter] field is required if any of the other NI fields are present.") : Validate2013 = False
                    ' The letter pattern comes from RE_NILetters indexed by UseTaxYearEnd, so the
                    ' letters accepted change with the year end being validated.
                    If Not ValidString(R.Payts(j).EtNILnVNIletter(nv), 0, nv, RE_NILetters(UseTaxYearEnd)) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [NI letter] field.") : Validate2013 = False

                    ' The message follows the letter set that ValidMaleNIL applies for the year.
                    ' Later assignments overwrite earlier ones, so the last matching range wins.
                    Dim M = "The [NI letter] field cannot be B, E, O or T if the employee is male."
                    If UseTaxYearEnd < 2017 Then M = "The [NI letter] field cannot be B, E, O or T if the employee is male."
                    If UseTaxYearEnd >= 2017 AndAlso UseTaxYearEnd < 2023 Then M = "The [NI letter] field cannot be B or T if the employee is male."
                    If UseTaxYearEnd >= 2023 AndAlso UseTaxYearEnd < 2025 Then M = "The [NI letter] field cannot be B, I or T if the employee is male."
                    If UseTaxYearEnd >= 2025 Then M = "The [NI letter] field cannot be B, E, I or T if the employee is male."

                    ' From 2026 the NI letter is tied to the workplace postcode and to the birth
                    ' date.
                    If UseTaxYearEnd >= 2026 Then
                        ' ValidReqPC pairs each slot's letter with the employment's workplace
                        ' postcode. One missing postcode can therefore raise this message once for
                        ' each slot whose letter needs it.
                        If Not ValidReqPC(R.Payts(j).WorkplacePostcode, R.Payts(j).EtNILnVNIletter(nv)) Then AddExc(E, EC, GetID(SF, R, Ri, j), "[Workplace Postcode] is required if [NI Letter] is F, I, L, S, N, E, D or K.") : Validate2013 = False
                        If Not ValidNILtrDOB(R.Payts(j).EtNILnVNIletter(nv), R.EDBirthDate) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [NI letter] field cannot be B, E, I or T if the date of birth is after 5th April 1961.") : Validate2013 = False
                    End If

                    ' ValidMaleNIL receives the gender, the letter and the year. Its message is
                    ' the M chosen above, so the letters named in the message follow the same year
                    ' ranges.
                    If Not ValidMaleNIL(R.EDGender, R.Payts(j).EtNILnVNIletter(nv), UseTaxYearEnd) Then AddExc(E, EC, GetID(SF, R, Ri, j), M) : Validate2013 = False

                    If Not ValidAmtPenceN(R.Payts(j).EtNILnVPaySubjectToNIC(nv), 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Gross Earnings for NICs in Period] value.") : Validate2013 = False
                    If Not ValidAmtPence(R.Payts(j).EtNILnVAtLEL(nv), 4) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [LEL YTD] value.  This must be in whole pounds only and no greater than 9,999.") : Validate2013 = False
                    If Not ValidAmtPence(R.Payts(j).EtNILnVLELtoPT(nv), 4) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [LEL to PT YTD] value.") : Validate2013 = False
                    ' Before 2017 the band above PT is split at UAP into two fields. From 2017 a
                    ' single PT to UEL field replaces them, and the fields not in use for the year
                    ' are not checked.
                    If UseTaxYearEnd < 2017 Then
                        If Not ValidAmtPence(R.Payts(j).EtNILnVPTtoUAP(nv), 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [PT to UAP YTD] value.") : Validate2013 = False
                        If Not ValidAmtPence(R.Payts(j).EtNILnVUAPtoUEL(nv), 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [UAP to UEL YTD] value.") : Validate2013 = False
                    Else
                        If Not ValidAmtPence(R.Payts(j).EtNILnVPTtoUEL(nv), 5) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [PT to UEL YTD] value.") : Validate2013 = False
                    End If
                    ' Employer NIC for the period goes through ValidAmtPenceN in every year. Only
                    ' its to-date total below switches checker at 2017.
                    If Not ValidAmtPenceN(R.Payts(j).EtNILnVTotalEmpNIC(nv), 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employer NIC] value.") : Validate2013 = False

                    ' From 2017 the year-to-date totals use ValidAmtPence. Earlier year ends use
                    ' ValidAmtPenceN, the same as the period amounts.
                    If UseTaxYearEnd >= 2017 Then
                        If Not ValidAmtPence(R.Payts(j).EtNILnVTotalEmpNICYTD(nv), 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employer NIC To Date] value.") : Validate2013 = False
                    Else
                        If Not ValidAmtPenceN(R.Payts(j).EtNILnVTotalEmpNICYTD(nv), 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employer NIC To Date] value.") : Validate2013 = False
                    End If

                    If Not ValidAmtPenceN(R.Payts(j).EtNILnVEmpeeContribns(nv), 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employee NIC] value.") : Validate2013 = False

                    If UseTaxYearEnd >= 2017 Then
                        If Not ValidAmtPence(R.Payts(j).EtNILnVEmpeeContribnsYTD(nv), 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employee NIC To Date] value.") : Validate2013 = False
                    Else
                        If Not ValidAmtPenceN(R.Payts(j).EtNILnVEmpeeContribnsYTD(nv), 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Employee NIC To Date] value.") : Validate2013 = False
                    End If

                    ' The SCON rules apply only to year ends before 2017.
                    If UseTaxYearEnd < 2017 Then
                        ' The three SCON checks read the same ETNILnVSCON slot. RequiredSCON also
                        ' receives that slot's NI letter and -1, and the whole group is skipped
                        ' from the 2017 year end.
                        If Not ValidSCON(R.Payts(j).ETNILnVSCON(nv)) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The SCON must be valid against the Modulus 19 Check. Please check. If the SCON is not yet known please enter S2769999P - This will be valid on a temporary basis so please contact your pension scheme administrator to obtain the correct SCON.") : Validate2013 = False
                        If RequiredSCON(R.Payts(j).ETNILnVSCON(nv), R.Payts(j).EtNILnVNIletter(nv), -1) Then AddExc(E, EC, GetID(SF, R, Ri, j), "There must be an entry in [SCON] if [NILetter] is one of 'D', 'E', 'I', 'K', 'L', 'N', 'O' or 'V'. If you do not know the relevant SCON you can find it on your Employer's Contracting-out Certificate or by contacting your Pension Scheme Provider.") : Validate2013 = False
                        If NonAllowedSCON(R.Payts(j).ETNILnVSCON(nv)) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The entry in [SCON] of 'S2769999P' is not an acceptable entry. Please enter the correct SCON.  If you don't know your SCON you can find it on your Employer's Contracting-out certificate or by contacting your Pension Scheme Provider.") : Validate2013 = False
                    End If

                    ' Gross earnings for NICs to date use ValidAmtPence with 9 for every year end.
                    ' The period amount uses ValidAmtPenceN.
                    If Not ValidAmtPence(R.Payts(j).EtNILnVGEForNICsYTD(nv), 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Gross Earnings for NICs To Date] value.") : Validate2013 = False

                    ' The third argument lists the letters that force a zero, one letter per
                    ' character.
                    If Not ValidZeroForLetter(R.Payts(j).EtNILnVAtLEL(nv), R.Payts(j).EtNILnVNIletter(nv), "X") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [LEL] value must be zero if the NI letter is X.") : Validate2013 = False
                    If Not ValidZeroForLetter(R.Payts(j).EtNILnVLELtoPT(nv), R.Payts(j).EtNILnVNIletter(nv), "X") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [LEL to PT] value must be zero if the NI letter is X.") : Validate2013 = False

                    If UseTaxYearEnd < 2017 Then
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVPTtoUAP(nv), R.Payts(j).EtNILnVNIletter(nv), "X") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [PT to UAP] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVUAPtoUEL(nv), R.Payts(j).EtNILnVNIletter(nv), "X") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [UAP to UEL] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                    Else
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVPTtoUEL(nv), R.Payts(j).EtNILnVNIletter(nv), "X") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [PT to UEL] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                    End If

                    ' The employer NIC amounts are forced to zero only for letter X, in every
                    ' year. The employee NIC sets below grow with the year instead.
                    If Not ValidZeroForLetter(R.Payts(j).EtNILnVTotalEmpNIC(nv), R.Payts(j).EtNILnVNIletter(nv), "X") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Employer NIC] value must be zero if the NI letter is X.") : Validate2013 = False
                    If Not ValidZeroForLetter(R.Payts(j).EtNILnVTotalEmpNICYTD(nv), R.Payts(j).EtNILnVNIletter(nv), "X") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Employer NIC To Date] value must be zero if the NI letter is X.") : Validate2013 = False

                    ' The letters that force employee NIC to zero grow with the year: XCW, then S
                    ' from 2023, then K from 2025. The highest year comes first so each year end
                    ' gets exactly one set.
                    If UseTaxYearEnd >= 2025 Then
                        ' Example: a letter of K with a non-zero employee NIC fails for a 2025
                        ' year end. For 2024 the set is XCSW, so the same slot is not refused by
                        ' this rule.
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVEmpeeContribns(nv), R.Payts(j).EtNILnVNIletter(nv), "XCKSW") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Employee NIC] value must be zero if the NI letter is X, C, K, S, or W.") : Validate2013 = False
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVEmpeeContribnsYTD(nv), R.Payts(j).EtNILnVNIletter(nv), "XCKSW") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Employee NIC To Date] value must be zero if the NI letter is X, C, K, S, or W.") : Validate2013 = False
                    ElseIf UseTaxYearEnd >= 2023 Then
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVEmpeeContribns(nv), R.Payts(j).EtNILnVNIletter(nv), "XCSW") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Employee NIC] value must be zero if the NI letter is X, C, S, or W.") : Validate2013 = False
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVEmpeeContribnsYTD(nv), R.Payts(j).EtNILnVNIletter(nv), "XCSW") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Employee NIC To Date] value must be zero if the NI letter is X, C, S, or W.") : Validate2013 = False
                    Else
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVEmpeeContribns(nv), R.Payts(j).EtNILnVNIletter(nv), "XCW") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Employee NIC] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                        If Not ValidZeroForLetter(R.Payts(j).EtNILnVEmpeeContribnsYTD(nv), R.Payts(j).EtNILnVNIletter(nv), "XCW") Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Employee NIC To Date] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                    End If

                Next

                ' Only AL, AN or blank pass this check.
                If R.Payts(j).EtNIliabDirectorsNIC <> "" And R.Payts(j).EtNIliabDirectorsNIC <> "AL" And R.Payts(j).EtNIliabDirectorsNIC <> "AN" Then
                    ' "AL" and "AN" pass and a blank passes, but any other text, such as "AX",
                    ' reaches this message.
                    AddExc(E, EC, GetID(SF, R, Ri, j), "The [Director's NIC] field must be 'AN', 'AL', or blank.") : Validate2013 = False
                End If
                If Not ValidString(R.Payts(j).EtNIliabTaxWkOfApptOfDirector, 0, 2, RE_WeekNo) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [Tax Week of Appt of Director] value.") : Validate2013 = False
                ' ValidDirFlds sees the whole employment. It is separate from the format checks on
                ' the two director fields just above, so a row can fail both the format check and
                ' the presence check.
                If Not ValidDirFlds(R.Payts(j)) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The [Director’s NIC] field is required if the [Tax Week Of Appt Of Director] field is present.") : Validate2013 = False
                ' ValidateNIL sees the whole employment, so a letter repeated across the four
                ' slots is caught here rather than inside the loop.
                If Not ValidateNIL(R.Payts(j)) Then AddExc(E, EC, GetID(SF, R, Ri, j), "The NI letters must be different if multiple NI figures for an employee are present.") : Validate2013 = False

                If UseTaxYearEnd >= 2019 Then
                    ' Both termination amounts are format-checked only from the 2019 year end, and
                    ' the pairing rule below uses the same year condition.
                    If Not ValidAmtPence(R.Payts(j).C1ANICtermination, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [C1A NIC Termination] value.") : Validate2013 = False
                    If Not ValidAmtPence(R.Payts(j).C1ANICterminationYTD, 9) Then AddExc(E, EC, GetID(SF, R, Ri, j), "Invalid [C1A NIC Termination YTD] value") : Validate2013 = False

                    ' The two termination fields must be given together or not at all.
                    If (R.Payts(j).C1ANICtermination <> "" Or R.Payts(j).C1ANICterminationYTD <> "") AndAlso (R.Payts(j).C1ANICtermination = "" Or R.Payts(j).C1ANICterminationYTD = "") Then AddExc(E, EC, GetID(SF, R, Ri, j), "Both [C1A NIC Termination] and [C1A NIC Termination YTD] are required if either of them have been supplied.") : Validate2013 = False
                End If

                ' Car benefit checks apply from 2018. Only cars up to NoCars are read, and blank
                ' ones are skipped. CNo is one-based so the messages number cars from 1.
                If UseTaxYearEnd >= 2018 Then
                    ' With NoCars of 0 the loop body never runs. Cars are read from index 0, while
                    ' CNo gives the one-based number that PrepCarBenMsg puts into each message.
                    For CarNo = 0 To R.Payts(j).NoCars - 1
                        Dim CNo = CarNo + 1
                        With R.Payts(j).Cars(CarNo)
                            ' A car flagged as blank is skipped entirely, so none of its fields,
                            ' not even the required ones, produce messages.
                            If .IsBlank = False Then
                                ' The make pattern allows letters, digits, spaces, brackets,
                                ' hyphen, dot and slash, and the minimum of 1 makes the field
                                ' required. "Ford Focus 1.6" matches, while "Ford & Co" does not.
                                If Not ValidString(.Make, 1, 35, "^[A-Za-z0-9 \(\)\-\./]*$") Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [Make and model of car {0}] field.", CNo)) : Validate2013 = False
                                If UseTaxYearEnd >= 2021 Then
                                    ' AndAlso keeps CDate from running on text that
                                    ' ValidateDateString rejected, where CDate would throw. The
                                    ' date must also be no later than today.
                                    If Not (ValidateDateString(.DateFirstRegistered, True) AndAlso CDate(.DateFirstRegistered) <= Now.Date) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [Date first registered {0}] field.  It must be on or before the current date.", CNo)) : Validate2013 = False
                                End If
                                If Not ValidCO2(.CO2) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [CO2 emissions {0}] field.  Must be either 'X' or a number between 0 and 999.", CNo)) : Validate2013 = False
                                ' Zero emissions mileage is checked only from 2021, the same year
                                ' in which the date of first registration starts being checked.
                                If UseTaxYearEnd >= 2021 AndAlso Not Valid0EmissMil(.ZeroEmissionsMileage) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid [Zero emissions mileage {0}] field.  Must be a number between 0 and 9999.", CNo)) : Validate2013 = False

                                Dim M = "Invalid or missing [Fuel type {0}] field.  Must be either 'D' or 'A'."
                                If UseTaxYearEnd >= 2020 Then M = "Invalid or missing [Fuel type {0}] field.  Must be either 'D', 'A' or 'F'."
                                ' ValidFuel receives the year end, and M is chosen with the same
                                ' 2020 split, so the allowed letters named in the message follow
                                ' the ones checked.
                                If Not ValidFuel(UseTaxYearEnd, .Fuel) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg(M, CNo)) : Validate2013 = False
                                ' The car identifier pattern allows only letters, digits and
                                ' spaces. With a minimum of 0 and a maximum of 10, it is the one
                                ' optional text field in the car block.
                                If Not ValidString(.ID, 0, 10, "^[A-Za-z0-9 ]*$") Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid [Car identifier {0}] field.", CNo)) : Validate2013 = False
                                If Not validYesNo(.Amendment, True) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [Amendment indicator {0}] field. must be either 'Yes', 'Y', '1', 'No', 'N' or '0'.", CNo)) : Validate2013 = False

                                ' The price is required and must lie between 1000.00 and
                                ' 9999999.99.
                                If Not ValidCarAmount(.Price, True, True, 1000D, 9999999.99D) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [Calculated price {0}] field. must be between 1000.00 and 9999999.99.", CNo)) : Validate2013 = False

                                ' The from date is required (True) but the to date may be blank
                                ' (False). The to date is compared with the from date only when
                                ' both parse. If the from date is bad, the to date is still
                                ' checked against the tax year alone, so one bad date does not
                                ' hide the other.
                                Dim D1 = ValidateDateString(.AvailFrom, True)
                                Dim D2 = ValidateDateString(.AvailTo, False)
                                If Not D1 Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [Date car was available from {0}] field.  Must be in the same tax year as the FPS.", CNo)) : Validate2013 = False
                                If Not D2 Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid [Date car was available to {0}] field.  Must be in the same tax year as the FPS and also cannot be before the [Date car was available from {0}].", CNo)) : Validate2013 = False
                                If D1 Then
                                    ' CDate runs only once D1 is True, so a from date that
                                    ' ValidateDateString refused never reaches the conversion.
                                    ' CDate parses using the current culture.
                                    If Not ValidateDateInTaxYear(CDate(.AvailFrom), UseTaxYearEnd) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("[Date car was available from {0}] must be in the same tax year as the FPS.", CNo)) : Validate2013 = False
                                    If D2 Then
                                        ' D2 is also True for a blank to date, and CDate on ""
                                        ' throws, so this guard has to come before the conversion.
                                        If .AvailTo <> "" Then
                                            ' The from date is passed as a third argument, which
                                            ' the message ties to the to date not lying before it.
                                            ' For example, from 1 June and to 31 May fails.
                                            If Not ValidateDateInTaxYear(CDate(.AvailTo), UseTaxYearEnd, CDate(.AvailFrom)) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("[Date car was available to {0}] must be in the same tax year as the FPS and also cannot be before the [Date car was available from {0}].", CNo)) : Validate2013 = False
                                        End If
                                    End If
                                ElseIf D2 Then
                                    ' Same blank guard as above, for the case where the from date
                                    ' failed.
                                    If .AvailTo <> "" Then
                                        ' With no valid from date, the to date is checked against
                                        ' the tax year alone, with no earlier bound.
                                        If Not ValidateDateInTaxYear(CDate(.AvailTo), UseTaxYearEnd) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("[Date car was available to {0}] must be in the same tax year as the FPS and also cannot be before the [Date car was available from {0}].", CNo)) : Validate2013 = False
                                    End If
                                End If


                                ' The cash equivalent is required, and negative values down to
                                ' -999999999.99 are accepted.
                                If Not ValidCarAmount(.CashEquiv, True, True, -999999999.99D, 999999999.99D) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [Cash equivalent of car {0}] field.", CNo)) : Validate2013 = False
                                ' The free-fuel group is checked only when one of its three fields
                                ' is filled. Once any of them is, the provided date and the cash
                                ' equivalent become required, while the withdrawn date stays
                                ' optional.
                                If .FreeFuelProv <> "" OrElse .FreeFuelCashEquiv <> "" OrElse .FreeFromWithD <> "" Then
                                    ' The free-fuel dates follow the same pattern as the
                                    ' availability dates. The provided date is required (True) and
                                    ' the withdrawn date may be blank (False).
                                    Dim F1 = ValidateDateString(.FreeFuelProv, True)
                                    Dim F2 = ValidateDateString(.FreeFromWithD, False)
                                    If Not F1 Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [Date free fuel provided {0}] field.  Must be in the same tax year as the FPS.", CNo)) : Validate2013 = False
                                    If Not F2 Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid [Date free fuel withdrawn {0}] field.  Must be in the same tax year as the FPS and also cannot be before the [Date free fuel provided {0}].", CNo)) : Validate2013 = False

                                    If F1 Then
                                        If Not ValidateDateInTaxYear(CDate(.FreeFuelProv), UseTaxYearEnd) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("[Date free fuel provided {0}] must be in the same tax year as the FPS.", CNo)) : Validate2013 = False
                                        If F2 Then
                                            ' The withdrawn date may be blank, and CDate on ""
                                            ' throws, so it is converted only when present.
                                            If .FreeFromWithD <> "" Then
                                                If Not ValidateDateInTaxYear(CDate(.FreeFromWithD), UseTaxYearEnd, CDate(.FreeFuelProv)) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("[Date free fuel withdrawn {0}] must be in the same tax year as the FPS and also cannot be before the [Date free fuel provided {0}].", CNo)) : Validate2013 = False
                                            End If
                                        End If
                                    ElseIf F2 Then
                                        If .FreeFromWithD <> "" Then
                                            If Not ValidateDateInTaxYear(CDate(.FreeFromWithD), UseTaxYearEnd) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("[Date free fuel withdrawn {0}] must be in the same tax year as the FPS and also cannot be before the [Date free fuel provided {0}].", CNo)) : Validate2013 = False
                                        End If
                                    End If

                                    ' The fuel cash equivalent uses the same required flags and
                                    ' range as the car's cash equivalent, but it is checked only
                                    ' inside this free-fuel group.
                                    If Not ValidCarAmount(.FreeFuelCashEquiv, True, True, -999999999.99D, 999999999.99D) Then AddExc(E, EC, GetID(SF, R, Ri, j), PrepCarBenMsg("Invalid or missing [Cash equivalent of fuel {0}] field.", CNo)) : Validate2013 = False
                                End If
                            End If
                        End With
                    Next
                End If
            Next
        End If
    End Function
End Class
