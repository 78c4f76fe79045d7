''' <summary>
''' One payroll (employer PAYE scheme) as the Payrolls table holds it. The tax references, contact and
''' employer details are held here in plain text; the database layer encrypts them on save.
''' </summary>
Public Class Payroll

    ''' <summary>
    ''' This is the row key, 0 for a payroll not saved yet. It has no baseline and no Touched_ flag.
    ''' </summary>
    Public ID As Long
    Public payrollName, HMRCOfficeName, HMRCOfficeNo, HMRCOfficeRef, TaxRef, SelfAssUnTaxRef As String
    Public CorpTaxRef, senderType, SenderPassword, SenderID, ContactTtl, ContactFore1, ContactFore2 As String
    Public ContactSur, contactTelNo, empName, empAddress1, empAddress2, empAddress3, empAddress4 As String
    Public empPostcode, defDate As String
    ''' <summary>
    ''' Besides ID, DoNotSubmit is the only field without a baseline, so no Touched_ flag reports a
    ''' change to it. InitNew resets it to False.
    ''' </summary>
    Public DoNotSubmit As Boolean
    ''' <summary>
    ''' Ceased, EAApplicable and EAClaimed are text, not Booleans, so their flags compare text: a
    ''' baseline of "True" against a current "Y" reads as touched even though SToB takes both as
    ''' True.
    ''' </summary>
    Public CurrTaxYrEndDate, Ceased, DateCeased, EAApplicable, EAClaimed As String

    ''' <summary>
    ''' SetOrigs is the only writer of these baselines. Before it runs they are Nothing, which VB's
    ''' string = counts as equal to "", so fields left at "" do not read as touched.
    ''' </summary>
    Private o_payrollName, o_HMRCOfficeName, o_HMRCOfficeNo, o_HMRCOfficeRef, o_TaxRef As String
    Private o_SelfAssUnTaxRef, o_CorpTaxRef, o_senderType, o_SenderPassword, o_SenderID As String
    Private o_ContactTtl, o_ContactFore1, o_ContactFore2, o_ContactSur, o_contactTelNo, o_empName As String
    Private o_empAddress1, o_empAddress2, o_empAddress3, o_empAddress4, o_empPostcode, o_defDate As String
    Private o_CurrTaxYrEndDate, o_Ceased, o_DateCeased, o_EAApplicable, o_EAClaimed As String

    ''' <summary>
    ''' Each flag compares the current text with its baseline. This class has no IsTouched, so a
    ''' caller looking for any change must test the flags one by one.
    ''' </summary>
    Public ReadOnly Property Touched_payrollName As Boolean
        Get
            Return Not (o_payrollName = payrollName)
        End Get
    End Property
    Public ReadOnly Property Touched_HMRCOfficeName As Boolean
        Get
            Return Not (o_HMRCOfficeName = HMRCOfficeName)
        End Get
    End Property
    ''' <summary>
    ''' In test mode, InitNew puts "564" in both the field and its baseline, so this flag starts
    ''' False.
    ''' </summary>
    Public ReadOnly Property Touched_HMRCOfficeNo As Boolean
        Get
            Return Not (o_HMRCOfficeNo = HMRCOfficeNo)
        End Get
    End Property
    Public ReadOnly Property Touched_HMRCOfficeRef As Boolean
        Get
            Return Not (o_HMRCOfficeRef = HMRCOfficeRef)
        End Get
    End Property
    Public ReadOnly Property Touched_TaxRef As Boolean
        Get
            Return Not (o_TaxRef = TaxRef)
        End Get
    End Property
    Public ReadOnly Property Touched_SelfAssUnTaxRef As Boolean
        Get
            Return Not (o_SelfAssUnTaxRef = SelfAssUnTaxRef)
        End Get
    End Property
    Public ReadOnly Property Touched_CorpTaxRef As Boolean
        Get
            Return Not (o_CorpTaxRef = CorpTaxRef)
        End Get
    End Property
    Public ReadOnly Property Touched_senderType As Boolean
        Get
            Return Not (o_senderType = senderType)
        End Get
    End Property
    ''' <summary>
    ''' This compares the plain text held here. EncryptString makes different stored text for the
    ''' same password on every call, so comparing stored values could not show whether the password
    ''' itself changed.
    ''' </summary>
    Public ReadOnly Property Touched_SenderPassword As Boolean
        Get
            Return Not (o_SenderPassword = SenderPassword)
        End Get
    End Property
    Public ReadOnly Property Touched_SenderID As Boolean
        Get
            Return Not (o_SenderID = SenderID)
        End Get
    End Property
    Public ReadOnly Property Touched_ContactTtl As Boolean
        Get
            Return Not (o_ContactTtl = ContactTtl)
        End Get
    End Property
    Public ReadOnly Property Touched_ContactFore1 As Boolean
        Get
            Return Not (o_ContactFore1 = ContactFore1)
        End Get
    End Property
    Public ReadOnly Property Touched_ContactFore2 As Boolean
        Get
            Return Not (o_ContactFore2 = ContactFore2)
        End Get
    End Property
    Public ReadOnly Property Touched_ContactSur As Boolean
        Get
            Return Not (o_ContactSur = ContactSur)
        End Get
    End Property
    Public ReadOnly Property Touched_contactTelNo As Boolean
        Get
            Return Not (o_contactTelNo = contactTelNo)
        End Get
    End Property
    ''' <summary>
    ''' The name and the four address lines each have their own flag. Moving text from one line to
    ''' the next therefore reads as two changes.
    ''' </summary>
    Public ReadOnly Property Touched_empName As Boolean
        Get
            Return Not (o_empName = empName)
        End Get
    End Property
    Public ReadOnly Property Touched_empAddress1 As Boolean
        Get
            Return Not (o_empAddress1 = empAddress1)
        End Get
    End Property
    Public ReadOnly Property Touched_empAddress2 As Boolean
        Get
            Return Not (o_empAddress2 = empAddress2)
        End Get
    End Property
    Public ReadOnly Property Touched_empAddress3 As Boolean
        Get
            Return Not (o_empAddress3 = empAddress3)
        End Get
    End Property
    Public ReadOnly Property Touched_empAddress4 As Boolean
        Get
            Return Not (o_empAddress4 = empAddress4)
        End Get
    End Property
    Public ReadOnly Property Touched_empPostcode As Boolean
        Get
            Return Not (o_empPostcode = empPostcode)
        End Get
    End Property
    Public ReadOnly Property Touched_defDate As Boolean
        Get
            Return Not (o_defDate = defDate)
        End Get
    End Property
    Public ReadOnly Property Touched_CurrTaxYrEndDate As Boolean
        Get
            Return Not (o_CurrTaxYrEndDate = CurrTaxYrEndDate)
        End Get
    End Property
    Public ReadOnly Property Touched_Ceased As Boolean
        Get
            Return Not (o_Ceased = Ceased)
        End Get
    End Property
    Public ReadOnly Property Touched_DateCeased As Boolean
        Get
            Return Not (o_DateCeased = DateCeased)
        End Get
    End Property
    Public ReadOnly Property Touched_EAApplicable As Boolean
        Get
            Return Not (o_EAApplicable = EAApplicable)
        End Get
    End Property
    Public ReadOnly Property Touched_EAClaimed As Boolean
        Get
            Return Not (o_EAClaimed = EAClaimed)
        End Get
    End Property

    ''' <summary>
    ''' Takes the current values as the baseline that the Touched_ flags compare against.
    ''' </summary>
    Public Sub SetOrigs()
        ' Copies each tracked field into its baseline, after which every Touched_ flag is False
        ' until a field gets new text. Call it after the fields hold the loaded or saved values;
        ' ID and DoNotSubmit are not copied.
        o_payrollName = payrollName : o_HMRCOfficeName = HMRCOfficeName : o_HMRCOfficeNo = HMRCOfficeNo
        o_HMRCOfficeRef = HMRCOfficeRef : o_TaxRef = TaxRef : o_SelfAssUnTaxRef = SelfAssUnTaxRef
        o_CorpTaxRef = CorpTaxRef : o_senderType = senderType : o_SenderPassword = SenderPassword
        o_SenderID = SenderID : o_ContactTtl = ContactTtl : o_ContactFore1 = ContactFore1
        o_ContactFore2 = ContactFore2 : o_ContactSur = ContactSur : o_contactTelNo = contactTelNo
        o_empName = empName : o_empAddress1 = empAddress1 : o_empAddress2 = empAddress2
        o_empAddress3 = empAddress3 : o_empAddress4 = empAddress4 : o_empPostcode = empPostcode
        o_defDate = defDate : o_CurrTaxYrEndDate = CurrTaxYrEndDate : o_Ceased = Ceased
        o_DateCeased = DateCeased : o_EAApplicable = EAApplicable : o_EAClaimed = EAClaimed
    End Sub

    ''' <summary>
    ''' Blanks every field for a record that is not saved yet and takes that as the baseline.
    ''' </summary>
    Public Sub InitNew(ByVal TestMode As Boolean)
        ' Clears every field, DoNotSubmit included, so a reused object keeps nothing from the
        ' payroll it held before.
        ID = 0 : payrollName = "" : HMRCOfficeName = "" : HMRCOfficeNo = "" : HMRCOfficeRef = "" : TaxRef = ""
        SelfAssUnTaxRef = "" : CorpTaxRef = "" : senderType = "" : SenderPassword = "" : SenderID = ""
        ContactTtl = "" : ContactFore1 = "" : ContactFore2 = "" : ContactSur = "" : contactTelNo = ""
        empName = "" : empAddress1 = "" : empAddress2 = "" : empAddress3 = "" : empAddress4 = ""
        empPostcode = "" : defDate = "" : DoNotSubmit = False : CurrTaxYrEndDate = "" : Ceased = ""
        DateCeased = "" : EAApplicable = "" : EAClaimed = ""
        ' In test mode a new payroll carries the test office number and reference that the
        ' database layer also reads back in test mode.
        If TestMode Then HMRCOfficeNo = "564" : HMRCOfficeRef = "A564"
        ' In the single-line If, both assignments depend on TestMode. Because SetOrigs runs after
        ' them, InitNew(True) leaves HMRCOfficeNo "564" and HMRCOfficeRef "A564" with both flags
        ' False, while InitNew(False) leaves both "".
        SetOrigs()
    End Sub

End Class
