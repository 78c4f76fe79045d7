' Imports contribution-update rows, checks them, and writes one submission file for each group of
' rows. LoadFormats2013 registers a key and a heading for each column. GetRow2013 uses those keys
' to read a row into a NESTAERows record and builds a pipe-joined key from the payment-header
' fields. Validate2013 runs every field check and every rule tied to the Partial or Non Payment
' Reason code, and records each failure without stopping. GenerateXML2013 then walks the groups in
' Col, writes each group's rows through a cNEST document, and records them through the data
' connection.
Imports VELROLIXBase

''' <summary>
''' Works through members inherited from cNESTBase, such as Col, EmpRefs, SkipVal, the GetCellData
''' family and the validators, which this class fills in through its 2013 overrides.
''' </summary>
Public Class cNESTUpdContImport
    Inherits cNESTBase
    ''' <summary>
    ''' Weekly row count for each group, indexed the same way as the other per-group arrays that
    ''' GenerateXML2013 grows; it is reset to Nothing at the start of each call and then resized in
    ''' step.
    ''' </summary>
    Public W1C() As String = Nothing
    ''' <summary>
    ''' Row count for each group whose frequency normalises to TWOWEEKLY, 2WEEKLY or FORTNIGHTLY.
    ''' </summary>
    Public W2C() As String = Nothing
    ''' <summary>
    ''' Row count for each group whose frequency normalises to FOURWEEKLY or 4WEEKLY.
    ''' </summary>
    Public W4C() As String = Nothing
    ''' <summary>
    ''' Row count for each group whose frequency normalises to MONTHLY or TAXMONTHLY.
    ''' </summary>
    Public M1C() As String = Nothing
    ''' <summary>
    ''' Like the arrays above, these are reset and resized to one slot per group in GenerateXML2013.
    ''' </summary>
    Public M6C() As String = Nothing
    Public M3C() As String = Nothing
    Public MAC() As String = Nothing
    Public IOC() As String = Nothing
    Public IRC() As String = Nothing
    Protected Overrides Sub LoadFormats2013()
        ' The counter and key collection are reset before the AddFrmt calls that take them, so
        ' reloading the formats does not add to entries from an earlier load.
        DC = 0
        Keys = New Collection
        ' Each key string here must match the string that GetRow2013 passes to GetCellData;
        ' renaming one side alone breaks the lookup for that column.
        AddFrmt(DCols, DC, Keys, "NESTEmployerRef", {"NEST Employer Ref"})
        AddDFrmt(DCols, DC, Keys, "EarningsPeriodEndDate", {"Earnings Period End Date"})
        AddDFrmt(DCols, DC, Keys, "EarningsPeriodStartDate", {"Earnings Period Start Date"})
        AddFrmt(DCols, DC, Keys, "PaymentSource", {"Payment Source"})
        AddDFrmt(DCols, DC, Keys, "PaymentDueDate", {"Payment Due Date"})
        AddFrmt(DCols, DC, Keys, "Frequency", {"Frequency"})
        AddFrmt(DCols, DC, Keys, "Surname", {"Surname"})
        AddFrmt(DCols, DC, Keys, "NINumber", {"NI Number"})
        AddFrmt(DCols, DC, Keys, "AlternativeUniqueIdentifyer", {"Alternative Unique Identifyer"})
        AddFrmt(DCols, DC, Keys, "PensionableEarnings", {"Pensionable Earnings"})
        AddFrmt(DCols, DC, Keys, "FamilyLeaveEarnings", {"Family Leave Earnings"})
        AddFrmt(DCols, DC, Keys, "EmployerContribution", {"Employer Contribution"})
        AddFrmt(DCols, DC, Keys, "MemberContribution", {"Member Contribution"})
        AddFrmt(DCols, DC, Keys, "PartialorNonPaymentReason", {"Partial or Non Payment Reason"})
        AddFrmt(DCols, DC, Keys, "PartialorNonPaymentEffectiveDate", {"Partial or Non Payment Effective Date"})
        AddFrmt(DCols, DC, Keys, "Group2Name", {"Group 2 Name"})
        AddFrmt(DCols, DC, Keys, "GroupChangeEffectiveDate", {"Group Change Effective Date"})
        AddFrmt(DCols, DC, Keys, "NewPaymentSource", {"New Payment Source"})
        AddFrmt(DCols, DC, Keys, "Group2PensionableEarnings", {"Group 2 Pensionable Earnings"})
        AddFrmt(DCols, DC, Keys, "Group2EmployerContributions", {"Group 2 Employer Contributions"})
        AddFrmt(DCols, DC, Keys, "Group2MemberContributions", {"Group 2 Member Contributions"})
        AddFrmt(DCols, DC, Keys, "OptoutReference", {"Opt-out Reference"})
        AddFrmt(DCols, DC, Keys, "Optoutwithinallowedperiod", {"Opt-out within allowed period"})
        AddFrmt(DCols, DC, Keys, "SecondEnrolmentPensionableEarnings", {"2nd Enrolment Pensionable Earnings"})
        AddFrmt(DCols, DC, Keys, "SecondEnrolmentEmployerContribution", {"2nd Enrolment Employer Contribution"})
        AddFrmt(DCols, DC, Keys, "SecondEnrolmentMemberContribution", {"2nd Enrolment Member Contribution"})
        AddFrmt(DCols, DC, Keys, "BulkUpdateToNoContributionFlag", {"Bulk Update To No Contribution Flag"})
    End Sub
    Protected Overrides Function CSVHeaders() As String()
        ' Holds 26 headings, in a different order from the registrations above, and has no heading
        ' for Bulk Update To No Contribution Flag, which LoadFormats2013 does register.
        Return {"NEST Employer Ref", "Payment Source", "Frequency", "Earnings Period End Date", "Earnings Period Start Date", "Payment Due Date", "Surname",
            "NI Number", "Alternative Unique Identifyer", "Pensionable Earnings", "Family Leave Earnings", "Employer Contribution", "Member Contribution",
            "Partial or Non Payment Reason", "Partial or Non Payment Effective Date", "Group 2 Name", "Group Change Effective Date", "New Payment Source",
            "Group 2 Pensionable Earnings", "Group 2 Employer Contributions", "Group 2 Member Contributions", "Opt-out Reference", "Opt-out within allowed period",
            "2nd Enrolment Pensionable Earnings", "2nd Enrolment Employer Contribution", "2nd Enrolment Member Contribution"}
    End Function
    Protected Overrides Function GetRow2013(Flds() As String, CSV As Boolean) As NESTAERows
        ' Setting fields on RT straight after assigning Nothing depends on NESTAERows being a
        ' structure, where Nothing gives a default instance rather than a null reference.
        Dim RT As NESTAERows = Nothing
        RT.NESTEmployerRef = GetCellData(Flds, "NESTEmployerRef")
        ' Date columns are read with the CSV flag, so the reader can handle dates from text files
        ' differently from spreadsheet cells.
        RT.EarningsPeriodEndDate = GetCellDataDt(Flds, "EarningsPeriodEndDate", CSV)
        RT.EarningsPeriodStartDate = GetCellDataDt(Flds, "EarningsPeriodStartDate", CSV)
        RT.PaymentSource = GetCellData(Flds, "PaymentSource")
        RT.PaymentDueDate = GetCellDataDt(Flds, "PaymentDueDate", CSV)
        ' The raw frequency text goes through SetFrequency before it is stored, so both the key
        ' and validateFreq see the result of SetFrequency.
        RT.Frequency = SetFrequency(GetCellData(Flds, "Frequency"))
        RT.Surname = GetCellData(Flds, "Surname")
        RT.NINumber = GetCellDataN(Flds, "NINumber")
        RT.AlternativeUniqueIdentifyer = GetCellData(Flds, "AlternativeUniqueIdentifyer")
        RT.PensionableEarnings = GetCellData(Flds, "PensionableEarnings")
        RT.FamilyLeaveEarnings = GetCellData(Flds, "FamilyLeaveEarnings")
        RT.EmployerContribution = GetCellData(Flds, "EmployerContribution")
        RT.MemberContribution = GetCellData(Flds, "MemberContribution")
        RT.PartialorNonPaymentReason = GetCellData(Flds, "PartialorNonPaymentReason")
        RT.PartialorNonPaymentEffectiveDate = GetCellData(Flds, "PartialorNonPaymentEffectiveDate")
        RT.Group2Name = GetCellData(Flds, "Group2Name")
        RT.GroupChangeEffectiveDate = GetCellDataDt(Flds, "GroupChangeEffectiveDate", CSV)
        RT.NewPaymentSource = GetCellData(Flds, "NewPaymentSource")
        RT.Group2PensionableEarnings = GetCellData(Flds, "Group2PensionableEarnings")
        RT.Group2EmployerContributions = GetCellData(Flds, "Group2EmployerContributions")
        RT.Group2MemberContributions = GetCellData(Flds, "Group2MemberContributions")
        RT.OptoutReference = GetCellData(Flds, "OptoutReference")
        RT.Optoutwithinallowedperiod = GetCellData(Flds, "Optoutwithinallowedperiod")
        RT.SecondEnrolmentPensionableEarnings = GetCellData(Flds, "SecondEnrolmentPensionableEarnings")
        RT.SecondEnrolmentEmployerContribution = GetCellData(Flds, "SecondEnrolmentEmployerContribution")
        RT.SecondEnrolmentMemberContribution = GetCellData(Flds, "SecondEnrolmentMemberContribution")
        RT.BulkUpdateToNoContributionFlag = GetCellData(Flds, "BulkUpdateToNoContributionFlag")
        ' Each row gets a freshly generated identifier, which Validate2013 later requires to be 1
        ' to 50 letters or digits.
        RT.UniqueRecordIdentifier = GenerateRID()
        ' Joins the fields a submission header needs. For example, ref EMP000000001, source Main,
        ' frequency Monthly and a blank flag give "EMP000000001|d1|d2|Main|d3|Monthly|", where d1
        ' to d3 are the toDBDt forms of the three dates. The trailing empty part keeps a blank
        ' flag distinct from a set one.
        RT.Key = RT.NESTEmployerRef & "|" & toDBDt(RT.EarningsPeriodEndDate) & "|" & toDBDt(RT.EarningsPeriodStartDate) & "|" & RT.PaymentSource & "|" &
            toDBDt(RT.PaymentDueDate) & "|" & RT.Frequency & "|" & RT.BulkUpdateToNoContributionFlag
        Return RT
    End Function
    Protected Overrides Function Validate2013(ByRef R As NESTAERows, ByRef Ri As Integer, ByRef E() As Exceptions, ByRef EC As Integer, Optional SF As Boolean = False) As Boolean
        ' When SkipVal is set, every row passes with no checks and no exceptions recorded.
        If SkipVal Then Return True
        ' Each check clears retval and adds an exception but does not return, so one call collects
        ' every problem with the row into E and advances EC.
        Dim retval = True
        ' The reason code is converted once, before its own format check, and all the cross-field
        ' rules below compare against this number.
        Dim POReason As Long = CDecL(R.PartialorNonPaymentReason)
        ' The pattern requires EMP followed by exactly nine digits, which makes the 12 to 12
        ' length bounds match: EMP123456789 passes, while EMP12345678 fails.
        If Not ValidString(R.NESTEmployerRef, 12, 12, "^EMP[0-9]{9}$") Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [NEST Employer Ref] field.")
            retval = False
        Else
            ' The lookup uses the upper-cased ref. On a match, the stored organisation name is
            ' written back into the ByRef record, so validation also fills EmpName.
            If Not EmpRefs.ContainsKey(UCase(R.NESTEmployerRef)) Then
                AddExc(E, EC, GetID(SF, R, Ri), "The supplied [NEST Employer Ref] field does not match with any of the stored NEST employer refs.")
                retval = False
            Else
                R.EmpName = EmpRefs.Item(UCase(R.NESTEmployerRef)).OrganisationName
            End If
        End If
        If Not ValidateDate(R.EarningsPeriodEndDate, True) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Earnings Period End Date] field.")
            retval = False
        End If
        If Not ValidateDate(R.EarningsPeriodStartDate) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Earnings Period Start Date] field.")
            retval = False
        End If
        ' The first character must be a letter or digit, and the rest may use the listed
        ' punctuation, for 1 to 40 characters.
        If Not ValidString(R.PaymentSource, 1, 40, "^[a-zA-Z0-9][A-Za-z0-9#$%:_@\\\s=!/'\(\)\[\]\{\}\?\.\-\+\*\?&""]*$") Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Payment Source Name] field.")
            retval = False
        End If
        If Not ValidateDate(R.PaymentDueDate) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Payment Due Date] field.")
            retval = False
        End If
        If Not validateFreq(R.Frequency) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Frequency] field.")
            retval = False
        End If
        ' Surname is the only required text field here checked by length alone, with no character
        ' pattern.
        If R.Surname = "" Or Len(R.Surname) > 30 Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Surname] field.")
            retval = False
        End If
        ' Yes/no flags are checked only when present, so a blank flag is accepted.
        If R.BulkUpdateToNoContributionFlag <> "" Then
            If Not validYesNo(R.BulkUpdateToNoContributionFlag) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Bulk Update To No Contribution Flag] field.")
                retval = False
            End If
        End If
        If Not ValidString(R.UniqueRecordIdentifier, 1, 50, "^[a-zA-Z0-9]{1,50}$") Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Unique Record Identifier] field.")
            retval = False
        End If
        If Not ValidNINO(R.NINumber) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [NI Number] field.")
            retval = False
        End If
        ' The minimum length is 0 and the pattern ends in *, so a blank alternative identifier
        ' passes this check; its presence is enforced only by the NI Number rule below.
        If Not ValidString(R.AlternativeUniqueIdentifyer, 0, 30, "^[A-Za-z0-9#$%:_@\\\s=!/'\(\)\[\]\{\}\?\.\-\+\*\?&""]*$") Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Alternative unique identifier] field.")
            retval = False
        End If
        ' Either identifier is enough. A row with NI Number blank and Alternative Unique
        ' Identifyer "X1" passes this rule.
        If R.NINumber = "" And R.AlternativeUniqueIdentifyer = "" Then 'If a NI Number is not provided then an  Alternative Unique Identifier must be provided.
            AddExc(E, EC, GetID(SF, R, Ri), "Either the [NI number] or [Alternative unique identifier] fields are required.")
            retval = False
        End If
        If Not ValidAmtPenceR(R.PensionableEarnings, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Pensionable Earnings] Field.")
            retval = False
        End If
        If Not ValidAmtPence(R.FamilyLeaveEarnings, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Family Leave Earnings] field.")
            retval = False
        End If
        ' Family Leave Earnings belongs only to reason 3; any other reason with a non-blank value
        ' is rejected.
        If POReason <> 3 And R.FamilyLeaveEarnings <> "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "Only supply [Family Leave Earnings] if [Partial or Non Payment Reason] is 3.")
            retval = False
        End If
        If Not ValidAmtPence(R.EmployerContribution, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Employer Contributions] field.")
            retval = False
        End If
        If Not ValidAmtPence(R.MemberContribution, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Member Contributions] field.")
            retval = False
        End If
        ' Accepts the codes 1 to 12 as one or two characters; "0", "13" and "01" fail the pattern.
        If Not ValidString(R.PartialorNonPaymentReason, 0, 2, "^([1-9]|1[0-2])$") Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partial or Non Payment Reason] field.")
            retval = False
        End If
        If Not ValidateDate(R.PartialorNonPaymentEffectiveDate) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Partial or Non Payment Effective Date] field.")
            retval = False
        End If
        If (R.NewPaymentSource <> "" And (POReason <> 6 And POReason <> 12)) Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Partial or Non Payment Reason] should be either 6 or 12 if [New Payment Source Name] is entered.")
            retval = False
        End If
        If (POReason = 6 Or POReason = 12) And R.PartialorNonPaymentEffectiveDate = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Partial or Non Payment Effective Date] is required if [Partial or Non Payment Reason] is 6 or 12.")
            retval = False
        End If
        ' Uses the same character rule as Payment Source, but with minimum 0, so a blank Group 2
        ' Name passes here and is enforced by reason below.
        If Not ValidString(R.Group2Name, 0, 40, "^[a-zA-Z0-9][A-Za-z0-9#$%:_@\\\s=!/'\(\)\[\]\{\}\?\.\-\+\*\?&""]*$") Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Group 2 Name] field.")
            retval = False
        End If
        ' Under reason 12, a blank Group 2 Name raises this message and also the combined reason
        ' 12 message at the end, so one gap produces two exceptions.
        If (POReason = 7 Or POReason = 12) And R.Group2Name = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Group 2 Name] field is required if [Partial or Non Payment Reason] is 7 or 12.")
            retval = False
        End If
        If Not ValidateDate(R.GroupChangeEffectiveDate) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Group change Effective Date] field.")
            retval = False
        End If
        If POReason = 7 And R.GroupChangeEffectiveDate = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Group change Effective Date] is required if [Partial or Non Payment Reason] is 7.")
            retval = False
        End If
        If (R.GroupChangeEffectiveDate <> "" And (POReason <> 7 And POReason <> 12)) Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Partial or Non Payment Reason] should be either 7 or 12 if [Group Change Effective Date] is entered.")
            retval = False
        End If
        If Not ValidString(R.NewPaymentSource, 0, 40, "^[a-zA-Z0-9][A-Za-z0-9#$%:_@\\\s=!/'\(\)\[\]\{\}\?\.\-\+\*\?&""]*$") Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [New Payment Source Name] field.")
            retval = False
        End If
        If (POReason = 6 Or POReason = 12) And R.NewPaymentSource = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[New Payment Source Name] is required if [Partial or Non Payment Reason] is 6 or 12.")
            retval = False
        End If
        If Not ValidAmtPence(R.Group2PensionableEarnings, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Group 2 Pensionable Earnings] Field.")
            retval = False
        End If
        If Not ValidAmtPence(R.Group2EmployerContributions, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Group 2 Employer Contributions] field.")
            retval = False
        End If
        If Not ValidAmtPence(R.Group2MemberContributions, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Group 2 Member Contributions] field.")
            retval = False
        End If
        ' Reasons 7 and 8 each require all three Group 2 amounts; the checks are separate, so each
        ' blank one raises its own message.
        If (POReason = 7 Or POReason = 8) And R.Group2PensionableEarnings = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Group 2 Pensionable Earnings] Field is required if [Partial or Non Payment Reason] is either 7 or 8.")
            retval = False
        End If
        If (POReason = 7 Or POReason = 8) And R.Group2EmployerContributions = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Group 2 Employer Contributions] field is required if [Partial or Non Payment Reason] is either 7 or 8.")
            retval = False
        End If
        If (POReason = 7 Or POReason = 8) And R.Group2MemberContributions = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Group 2 Member Contributions] field is required if [Partial or Non Payment Reason] is either 7 or 8.")
            retval = False
        End If
        ' When present, the reference must hold at least one non-whitespace character, within 20
        ' characters; an all-space value fails.
        If Not ValidString(R.OptoutReference, 0, 20, "^.*[^\s].*$") Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Opt-out Reference] field.")
            retval = False
        End If
        If R.Optoutwithinallowedperiod <> "" Then
            If Not validYesNo(R.Optoutwithinallowedperiod) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Opt-out with in allowed period] field.")
                retval = False
            End If
        End If
        ' Reason 9 needs both opt-out fields and allows no positive earnings or contributions. For
        ' example, Member Contribution 0.01 with reason 9 is rejected, while 0 passes.
        If POReason = 9 Then
            If R.OptoutReference = "" Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Opt-out Reference] is required if [Partial or Non Payment Reason] is 9.")
                retval = False
            End If
            If R.Optoutwithinallowedperiod = "" Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Opt-out with in allowed period] is required if [Partial or Non Payment Reason] is 9.")
                retval = False
            End If
            If CDecS(R.PensionableEarnings) > 0 Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Pensionable Earnings] cannot be greater than zero if [Partial or Non Payment Reason] is 9.")
                retval = False
            End If
            If CDecS(R.MemberContribution) > 0 Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Member Contributions] cannot be greater than zero if [Partial or Non Payment Reason] is 9.")
                retval = False
            End If
            If CDecS(R.EmployerContribution) > 0 Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Employer Contributions] cannot be greater than zero if [Partial or Non Payment Reason] is 9.")
                retval = False
            End If
        End If
        ' Fires when either opt-out field is non-blank and the reason is not 9, so supplying only
        ' the reference with reason 5 is rejected.
        If (R.OptoutReference <> "" Or R.Optoutwithinallowedperiod <> "") And POReason <> 9 Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Partial or Non Payment Reason] must be 9 if [Opt-out Reference] and [Opt-out with in allowed period] have been supplied.")
            retval = False
        End If
        If Not ValidAmtPence(R.SecondEnrolmentPensionableEarnings, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [2nd Enrolment Pensionable Earnings] Field.")
            retval = False
        End If
        If Not ValidAmtPence(R.SecondEnrolmentEmployerContribution, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [2nd Enrolment Employer Contributions] field.")
            retval = False
        End If
        If Not ValidAmtPence(R.SecondEnrolmentMemberContribution, 13) Then
            AddExc(E, EC, GetID(SF, R, Ri), "Invalid [2nd Enrolment Member Contributions] field.")
            retval = False
        End If
        If POReason = 10 And R.SecondEnrolmentPensionableEarnings = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[2nd Enrolment Pensionable Earnings] Field is required if [Partial or Non Payment Reason] is 10.")
            retval = False
        End If
        If POReason = 10 And R.SecondEnrolmentEmployerContribution = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[2nd Enrolment Employer Contributions] field is required if [Partial or Non Payment Reason] is 10.")
            retval = False
        End If
        If POReason = 10 And R.SecondEnrolmentMemberContribution = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[2nd Enrolment Member Contributions] field is required if [Partial or Non Payment Reason] is 10.")
            retval = False
        End If
        If R.SecondEnrolmentPensionableEarnings <> "" And POReason <> 10 Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Partial or Non Payment Reason] should be 10 if [2nd Enrolment Pensionable Earnings] is supplied.")
            retval = False
        End If
        ' Reason 3 needs all four amounts present and family leave earnings above zero; "0.00" is
        ' present but still fails the second test.
        If POReason = 3 Then
            If R.PensionableEarnings = "" Or R.FamilyLeaveEarnings = "" Or R.MemberContribution = "" Or R.EmployerContribution = "" Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Pensionable Earnings], [Family Leave Earnings], [Employer Contributions] and [Member Contributions] are required if [Partial or Non Payment Reason] is 3.")
                retval = False
            End If
            If CDecS(R.FamilyLeaveEarnings) <= 0 Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Family Leave Earnings] must be greater then 0 if [Partial or Non Payment Reason] is 3.")
                retval = False
            End If
        End If
        ' Zero contributions need a reason unless the reason is 7 or 12. For example, Employer 0,
        ' Member 0 and a blank reason fails, while the same amounts with reason 7 pass.
        If POReason <> 7 And POReason <> 12 And CDecS(R.EmployerContribution) = 0 And CDecS(R.MemberContribution) = 0 And R.PartialorNonPaymentReason = "" Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Partial or Non Payment Reason] is required if [Employer Contributions] and [Member Contributions] are 0 and no change of group has been initiated.")
            retval = False
        End If
        ' Reasons 6, 7 and 8 share the same three required amounts. Each gets its own check so the
        ' message names the reason that applied.
        If POReason = 6 AndAlso (R.PensionableEarnings = "" Or R.MemberContribution = "" Or R.EmployerContribution = "") Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Pensionable Earnings], [Employer Contributions] and [Member Contributions] are required if [Partial or Non Payment Reason] is 6.")
            retval = False
        End If
        If POReason = 7 AndAlso (R.PensionableEarnings = "" Or R.MemberContribution = "" Or R.EmployerContribution = "") Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Pensionable Earnings], [Employer Contributions] and [Member Contributions] are required if [Partial or Non Payment Reason] is 7.")
            retval = False
        End If
        If POReason = 8 AndAlso (R.PensionableEarnings = "" Or R.MemberContribution = "" Or R.EmployerContribution = "") Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Pensionable Earnings], [Employer Contributions] and [Member Contributions] are required if [Partial or Non Payment Reason] is 8.")
            retval = False
        End If
        ' Reason 12 combines the amount requirements with the payment-source and group
        ' requirements already checked above, so gaps here can repeat earlier messages.
        If POReason = 12 AndAlso (R.PensionableEarnings = "" Or R.MemberContribution = "" Or R.EmployerContribution = "" Or R.NewPaymentSource = "" Or R.Group2Name = "") Then
            AddExc(E, EC, GetID(SF, R, Ri), "[Pensionable Earnings], [Employer Contributions], [Member Contributions], [New Payment Source Name] and [Group 2 Name] are required if [Partial or Non Payment Reason] is 12.")
            retval = False
        End If
        ' False if any single check failed; E then holds one entry for each failed check.
        Return retval
    End Function
    Protected Overrides Function GenerateXML2013(DC As AlveNia.DataConnection, ByRef RS() As NESTAERows, ByRef RC As Integer,
                                                 ByRef FN() As String, ByRef FullPaths() As String, ByRef NoRecs() As Long,
                                                 ByRef ERefs() As String, ByRef UID() As String, ByRef Pwd() As String, ByRef NSRID() As Long,
                                                 SubTyp As String, ByRef OwnerID() As Long, ByRef EmpNames() As String,
                                                 UseGlblUser As Boolean, GlblUser As String, UseGlblPwd As Boolean, GlblPwd As String) As String()
        ' Shows progress for the whole run. IncNestPB advances it once for each written row, and
        ' ClearProgress resets it at the end.
        SetProgrBar("Generating Submissions")
        Dim FilePaths() As String = Nothing
        Dim E As New VELROLIXDataClasses.Encryptor
        Dim FolderP = NESTAEFolder
        ' The count arrays are cleared on each call, so they describe only the groups from this
        ' run.
        W1C = Nothing
        W2C = Nothing
        W4C = Nothing
        M1C = Nothing
        M6C = Nothing
        M3C = Nothing
        MAC = Nothing
        IOC = Nothing
        IRC = Nothing
        ' A configured folder gets a trailing backslash and a new subfolder named from the current
        ' date and time in yyyyMMdd HHmmss form, so each run writes into its own folder.
        If FolderP <> "" Then
            If Not FolderP.EndsWith("\") Then FolderP = FolderP & "\"
            FolderP = GetDir(FolderP, Format(Now, "yyyyMMdd HHmmss"))
        End If
        ' Each group in Col becomes one submission: one file, one database submission record and
        ' one slot in every output array.
        For Each IDL In Col.Values
            With IDL
                Dim FPC As Integer = 0
                ' Every ByRef array is grown with ReDim Preserve to the same index FPC, so element
                ' FPC of FN, FullPaths, NoRecs, ERefs, UID, Pwd, NSRID, OwnerID and EmpNames all
                ' describe the same group.
                If FilePaths IsNot Nothing Then FPC = UBound(FilePaths) + 1
                ReDim Preserve FilePaths(FPC)
                FilePaths(FPC) = ""
                ReDim Preserve FN(FPC)
                FN(FPC) = ""
                ReDim Preserve FullPaths(FPC)
                ReDim Preserve NoRecs(FPC)
                NoRecs(FPC) = .U + 1
                ReDim Preserve ERefs(FPC)
                ERefs(FPC) = .NESTEmployerRef
                ReDim Preserve EmpNames(FPC)
                EmpNames(FPC) = .NESTEmployerName
                ReDim Preserve UID(FPC)
                ReDim Preserve Pwd(FPC)
                ReDim Preserve NSRID(FPC)
                ReDim Preserve OwnerID(FPC)
                ReDim Preserve W1C(FPC)
                ReDim Preserve W2C(FPC)
                ReDim Preserve W4C(FPC)
                ReDim Preserve M1C(FPC)
                ReDim Preserve M6C(FPC)
                ReDim Preserve M3C(FPC)
                ReDim Preserve MAC(FPC)
                ReDim Preserve IOC(FPC)
                ReDim Preserve IRC(FPC)
                Dim OID As Long = 0
                ' Fills the login and password slots for this group through ByRef arguments, using
                ' the encryptor and the global user and password overrides when their flags are
                ' set, and returns the owner id through OID.
                GetNESTUserDets(E, ERefs(FPC), UID(FPC), Pwd(FPC), OID, UseGlblUser, GlblUser, UseGlblPwd, GlblPwd)
                OwnerID(FPC) = OID
                ' The returned id ties every row added below to this group's submission record.
                NSRID(FPC) = DC.CreateNESTSubmissionRec(OID, SubTyp)
                ' NextFileName returns the full path and writes the bare file name into FN(FPC).
                Dim FullP = NextFileName(FolderP, "NESTAE", .NESTEmployerRef, FN(FPC))
                ' With no configured folder, the folder is taken from the first full path by
                ' dropping the file name's length from its end. For example, a 20-character path
                ' with an 8-character name keeps the first 12 characters, and later groups reuse
                ' that folder.
                If FolderP = "" Then FolderP = Mid(FullP, 1, Len(FullP) - Len(FN(FPC)))
                FullPaths(FPC) = FullP
                ' A new cNEST document per group; the header comes from the group's own fields,
                ' which are the same fields GetRow2013 joins into the key.
                With New cNEST
                    .XSLFile = m_xslfile
                    .StartDocUCR(IDL.BulkUpdateToNoContributionFlag, IDL.NESTEmployerRef, IDL.EarningsPeriodEndDate, IDL.EarningsPeriodStartDate, IDL.PaymentSource, IDL.PaymentDueDate, IDL.Frequency)
                    Dim R As NESTAERows
                    ' IDL.ID holds indexes into RS, so the rows are written in the group's order,
                    ' not in the order of RS.
                    For I = 0 To IDL.U
                        IncNestPB()
                        Dim IDLI = IDL.ID(I)
                        R = RS(IDLI)
                        .AddDetailsUCR(R.Surname, R.NINumber, R.AlternativeUniqueIdentifyer, R.PensionableEarnings, R.FamilyLeaveEarnings, R.EmployerContribution, R.MemberContribution, R.PartialorNonPaymentReason, R.PartialorNonPaymentEffectiveDate,
                                                   R.Group2Name, R.GroupChangeEffectiveDate, R.NewPaymentSource, R.Group2PensionableEarnings, R.Group2EmployerContributions, R.Group2MemberContributions, R.OptoutReference, R.Optoutwithinallowedperiod,
                                                   R.SecondEnrolmentPensionableEarnings, R.SecondEnrolmentEmployerContribution, R.SecondEnrolmentMemberContribution, R.UniqueRecordIdentifier)
                        ' Amounts go to the database as CDecS values, while the document receives
                        ' the original text.
                        DC.AddNESTSubmissionRec(NSRID(FPC), R.Surname, R.NINumber, CDecS(R.PensionableEarnings),
                                                CDecS(R.EmployerContribution), CDecS(R.MemberContribution), R.UniqueRecordIdentifier)
                        ' Frequency is upper-cased and its spaces removed before matching, so "Tax
                        ' Weekly" becomes TAXWEEKLY and counts in W1C. A frequency outside these
                        ' lists increments no counter.
                        Select Case UCase(IDL.Frequency).Replace(" ", "")
                            Case "WEEKLY", "TAXWEEKLY"
                                W1C(FPC) = CDecL(W1C(FPC)) + 1
                            Case "TWOWEEKLY", "2WEEKLY", "FORTNIGHTLY"
                                W2C(FPC) = CDecL(W2C(FPC)) + 1
                            Case "FOURWEEKLY", "4WEEKLY"
                                W4C(FPC) = CDecL(W4C(FPC)) + 1
                            Case "MONTHLY", "TAXMONTHLY"
                                M1C(FPC) = CDecL(M1C(FPC)) + 1
                        End Select
                    Next
                    ' Writes the finished document for this group to the path chosen above.
                    .CloseFile(FullP)
                End With
            End With
        Next
        ClearProgress()
        ' The returned array has one element per group, each set to an empty string; the written
        ' paths reach the caller through FullPaths and FN.
        Return FilePaths
    End Function

End Class
