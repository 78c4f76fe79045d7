' Validates one imported employee row against the rules for tax years from 2013 onward, covering
' PAYE reference, name, address, birth date, partner details, and each employment record with up
' to four NI lines. A failed check never stops the run: it appends a message through AddExc and
' sets the result to False, so one call reports every problem in the row. Messages go into the
' caller's E array and EC counter, which are passed ByRef so they can build up over many rows.
' Many rules are switched on or off by comparing UseTaxYearEnd with fixed year thresholds.
Option Strict Off
Option Explicit On
Imports VELROLIXBase
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class cEYUImport
    Inherits VELROLIXBase._IImport

    ''' <summary>
    ''' Returns True only when every check passes. Ri and SF are not used directly and are only
    ''' handed to GetID to label each message. R is passed ByRef, but no check here writes to it.
    ''' </summary>
    Private Function Validate2013(ByRef R As EYURow, ByRef Ri As Integer, ByRef E() As VELROLIXBase.Exceptions, ByRef EC As Integer, Optional ByVal SF As Boolean = False) As Boolean
        ' The function starts as valid and only ever moves to False. There is no early exit, so
        ' later checks still run after a failure.
        Validate2013 = True
        ' X indexes R.Payts in the employment loop. It is also passed to GetID so that messages
        ' raised inside the loop name the record they came from.
        Dim X As Integer

        ' PAYE reference rules apply only when UsePR is set. Otherwise PAYEREF and PRID are not
        ' looked at.
        If UsePR = True Then
            If R.PAYEREF = "" Then Call AddExc(E, EC, GetID(SF, R, Ri), "Missing [PAYE Ref] field.") : Validate2013 = False
            ' A non-empty PAYEREF with an empty PRID counts as a failed match. The PAYEREF <> ""
            ' guard stops a blank reference from raising both this message and the one above.
            If R.PRID = "" And R.PAYEREF <> "" Then Call AddExc(E, EC, GetID(SF, R, Ri), "The supplied [PAYE Ref] field does not match with any of the stored PAYE refs.") : Validate2013 = False
        End If

        If Not ValidNINO(R.EDNINO) Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [NI Number] field.") : Validate2013 = False

        ' Each ValidString call passes a minimum length, a maximum length, a code letter and an
        ' anchored pattern. Title and forenames have a minimum of 0, while surname has a minimum
        ' of 1, which makes it the only employee name field with a non-zero minimum.
        If Not ValidString(R.EDTtl, 0, 35, "H", "^[A-Za-z].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Title] field.") : Validate2013 = False
        If Not ValidString(R.EDFore1, 0, 35, "D", "^[A-Za-z].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Forename 1] field.") : Validate2013 = False
        If Not ValidString(R.EDFore2, 0, 35, "D", "^[A-Za-z].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Forename 2] field.") : Validate2013 = False
        ' The initials pattern needs a leading letter followed only by letters and spaces. For
        ' example, "J R" fits the pattern but "J.R" does not, and the length limit is 5.
        If Not ValidString(R.EDInitials, 0, 5, "", "^[A-Za-z][A-Za-z ]*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Initials] field.") : Validate2013 = False
        If Not ValidString(R.EDSur, 1, 35, "D", "^[A-Za-z].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Surname] field.") : Validate2013 = False
        ' This cross-field rule is needed because each field check above allows length 0. A row
        ' with Sur="Smith" and all three of Fore1, Fore2 and Initials blank passes every single
        ' check but fails here.
        If R.EDFore1 = "" And R.EDFore2 = "" And R.EDInitials = "" Then
            Call AddExc(E, EC, GetID(SF, R, Ri), "Either employee [Forename] or [Initials] are required.")
            Validate2013 = False
        End If

        ' All four address lines share one rule: up to 35 characters, starting with a letter or
        ' digit.
        If Not ValidString(R.EDAddLine1, 0, 35, "G", "^[A-Za-z0-9].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 1] field.") : Validate2013 = False
        If Not ValidString(R.EDAddLine2, 0, 35, "G", "^[A-Za-z0-9].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 2] field.") : Validate2013 = False
        If Not ValidString(R.EDAddLine3, 0, 35, "G", "^[A-Za-z0-9].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 3] field.") : Validate2013 = False
        If Not ValidString(R.EDAddLine4, 0, 35, "G", "^[A-Za-z0-9].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 4] field.") : Validate2013 = False
        ' The postcode pattern only forbids a leading space, and the length limit is 10.
        If Not ValidString(R.EDAddUKPostcode, 0, 10, "B", "^[^ ].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Postcode] field.") : Validate2013 = False
        If Not ValidString(R.EDAddForeignCountry, 0, 35, "G", "^[A-Za-z].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Country] field.") : Validate2013 = False
        ' A UK postcode and a foreign country cannot both be given. If both are blank, this check
        ' passes.
        If R.EDAddUKPostcode <> "" And R.EDAddForeignCountry <> "" Then
            Call AddExc(E, EC, GetID(SF, R, Ri), "Please only supply one of [UK Post Code] or [Non UK Country].")
            Validate2013 = False
        End If

        ' Each of the three ValidateAdd calls gets all four address lines plus the field that
        ' triggers it: country, NINO, or a start date taken from the payment records by
        ' GetStartDate. Per the messages, two lines are needed when that trigger applies.
        If Not ValidateFCAL(R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, R.EDAddForeignCountry) Then Call AddExc(E, EC, GetID(SF, R, Ri), "At least 2 address lines are required if [Country] is supplied.") : Validate2013 = False
        If Not ValidateAddNINO(R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, R.EDNINO, 2) Then Call AddExc(E, EC, GetID(SF, R, Ri), "At least 2 address lines are required if [NI Number] is not supplied.") : Validate2013 = False
        If Not ValidateAddSD(R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, GetStartDate(R.Payts)) Then Call AddExc(E, EC, GetID(SF, R, Ri), "At least 2 address lines are required if [Start Date] is supplied.") : Validate2013 = False
        ' Birth date rules depend on the year. From 2014, when PToNI(R) is true, the range check
        ' runs only for a non-empty, well-formed date. In every other case, any string that passes
        ' the format check goes on to the range check.
        If UseTaxYearEnd >= 2014 Then
            If PToNI(R) Then
                ' Because of the If/ElseIf structure, a badly formatted date reports only the
                ' format message and never the range message as well.
                If Not ValidateDateString(R.EDBirthDate) Then
                    Call AddExc(E, EC, GetID(SF, R, Ri), "[Birth Date] is not in correct date format")
                    Validate2013 = False
                ElseIf R.EDBirthDate <> "" Then
                    ' ValidateDateRng is measured against Now. The same file can therefore pass or
                    ' fail depending on the day it is imported.
                    If Not ValidateDateRng(R.EDBirthDate, Now) Then
                        Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.")
                        Validate2013 = False
                    End If
                End If
            Else
                ' This branch is the same as the pre-2014 branch below. Whenever PToNI is false, a
                ' blank birth date is not exempt from the range check.
                If Not ValidateDateString(R.EDBirthDate) Then
                    Call AddExc(E, EC, GetID(SF, R, Ri), "[Birth Date] is not in correct date format")
                    Validate2013 = False
                ElseIf Not ValidateDateRng(R.EDBirthDate, Now) Then
                    Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.")
                    Validate2013 = False
                End If
            End If
        Else
            If Not ValidateDateString(R.EDBirthDate) Then
                Call AddExc(E, EC, GetID(SF, R, Ri), "[Birth Date] is not in correct date format")
                Validate2013 = False
            ElseIf Not ValidateDateRng(R.EDBirthDate, Now) Then
                Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.")
                Validate2013 = False
            End If
        End If

        If Not ValidateGender(R.EDGender) Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Gender] value.") : Validate2013 = False
        ' The passport pattern "^.*$" accepts any single-line text, so only the length limits and
        ' the code letter constrain this field.
        If Not ValidString(R.EDPassportNumber, 0, 35, "G", "^.*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Passport Number] field.") : Validate2013 = False
        ' Partner fields reuse the employee rules, but partner surname has a minimum of 0, so a
        ' row may leave the whole partner block blank.
        If Not ValidNINO(R.EDPtnrNINO) Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner NI Number] field.") : Validate2013 = False
        If Not ValidString(R.EDPtnrFore1, 0, 35, "D", "^[A-Za-z].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner Forename 1] field.") : Validate2013 = False
        If Not ValidString(R.EDPtnrFore2, 0, 35, "D", "^[A-Za-z].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner Forename 2] field.") : Validate2013 = False
        If Not ValidString(R.EDPtnrInitials, 0, 5, "", "^[A-Za-z][A-Za-z ]*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner Initials] field.") : Validate2013 = False
        If Not ValidString(R.EDPtnrSur, 0, 35, "D", "^[A-Za-z].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partner Surname] field.") : Validate2013 = False
        ' Together with the check at 87, partner names must come in pairs. PtnrSur="Jones" alone
        ' fails here, PtnrFore1="Ann" alone fails at 87, and all blank passes both.
        If R.EDPtnrFore1 = "" And R.EDPtnrFore2 = "" And R.EDPtnrInitials = "" And R.EDPtnrSur <> "" Then
            Call AddExc(E, EC, GetID(SF, R, Ri), "Either the [Partner Forename] or [Partner Initials] are required.")
            Validate2013 = False
        End If
        If (R.EDPtnrFore1 <> "" Or R.EDPtnrFore2 <> "" Or R.EDPtnrInitials <> "") And R.EDPtnrSur = "" Then Call AddExc(E, EC, GetID(SF, R, Ri), "The [Partner Surname] is required.") : Validate2013 = False

        ' A row needs between 1 and 15 employment records. OrElse avoids reading Length on
        ' Nothing. With 0 or 16 records, one message is raised and no record-level checks run, so
        ' faults inside those records go unreported.
        If R.Payts Is Nothing OrElse R.Payts.Length = 0 Then
            Call AddExc(E, EC, GetID(SF, R, Ri), "There are no employment details on the file.") : Validate2013 = False
        ElseIf R.Payts.Length > 15 Then
            Call AddExc(E, EC, GetID(SF, R, Ri), "The maximum number of employment details has been exceeded.") : Validate2013 = False
        Else
            ' Every message inside this loop calls GetID with X, so each error points to the
            ' employment record at that position.
            For X = 0 To R.Payts.Length - 1

                ' The value checks run only after the format check passes. That way a malformed
                ' start date gives a single message, not several.
                If Not ValidateDateString(R.Payts(X).EtStrStartDate, False) Then
                    Call AddExc(E, EC, GetID(SF, R, Ri, X), "[Start Date] is not in correct date format")
                    Validate2013 = False
                Else
                    If Not ValidateDate(R.Payts(X).EtStrStartDate, False) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invaild [Start Date] field.") : Validate2013 = False
                    ' ValidSLDate sets the future limit given in the message: no more than 30 days
                    ' ahead.
                    If Not ValidSLDate(R.Payts(X).EtStrStartDate) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The value of the [Start Date] field cannot be more than 30 days in the future.") : Validate2013 = False
                End If

                ' The start declaration must be A, B, C or blank, as the message states.
                If Not ValidateStartDec(R.Payts(X).EtStrStartDec) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Start Dec] field.  The starting declaration must be A, B, C, or blank.") : Validate2013 = False
                ' From 2014 IsSDR2014 decides whether a present start date needs a start
                ' declaration, and before that IsSDR does. Both year branches forbid a start
                ' declaration alongside an occupational pension amount and differ only in message
                ' wording.
                If UseTaxYearEnd >= 2014 Then
                    If IsSDR2014(R.Payts(X)) And R.Payts(X).EtStrStartDec = "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "If the [Start Date] field is present, either the starting declaration, one of the seconded fields, or both the [Occ Pen Indicator] and [Occ Pen Amount] fields must be entered.") : Validate2013 = False
                    If R.Payts(X).EtStrOccPensionAmount <> "" And R.Payts(X).EtStrStartDec <> "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Start Dec] field cannot be present if the [Occ Pen Amount] fields is entered.") : Validate2013 = False
                Else
                    If IsSDR(R.Payts(X)) And R.Payts(X).EtStrStartDec = "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "If the [Start Date] field is present, either the starting declaration, one of the seconded fields, or both the [Occ Pen Indicator] and [Occ Pen Amount] fields must be entered.") : Validate2013 = False
                    If R.Payts(X).EtStrOccPensionAmount <> "" And R.Payts(X).EtStrStartDec <> "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Start Dec] field must be blank if the [Occ Pen Amount] field is present.") : Validate2013 = False
                End If
                ' validYesNo is the shared check for flag fields. Its messages show that yes, no
                ' or blank are accepted.
                If Not validYesNo(R.Payts(X).EtStrStudentLoan) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Has Student Loan] field must be yes, no, or blank.") : Validate2013 = False
                ' The post-graduate loan flag only counts from 2020. Because And does not
                ' short-circuit, validYesNo still runs for earlier years, but its result is
                ' ignored.
                If UseTaxYearEnd >= 2020 And Not validYesNo(R.Payts(X).HasPostGrad) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Has Post Graduate Loan] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(X).EtStrSecondedStayOver6Months) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Seconded (183 days or more)] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(X).EtStrSecondedStayLessThan6Months) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Seconded (less than 183 days)] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(X).EtStrSecondedInOutUK) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Seconded (In Out)] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(X).EtStrSecondedEEACommCit) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [EEA Citizen] field must be yes, no, or blank.") : Validate2013 = False
                If Not validYesNo(R.Payts(X).EtStrSecondedEPM6) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [EPM6] field.") : Validate2013 = False
                ' ValidSecOpt checks that the three seconded flags form an allowed combination.
                ' IsSeconded then turns the same three flags into ORS, which the next three checks
                ' use.
                If Not ValidSecOpt(R.Payts(X).EtStrSecondedStayOver6Months, R.Payts(X).EtStrSecondedStayLessThan6Months, R.Payts(X).EtStrSecondedInOutUK) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "An invalid combination of seconded options has been selected.") : Validate2013 = False
                Dim ORS As Boolean = IsSeconded(R.Payts(X).EtStrSecondedStayOver6Months, R.Payts(X).EtStrSecondedStayLessThan6Months, R.Payts(X).EtStrSecondedInOutUK)
                ' The EEA and EPM6 flags may be yes only when some seconded flag is set. SToB
                ' turns the flag text into a Boolean.
                If Not ORS And SToB(R.Payts(X).EtStrSecondedEEACommCit) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [EEA Citizen] field can only be set if one of the seconded fields has been entered.") : Validate2013 = False
                If Not ORS And SToB(R.Payts(X).EtStrSecondedEPM6) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [EPM6] field can only be set if one of the seconded fields has been entered.") : Validate2013 = False
                ' A seconded employee must not also carry a start declaration. This completes the
                ' link between seconded flags and start declaration that starts at 106 and 109.
                If ORS And R.Payts(X).EtStrStartDec <> "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Start Dec] field must be blank if one of the seconded fields has been entered.") : Validate2013 = False
                If Not validYesNo(R.Payts(X).EtStrOccPensionBereaved) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Occ Pen Bereaved] field must be yes, no, or blank.") : Validate2013 = False
                If Not ValidAmtPence(R.Payts(X).EtStrOccPensionAmount, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Occ Pen Amount] value.") : Validate2013 = False
                ' A bereaved flag set to yes needs an occupational pension amount. It reuses the
                ' generic amount message, so the text does not say which rule failed.
                If R.Payts(X).EtStrOccPensionAmount = "" And SToB(R.Payts(X).EtStrOccPensionBereaved) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Occ Pen Amount] value.") : Validate2013 = False
                If Not ValidString(R.Payts(X).EtPayId, 0, 35, "G", "^[^ ].*$") Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Pay ID] field.") : Validate2013 = False
                If Not validYesNo(R.Payts(X).EtPaymentToANonIndividual) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Payment to a Non Individual] field must be yes, no, or blank.") : Validate2013 = False

                ' Leaving date follows the same pattern as start date: first the format, then the
                ' value. After that come two windows, one within the previous six tax years
                ' relative to UseTaxYearEnd and one no more than 30 days in the future.
                If Not ValidateDateString(R.Payts(X).EtLeavingDate, False) Then
                    Call AddExc(E, EC, GetID(SF, R, Ri, X), "[Leaving Date] is not in correct date format")
                    Validate2013 = False
                Else
                    If Not ValidateDate(R.Payts(X).EtLeavingDate, False) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Leaving Date] value.") : Validate2013 = False
                    If Not ValidSLDateV2(R.Payts(X).EtLeavingDate, UseTaxYearEnd) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Leaving Date] field must be within the previous 6 tax years.") : Validate2013 = False
                    If Not ValidSLDate(R.Payts(X).EtLeavingDate) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Leaving Date] field cannot be more than 30 days in the future.") : Validate2013 = False
                End If

                ' ValidTaxCode also receives the tax regime, so the same code text can pass or
                ' fail depending on TaxRegime and the year.
                If Not ValidTaxCode(R.Payts(X).EtPymtTaxCode, UseTaxYearEnd, R.Payts(X).TaxRegime) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Tax Code] field.") : Validate2013 = False
                ' Tax regime is not checked before 2017. From 2017 to 2019 it must be "S" or
                ' blank, and from 2020 it must be "S", "C" or blank. Because of Trim and UCase, an
                ' entry of " s " passes as "S".
                If UseTaxYearEnd >= 2017 Then
                    Dim TaxReg As String = Trim(UCase(R.Payts(X).TaxRegime))
                    If UseTaxYearEnd >= 2020 Then
                        If TaxReg <> "S" And TaxReg <> "C" And TaxReg <> "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Tax Regime] field.  This must be either 'C' or 'S' if present.") : Validate2013 = False
                    Else
                        If TaxReg <> "S" And TaxReg <> "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Tax Regime] field.  This must be 'S' if present.") : Validate2013 = False
                    End If
                End If
                If Not validYesNo(R.Payts(X).EtPymtTaxCodeBasisNonCumulative) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Week1/Month1] field must be yes, no, or blank.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(X).EtPymtTaxablePay, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Taxable Pay] value.") : Validate2013 = False
                ' The benefits and pension contribution amounts are checked only from 2014. For
                ' earlier years these fields are not validated.
                If UseTaxYearEnd >= 2014 Then
                    If Not ValidAmtPenceN(R.Payts(X).EtPymtBenefitsTaxedViaPayroll, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Benefits Taxed via Payroll] value.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(X).EtPymtEmpeePenContribnsPaid, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Employee Pen Cont Paid] value.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(X).EtPymtEmpeePenContribnsNotPaid, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Employee Pen Cont Not Paid] value.") : Validate2013 = False
                End If
                ' Student loan recovered uses the pounds check rather than the pence check, so
                ' pence are rejected, as the message states.
                If Not ValidAmtPoundN(R.Payts(X).EtPymtStudentLoanRecovered, 5) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Student Loan Recovered] value.  This must be in whole pounds only.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(X).EtPymtTaxDeductedOrRefunded, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Tax Amount] value.") : Validate2013 = False

                If Not ValidAmtPenceN(R.Payts(X).EtPymtSSPYTD, 4) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [SSP] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(X).EtPymtSMPYTD, 6) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [SMP] value.") : Validate2013 = False
                ' The SMP and gender rule runs only when SMPYTD parses as a Decimal. Blank or
                ' unparseable values skip it, and format errors were already reported at 159. For
                ' example, "120.00" with a gender that GetGender does not map to "F" fails, while
                ' "0.00" always passes.
                Dim TmpDec As Decimal
                If Decimal.TryParse(R.Payts(X).EtPymtSMPYTD, TmpDec) Then
                    If GetGender(R.EDGender) <> "F" AndAlso TmpDec <> 0 Then
                        Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Gender] for [SMP].")
                        Validate2013 = False
                    End If
                End If
                If Not ValidAmtPenceN(R.Payts(X).EtPymtOSPPYTD, 6) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [OSPP] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(X).EtPymtSAPYTD, 6) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [SAP] value.") : Validate2013 = False
                If Not ValidAmtPenceN(R.Payts(X).EtPymtASPPYTD, 6) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [ShPP] value.") : Validate2013 = False
                ' ValidatePDForASPP receives both ASPP and ShPP amounts and all partner fields.
                ' Per the message, a ShPP amount is expected once any partner detail is present.
                If Not ValidatePDForASPP(R.Payts(X).EtPymtASPPYTD, R.Payts(X).EtPymtShPPYTD, R.EDPtnrNINO, R.EDPtnrFore1, R.EDPtnrFore2, R.EDPtnrInitials, R.EDPtnrSur) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [ShPP] amount should be entered if partner details are present.") : Validate2013 = False
                ' From 2014 there are three independent trivial commutation slots. In each one,
                ' the amount must be whole pounds, ValidTCPTyp judges the amount and type as a
                ' pair, and a type is required whenever an amount is given.
                If UseTaxYearEnd >= 2014 Then
                    If Not ValidAmtPoundN(R.Payts(X).EtPymtTrivialCommutationPayment1, 5) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Trivial Commutation Payment Amount] value.  This must be in whole pounds only.") : Validate2013 = False
                    If Not ValidTCPTyp(R.Payts(X).EtPymtTrivialCommutationPayment1, R.Payts(X).EtPymtTrivialCommutationPaymentType1) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Trivial Commutation Payment Type] field.") : Validate2013 = False
                    If R.Payts(X).EtPymtTrivialCommutationPayment1 <> "" And R.Payts(X).EtPymtTrivialCommutationPaymentType1 = "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Trivial Commutation Payment Type] field is required if the [Trivial Commutation Payment Amount] field is present.") : Validate2013 = False
                    If Not ValidAmtPoundN(R.Payts(X).EtPymtTrivialCommutationPayment2, 5) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Trivial Commutation Payment Amount] value.  This must be in whole pounds only.") : Validate2013 = False
                    If Not ValidTCPTyp(R.Payts(X).EtPymtTrivialCommutationPayment2, R.Payts(X).EtPymtTrivialCommutationPaymentType2) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Trivial Commutation Payment Type] field.") : Validate2013 = False
                    If R.Payts(X).EtPymtTrivialCommutationPayment2 <> "" And R.Payts(X).EtPymtTrivialCommutationPaymentType2 = "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Trivial Commutation Payment Type] field is required if the [Trivial Commutation Payment Amount] field is present.") : Validate2013 = False
                    If Not ValidAmtPoundN(R.Payts(X).EtPymtTrivialCommutationPayment3, 5) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Trivial Commutation Payment Amount] value.  This must be in whole pounds only.") : Validate2013 = False
                    If Not ValidTCPTyp(R.Payts(X).EtPymtTrivialCommutationPayment3, R.Payts(X).EtPymtTrivialCommutationPaymentType3) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Trivial Commutation Payment Type] field.") : Validate2013 = False
                    If R.Payts(X).EtPymtTrivialCommutationPayment3 <> "" And R.Payts(X).EtPymtTrivialCommutationPaymentType3 = "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Trivial Commutation Payment Type] field is required if the [Trivial Commutation Payment Amount] field is present.") : Validate2013 = False
                End If
                ' The flexible-access flag is checked every year, but the drawdown rules apply
                ' only in 2017 and from 2018. Before 2017, PensionDeathBenefits and the drawdown
                ' amounts are not validated.
                If Not validYesNo(R.Payts(X).FlexiblyAccessingPensionRights) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Flexibly accessing pension rights] field must be yes, no, or blank.") : Validate2013 = False
                If UseTaxYearEnd = 2017 Then
                    If Not validYesNo(R.Payts(X).PensionDeathBenefits) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Pension Death Benefit] field must be yes, no, or blank.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(X).FDTaxable, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Flexible drawdown taxable payment] value.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(X).FDNonTaxable, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Flexible drawdown non-taxable payment] value.") : Validate2013 = False
                    ' This is a two-way rule. If any flag is yes, at least one drawdown amount is
                    ' needed, and if any drawdown amount is given, at least one flag must be yes.
                    ' For example, FDTaxable="100.00" with every flag "no" fails the second half.
                    If (SToB(R.Payts(X).FlexiblyAccessingPensionRights) Or SToB(R.Payts(X).PensionDeathBenefits)) AndAlso R.Payts(X).FDTaxable = "" And R.Payts(X).FDNonTaxable = "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "[Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied if either [Flexibly accessing pension rights] or [Pension Death Benefit] is yes.") : Validate2013 = False
                    If (R.Payts(X).FDTaxable <> "" Or R.Payts(X).FDNonTaxable <> "") AndAlso Not SToB(R.Payts(X).FlexiblyAccessingPensionRights) AndAlso Not SToB(R.Payts(X).PensionDeathBenefits) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "[Flexibly accessing pension rights] or [Pension Death Benefit] must be yes if either [Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] has been supplied.") : Validate2013 = False
                ElseIf UseTaxYearEnd >= 2018 Then
                    If Not validYesNo(R.Payts(X).PensionDeathBenefits) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Pension Death Benefit] field must be yes, no, or blank.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(X).FDTaxable, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Flexible drawdown taxable payment] value.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(X).FDNonTaxable, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Flexible drawdown non-taxable payment] value.") : Validate2013 = False
                    If Not validYesNo(R.Payts(X).SerIllHlthLS) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Serious ill health lump sum] field must be yes, no, or blank.") : Validate2013 = False
                    If (SToB(R.Payts(X).FlexiblyAccessingPensionRights) Or SToB(R.Payts(X).PensionDeathBenefits) Or SToB(R.Payts(X).SerIllHlthLS)) AndAlso R.Payts(X).FDTaxable = "" And R.Payts(X).FDNonTaxable = "" Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "[Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied if either [Flexibly accessing pension rights], [Pension Death Benefit] or [Serious ill health lump sum] is yes.") : Validate2013 = False
                    If (R.Payts(X).FDTaxable <> "" Or R.Payts(X).FDNonTaxable <> "") AndAlso Not SToB(R.Payts(X).FlexiblyAccessingPensionRights) AndAlso Not SToB(R.Payts(X).PensionDeathBenefits) AndAlso Not SToB(R.Payts(X).SerIllHlthLS) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "[Flexibly accessing pension rights], [Pension Death Benefit] or [Serious ill health lump sum] must be yes if either [Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] has been supplied.") : Validate2013 = False
                End If
                ' Disguised remuneration income is validated only from 2019.
                If UseTaxYearEnd >= 2019 Then
                    If Not ValidAmtPenceN(R.Payts(X).DRincome, 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Disguised Remuneration Income] value") : Validate2013 = False
                End If
                ' Each employment record has up to four NI lines, indexed 1 to 4 by y. Every check
                ' in this loop runs for all four lines, including blank ones.
                For y As Integer = 1 To 4
                    ' IsNILReqExc gets the fixed value 2013, not UseTaxYearEnd, so this rule does
                    ' not change by year.
                    If IsNILReqExc(R.Payts(X), y, 2013) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [NI Letter] field is required if any of the other NI fields are present.") : Validate2013 = False
                    ' The allowed NI letters come from RE_NILetters for the current year. The
                    ' length limits of 0 to 1 allow a blank letter or a single character.
                    If Not ValidString(R.Payts(X).EtNILnVNIletter(y), 0, 1, RE_NILetters(UseTaxYearEnd)) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [NI letter] field.") : Validate2013 = False
                    If Not ValidMaleNIL(R.EDGender, R.Payts(X).EtNILnVNIletter(y), UseTaxYearEnd) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [NI letter] field cannot be B, E, O or T if the employee is male.") : Validate2013 = False
                    ' SCON rules run only in certain years. The format is checked from 2014 to
                    ' 2016, presence given the letter is checked in 2015 and 2016, and one
                    ' specific rejected value is checked only in 2016.
                    If UseTaxYearEnd >= 2014 And UseTaxYearEnd <= 2016 Then
                        If Not ValidSCON(R.Payts(X).ETNILnVSCON(y)) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), InvalidScon) : Validate2013 = False
                    End If
                    If UseTaxYearEnd >= 2015 And UseTaxYearEnd <= 2016 Then
                        If RequiredSCON(R.Payts(X).ETNILnVSCON(y), R.Payts(X).EtNILnVNIletter(y), UseTaxYearEnd) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), ReqSCon) : Validate2013 = False
                    End If
                    ' Gross earnings for NICs is validated only from 2014.
                    If UseTaxYearEnd >= 2014 Then
                        If Not ValidAmtPenceN(R.Payts(X).EtNILnVGEForNICsYTD(y), 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Gross Earnings for NICs] value.") : Validate2013 = False
                    End If
                    If UseTaxYearEnd = 2016 Then
                        If NonAllowedSCON(R.Payts(X).ETNILnVSCON(y)) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The entry in [SCON] of 'S2769999P' is not an acceptable entry. Please enter the correct SCON.  If you don't know your SCON you can find it on your Employer's Contracting-out certificate or by contacting your Pension Scheme Provider.") : Validate2013 = False
                    End If
                    If Not ValidAmtPenceN(R.Payts(X).EtNILnVAtLEL(y), 4) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [LEL YTD] value.  This must be in whole pounds only and between -9,999 and 9999.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(X).EtNILnVLELtoPT(y), 4) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [LEL to PT YTD] value.") : Validate2013 = False
                    ' The earnings bands change between 2016 and 2017. Up to 2016, PT to UAP and
                    ' UAP to UEL are checked separately. From 2017, only the single PT to UEL
                    ' field is checked, so fields from the other layout are ignored.
                    If UseTaxYearEnd <= 2016 Then
                        If Not ValidAmtPenceN(R.Payts(X).EtNILnVPTtoUAP(y), 5) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [PT to UAP YTD] value.") : Validate2013 = False
                        If Not ValidAmtPenceN(R.Payts(X).EtNILnVUAPtoUEL(y), 5) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [UAP to UEL YTD] value.") : Validate2013 = False
                    Else
                        If Not ValidAmtPenceN(R.Payts(X).EtNILnVPTtoUEL(y), 5) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [PT to UEL YTD] value.") : Validate2013 = False
                    End If
                    If Not ValidAmtPenceN(R.Payts(X).EtNILnVTotalEmpNIC(y), 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Employer NIC] value.") : Validate2013 = False
                    If Not ValidAmtPenceN(R.Payts(X).EtNILnVEmpeeContribns(y), 9) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [Employee NIC] value.") : Validate2013 = False
                    ' ValidZeroForLetter takes an amount, the line's letter and a string of
                    ' letters that force a zero amount. Employee NIC passes "XCW", while every
                    ' other amount here passes only "X".
                    If Not ValidZeroForLetter(R.Payts(X).EtNILnVAtLEL(y), R.Payts(X).EtNILnVNIletter(y), "X") Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [LEL] value must be zero if the NI letter is X.") : Validate2013 = False
                    If Not ValidZeroForLetter(R.Payts(X).EtNILnVLELtoPT(y), R.Payts(X).EtNILnVNIletter(y), "X") Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [LEL to PT] value must be zero if the NI letter is X.") : Validate2013 = False
                    If UseTaxYearEnd <= 2016 Then
                        If Not ValidZeroForLetter(R.Payts(X).EtNILnVPTtoUAP(y), R.Payts(X).EtNILnVNIletter(y), "X") Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [PT to UAP] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                        If Not ValidZeroForLetter(R.Payts(X).EtNILnVUAPtoUEL(y), R.Payts(X).EtNILnVNIletter(y), "X") Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [UAP to UEL] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                    Else
                        If Not ValidZeroForLetter(R.Payts(X).EtNILnVPTtoUEL(y), R.Payts(X).EtNILnVNIletter(y), "X") Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [PT to UEL] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                    End If
                    If Not ValidZeroForLetter(R.Payts(X).EtNILnVTotalEmpNIC(y), R.Payts(X).EtNILnVNIletter(y), "X") Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Employer NIC] value must be zero if the NI letter is X.") : Validate2013 = False
                    If Not ValidZeroForLetter(R.Payts(X).EtNILnVEmpeeContribns(y), R.Payts(X).EtNILnVNIletter(y), "XCW") Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [Employee NIC] value must be zero if the NI letter is X, C, or W.") : Validate2013 = False
                    If Not validYesNo(R.Payts(X).EtNILnVNICRefund(y)) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "Invalid [NIC Refund] value.") : Validate2013 = False
                    ' When ValidateNICRefund fails, Val on the employee NIC picks the message. Val
                    ' gives the leading number, so "-12.50" becomes -12.5 and blank becomes 0. A
                    ' refund present with an amount of 0 or more gets the first message, and a
                    ' refund absent with a negative amount gets the second.
                    If Not ValidateNICRefund(R.Payts(X).EtNILnVEmpeeContribns(y), R.Payts(X).EtNILnVNICRefund(y)) Then
                        If R.Payts(X).EtNILnVNICRefund(y) <> "" And Val(R.Payts(X).EtNILnVEmpeeContribns(y)) >= 0 Then
                            ' A failed ValidateNICRefund that matches neither condition adds no
                            ' message and leaves the result as it was.
                            Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [NIC Refund] value should only be present if the [Employee NIC] value is negative.") : Validate2013 = False
                        ElseIf R.Payts(X).EtNILnVNICRefund(y) = "" And Val(R.Payts(X).EtNILnVEmpeeContribns(y)) < 0 Then
                            Call AddExc(E, EC, GetID(SF, R, Ri, X), "The [NIC Refund] value needs to be present if the [Employee NIC] value is negative.") : Validate2013 = False
                        End If
                    End If
                Next y

                ' This runs once per record after all four NI lines are checked, because its rule
                ' spans the lines: their letters must differ when more than one line has figures.
                If Not ValidateNIL(R.Payts(X)) Then Call AddExc(E, EC, GetID(SF, R, Ri, X), "The NI letters must be different if multiple NI figures for an employee are present.") : Validate2013 = False
            Next
        End If
    End Function

End Class
