Option Explicit On
Option Strict On


'   PURPOSE : Module containing the Constant Values used throughout HSD.
'
'-----------------------------------------------------------------------------------------

Module Constants

   '31/03/2004
   Public Const MISSING_PAYEREF As String = "Missing [PAYE Ref] field."   '[PAYE Ref]
   ''' <summary>
   ''' The module has no access modifier, so it is Friend. These Public constants are reachable only
   ''' from inside this assembly, and there they can be used without qualification. MISSING_PAYEREF
   ''' covers an empty field. This text is for a ref that is present but matches none of those
   ''' stored.
   ''' </summary>
   Public Const NONMATCH_PAYEREF As String = "The supplied [PAYE Ref] field does not match with any of the stored PAYE refs." '[PAYE Ref]
   ''' <summary>
   ''' Follows the PAYE Ref mismatch pattern for this employer ref. INVALID_NESTEMPREF further down
   ''' is for a value that is invalid or missing, not for one that is unmatched.
   ''' </summary>
   Public Const NONMATCH_NESTEMPREF As String = "The supplied [NEST Employer Ref] field does not match with any of the stored NEST employer refs."
    ''' <summary>
    ''' The bracketed name is the only thing that tells the user which field failed, so keep it when
    ''' editing any of these texts. The message does not say which rule the value broke.
    ''' </summary>
    Public Const INVALID_NI As String = "Invalid [NI Number] field."                       '[NI Number]
   Public Const INVALID_TITLE As String = "Invalid [Title] field."                        '[Title]
   Public Const INVALID_FORE1 As String = "Invalid [Forename 1] field."                   '[Forename 1]
   Public Const INVALID_FORE2 As String = "Invalid [Forename 2] field."                   '[Forename 2]
   Public Const INVALID_INITIALS As String = "Invalid [Initials] field."                  '[Initials]
   Public Const INVALID_SURNAME As String = "Invalid [Surname] field."                    '[Surname]
   ''' <summary>
   ''' This either-or rule is separate from the per-field INVALID_ texts. It applies when neither
   ''' forename nor initials is given, not when one is badly formed. The name is spelled INITAILS,
   ''' and references must use that spelling.
   ''' </summary>
   Public Const REQ_FORE_OR_INITAILS As String = "Either employee [Forename] or [Initials] are required."  '[Forname]  [Initials]
   Public Const INVALID_ADD1 As String = "Invalid [Address 1] field."                    '[Address 1]
   Public Const INVALID_ADD2 As String = "Invalid [Address 2] field."                     '[Address 2]
   Public Const INVALID_ADD3 As String = "Invalid [Address 3] field."                     '[Address 3]
   Public Const INVALID_ADD4 As String = "Invalid [Address 4] field."                     '[Address 4]
   ''' <summary>
   ''' The postcode goes with a UK address and the country with any other address.
   ''' NOTREQ_PC_AND_COUNTRY rejects a record that gives both.
   ''' </summary>
   Public Const INVALID_PC As String = "Invalid [Postcode] field."                          '[UK Post Code]
   Public Const INVALID_COUNTRY As String = "Invalid [Country] field."                     '[Non UK Country]
   ''' <summary>
   ''' Postcode and country exclude each other. Supplying both is an error even when each is valid
   ''' on its own.
   ''' </summary>
   Public Const NOTREQ_PC_AND_COUNTRY As String = "Please only supply one of [UK Post Code] or [Non UK Country]." '[UK Post Code]  [Non UK Country]
   ''' <summary>
   ''' Three separate conditions each demand two address lines: a country is present, no NI number
   ''' is given, or a start date is given. One record can meet more than one condition, and each has
   ''' its own text.
   ''' </summary>
   Public Const REQ_COUNTRY_AND_ADD As String = "At least 2 address lines are required if [Country] is supplied."  '[Non UK Country]  [Address 1]  [Address 2]
   Public Const REQ_NI_OR_ADD As String = "At least 2 address lines are required if [NI Number] is not supplied." '[NI Number]  [Address 1]  [Address 2]   [07/11/2007]
   Public Const REQ_STARTDATE_AND_ADD As String = "At least 2 address lines are required if [Start Date] is supplied." '  [Address 1]  [Address 2]  [Stat Start Date]
   ''' <summary>
   ''' The _FORMAT texts are for a date that cannot be read as a date at all. The later value texts,
   ''' such as INVALID_BIRTHDATE, are for a readable date that breaks a range rule.
   ''' </summary>
   Public Const INVALID_BIRTHDATE_FORMAT As String = "[Birth Date] is not in correct date format"   '[Birth Date]
   Public Const INVALID_STARTDATE_FORMAT As String = "[Start Date] is not in correct date format"   '[Start Date]
   Public Const INVALID_LEAVINGDATE_FORMAT As String = "[Leaving Date] is not in correct date format" '[Leaving Date]
   Public Const INVALID_PMTDATE_FORMAT As String = "[Payment Date] is not in correct date format" '[Payment Date]
   Public Const INVALID_P45DATE_FORMAT As String = "[P45 Date] is not in correct date format" '[P45 Date]
   ''' <summary>
   ''' This is the lower bound for a birth date, 130 years back from the current date. The
   ''' future-date bound is the next text. No date can break both bounds, so at most one of the two
   ''' applies.
   ''' </summary>
   Public Const INVALID_BIRTHDATE As String = "Invalid [Birth Date] value. The birth date must be within the last 130 years." '[Birth Date]    [03/06/2010]
   Public Const INVALID_BIRTHDATE_NOT_FUTURE As String = "The [Birth Date] field must be before the current date."
   ''' <summary>
   ''' Gender also feeds other rules: INVALID_SMP_GENDER, and the INVALID_NI_LTR_MALE texts that bar
   ''' certain NI letters for male employees.
   ''' </summary>
   Public Const INVALID_GENDER As String = "Invalid [Gender] value."   '[05/08/2004]
   Public Const INVALID_PASSPORT As String = "Invalid [Passport Number] field." '[Passport Number]
   ''' <summary>
   ''' The partner fields mirror the employee name fields above, each with its own text.
   ''' </summary>
   Public Const INVALID_PARTNER_NI_NUMBER As String = "Invalid [Partner NI Number] field." '[Partner NI Number]
   Public Const INVALID_PARTNER_FORE1 As String = "Invalid [Partner Forename 1] field."       '[Partner Forename 1]
   Public Const INVALID_PARTNER_FORE2 As String = "Invalid [Partner Forename 2] field."       '[Partner Forename 2]
   Public Const INVALID_PARTNER_INITIALS As String = "Invalid [Partner Initials] field." '[Partner Initials]
   Public Const INVALID_PARTNER_SURNAME As String = "Invalid [Partner Surname] field." '[Partner Surname]
   ''' <summary>
   ''' The partner version of the either-or name rule, with the same INITAILS spelling in its name.
   ''' REQ_PARTNER_SUR below makes the partner surname required outright.
   ''' </summary>
   Public Const REQ_PARTNER_FORE_OR_INITAILS As String = "Either the [Partner Forename] or [Partner Initials] are required." '[Partner Forname]   [Partner Initials]

   '07/04/2004  [Partner Surname]
   Public Const REQ_PARTNER_SUR As String = "The [Partner Surname] is required."

   '07/04/2004
   Public Const REQ_EMPLOYMENT As String = "There are no employment details on the file." '[Start Date]

   '22/07/2005
   Public Const MAX_EMPLOYMENT As String = "The maximum number of employment details has been exceeded." '[Start Date]

   ''' <summary>
   ''' The general start date text. The 30-day future limit has its own text below, so this one is
   ''' for a start date that is wrong on other grounds.
   ''' </summary>
   Public Const INVALID_STARTDATE As String = "Invaild [Start Date] field." '[Start Date]

   '15/04/2011
   Public Const INVALID_STARTDATE_FUTURE As String = "The value of the [Start Date] field cannot be more than 30 days in the future." '[Start Date]

   ''' <summary>
   ''' The allowed values are A, B, C or blank. The declaration must also be blank when a seconded
   ''' field or the occupational pension fields are given. See REQ_STARTDEC_OR_SECONDED and
   ''' NO_STARTDEC_IF_OCCPEN_OR_OPAA.
   ''' </summary>
   Public Const INVALID_STARTDEC As String = "Invalid [Start Dec] field.  The starting declaration must be A, B, C, or blank." '[Start Dec]

   '07/04/2004 --  [Seconded (183 days or more)]  [Seconded (less than 183 days)]  [Occ Pen Indicator]  [Occ Pen Amount]
   Public Const REQ_STARTDATE_AND_DEC_OR_SEC_OR_PEN As String = "If the [Start Date] field is present, either the starting declaration, one of the seconded fields, or both the [Occ Pen Indicator] and [Occ Pen Amount] fields must be entered." '[Start Date]

   '25/08/2004
   Public Const REQ_STARTDEC_PEN As String = "The [Start Dec] field cannot be present if the [Occ Pen Amount] fields is entered." '[Start Dec]  [Occ Pen Indicator]

   '17/11/2015
   Public Const INVALID_STUDENT_LOAN As String = "The [Has Student Loan] field must be yes, no, or blank." '[Has Student Loan]

   '11/06/2024
   Public Const INVALID_PGSTUDENT_LOAN As String = "The [Has Post Graduate Loan] field must be yes, no, or blank." '[Has Post Graduate Loan]

   '13/02/2017
   Public Const INVALID_SECONDED_OVER183DAYS As String = "The [Seconded (183 days or more)] field must be yes, no, or blank."

   '13/02/2017
   Public Const INVALID_SECONDED_LESSTHAN183DAYS As String = "The [Seconded (less than 183 days)] field must be yes, no, or blank."

   '26/06/2021
   Public Const INVALID_SECONDED_INOUT As String = "The [Seconded (In Out)] field must be yes, no, or blank."

   '09/06/2021
   Public Const INVALID_EEA_CITIZEN As String = "The [EEA Citizen] field must be yes, no, or blank."

   '04/02/2022
   Public Const INVALID_EPM6 As String = "Invalid [EPM6] field."

   '13/02/2017
   Public Const INVALID_SECONDED_OPTIONS As String = "An invalid combination of seconded options has been selected."

   '30/10/2021
   Public Const REQ_EEA_AND_SECONDED As String = "The [EEA Citizen] field can only be set if one of the seconded fields has been entered."

   '02/02/2022
   Public Const REQ_EMP6_AND_SECONDED As String = "The [EPM6] field can only be set if one of the seconded fields has been entered."

   '13/02/2017
   Public Const REQ_STARTDEC_OR_SECONDED As String = "The [Start Dec] field must be blank if one of the seconded fields has been entered." '[Start Dec]

   '07/04/2004
   Public Const NO_STARTDEC_IF_OCCPEN_OR_OPAA As String = "The [Start Dec] field must be blank if [Occ Pen Indicator] and [Occ Pen Amount] field are present." '[Start Dec]

   ''' <summary>
   ''' A yes/no/blank flag. When it is present, an [Occ Pen Amount] is required as well, per
   ''' REQ_OCCPEN_BER_AND_AMT.
   ''' </summary>
   Public Const INVALID_OCCPEN_BER As String = "The [Occ Pen Bereaved] field must be yes, no, or blank." '[Occ Pen Bereaved]
   ''' <summary>
   ''' The amount needs [Occ Pen Indicator] per REQ_OCCPEN_IND_AND_AMT. When the amount is present,
   ''' [Start Dec] must be blank.
   ''' </summary>
   Public Const INVALID_OCCPEN_AMT As String = "Invalid [Occ Pen Amount] value."   '[Occ Pen Amount]  [25/08/2004]

   '25/08/2004  [Occ Pen Bereaved]  [Occ Pen Amount]
   Public Const REQ_OCCPEN_BER_AND_AMT As String = "An [Occ Pen Amount] value is required if the [Occ Pen Bereaved] field is present."

   '07/04/2004  [Occ Pen Indicator]  [Occ Pen Amount]
   Public Const REQ_OCCPEN_IND_AND_AMT As String = "[Occ Pen Indicator] is required if the [Occ Pen Amount] field is present."

   '07/04/2004
   Public Const REQ_OCCPEN_OR_STARTDATE As String = "The [Start Dec] field must be blank if the [Occ Pen Amount] field is present." '[Start Dec] [Occ Pen Indicator]

   '07/04/2004
   Public Const REQ_STARTDEC As String = "The [Start Dec] field must if present if the [Start Date] field is present unless the [Occ Pen Amount] field or one of the seconded fields is present." '[Start Dec]

   ''' <summary>
   ''' [Pay ID] becomes required once [Pay ID Changed] is present, and so does [Old Pay ID]. See
   ''' REQ_PAYID and REQ_PAYID_OLD.
   ''' </summary>
   Public Const INVALID_PAYID As String = "Invalid [Pay ID] field." '[Pay ID]

   '16/09/2008
   Public Const INVALID_PAYID_OLD As String = "Invalid [Old Pay ID] field."

   '16/09/2008
   Public Const INVALID_PAYID_CHANGED As String = "The [Pay ID Changed] field must be yes, no, or blank."

   '02/06/2006 [Pay ID]
   Public Const REQ_PAYID As String = "The [Pay ID] field is required if the [Pay ID Changed] field is present."

   '16/09/2008
   Public Const REQ_PAYID_OLD As String = "The [Old Pay ID] field is required if the [Pay ID Changed] field is present."

   '15/04/2011
   Public Const INVALID_IRR_EMP As String = "The [Irregular Employment] field must be yes, no, or blank." '[Irregular Employment]

   ''' <summary>
   ''' A yes/no/blank flag. When the start date is present, this flag together with [Occ Pen Amount]
   ''' can stand in for the starting declaration.
   ''' </summary>
   Public Const INVALID_OCCPEN_IND As String = "The [Occ Pen Indicator] field must be yes, no, or blank." '[Occ Pen Indicator]   [13/02/2017]

   '06/04/2020
   Public Const INVALID_OFFPRWRKR_IND As String = "The [Off Payroll Worker] field must be yes, no, or blank." '[Off Payroll Worker]

   '30/10/2021
   Public Const INVALID_EXPAT_IND As String = "The [Expat Indicator] field must be yes, no, or blank." '[Expat Indicator]

   '02/12/2021
   Public Const INVALID_PAY_NONIND As String = "The [Payment to a Non Individual] field must be yes, no, or blank." '[Payment to a Non Individual]

   '27/11/2019
   Public Const INVALID_WORKPLACEPOSTCODE_IND As String = "Invalid [Workplace Postcode] field." '[Workplace Postcode]

   '06/06/2007
   Public Const INVALID_PAY_FREQ As String = "Invalid [Payment Frequency] value."

   '06/06/2007
   Public Const INVALID_PAY_DATE As String = "Invalid [Payment Date] value."

   '06/06/2007
   Public Const INVALID_LATE_REASON As String = "Invalid [Late Reason] value."

   ''' <summary>
   ''' Each number is checked on its own here. REQ_WEEKNO_OR_MONTHNO below covers the case where
   ''' both are empty.
   ''' </summary>
   Public Const INVALID_WEEK_NO As String = "Invalid [Week No] value." '[Week No]    [20/09/2004]
   ''' <summary>
   ''' Pairs with [Week No]. A record needs at least one of the two.
   ''' </summary>
   Public Const INVALID_MONTH_NO As String = "Invalid [Month No] value." '[Month No]  [20/09/2004]

   '20/09/2004 [Week No]   [Month No]
   Public Const REQ_WEEKNO_OR_MONTHNO As String = "One of the [Week No] or [Month No] fields must be populated."

   Public Const INVALID_PERIODS_COV As String = "Invalid [Periods Covered] value." '[Periods Covered]

   '25/08/2004
   Public Const INVALID_AGG_EARN As String = "The [Aggregated Earnings] field must be yes, no, or blank." '[Aggregated Earnings]

   '02/06/2006
   Public Const INVALID_PAY_AFTER_LEAV As String = "The [Payment After Leaving] field must be yes, no, or blank."

   '02/06/2006 [Payment After Leaving]  [Leaving Date]
   Public Const REQ_PAY_AFTER_LEAV_AND_LEAVE_DATE As String = "The [Leaving Date] field must be populated if the [Payment after leaving] field is present."

   Public Const INVALID_HOURS As String = "Invalid [Hours Worked] value." '[Hours Worked]

   ''' <summary>
   ''' The pay and deduction value texts from here on state no range or unit. Only texts that say
   ''' "whole pounds only" give the user a rule they can act on.
   ''' </summary>
   Public Const INVALID_NON_TAX_OR_NIC As String = "Invalid [Non Tax or NI Payments] value." '[Non Tax or NI Payments]

   '06/07/2010
   Public Const INVALID_DED_NET_PAY As String = "Invalid [Deductions from Net Pay] value." '[Deductions from Net Pay]

   Public Const INVALID_PAY_AFTER_DEDS As String = "Invalid [Pay after Deductions] value." '[Pay after Deductions]

   '16/09/2008
   Public Const INVALID_BEN_TAXED_VIA_PAYROLL As String = "Invalid [Benefits Taxed via Payroll] value."

   '21/11/2006
   Public Const INVALID_C1ANICSYTD As String = "Invalid [Termination Class 1A NICs YTD] value."

   ''' <summary>
   ''' Paid and not-paid pension contributions have separate texts, and each has a To Date
   ''' counterpart further down.
   ''' </summary>
   Public Const INVALID_PEN_CONT_PAID As String = "Invalid [Employee Pen Cont Paid] value." '[Employee Pen Cont Paid]

   '02/06/2006 [Items Subject to Class 1 NIC]
   Public Const INVALID_ITEMS_CLASS1_NIC As String = "Invalid [Items Subject to Class 1 NIC] value."

   '16/09/2008
   Public Const INVALID_PEN_CONT_NOT_PAID As String = "Invalid [Employee Pen Cont Not Paid] value."

   ''' <summary>
   ''' One field carries both a deduction and a refund, as its name says.
   ''' </summary>
   Public Const INVALID_TAX_DED As String = "Invalid [Tax Deducted or Refunded] value." '[Tax Deducted or Refunded]

   '2022
   Public Const INVALID_ON_STRIKE As String = "The [On Strike] field must be yes, no, or blank." '[OnStrike]

   '06/04/2020
   Public Const INVALID_UNPAID_ABSENCE As String = "The [Unpaid Absence] field must be yes, no, or blank." '[UnpaidAbsence]

   '16/09/2008
   Public Const INVALID_FAPR As String = "The [Flexibly accessing pension rights] field must be yes, no, or blank." '[Flex Access Pen Rights]

   '16/09/2008
   Public Const INVALID_PDB As String = "The [Pension Death Benefit] field must be yes, no, or blank." '[PDB]

    '10/04/2023 - PRT-1662 - Allow update of FPS India legislation information
   '20/11/2018
   Public Const INVALID_SERILLHLTHLS As String = "The [Serious ill health lump sum] field must be yes, no, or blank." '[SerIllHlthLS]

    '10/04/2023 - PRT-1662 - Allow update of FPS India legislation information
    '05/04/2024
    Public Const INVALID_PCELS As String = "The [PCELS] field must be yes, no, or blank." '[PCELS]

    '16/09/2008
    Public Const INVALID_SALS As String = "The [SALS] field must be yes, no, or blank." '[SALS]

   '16/09/2008
   Public Const INVALID_FDTP As String = "Invalid [Flexible drawdown taxable payment] value." '[Flex Drawdown Taxable Pay]

   '16/09/2008
   Public Const INVALID_FDNTP As String = "Invalid [Flexible drawdown non-taxable payment] value." '[Flex Drawdown Non Tax Pay]

   '16/09/2008
   Public Const INVALID_FDD_OPT2 As String = "[Flexibly accessing pension rights] or [Pension Death Benefit] must be yes if either [Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] has been supplied."

   '13/10/2008
   Public Const INVALID_FDD_OPT As String = "[Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied if either [Flexibly accessing pension rights] or [Pension Death Benefit] is yes."

   '10/04/2023 - PRT-1662 - Allow update of FPS India legislation information
   '20/11/2018
   Public Const INVALID_FDD_OPT3 As String = "[Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied if either [Flexibly accessing pension rights], [Pension Death Benefit] or [Serious ill health lump sum] is yes."

   '20/11/2018
   Public Const INVALID_FDD_OPT4 As String = "[Flexibly accessing pension rights], [Pension Death Benefit] or [Serious ill health lump sum] must be yes if either [Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] has been supplied."

   '10/04/2023 - PRT-1662 - Allow update of FPS India legislation information
   '20/11/2018
   Public Const INVALID_FDD_OPT5 As String = "[Flexibly accessing pension rights], [Pension Death Benefit], [Serious ill health lump sum], [PCELS] of [SALS] must be yes if either [Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] has been supplied."

   '20/11/2018
   Public Const INVALID_FDD_OPT6 As String = "If [Flexibly accessing pension rights] is yes then [Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied "

    '20/11/2018
    Public Const INVALID_FDD_OPT7 As String = "[Flexible drawdown taxable payment] or [Flexible drawdown non-taxable payment] must be supplied if either [Flexibly accessing pension rights], [Pension Death Benefit], [Serious ill health lump sum], [PCELS] or [SALS] is yes."

    '14/12/2021
    Public Const INVALID_FDD_INVALID As String = "Only 1 of [Flexibly accessing pension rights], [Pension Death Benefit], [Serious ill health lump sum], [PCELS] or [SALS] can be yes."

   '26/06/2009
   Public Const INVALID_TRIVIAL_COM_PAY As String = "Invalid [Trivial Commutation Payment Amount] value.  This must be in whole pounds only." '[TrivialComPayAmt]

   '26/06/2009
   Public Const INVALID_TRIVIAL_COM_PAY_TYP As String = "Invalid [Trivial Commutation Payment Type] field."

   '26/06/2009
   Public Const REQ_TYP_FOR_TRIVIAL As String = "The [Trivial Commutation Payment Type] field is required if the [Trivial Commutation Payment Amount] field is present."

   ''' <summary>
   ''' The general leaving date text. The window rules follow it: within the previous 6 tax years,
   ''' after the start of the previous tax year, and no more than 30 days ahead. The first two
   ''' bounds differ, so the text must match the bound that was checked.
   ''' </summary>
   Public Const INVALID_LEAVE_DATE As String = "Invalid [Leaving Date] value." '[Leaving Date]

   '01/09/2023
   Public Const INVALID_LEAVE_DATE_TOO_EARLY As String = "The [Leaving Date] field must be within the previous 6 tax years."

   '01/09/2023
   Public Const INVALID_LEAVE_DATE_TAX_YEAR As String = "The [Leaving Date] field must be after the start of the previous tax year."

   '23/02/2024
   Public Const INVALID_LEAVE_DATE_FUTURE As String = "The [Leaving Date] field cannot be more than 30 days in the future."

   Public Const INVALID_TAXCODE As String = "Invalid [Tax Code] field." '[Tax Code]
   ''' <summary>
   ''' A yes/no/blank flag that goes with [Tax Code].
   ''' </summary>
   Public Const INVALID_W1M1 As String = "The [Week1/Month1] field must be yes, no, or blank." '[Week1/Month1]

   '06/06/2007
   Public Const INVALID_TAXREGIME As String = "Invalid [Tax Regime] field.  This must be 'S' if present."

    '30/04/2020
    Public Const INVALID_TAXREGIME2020 As String = "Invalid [Tax Regime] field.  This must be either 'C' or 'S' if present."

   ''' <summary>
   ''' The period figure. The To Date figure has its own text, INVALID_TAXABLEPAY_TD.
   ''' </summary>
   Public Const INVALID_TAXABLEPAY As String = "Invalid [Taxable Pay] value." '[Taxable Pay]

   '02/10/2008
   Public Const INVALID_TAXABLEPAY_TD As String = "Invalid [Taxable Pay To Date] value."

   '02/10/2008
   Public Const INVALID_TAX_TD As String = "Invalid [Total Tax To Date] value."

   ''' <summary>
   ''' Whole pounds only. For example, 123 passes and 123.45 fails.
   ''' </summary>
   Public Const INVALID_STUDENT_LOAN_TD As String = "Invalid [Student Loan To Date] value.  This must be in whole pounds only." '[Student Loan To Date]

   '16/09/2008
   Public Const INVALID_BEN_VIA_PAYROLL_TD As String = "Invalid [Benefits Taxed Via Payroll To Date]."

   '02/10/2008
   Public Const INVALID_PEN_CONTS_PAID_TD As String = "Invalid [Employee Pension Contributions Paid To Date] value."

   '16/09/2008
   Public Const INVALID_PEN_CONTS_NOTPAID_TD As String = "Invalid [Employee Pension Contributions Not Paid To Date] value."

   '11/01/2016
   Public Const INVALID_STUDENT_LOAN_REC As String = "Invalid [Student Loan Recovered] value.  This must be in whole pounds only."


   '10/08/2020
   Public Const INVALID_STUDENT_LOAN_PLAN_TYPE As String = "Invalid [Student Loan Plan Type] value." '[Student Loan Plan Type]
   '10/08/2020
   Public Const REQ_STUDENT_LOAN_PLAN_TYPE As String = "[Student Loan Plan Type] is required if [Student Loan Recovered] has been entered." '[Student Loan Plan Type]

   '20/04/2015

   Public Const INVALID_TAX_AMOUNT As String = "Invalid [Tax Amount] value." '[Tax Amount]

   '22/06/2010
   Public Const INVALID_SPP As String = "Invalid [SSP] value."   '[ssp]

   ''' <summary>
   ''' The gender rule for SMP is a separate text, so a well-formed amount can still be refused
   ''' because of the employee's gender.
   ''' </summary>
   Public Const INVALID_SMP As String = "Invalid [SMP] value." '[smp]

   '08/11/2011
   Public Const INVALID_SMP_GENDER As String = "Invalid [Gender] for [SMP]." '[smp]

   '22/06/2010
   Public Const INVALID_OSPP As String = "Invalid [OSPP] value." '[ospp]

   Public Const INVALID_SAP As String = "Invalid [SAP] value." '[sap]
   Public Const INVALID_SHPP As String = "Invalid [ShPP] value." '[shpp]
   Public Const INVALID_SPBB As String = "Invalid [SPBP] value." '[spbp]

   '17/12/2014
   Public Const INVALID_SNCP As String = "Invalid [SNCP] value." '[sncp]

   ''' <summary>
   ''' Ties ShPP to the partner fields above. When partner details are present, an ShPP amount is
   ''' expected.
   ''' </summary>
   Public Const REQ_SHPP_AND_PARTNER As String = "The [ShPP] amount should be entered if partner details are present." '[shpp]   [Partner Surname]

   '21/08/2017
   Public Const INVALID_GROSS_FOR_NIC As String = "Invalid [Gross Earnings for NICs in Period] value."

   '04/02/2022
   Public Const INVALID_GROSS_FOR_NIC_TD As String = "Invalid [Gross Earnings for NICs To Date] value."

   '08/11/2011
   Public Const INVALID_GROSS_FOR_NIC2 As String = "Invalid [Gross Earnings for NICs] value."

   ''' <summary>
   ''' Only 'AN', 'AL' or blank are accepted. REQ_DIR_NIC_AND_TAX_WEEK_OF_APT makes this field
   ''' required whenever [Tax Week of Appt of Director] is present. That text spells Director’s with
   ''' a typographic apostrophe, while this one uses a straight one, so the two names do not compare
   ''' equal as strings.
   ''' </summary>
   Public Const INVALID_DIRECTORS_NIC As String = "The [Director's NIC] field must be 'AN', 'AL', or blank." '[Director's NIC]

   ''' <summary>
   ''' When this tax week is present, [Director's NIC] is required too.
   ''' </summary>
   Public Const INVALID_DIRECTORS_TAX_WEEK As String = "Invalid [Tax Week of Appt of Director] value." '[Tax Week of Appt of Director]

   '02/06/2006  [Director’s NIC]
   Public Const REQ_DIR_NIC_AND_TAX_WEEK_OF_APT As String = "The [Director’s NIC] field is required if the [Tax Week Of Appt Of Director] field is present." '[Tax Week Of Appt Of Director]

   '02/06/2006 [SCON]
   '2021.1 New Scheme Contracted Out Number (SCON) Requirements
   Public Const REQ_SCON As String = "There must be an entry in [SCON] if [NILETTER] is one of 'D', 'E', 'L', 'N', 'O'. Please check. If the SCON is not yet known please enter S2769999P - This will be valid on a temporary basis so please contact your pension scheme administrator to obtain the correct SCON."

    '02/06/2006 [SCON]
    Public Const REQ_SCON2015 As String = "There must be an entry in [SCON] if [NILetter] is one of 'D', 'E', 'I', 'K', 'L', 'N', 'O' or 'V'. If you do not know the relevant SCON you can find it on your Employer's Contracting-out Certificate or by contacting your Pension Scheme Provider."

    '20/04/2010
    Public Const UNACCEPTABLE_SCON As String = "The entry in [SCON] of 'S2769999P' is not an acceptable entry. Please enter the correct SCON.  If you don't know your SCON you can find it on your Employer's Contracting-out certificate or by contacting your Pension Scheme Provider." '[SCON]

   '05/10/2012
   Public Const INVALID_SCON As String = "The SCON must be valid against the Modulus 19 Check. Please check. If the SCON is not yet known please enter S2769999P - This will be valid on a temporary basis so please contact your pension scheme administrator to obtain the correct SCON."

    '12/06/2021
   Public Const INVALID_SCON2015 As String = "The SCON must be valid against the Modulus 19 Check. Please check. If you do not know the relevant SCON you can find it on your Employer's Contracting-out Certificate or by contacting your Pension Scheme Provider."

   '27/06/2007
   Public Const REQ_WPPC_NI_LTR As String = "[Workplace Postcode] is required if [NI Letter] is F, I, L, S, N, E, D or K." '[Workplace Postcode]

   '07/04/2004
   Public Const INVALID_NI_LTR As String = "Invalid [NI letter] field." '[Ni Letter]

   '02/06/2023
   Public Const INVALID_NI_LTR_DOB As String = "The [NI letter] field cannot be B, E, I or T if the date of birth is after 5th April 1961."

    '3.0.0.56 HMEPD-204 - Fix VSCode cautions
    '02/06/2023
    Public Const INVALID_NI_LTR_MALE As String = "The [NI letter] field cannot be B, E, O or T if the employee is male."

    '3.0.0.56 HMEPD-204 - Fix VSCode cautions
    '02/06/2023
    Public Const INVALID_NI_LTR_MALE1617 As String = "The [NI letter] field cannot be B or T if the employee is male."

    '3.0.0.56 HMEPD-204 - Fix VSCode cautions
    '02/06/2023
    Public Const INVALID_NI_LTR_MALE2223 As String = "The [NI letter] field cannot be B, I or T if the employee is male."

    '3.0.0.56 HMEPD-204 - Fix VSCode cautions
    '02/06/2023
    Public Const INVALID_NI_LTR_MALE2425 As String = "The [NI letter] field cannot be B, E, I or T if the employee is male."

   '08/07/2008
   '10/04/2023 - PRT-1662 - Allow update of FPS India legislation information
   '10/04/2024 - 3.1.0.6 - PRT-1674 & PRT-1675 - Allow update to pay & expense fields on the EPS
   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   '17/08/2022      24/02/2021
   Public Const INVALID_LEL_EYU As String = "Invalid [LEL YTD] value.  This must be in whole pounds only and between -9,999 and 9999." '[LEL YTD]

   ''' <summary>
   ''' This is the FPS variant of the LEL YTD rule. It requires whole pounds and an upper limit of
   ''' 9,999 and states no lower limit. INVALID_LEL_EYU above allows -9,999 to 9999. Using the wrong
   ''' one of the two gives the user the wrong range.
   ''' </summary>
   Public Const INVALID_LEL_FPS As String = "Invalid [LEL YTD] value.  This must be in whole pounds only and no greater than 9,999." '[LEL YTD]

   ''' <summary>
   ''' Each NI band figure has its own text: LEL to PT, PT to UAP, PT to UEL and UAP to UEL. The
   ''' NOTREQ_ texts below force some of them to zero for certain NI letters.
   ''' </summary>
   Public Const INVALID_LELtoPT As String = "Invalid [LEL to PT YTD] value." '[LEL to PT YTD]
   Public Const INVALID_PTtoUAP As String = "Invalid [PT to UAP YTD] value." '[PT To UAP YTD]
   Public Const INVALID_PTtoUEL As String = "Invalid [PT to UEL YTD] value." '[PT To UEL YTD]
   Public Const INVALID_UAPtoUEL As String = "Invalid [UAP to UEL YTD] value." '[UAP To UEL YTD]

   '16/09/2008
   Public Const INVALID_EMPLOYER_NIC As String = "Invalid [Employer NIC] value."

   '02/10/2008
   Public Const INVALID_EMPLOYER_NIC_TD As String = "Invalid [Employer NIC To Date] value."

   '16/09/2008
   Public Const INVALID_EMPLOYEE_NIC As String = "Invalid [Employee NIC] value." '[Employee NIC]

   '02/10/2008
   Public Const INVALID_EMPLOYEE_NIC_TD As String = "Invalid [Employee NIC To Date] value."

   '02/06/2006
   Public Const NOTREQ_LEL_NI_LTR_X As String = "The [LEL] value must be zero if the NI letter is X."

   '02/10/2008
   Public Const NOTREQ_LELtoPT_NI_LTR As String = "The [LEL to PT] value must be zero if the NI letter is X."

   '02/10/2008
   Public Const NOTREQ_PTtoUAP_NI_LTR As String = "The [PT to UAP] value must be zero if the NI letter is X, C, or W."   '15/04/2011

   '02/10/2008
   Public Const NOTREQ_UAPtoUEL_NI_LTR As String = "The [UAP to UEL] value must be zero if the NI letter is X, C, or W."   '15/04/2011

   '02/06/2006
   Public Const NOTREQ_PTtoUEL_NI_LTR As String = "The [PT to UEL] value must be zero if the NI letter is X, C, or W."   '15/04/2011

   '02/10/2008
   Public Const NOTREQ_EMPLOYER_NIC_NI_LTR As String = "The [Employer NIC] value must be zero if the NI letter is X."

   '02/10/2008
   Public Const NOTREQ_EMPLOYERTD_NIC_NI_LTR As String = "The [Employer NIC To Date] value must be zero if the NI letter is X."

   '02/10/2008
   Public Const NOTREQ_EMPLOYEE_NIC_NI_LTR As String = "The [Employee NIC] value must be zero if the NI letter is X, C, or W." '[Employee NIC]   [15/04/2011]

   '02/10/2008
   Public Const NOTREQ_EMPLOYEETD_NIC_NI_LTR As String = "The [Employee NIC To Date] value must be zero if the NI letter is X, C, or W." '[Employee NIC To Date]   [15/04/2011]

    '06/04/2023
    Public Const NOTREQ_EMPLOYEE_NIC_NI_LTR2023 As String = "The [Employee NIC] value must be zero if the NI letter is X, C, S, or W." '[Employee NIC]   [06/04/2023]

    '06/04/2023
    Public Const NOTREQ_EMPLOYEETD_NIC_NI_LTR2023 As String = "The [Employee NIC To Date] value must be zero if the NI letter is X, C, S, or W." '[Employee NIC To Date]   [06/04/2023]

    '06/04/2025
    Public Const NOTREQ_EMPLOYEE_NIC_NI_LTR2025 As String = "The [Employee NIC] value must be zero if the NI letter is X, C, K, S, or W." '[Employee NIC]   [06/04/2025]

    '06/04/2025
    Public Const NOTREQ_EMPLOYEETD_NIC_NI_LTR2025 As String = "The [Employee NIC To Date] value must be zero if the NI letter is X, C, K, S, or W." '[Employee NIC To Date]   [06/04/2025]

    '08/07/2008
    Public Const INV_NIC_REFUND As String = "Invalid [NIC Refund] value." '[Nic Refund]

    '08/07/2008
   Public Const REQ_NIC_REFUND_EMPLOYEE_NIC As String = "The [NIC Refund] value should only be present if the [Employee NIC] value is negative." '[Nic Refund]   [Employee NIC]

    '08/07/2008
   Public Const REQ_NIC_REFUND_EMPLOYEE_NIC2 As String = "The [NIC Refund] value needs to be present if the [Employee NIC] value is negative." '[Nic Refund]   [Employee NIC]

   '05/10/2012
   Public Const DIFF_NI_LTR As String = "The NI letters must be different if multiple NI figures for an employee are present." '[NI Letter]

   '16/09/2008
   Public Const REQ_NI_LTR As String = "The [NI Letter] field is required if any of the other NI fields are present." '[NI Letter]

   '08/07/2008  [BACS Random String]
   '10/04/2024 - 3.1.0.6 - PRT-1674 & PRT-1675 - Allow update to pay & expense fields on the EPS
   Public Const INVALID_BACS_STRING As String = "Invalid or missing [BACS Random String] field."

   '08/07/2008  [Originator's Sort Code]
   '10/04/2024 - 3.1.0.6 - PRT-1674 & PRT-1675 - Allow update to pay & expense fields on the EPS
   Public Const INVALID_BACS_ORIG_SORT As String = "Invalid or missing [Originator's Sort Code] field."

   '08/07/2008  [Recipient's Sort Code]
   '10/04/2024 - 3.1.0.6 - PRT-1674 & PRT-1675 - Allow update to pay & expense fields on the EPS
   Public Const INVALID_BACS_REC_SORT As String = "Invalid or missing [Recipient's Sort Code] field."

   '08/07/2008 [Amount in Pence]
   '10/04/2024 - 3.1.0.6 - PRT-1674 & PRT-1675 - Allow update to pay & expense fields on the EPS
   Public Const INVALID_BACS_AMOUNT As String = "Invalid or missing [Amount in Pence] value."

   '08/07/2008
    Public Const INVALID_BACS_HASH As String = "Invalid [BACS Hash] value."

    '3.0.0.56 HMEPD-201 - Pension EPS fpsId
    '31/08/2022

    Public Const NONREQ_NOPAYTFORPERIOD As String = "The [No Payment Date From] or [No Payment Date To] fields must only be present if [No Payment For Period] is yes."
    ''' <summary>
    ''' A yes/no/blank flag. The From and To dates may be present only when it is yes. Each date is
    ''' reported on its own as invalid or missing.
    ''' </summary>
    Public Const INVALID_NOPAYTFORPERIOD As String = "The [No Payment For Period] field must be yes, no, or blank."

    '3.0.0.56 HMEPD-201 - Pension EPS fpsId
    Public Const INVALID_NOPAYTFORPERIODFROM As String = "Invaild or missing [No Payment Date From] field."

    '3.0.0.56 HMEPD-201 - Pension EPS fpsId
    Public Const INVALID_NOPAYTFORPERIODTO As String = "Invaild or missing [No Payment Date To] field."

    '3.0.0.56 HMEPD-201 - Pension EPS fpsId
    Public Const REQ_NOPAYTFORPERIOD As String = "Only include [No Payment Date From] and [No Payment Date To] if [No Payment For Period] Is yes."

    '22/05/2024 - PRT-1837 - Add a new field to the EPS
    Public Const INVALID_POIFROM As String = "Invaild or missing [Period Of Inactivity From] field."

    '22/05/2024 - PRT-1837 - Add a new field to the EPS
    Public Const INVALID_POITO As String = "Invaild or missing [Period Of Inactivity To] field."

    '22/05/2024 - PRT-1837 - Add a new field to the EPS
    Public Const REQ_POI As String = "Both [Period Of Inactivity From] and [Period Of Inactivity To] must be present if the other field is present."

    '12/05/2024
    Public Const INVALID_TAXYEARENDDATE As String = "Invaild or missing [Tax Year End Date] field."

    '25/07/2022
    Public Const INVALID_NESTEMPREF As String = "Invalid or missing [NEST Employer Ref] field."

    '11/05/2022
    Public Const INVALID_EARNPERENDDATE As String = "Invalid or missing [Earnings Period End Date] field."

    '11/05/2022
    Public Const INVALID_EARNPERSTARTDATE As String = "Invalid or missing [Earnings Period Start Date] field."

    '11/05/2022
    Public Const INVALID_PYMTSRCNAME As String = "Invalid or missing [Payment Source Name] field."

    '22/04/2024 - PRT-1704 - Allow a payment source to be deleted via the EPS
    Public Const INVALID_PYMTSRCNAMENONREQ As String = "Invalid [Payment Source Name] field."

    '11/05/2022
    Public Const INVALID_PYMTDUEDATE As String = "Invalid or missing [Payment Due Date] field."

    '16/05/2022
    Public Const INVALID_NESTAEFORENAME As String = "Invalid or missing [Forename] field."

    '16/05/2022
    Public Const INVALID_NESTAEMIDDLENAME As String = "Invalid [Middle name] field."

    '16/05/2022
    Public Const INVALID_NESTAESURNAME As String = "Invalid or missing [Surname] field."

    '16/05/2022
    Public Const INVALID_NESTTITLE As String = "Invalid or missing [Title] field.  Should be either Mr, Mrs, Miss Ms or Dr."

   '23/02/2024
   Public Const INVALID_NESTBIRTHDATE As String = "Invalid [Date of Birth] value."

   '11/05/2022
   Public Const INVALID_NESTADD1 As String = "Invalid [Address 1] field."

   '11/05/2022
    Public Const INVALID_NESTADD2 As String = "Invalid or missing [Address 2] field."

    '3.0.0.56 HMEPD-204 - Fix VSCode cautions
    '06/07/2023
    Public Const INVALID_NESTADD As String = "Either Address 1 or Address 2 is required."

    '11/05/2022
    Public Const INVALID_NESTADDTWN As String = "Invalid or missing [Town Or City] field."

   '11/05/2022
   Public Const INVALID_NESTADDCTY As String = "Invalid [County] field."

   '11/05/2022
   Public Const INVALID_NESTADDPC As String = "Invalid or missing [Postcode] field."

    '11/05/2022
    Public Const INVALID_NESTADDCTRY As String = "Invalid or missing [Country] field."

    '08/05/2024
    Public Const INVALID_NESTADDRPC As String = "[Postcode] is required if it is a UK address."

   '10/01/2025
   Public Const INVALID_NESTEMLWORK As String = "Invalid [Work Email] field."

   '10/01/2025
   Public Const INVALID_NESTEMLPERSONAL As String = "Invalid [Personal Email] field."

   '11/05/2022
   Public Const INVALID_NESTINVGENDER As String = "Invalid [Gender Type] field. Should be either M, F or U."

   '11/05/2022
   Public Const INVALID_NESTENRTYPE As String = "Invalid or missing [Enrolment Type] field."

   '11/05/2022
    Public Const INVALID_NESTSTARTDATE As String = "Invalid [Start Date] value."

    '11/05/2022
    Public Const INVALID_NESTNINOTAVAIL As String = "Invalid [Is NI Number Unavailable] field."

    '3.0.0.56 HMEPD-201 - Pension EPS fpsId
    '11/05/2022
    Public Const INVALID_NESTMBROSEASNATAWAITNINO As String = "Invalid [Is Member Overseas National Awaiting NI Number] field."

   '11/05/2022
   Public Const INVALID_NESTGRPNAME As String = "Invalid [Group Name] field."

   '12/05/2022
   Public Const INVALID_BULKUPDTONOCONTFLAG As String = "Invalid [Bulk Update To No Contribution Flag] field."

   '16/05/2022
   Public Const INVALID_UNIQUERECID As String = "Invalid [Unique Record Identifier] field."

   '11/05/2022
   Public Const INVALID_NESTNINOTAVAIL_NONI As String = "Either [Is NI Number Unavailable] must be 'Y' or [NI Number] must of been supplied."

   '11/05/2022
    Public Const REQ_NESTMBROSEASNATAWAITNINO_NONI As String = "[Is Member Overseas National Awaiting NI Number] is required if no [NI Number] has been supplied."

   '11/05/2022
   Public Const REQ_NESTSTARTDATE As String = "[Start Date] is required if [Enrolment Type] is either AE, WWQE, OPTIN or OTHERS."

    '20/10/2017
   Public Const INVALID_ALT_ID As String = "Invalid [Alternative unique identifier] field."

   '20/10/2017
   Public Const MISSING_NI_OR_ALTID As String = "Either the [NI number] or [Alternative unique identifier] fields are required."

   '06/07/2023
   Public Const INVALID_NESTAEPENEARN As String = "Invalid [Pensionable Earnings] Field."

   '05/05/2022
   Public Const FAM_LEAVE_EARN_FOR_REAS_3 As String = "Only supply [Family Leave Earnings] if [Partial or Non Payment Reason] is 3."

   '05/05/2022
   Public Const INVALID_FAM_LEAVE_EARN As String = "Invalid [Family Leave Earnings] field."

   '17/05/2022
   Public Const INVALID_EMPLOYER_CONTS As String = "Invalid [Employer Contributions] field."

   '17/05/2022
   Public Const INVALID_MEMBER_CONTS As String = "Invalid [Member Contributions] field."

   '17/08/2022
   Public Const INVALID_FREQUENCY As String = "Invalid or missing [Frequency] field."

   '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   Public Const INVALID_NONPYMTREAS As String = "Invalid [Partial or Non Payment Reason] field."

   '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   Public Const INVALID_NONPYMTDATE As String = "Invalid [Partial or Non Payment Effective Date] field."

   '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   Public Const MISISING_NONPYMTREAS As String = "[Partial or Non Payment Reason] is required if [Employer Contributions] and [Member Contributions] are 0 and no change of group has been initiated."

   '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   Public Const MISISING_NONPYMTDATE As String = "[Partial or Non Payment Effective Date] is required if [Partial or Non Payment Reason] is 6 or 12."

   '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   Public Const INVALID_GRP2NAME As String = "Invalid [Group 2 Name] field."

   '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   Public Const MISSING_GRP2NAME As String = "[Group 2 Name] field is required if [Partial or Non Payment Reason] is 7 or 12."

   '05/05/2022 - RTI-420 - Handle Family Leave Earnings remuneration via the EPS
   Public Const FAM_LEAVE_GEQ0_EARN_FOR_REAS_3 As String = "[Family Leave Earnings] must be greater then 0 if [Partial or Non Payment Reason] is 3."

   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   '31/07/2022
   Public Const PONPR3REQFIELD As String = "[Pensionable Earnings], [Family Leave Earnings], [Employer Contributions] and [Member Contributions] are required if [Partial or Non Payment Reason] is 3."

   '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
   '07/11/2022
   Public Const PONPR6REQFIELD As String = "[Pensionable Earnings], [Employer Contributions] and [Member Contributions] are required if [Partial or Non Payment Reason] is 6."

   '05/05/2022 - RTI-420 - Handle Family Leave Earnings remuneration via the EPS
   Public Const PONPR7REQFIELD As String = "[Pensionable Earnings], [Employer Contributions] and [Member Contributions] are required if [Partial or Non Payment Reason] is 7."

   '17/08/2022
   Public Const PONPR8REQFIELD As String = "[Pensionable Earnings], [Employer Contributions] and [Member Contributions] are required if [Partial or Non Payment Reason] is 8."

    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    '31/07/2022
    Public Const PONPR12REQFIELD As String = "[Pensionable Earnings], [Employer Contributions], [Member Contributions], [New Payment Source Name] and [Group 2 Name] are required if [Partial or Non Payment Reason] is 12."

    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    '03/11/2022
    Public Const PONPR9PENEARNGRT0 As String = "[Pensionable Earnings] cannot be greater than zero if [Partial or Non Payment Reason] is 9."

    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    '03/11/2022
    Public Const PONPR9MBRCONTGRT0 As String = "[Member Contributions] cannot be greater than zero if [Partial or Non Payment Reason] is 9."

    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    '03/11/2022
    Public Const PONPR9EMPCONTGRT0 As String = "[Employer Contributions] cannot be greater than zero if [Partial or Non Payment Reason] is 9."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_GRP2EFFDATE As String = "Invalid [Group change Effective Date] field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_GRP2EFFDATE As String = "[Group change Effective Date] is required if [Partial or Non Payment Reason] is 7."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS

    Public Const INVALID_NEWPYMTSRC As String = "Invalid [New Payment Source Name] field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_NEWPYMTSRC As String = "[New Payment Source Name] is required if [Partial or Non Payment Reason] is 6 or 12."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_PONPR_NEWPYMTSRC As String = "[Partial or Non Payment Reason] should be either 6 or 12 if [New Payment Source Name] is entered."

    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    '08/06/2023
    Public Const INVALID_PONPR_GRP2EFFDATE As String = "[Partial or Non Payment Reason] should be either 7 or 12 if [Group Change Effective Date] is entered."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_GRP2PENEARN As String = "Invalid [Group 2 Pensionable Earnings] Field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_GRP2EMPLOYER_CONTS As String = "Invalid [Group 2 Employer Contributions] field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_GRP2MEMBER_CONTS As String = "Invalid [Group 2 Member Contributions] field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_GRP2PENEARN As String = "[Group 2 Pensionable Earnings] Field is required if [Partial or Non Payment Reason] is either 7 or 8."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_GRP2EMPLOYER_CONTS As String = "[Group 2 Employer Contributions] field is required if [Partial or Non Payment Reason] is either 7 or 8."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_GRP2MEMBER_CONTS As String = "[Group 2 Member Contributions] field is required if [Partial or Non Payment Reason] is either 7 or 8."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_OPTOUTREF As String = "Invalid [Opt-out Reference] field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_OPTOUTREF As String = "[Opt-out Reference] is required if [Partial or Non Payment Reason] is 9."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_OPTWITHINPER As String = "Invalid [Opt-out with in allowed period] field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_OPTWITHINPER As String = "[Opt-out with in allowed period] is required if [Partial or Non Payment Reason] is 9."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_PONPROPTOUT As String = "[Partial or Non Payment Reason] must be 9 if [Opt-out Reference] and [Opt-out with in allowed period] have been supplied."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_2NDPENEARN As String = "Invalid [2nd Enrolment Pensionable Earnings] Field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_2NDEMPLOYER_CONTS As String = "Invalid [2nd Enrolment Employer Contributions] field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_2NDMEMBER_CONTS As String = "Invalid [2nd Enrolment Member Contributions] field."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_2NDPENEARN As String = "[2nd Enrolment Pensionable Earnings] Field is required if [Partial or Non Payment Reason] is 10."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_2NDEMPLOYER_CONTS As String = "[2nd Enrolment Employer Contributions] field is required if [Partial or Non Payment Reason] is 10."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const MISSING_2NDMEMBER_CONTS As String = "[2nd Enrolment Member Contributions] field is required if [Partial or Non Payment Reason] is 10."

    '02/06/2025    EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Payroll EPS changes
    '09/06/2025 - EMPXC-2199, EMPXC-2200 & EMPXC-2060 - Add new earning & pension - Pension EPS
    Public Const INVALID_PONPR_2NDPENEARN As String = "[Partial or Non Payment Reason] should be 10 if [2nd Enrolment Pensionable Earnings] is supplied."

    '06/04/2023
    Public Const INVALID_PREVPAYINEMP As String = "Invalid or missing [Previous Pay In This Employment] field."

    '06/04/2023
    Public Const INVALID_PREVTAXINEMP As String = "Invalid or missing [Previous Tax In This Employment] field."

    '06/04/2023
    Public Const INVALID_PREVPAYINPREVEMP As String = "Invalid [Pay In Prev Employment] field."

    '06/04/2023
    Public Const INVALID_PREVTAXINPREVEMP As String = "Invalid [Tax In Prev Employment] field."

    '06/04/2023
    Public Const INVALID_PREVPAYTDATE As String = "Invalid [Previous Payment Date] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYEENICINEMP1 As String = "Invalid or missing [Prev Employee NIC To Date 1] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYEENICINEMP2 As String = "Invalid or missing [Prev Employee NIC To Date 2] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYEENICINEMP3 As String = "Invalid or missing [Prev Employee NIC To Date 3] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYEENICINEMP4 As String = "Invalid or missing [Prev Employee NIC To Date 4] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYERNICINEMP1 As String = "Invalid or missing [Prev Employer NIC To Date 1] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYERNICINEMP2 As String = "Invalid or missing [Prev Employer NIC To Date 2] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYERNICINEMP3 As String = "Invalid or missing [Prev Employer NIC To Date 3] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYERNICINEMP4 As String = "Invalid or missing [Prev Employer NIC To Date 4] field."

    '06/04/2023
    Public Const INVALID_STUDLOANPLANTYPE As String = "Invalid [Student Loan Plan Type] field.  Should be either 1 or 2"

    '06/04/2023
    Public Const INVALID_CALCSTUDLOAN As String = "Invalid [Calc Student Loan Deductions] field."

    '06/04/2023
    Public Const INVALID_PREVSTUDLOANREC As String = "Invalid or missing [Prev Student Loan Recovered] field."

    '06/04/2023
    Public Const INVALID_CALCDEA As String = "Invalid [Direct Earnings Attachment] field."

    '06/04/2023
    Public Const INVALID_DEARATE As String = "Invalid [DEA Rate] field."

    '06/04/2023
    Public Const INVALID_REQCALCDEA As String = "[Direct Earnings Attachment] must be yes if [DEA Rate] is entered."

    '06/04/2023
    Public Const INVALID_REQDEARATE As String = "[DEA Rate] must be entered if [Direct Earnings Attachment] is yes."

    '06/04/2023
    Public Const INVALID_GEFORDEA As String = "Invalid [Gross Earnings for DEA] field."

    '06/04/2023
    Public Const INVALID_REQGEFORDEA As String = "[Gross Earnings for DEA] must be yes if [Direct Earnings Attachment] is yes."

    '06/04/2023
    Public Const INVALID_PREVGROSSEARNINGSFORNICSYTD1 As String = "Invalid [Prev Gross Earnings For NICs YTD 1] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYERNICTODATE1 As String = "Invalid [Prev Employer NIC To Date 1] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYEENICTODATE1 As String = "Invalid [Prev Employee NIC To Date 1] field."

    '06/04/2023
    Public Const INVALID_PREVLELYTD1 As String = "Invalid [Prev LEL YTD 1] field."

    '06/04/2023
    Public Const INVALID_PREVLELTOPTYTD1 As String = "Invalid [Prev LEL to PT YTD 1] field."

    '06/04/2023
    Public Const INVALID_PREVPTTOUELYTD1 As String = "Invalid [Prev PT to UEL YTD 1] field."

    '06/04/2023
    Public Const INVALID_PREVGROSSEARNINGSFORNICSYTD2 As String = "Invalid [Prev Gross Earnings For NICs YTD 2] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYERNICTODATE2 As String = "Invalid [Prev Employer NIC To Date 2] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYEENICTODATE2 As String = "Invalid [Prev Employee NIC To Date 2] field."

    '06/04/2023
    Public Const INVALID_PREVLELYTD2 As String = "Invalid [Prev LEL YTD 2] field."

    '06/04/2023
    Public Const INVALID_PREVLELTOPTYTD2 As String = "Invalid [Prev LEL to PT YTD 2] field."

    '06/04/2023
    Public Const INVALID_PREVPTTOUELYTD2 As String = "Invalid [Prev PT to UEL YTD 2] field."

    '06/04/2023
    Public Const INVALID_PREVGROSSEARNINGSFORNICSYTD3 As String = "Invalid [Prev Gross Earnings For NICs YTD 3] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYERNICTODATE3 As String = "Invalid [Prev Employer NIC To Date 3] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYEENICTODATE3 As String = "Invalid [Prev Employee NIC To Date 3] field."

    '06/04/2023
    Public Const INVALID_PREVLELYTD3 As String = "Invalid [Prev LEL YTD 3] field."

    '06/04/2023
    Public Const INVALID_PREVLELTOPTYTD3 As String = "Invalid [Prev LEL to PT YTD 3] field."

    '06/04/2023
    Public Const INVALID_PREVPTTOUELYTD3 As String = "Invalid [Prev PT to UEL YTD 3] field."

    '06/04/2023
    Public Const INVALID_PREVGROSSEARNINGSFORNICSYTD4 As String = "Invalid [Prev Gross Earnings For NICs YTD 4] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYERNICTODATE4 As String = "Invalid [Prev Employer NIC To Date 4] field."

    '06/04/2023
    Public Const INVALID_PREVEMPLOYEENICTODATE4 As String = "Invalid [Prev Employee NIC To Date 4] field."

    '06/04/2023
    Public Const INVALID_PREVLELYTD4 As String = "Invalid [Prev LEL YTD 4] field."

    '06/04/2023
    Public Const INVALID_PREVLELTOPTYTD4 As String = "Invalid [Prev LEL to PT YTD 4] field."

    '06/04/2023
    Public Const INVALID_PREVPTTOUELYTD4 As String = "Invalid [Prev PT to UEL YTD 4] field."

    ''' <summary>
    ''' The car texts carry a {0} placeholder for the car's number and must be passed through
    ''' String.Format before they are shown. For example, String.Format(INVALID_MAKE, 2) gives
    ''' "Invalid or missing [Make and model of car 2] field." If one is shown unformatted, the user
    ''' sees the literal {0}. Any literal brace added to these texts must be doubled, or
    ''' String.Format throws a FormatException.
    ''' </summary>
    Public Const INVALID_MAKE As String = "Invalid or missing [Make and model of car {0}] field."
    ''' <summary>
    ''' "On or before" means the current date itself is accepted. Only a date after today fails the
    ''' range part of this rule.
    ''' </summary>
    Public Const INVALID_DT1STREG As String = "Invalid or missing [Date first registered {0}] field.  It must be on or before the current date."
    ''' <summary>
    ''' Either the single letter 'X' or a number from 0 to 999 inclusive. For example, 0 and 999
    ''' pass, while 1000 and -1 fail.
    ''' </summary>
    Public Const INVALID_CO2 As String = "Invalid or missing [CO2 emissions {0}] field.  Must be either 'X' or a number between 0 and 999."
    ''' <summary>
    ''' A range of 0 to 9999, with no 'X' option, unlike the CO2 field. The text says only
    ''' "Invalid", not "or missing", so an empty value is not what this message reports.
    ''' </summary>
    Public Const INVALID_ZEROEMMMILE As String = "Invalid [Zero emissions mileage {0}] field.  Must be a number between 0 and 9999."
    ''' <summary>
    ''' The older fuel list is 'D' or 'A'. INVALID_FUEL2020 below adds 'F'. The text used must match
    ''' the list of codes the check actually accepts, or the user is told the wrong options.
    ''' </summary>
    Public Const INVALID_FUEL As String = "Invalid or missing [Fuel type {0}] field.  Must be either 'D' or 'A'."

    '30/10/2020
    Public Const INVALID_FUEL2020 As String = "Invalid or missing [Fuel type {0}] field.  Must be either 'D', 'A' or 'F'."

    '10/04/2024 - PRT-1606 - Amend vans runabout removal
    Public Const INVALID_ID As String = "Invalid [Car identifier {0}] field."
    ''' <summary>
    ''' There are six accepted spellings: 'Yes', 'Y' and '1' on one side, and 'No', 'N' and '0' on
    ''' the other. Any other value, including an empty one, gets this text.
    ''' </summary>
    Public Const INVALID_AMENDMENT As String = "Invalid or missing [Amendment indicator {0}] field. must be either 'Yes', 'Y', '1', 'No', 'N' or '0'."

    '06/04/2023
    Public Const INVALID_PRICE As String = "Invalid or missing [Calculated price {0}] field. must be between 1000.00 and 9999999.99."
    ''' <summary>
    ''' The general text for a bad or missing available-from date. AVAILFROM_WRONGTAXYEAR below
    ''' states only the tax year rule, for a date that is readable but falls outside the FPS tax
    ''' year.
    ''' </summary>
    Public Const INVALID_AVAILFROM As String = "Invalid or missing [Date car was available from {0}] field.  Must be in the same tax year as the FPS."
    ''' <summary>
    ''' The cash equivalent of the car also carries {0}. It is reported as invalid or missing, with
    ''' no range stated in the text.
    ''' </summary>
    Public Const INVALID_CASHEQUIV As String = "Invalid or missing [Cash equivalent of car {0}] field."
    ''' <summary>
    ''' This one text holds two rules: the date must be in the same tax year as the FPS, and it
    ''' cannot be before the available-from date. {0} appears twice, and both take the same single
    ''' argument. With car 1 it reads "...[Date car was available to 1]... before the [Date car was
    ''' available from 1]."
    ''' </summary>
    Public Const INVALID_AVAILTO As String = "Invalid [Date car was available to {0}] field.  Must be in the same tax year as the FPS and also cannot be before the [Date car was available from {0}]."
    ''' <summary>
    ''' The free fuel start date must be in the same tax year as the FPS. This text also covers the
    ''' field being missing, unlike FREEFUELPROV_WRONGTAXYEAR.
    ''' </summary>
    Public Const INVALID_FREEFUELPROV As String = "Invalid or missing [Date free fuel provided {0}] field.  Must be in the same tax year as the FPS."
    ''' <summary>
    ''' The cash equivalent of fuel is reported as invalid or missing. It has a {0} like the other
    ''' car texts.
    ''' </summary>
    Public Const INVALID_FREEFUELCASHEQUIV As String = "Invalid or missing [Cash equivalent of fuel {0}] field."
    ''' <summary>
    ''' Same two-rule shape as the available-to text. The withdrawn date must be in the FPS tax year
    ''' and cannot be before the date free fuel was provided. Both {0} placeholders take the same
    ''' car number.
    ''' </summary>
    Public Const INVALID_FREEFROMWITHD As String = "Invalid [Date free fuel withdrawn {0}] field.  Must be in the same tax year as the FPS and also cannot be before the [Date free fuel provided {0}]."
    ''' <summary>
    ''' The narrower partner of INVALID_AVAILFROM. It carries the tax year rule alone and still
    ''' needs {0} filled with the car number.
    ''' </summary>
    Public Const AVAILFROM_WRONGTAXYEAR As String = "[Date car was available from {0}] must be in the same tax year as the FPS."
    ''' <summary>
    ''' The narrower partner of INVALID_AVAILTO. Both rules still apply, the FPS tax year and not
    ''' before available-from, and both {0} placeholders take the same argument.
    ''' </summary>
    Public Const AVAILTO_WRONGTAXYEAR As String = "[Date car was available to {0}] must be in the same tax year as the FPS and also cannot be before the [Date car was available from {0}]."
    ''' <summary>
    ''' The tax year-only text for the free fuel start date. INVALID_FREEFUELPROV covers an invalid
    ''' or missing value.
    ''' </summary>
    Public Const FREEFUELPROV_WRONGTAXYEAR As String = "[Date free fuel provided {0}] must be in the same tax year as the FPS."
    ''' <summary>
    ''' The free fuel withdrawn date must sit in the FPS tax year and cannot be before the provided
    ''' date. Both {0} placeholders take the same car number.
    ''' </summary>
    Public Const FREEFROMWITHD_WRONGTAXYEAR As String = "[Date free fuel withdrawn {0}] must be in the same tax year as the FPS and also cannot be before the [Date free fuel provided {0}]."


    '02/03/2022
    Public Const REQ_C1ANICTERMINATION As String = "Both [C1A NIC Termination] and [C1A NIC Termination YTD] are required if either of them have been supplied."

    '02/03/2022
    Public Const INVALID_C1ANICTERMINATION As String = "Invalid [C1A NIC Termination] value."

    '02/03/2022
    Public Const INVALID_C1ANICTERMINATIONYTD As String = "Invalid [C1A NIC Termination YTD] value"

    ''' <summary>
    ''' The value text for the income field. The earliest-date rule for the same field is the
    ''' separate text that follows.
    ''' </summary>
    Public Const INVALID_DRINCOME As String = "Invalid [Disguised Remuneration Income] value"
    ''' <summary>
    ''' The cut-off date is written into the text itself. Moving the rule's date means editing this
    ''' message to match, or the user is told the wrong cut-off.
    ''' </summary>
    Public Const TOEARLY_DRINCOME As String = "[Disguised Remuneration Income] cannot be submitted before 6th March 2019"
    '10/03/2022
    Public Const INVALID_POSTGRAD_LOAN_TD As String = "Invalid [Postgraduate Loan To Date] value.  This must be in whole pounds only."

    '10/03/2022
    Public Const INVALID_POSTGRAD_LOAN_REC As String = "Invalid [Postgraduate Loan Recovered] value.  This must be in whole pounds only."

    ''' <summary>
    ''' Declared as a Public module field rather than a Const, so any code in the assembly can
    ''' reassign it at run time, and every later reader sees the new value. The &amp; suffix makes
    ''' the literal a Long, so no conversion is needed under Option Strict. Keep it above zero if it
    ''' is used as a batch count.
    ''' </summary>
    Public FPS_COMPRESS As Long = 5000&


End Module      'End Constants


'----
