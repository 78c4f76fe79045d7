' Builds an employer payment summary return as a GovTalk XML message in XMLDoc, using the helpers
' and header fields inherited from cBase. A caller runs Init, sets the public fields and
' properties, and then calls the one GenerateDoc method that matches the schema of the return's
' tax year. Each GenerateDoc runs StartDoc to build the envelope down to an empty
' EmployerPaymentSummary element, and then appends optional blocks in a fixed order through
' EPSNodes. It finishes with EndDoc, which adds the closing elements and the IRmark. Blocks that
' the schema gained later are gated on UseTaxYearEnd, which is the calendar year of m_PeriodEnd.
Imports System.Xml

Public Class EmployerPaymentSummary
    Inherits cBase

    'RTI Variables...
    Protected m_NoPaymentForPeriod As String
    Protected m_NoPaymentDatesFrom As String
    Protected m_NoPaymentDatesTo As String
    Protected m_PeriodOfInActivtyFrom As String
    Protected m_PeriodOfInActivtyTo As String
    ''' <summary>
    ''' Written only when it is exactly "1" to "12". A leading zero such as "03" matches no case, so
    ''' TaxMonth is left out, unlike ALTaxMonth, whose zeros are stripped first.
    ''' </summary>
    Protected m_TaxMonth As String
    ''' <summary>
    ''' Only AddPFPVal writes this value, as the Advance element. None of the GenerateDoc methods
    ''' include it.
    ''' </summary>
    Protected m_RecAmntsYTDAdvance As String
    Protected m_RecAmntsYTDSSPRecovered As String
    Protected m_RecAmntsYTDSMPRecovered As String
    ''' <summary>
    ''' From GenerateDoc2015 onward this field feeds the SPPRecovered element, and the ASPP field
    ''' likewise feeds ShPPRecovered. The older names are emitted only by AddYTDVal2014 and
    ''' AddPFPVal.
    ''' </summary>
    Protected m_RecAmntsYTDOSPPRecovered As String
    Protected m_RecAmntsYTDSAPRecovered As String
    Protected m_RecAmntsYTDASPPRecovered As String
    Protected m_RecAmntsYTDNICCompensationOnSMP As String
    Protected m_RecAmntsYTDNICCompensationOnOSPP As String
    Protected m_RecAmntsYTDNICCompensationOnSAP As String
    Protected m_RecAmntsYTDNICCompensationOnASPP As String
    Protected m_RecAmntsYTDCISDeductionsSuffered As String
    Protected m_RecAmntsYTDNICsHoliday As String

    ''' <summary>
    ''' Exposed through FinalSubmission, but EndDoc decides whether to write the FinalSubmission
    ''' block from m_BecauseSchemeCeased and m_ForYear only.
    ''' </summary>
    Protected m_FinalSubmission As Boolean
    Protected m_BecauseSchemeCeased As Boolean
    Protected m_DateSchemeCeased As String
    Protected m_ForYear As Boolean

    'Account Variables...
    Public AccHolder As String
    Public AccNo As String
    Public SortCode As String
    Public BSocRef As String

    'Apprenticeship Levy Variables...
    Public EmpAllInd As String
    Public ALLevyDueYTD As String
    Public ALAnnAllowance As String
    ''' <summary>
    ''' May carry leading zeros. AddAppLevy strips them, so "04" is written as TaxMonth 4.
    ''' </summary>
    Public ALTaxMonth As String
    ''' <summary>
    ''' The SPBP values are written only when UseTaxYearEnd is 2021 or later. The SNCP values below
    ''' need 2026 or later.
    ''' </summary>
    Public RecAmntsYTDSPBPRecovered As String
    Public RecAmntsYTDNICCompensationOnSPBP As String
    Public RecAmntsYTDSNCPRecovered As String
    Public RecAmntsYTDNICCompensationOnSNCP As String

    'De Minimis State Aid Variables...
    Public DeMinimisStateAid_Agri As String
    Public DeMinimisStateAid_FisheriesAqua As String
    Public DeMinimisStateAid_RoadTrans As String
    Public DeMinimisStateAid_Indust As String
    Public DeMinimisStateAid_NA As String
    Public DeMinimisStateAid_Aid As String

    Protected Overrides ReadOnly Property msgClass() As String
        Get
            ' The message class selects the test-in-live variant whenever m_TESTINLIVE reads as
            ' true through StringToBool.
            If StringToBool(m_TESTINLIVE) Then
                msgClass = "HMRC-PAYE-RTI-EPS-TIL"
            Else
                msgClass = "HMRC-PAYE-RTI-EPS"
            End If
        End Get
    End Property

    ''' <summary>
    ''' The summary element is looked up by XPath on every access rather than cached. StartDoc
    ''' builds it without an RTI wrapper, so the default False path is the one the generators rely
    ''' on. If the element is absent, SelectSingleNode returns Nothing.
    ''' </summary>
    Protected ReadOnly Property EPSNodes(Optional ByVal RTI As Boolean = False) As XmlNode
        Get
            If Not RTI Then
                EPSNodes = XMLDoc.SelectSingleNode("GovTalkMessage/Body/IRenvelope/EmployerPaymentSummary")
            Else
                EPSNodes = XMLDoc.SelectSingleNode("GovTalkMessage/Body/IRenvelope/RTI/EmployerPaymentSummary")
            End If
        End Get
    End Property

    Public Property FinalSubmission() As Boolean
        Get
            FinalSubmission = m_FinalSubmission
        End Get
        Set(ByVal value As Boolean)
            m_FinalSubmission = value
        End Set
    End Property

    Public Property BecauseSchemeCeased() As Boolean
        Get
            BecauseSchemeCeased = m_BecauseSchemeCeased
        End Get
        Set(ByVal value As Boolean)
            m_BecauseSchemeCeased = value
        End Set
    End Property

    Public Property DateSchemeCeased() As String
        Get
            DateSchemeCeased = m_DateSchemeCeased
        End Get
        Set(ByVal value As String)
            m_DateSchemeCeased = value
        End Set
    End Property

    Public Property ForYear() As Boolean
        Get
            ForYear = m_ForYear
        End Get
        Set(ByVal value As Boolean)
            m_ForYear = value
        End Set
    End Property

    Public Property NoPaymentForPeriod() As String
        Get
            NoPaymentForPeriod = m_NoPaymentForPeriod
        End Get
        Set(ByVal value As String)
            m_NoPaymentForPeriod = value
        End Set
    End Property

    Public Property NoPaymentDatesFrom() As String
        Get
            NoPaymentDatesFrom = m_NoPaymentDatesFrom
        End Get
        Set(ByVal value As String)
            m_NoPaymentDatesFrom = value
        End Set
    End Property

    Public Property NoPaymentDatesTo() As String
        Get
            NoPaymentDatesTo = m_NoPaymentDatesTo
        End Get
        Set(ByVal value As String)
            m_NoPaymentDatesTo = value
        End Set
    End Property

    Public Property PeriodOfInActivtyFrom() As String
        Get
            PeriodOfInActivtyFrom = m_PeriodOfInActivtyFrom
        End Get
        Set(ByVal value As String)
            m_PeriodOfInActivtyFrom = value
        End Set
    End Property

    Public Property PeriodOfInActivtyTo() As String
        Get
            PeriodOfInActivtyTo = m_PeriodOfInActivtyTo
        End Get
        Set(ByVal value As String)
            m_PeriodOfInActivtyTo = value
        End Set
    End Property

    Public Property TaxMonth() As String
        Get
            TaxMonth = m_TaxMonth
        End Get
        Set(ByVal value As String)
            m_TaxMonth = value
        End Set
    End Property

    Public Property RecAmntsYTDAdvance() As String
        Get
            RecAmntsYTDAdvance = m_RecAmntsYTDAdvance
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDAdvance = value
        End Set
    End Property

    Public Property RecAmntsYTDSSPRecovered() As String
        Get
            RecAmntsYTDSSPRecovered = m_RecAmntsYTDSSPRecovered
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDSSPRecovered = value
        End Set
    End Property

    Public Property RecAmntsYTDSMPRecovered() As String
        Get
            RecAmntsYTDSMPRecovered = m_RecAmntsYTDSMPRecovered
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDSMPRecovered = value
        End Set
    End Property

    Public Property RecAmntsYTDOSPPRecovered() As String
        Get
            RecAmntsYTDOSPPRecovered = m_RecAmntsYTDOSPPRecovered
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDOSPPRecovered = value
        End Set
    End Property

    Public Property RecAmntsYTDSAPRecovered() As String
        Get
            RecAmntsYTDSAPRecovered = m_RecAmntsYTDSAPRecovered
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDSAPRecovered = value
        End Set
    End Property

    Public Property RecAmntsYTDASPPRecovered() As String
        Get
            RecAmntsYTDASPPRecovered = m_RecAmntsYTDASPPRecovered
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDASPPRecovered = value
        End Set
    End Property

    Public Property RecAmntsYTDNICCompensationOnSMP() As String
        Get
            RecAmntsYTDNICCompensationOnSMP = m_RecAmntsYTDNICCompensationOnSMP
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDNICCompensationOnSMP = value
        End Set
    End Property

    Public Property RecAmntsYTDNICCompensationOnOSPP() As String
        Get
            RecAmntsYTDNICCompensationOnOSPP = m_RecAmntsYTDNICCompensationOnOSPP
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDNICCompensationOnOSPP = value
        End Set
    End Property

    Public Property RecAmntsYTDNICCompensationOnSAP() As String
        Get
            RecAmntsYTDNICCompensationOnSAP = m_RecAmntsYTDNICCompensationOnSAP
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDNICCompensationOnSAP = value
        End Set
    End Property

    Public Property RecAmntsYTDNICCompensationOnASPP() As String
        Get
            RecAmntsYTDNICCompensationOnASPP = m_RecAmntsYTDNICCompensationOnASPP
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDNICCompensationOnASPP = value
        End Set
    End Property

    Public Property RecAmntsYTDCISDeductionsSuffered() As String
        Get
            RecAmntsYTDCISDeductionsSuffered = m_RecAmntsYTDCISDeductionsSuffered
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDCISDeductionsSuffered = value
        End Set
    End Property

    Public Property RecAmntsYTDNICsHoliday() As String
        Get
            RecAmntsYTDNICsHoliday = m_RecAmntsYTDNICsHoliday
        End Get
        Set(ByVal value As String)
            m_RecAmntsYTDNICsHoliday = value
        End Set
    End Property

    ''' <summary>
    ''' Creates a fresh XmlDocument and blanks every field this class and its base use. Call it
    ''' before setting values, because every generator writes into XMLDoc.
    ''' </summary>
    Public Sub Init()
        XMLDoc = New XmlDocument
        m_SenderType = ""
        m_SndrName = ""
        m_SndrPassword = ""
        m_HMRCOfficeRef = ""
        m_HMRCOfficeNo = ""
        m_PayRollName = ""
        m_URI = ""
        m_PROD = ""
        m_VER = ""
        m_TS = ""
        m_TESTINLIVE = ""
        m_sndrEmail = ""
        m_TIMESTAMP = ""
        m_Namespace = ""
        m_PeriodEnd = ""
        m_ContTtl = ""
        m_ContFore1 = ""
        m_ContFore2 = ""
        m_ContSur = ""
        m_ContTelNo = ""
        m_TaxRef = ""
        m_FinalSubmission = False
        m_BecauseSchemeCeased = False
        m_DateSchemeCeased = ""
        m_ForYear = False
        ' The base class holds this alternate reference; it is reset here with the rest of the
        ' header state.
        m_ECON = "" 'Employer Contractor Alternate Reference (eg paycodes data)

        'RTI Fields...
        m_NoPaymentForPeriod = "" 'yes
        m_NoPaymentDatesFrom = "" '18456:YYYY-MM-DD
        m_NoPaymentDatesTo = "" '18456:YYYY-MM-DD
        m_TaxMonth = ""
        m_RecAmntsYTDAdvance = ""
        m_RecAmntsYTDNICsHoliday = ""
        m_PeriodOfInActivtyFrom = "" '2013-02-01
        m_PeriodOfInActivtyTo = "" '2013-02-01
        m_RecAmntsYTDSSPRecovered = "" 'pound
        m_RecAmntsYTDSMPRecovered = "" 'pound
        m_RecAmntsYTDOSPPRecovered = "" 'pound
        m_RecAmntsYTDSAPRecovered = "" 'pound
        m_RecAmntsYTDASPPRecovered = "" 'pound
        m_RecAmntsYTDNICCompensationOnSMP = "" 'pound
        m_RecAmntsYTDNICCompensationOnOSPP = "" 'pound
        m_RecAmntsYTDNICCompensationOnSAP = "" 'pound
        m_RecAmntsYTDNICCompensationOnASPP = "" 'pound
        m_RecAmntsYTDCISDeductionsSuffered = "" 'pound
        RecAmntsYTDSPBPRecovered = ""
        RecAmntsYTDNICCompensationOnSPBP = ""
        RecAmntsYTDSNCPRecovered = ""
        RecAmntsYTDNICCompensationOnSNCP = ""
        AccHolder = ""
        AccNo = ""
        SortCode = ""
        BSocRef = ""
        EmpAllInd = ""
        ALLevyDueYTD = ""
        ALAnnAllowance = ""
        ALTaxMonth = ""

        'De Minimis State Aid Variables...
        DeMinimisStateAid_Agri = ""
        DeMinimisStateAid_FisheriesAqua = ""
        DeMinimisStateAid_RoadTrans = ""
        DeMinimisStateAid_Indust = ""
        DeMinimisStateAid_NA = ""
        DeMinimisStateAid_Aid = ""
    End Sub
    ''' <summary>
    ''' Drops the document reference so that the built XML can be released.
    ''' </summary>
    Protected Sub Class_Terminate_Renamed()
        XMLDoc = Nothing
    End Sub

    ''' <summary>
    ''' Generates the IRenvelope element under the given node and puts DocumentNS on it as its
    ''' default namespace.
    ''' </summary>
    Protected Function CreateEPSIREnv(ByRef Obj As XmlNode) As XmlNode
        CreateEPSIREnv = GenNode(Obj, "IRenvelope", "")
        AddAttribute(XMLDoc, CreateEPSIREnv, "xmlns", DocumentNS)
    End Function

    ''' <summary>
    ''' The IRheader must follow AppendGovTalkDetails, because it deep-copies the Keys element from
    ''' GovTalkDetails. Without that element, SelectSingleNode returns Nothing and the clone call
    ''' fails.
    ''' </summary>
    Protected Sub CreateEPSIRHeader(ByRef Obj As XmlNode)
        Dim Node As XmlNode
        Node = GenNode(Obj, "IRheader", "")
        Node.AppendChild(XMLDoc.SelectSingleNode("GovTalkMessage/GovTalkDetails/Keys").CloneNode(True))
        AddNode(Node, "PeriodEnd", m_PeriodEnd, True)
        GenPRCont(Node, m_ContTtl, m_ContFore1, m_ContFore2, m_ContSur, m_ContTelNo)
        AddNode(Node, "DefaultCurrency", "GBP", False)
        ' An empty sender type falls back to "Employer".
        AddNode(Node, "Sender", IIf(m_SenderType <> "", m_SenderType, "Employer"), False)
        Node = Nothing
    End Sub

    Protected Function CreateEPSRet(ByRef Obj As XmlNode) As XmlNode
        CreateEPSRet = GenNode(Obj, "EmployerPaymentSummary", "")
    End Function

    ''' <summary>
    ''' The whole block depends on m_NoPaymentForPeriod reading as true. When it does, both date
    ''' elements are added with the True flag, whatever the From and To fields hold.
    ''' </summary>
    Protected Sub AddNoPymtFrPrd(ByRef Obj As XmlNode)
        Dim Node As XmlNode
        If StringToBool(m_NoPaymentForPeriod) Then
            AddNode(Obj, "NoPaymentForPeriod", "yes", False)
            Node = GenNode(Obj, "NoPaymentDates", "")
            AddNode(Node, "From", m_NoPaymentDatesFrom, True)
            AddNode(Node, "To", m_NoPaymentDatesTo, True)
            Node = Nothing
        End If
    End Sub

    Protected Sub AddPrdOfInActy(ByRef Obj As XmlNode)
        Dim Node As XmlNode
        ' Both dates must be non-empty, so a period with only a start date produces no
        ' PeriodOfInactivity element.
        If m_PeriodOfInActivtyFrom <> "" And m_PeriodOfInActivtyTo <> "" Then
            Node = GenNode(Obj, "PeriodOfInactivity", "")
            AddNode(Node, "From", m_PeriodOfInActivtyFrom, True)
            AddNode(Node, "To", m_PeriodOfInActivtyTo, True)
            Node = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Holder name, account number and sort code must all be set before the Account element
    ''' appears. The building society reference is added only when it is present.
    ''' </summary>
    Protected Sub AddAccount(ByRef Obj As XmlNode)
        Dim Node As XmlNode
        If AccHolder <> "" And AccNo <> "" And SortCode <> "" Then
            Node = GenNode(Obj, "Account", "")
            AddNodeV3(Node, "AccountHoldersName", AccHolder)
            AddNodeV3(Node, "AccountNo", AccNo)
            AddNodeV3(Node, "SortCode", SortCode)
            If BSocRef <> "" Then AddNodeV3(Node, "BuildingSocRef", BSocRef)
            Node = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The indicator is written only when EmpAllInd has text. AddYNNode then receives its
    ''' StringToBool value.
    ''' </summary>
    Protected Sub AddEmpAllceInd(ByRef Obj As XmlNode)
        If EmpAllInd <> "" Then
            AddYNNode(Obj, "EmpAllceInd", StringToBool(EmpAllInd))
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the period end falls in 2021 or later and at least one sector flag is true or
    ''' an aid amount is given. A period end that fails to parse gives year 0 and skips the block.
    ''' </summary>
    Protected Sub AddDeMinimisStateAid(obj As XmlNode)
        Const lVTYEDATE_2021 As Long = 2021L
        If UseTaxYearEnd >= lVTYEDATE_2021 AndAlso
            (StringToBool(DeMinimisStateAid_Agri) OrElse StringToBool(DeMinimisStateAid_FisheriesAqua) OrElse StringToBool(DeMinimisStateAid_RoadTrans) OrElse StringToBool(DeMinimisStateAid_Indust) OrElse StringToBool(DeMinimisStateAid_NA) OrElse DeMinimisStateAid_Aid <> "") Then
            Dim nodDeMinimisStateAid As XmlNode = GenNode(obj, "DeMinimisStateAid", "")
            ' Tracks whether a sector other than NA was flagged, because only those sectors force
            ' an Aid amount when none was entered.
            Dim blnEntered As Boolean = False
            If StringToBool(DeMinimisStateAid_Agri) Then
                AddNode(nodDeMinimisStateAid, "Agri", "yes", False)
                blnEntered = True
            End If
            If StringToBool(DeMinimisStateAid_FisheriesAqua) Then
                AddNode(nodDeMinimisStateAid, "FisheriesAqua", "yes", False)
                blnEntered = True
            End If
            If StringToBool(DeMinimisStateAid_RoadTrans) Then
                AddNode(nodDeMinimisStateAid, "RoadTrans", "yes", False)
                blnEntered = True
            End If
            If StringToBool(DeMinimisStateAid_Indust) Then
                AddNode(nodDeMinimisStateAid, "Indust", "yes", False)
                blnEntered = True
            End If
            If StringToBool(DeMinimisStateAid_NA) Then
                AddNode(nodDeMinimisStateAid, "NA", "yes", False)
            End If
            ' The Aid amount is written only for a period end in calendar year 2021 itself. For
            ' example, year 2021 with Agri "yes" and Aid "" gives Aid "0.00" with Cur="EUR". Year
            ' 2022 writes the sector flags but no Aid.
            If UseTaxYearEnd = lVTYEDATE_2021 AndAlso (DeMinimisStateAid_Aid <> "" Or blnEntered) Then
                Dim strDeMinimisStateAid_Aid As String = DeMinimisStateAid_Aid
                If strDeMinimisStateAid_Aid = "" Then strDeMinimisStateAid_Aid = "0.00"
                Dim nodAid As XmlNode = GenNodeAmt(nodDeMinimisStateAid, "Aid", strDeMinimisStateAid_Aid, "PZ", False)
                ' The currency attribute is set through the owner document of the passed node,
                ' which is XMLDoc for nodes built here.
                AddAttribute(obj.OwnerDocument, nodAid, "Cur", "EUR")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Emits RecoverableAmountsYTD with the OSPP and ASPP element names, and only when at least one
    ''' of the nine amounts listed below has text. SSP, Advance and NICsHoliday neither trigger the
    ''' block nor appear in it.
    ''' </summary>
    Protected Sub AddYTDVal2014(ByRef Obj As XmlNode)
        If m_RecAmntsYTDSMPRecovered <> "" Or m_RecAmntsYTDOSPPRecovered <> "" Or m_RecAmntsYTDSAPRecovered <> "" Or m_RecAmntsYTDASPPRecovered <> "" Or m_RecAmntsYTDNICCompensationOnSMP <> "" Or m_RecAmntsYTDNICCompensationOnOSPP <> "" Or m_RecAmntsYTDNICCompensationOnSAP <> "" Or m_RecAmntsYTDNICCompensationOnASPP <> "" Or m_RecAmntsYTDCISDeductionsSuffered <> "" Then
            Dim Node As XmlNode
            Node = GenNode(Obj, "RecoverableAmountsYTD", "")
            ' Only the exact strings "1" to "12" are written. Any other text, including "01",
            ' omits TaxMonth.
            Select Case m_TaxMonth
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12"
                    AddNode(Node, "TaxMonth", m_TaxMonth, False)
            End Select
            AddNodeAmt(Node, "SMPRecovered", m_RecAmntsYTDSMPRecovered, "PZ", False)
            AddNodeAmt(Node, "OSPPRecovered", m_RecAmntsYTDOSPPRecovered, "PZ", False)
            AddNodeAmt(Node, "SAPRecovered", m_RecAmntsYTDSAPRecovered, "PZ", False)
            AddNodeAmt(Node, "ASPPRecovered", m_RecAmntsYTDASPPRecovered, "PZ", False)
            AddNodeAmt(Node, "NICCompensationOnSMP", m_RecAmntsYTDNICCompensationOnSMP, "PZ", False)
            AddNodeAmt(Node, "NICCompensationOnOSPP", m_RecAmntsYTDNICCompensationOnOSPP, "PZ", False)
            AddNodeAmt(Node, "NICCompensationOnSAP", m_RecAmntsYTDNICCompensationOnSAP, "PZ", False)
            AddNodeAmt(Node, "NICCompensationOnASPP", m_RecAmntsYTDNICCompensationOnASPP, "PZ", False)
            AddNodeAmt(Node, "CISDeductionsSuffered", m_RecAmntsYTDCISDeductionsSuffered, "PZ", False)
            Node = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same trigger and layout as AddYTDVal2014, with SPP and ShPP element names. The SPBP amounts
    ''' can trigger the block from 2021, and the SNCP amounts from 2026. The year comes from
    ''' UseTaxYearEnd, so an unparsable period end leaves both out.
    ''' </summary>
    Protected Sub AddYTDVal2015(ByRef Obj As XmlNode)
        Const lVTYEDATE_2021 As Long = 2021L
        Dim is2021OrAbove As Boolean = UseTaxYearEnd >= lVTYEDATE_2021

        If m_RecAmntsYTDSMPRecovered <> "" Or m_RecAmntsYTDOSPPRecovered <> "" Or m_RecAmntsYTDSAPRecovered <> "" Or m_RecAmntsYTDASPPRecovered <> "" Or m_RecAmntsYTDNICCompensationOnSMP <> "" Or m_RecAmntsYTDNICCompensationOnOSPP <> "" Or m_RecAmntsYTDNICCompensationOnSAP <> "" Or m_RecAmntsYTDNICCompensationOnASPP <> "" Or m_RecAmntsYTDCISDeductionsSuffered <> "" Or (is2021OrAbove And (RecAmntsYTDSPBPRecovered <> "" Or RecAmntsYTDNICCompensationOnSPBP <> "")) Or (UseTaxYearEnd >= 2026 And (RecAmntsYTDSNCPRecovered <> "" Or RecAmntsYTDNICCompensationOnSNCP <> "")) Then
            Dim Node As XmlNode
            Node = GenNode(Obj, "RecoverableAmountsYTD", "")
            Select Case m_TaxMonth
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12"
                    AddNode(Node, "TaxMonth", m_TaxMonth, False)
            End Select
            ' The element order below follows the schema sequence. Each later payment type sits
            ' after ShPPRecovered in the recovered group and after NICCompensationOnShPP in the
            ' compensation group, so new elements must keep these slots.
            AddNodeAmt(Node, "SMPRecovered", m_RecAmntsYTDSMPRecovered, "PZ", False)
            AddNodeAmt(Node, "SPPRecovered", m_RecAmntsYTDOSPPRecovered, "PZ", False)
            AddNodeAmt(Node, "SAPRecovered", m_RecAmntsYTDSAPRecovered, "PZ", False)
            AddNodeAmt(Node, "ShPPRecovered", m_RecAmntsYTDASPPRecovered, "PZ", False)
            If Not (UseTaxYearEnd < lVTYEDATE_2021) Then AddNodeAmt(Node, "SPBPRecovered", RecAmntsYTDSPBPRecovered, "PZ", False)
            If UseTaxYearEnd >= 2026 Then AddNodeAmt(Node, "SNCPRecovered", RecAmntsYTDSNCPRecovered, "PZ", False)
            AddNodeAmt(Node, "NICCompensationOnSMP", m_RecAmntsYTDNICCompensationOnSMP, "PZ", False)
            AddNodeAmt(Node, "NICCompensationOnSPP", m_RecAmntsYTDNICCompensationOnOSPP, "PZ", False)
            AddNodeAmt(Node, "NICCompensationOnSAP", m_RecAmntsYTDNICCompensationOnSAP, "PZ", False)
            AddNodeAmt(Node, "NICCompensationOnShPP", m_RecAmntsYTDNICCompensationOnASPP, "PZ", False)
            If Not (UseTaxYearEnd < lVTYEDATE_2021) Then AddNodeAmt(Node, "NICCompensationOnSPBP", RecAmntsYTDNICCompensationOnSPBP, "PZ", False)
            If UseTaxYearEnd >= 2026 Then AddNodeAmt(Node, "NICCompensationOnSNCP", RecAmntsYTDNICCompensationOnSNCP, "PZ", False)
            AddNodeAmt(Node, "CISDeductionsSuffered", m_RecAmntsYTDCISDeductionsSuffered, "PZ", False)
            Node = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Written when either the annual allowance or the levy due has text. The levy due passes
    ''' through StripOutPence first, while the allowance is written as given.
    ''' </summary>
    Protected Sub AddAppLevy(ByRef Obj As XmlNode)
        If ALAnnAllowance <> "" Or ALLevyDueYTD <> "" Then
            Dim Node As XmlNode
            Dim tmp As String
            Node = GenNode(Obj, "ApprenticeshipLevy", "")

            AddNodeAmt(Node, "LevyDueYTD", StripOutPence(ALLevyDueYTD), "PZ", False)

            'Strip Off leading zero...
            tmp = ALTaxMonth
            ' Drops leading zeros one at a time, so "007" becomes "7". "00" becomes "", which
            ' matches no case and omits TaxMonth. "13" is omitted as well.
            Do Until tmp = "" Or Left(tmp, 1) <> "0"
                tmp = Mid(tmp, 2)
            Loop

            Select Case tmp
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12"
                    AddNode(Node, "TaxMonth", tmp, False)
            End Select
            AddNodeAmt(Node, "AnnualAllce", ALAnnAllowance, "PZ", False)
            Node = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Always creates PaymentForPeriod and passes every amount with the OSPP and ASPP names. The
    ''' SPBP pair is added only from 2021 and only when the value has text.
    ''' </summary>
    Protected Sub AddPFPVal(ByRef Obj As XmlNode)
        Dim Node As XmlNode
        Const lVTYEDATE_2021 As Long = 2021L
        Dim is2021OrAbove As Boolean = UseTaxYearEnd >= lVTYEDATE_2021

        Node = GenNode(Obj, "PaymentForPeriod", "")
        AddNodeAmt(Node, "Advance", m_RecAmntsYTDAdvance, "PZ", False)
        AddNodeAmt(Node, "SSPRecovered", m_RecAmntsYTDSSPRecovered, "PZ", False)
        AddNodeAmt(Node, "SMPRecovered", m_RecAmntsYTDSMPRecovered, "PZ", False)
        AddNodeAmt(Node, "OSPPRecovered", m_RecAmntsYTDOSPPRecovered, "PZ", False)
        AddNodeAmt(Node, "SAPRecovered", m_RecAmntsYTDSAPRecovered, "PZ", False)
        AddNodeAmt(Node, "ASPPRecovered", m_RecAmntsYTDASPPRecovered, "PZ", False)
        If is2021OrAbove AndAlso RecAmntsYTDSPBPRecovered <> "" Then AddNodeAmt(Node, "SPBPRecovered", RecAmntsYTDSPBPRecovered, "PZ", False)
        AddNodeAmt(Node, "NICCompensationOnSMP", m_RecAmntsYTDNICCompensationOnSMP, "PZ", False)
        AddNodeAmt(Node, "NICCompensationOnOSPP", m_RecAmntsYTDNICCompensationOnOSPP, "PZ", False)
        AddNodeAmt(Node, "NICCompensationOnSAP", m_RecAmntsYTDNICCompensationOnSAP, "PZ", False)
        AddNodeAmt(Node, "NICCompensationOnASPP", m_RecAmntsYTDNICCompensationOnASPP, "PZ", False)
        If is2021OrAbove AndAlso RecAmntsYTDNICCompensationOnSPBP <> "" Then AddNodeAmt(Node, "NICCompensationOnSPBP", RecAmntsYTDNICCompensationOnSPBP, "PZ", False)
        AddNodeAmt(Node, "CISDeductionsSuffered", m_RecAmntsYTDCISDeductionsSuffered, "PZ", False)
        AddNodeAmt(Node, "NICsHoliday", m_RecAmntsYTDNICsHoliday, "PZ", False)
        Node = Nothing
    End Sub

    ''' <summary>
    ''' Adds an RTI wrapper element. EPSNodes(True) looks for the summary beneath such a wrapper.
    ''' </summary>
    Public Function CreateRTIRet(ByRef Obj As XmlNode) As XmlNode
        CreateRTIRet = GenNode(Obj, "RTI", "")
    End Function

    ''' <summary>
    ''' Builds the envelope down to an empty EmployerPaymentSummary; each GenerateDoc then adds
    ''' the blocks its tax year's schema holds, in schema order, and EndDoc closes it.
    ''' </summary>
    Protected Sub StartDoc()
        ' SetDefs runs first so that the header and GovTalkDetails built next use the current
        ' defaults.
        SetDefs()
        Dim p As XmlNode = CreateRoot("GovTalkMessage", "")
        AddNode(p, "EnvelopeVersion", "2.0", False)
        AppendHeader(p)
        AppendGovTalkDetails(p)
        ' Body must exist before CreateEPSIREnv reads BodyNode. The envelope in turn must exist
        ' before the header and the summary are added under IREnvNode.
        GenNode(p, "Body", "")
        CreateEPSIREnv(BodyNode)
        CreateEPSIRHeader(IREnvNode)
        CreateEPSRet(IREnvNode)
    End Sub

    ''' <summary>
    ''' RelatedTaxYear and FinalSubmission close the summary; the IRmark goes on last.
    ''' </summary>
    Protected Sub EndDoc(ByVal MaxSL As Long)
        ' RelatedTaxYear goes on after all the optional blocks the generator appended, so it
        ' closes the summary, with FinalSubmission after it.
        AddNodeV3(EPSNodes, "RelatedTaxYear", m_RelatedTaxYear)
        ' The FinalSubmission block appears when either reason is set. DateSchemeCeased is added
        ' with the True flag in both cases, even when only ForYear is set.
        If m_BecauseSchemeCeased Or m_ForYear Then
            Dim p As XmlNode = GenNode(EPSNodes, "FinalSubmission", "")
            If m_BecauseSchemeCeased Then AddNode(p, "BecauseSchemeCeased", "yes", False)
            AddNode(p, "DateSchemeCeased", m_DateSchemeCeased, True)
            If m_ForYear Then AddNode(p, "ForYear", "yes", False)
        End If
        ' The IRmark is generated from the document as built so far, so it has to be the last
        ' change. Any node added afterwards would not be reflected in the mark.
        AddIRMark(XMLDoc, GenIRMArk, MaxSL)
    End Sub

    ''' <summary>
    ''' 2013-14: no employment allowance, COTAXRef or bank account yet.
    ''' </summary>
    Public Sub GenerateDoc2013()
        ' Uses AddEmpRefElement rather than the COTAXRef variant, and passes 0 as the MaxSL value
        ' to EndDoc.
        StartDoc()
        AddEmpRefElement(EPSNodes)
        AddNoPymtFrPrd(EPSNodes)
        AddPrdOfInActy(EPSNodes)
        AddYTDVal2014(EPSNodes)
        EndDoc(0)
    End Sub

    ''' <summary>
    ''' 2014-15: OSPP and ASPP names for the recoverable amounts.
    ''' </summary>
    Public Sub GenerateDoc2014(ByVal MaxSL As Long)
        ' Block order is fixed by the schema: references, no-payment dates, inactivity, allowance
        ' indicator, recoverable amounts, account.
        StartDoc()
        AddEmpRefElementCOTAXRef(EPSNodes)
        AddNoPymtFrPrd(EPSNodes)
        AddPrdOfInActy(EPSNodes)
        AddEmpAllceInd(EPSNodes)
        AddYTDVal2014(EPSNodes)
        AddAccount(EPSNodes)
        EndDoc(MaxSL)
    End Sub

    ''' <summary>
    ''' 2015-16 and 2016-17: SPP and ShPP names.
    ''' </summary>
    Public Sub GenerateDoc2015(ByVal MaxSL As Long)
        StartDoc()
        AddEmpRefElementCOTAXRef(EPSNodes)
        AddNoPymtFrPrd(EPSNodes)
        AddPrdOfInActy(EPSNodes)
        AddEmpAllceInd(EPSNodes)
        AddYTDVal2015(EPSNodes)
        AddAccount(EPSNodes)
        EndDoc(MaxSL)
    End Sub

    ''' <summary>
    ''' 2017-18 on: adds de minimis state aid and the apprenticeship levy; the blocks that came
    ''' later (SPBP, SNCP, the state aid) follow the period end's year.
    ''' </summary>
    Public Sub GenerateDoc2017(ByVal MaxSL As Long)
        ' De minimis state aid goes between the allowance indicator and the recoverable amounts,
        ' and the apprenticeship levy goes before the account. Both follow the schema's sequence.
        StartDoc()
        AddEmpRefElementCOTAXRef(EPSNodes)
        AddNoPymtFrPrd(EPSNodes)
        AddPrdOfInActy(EPSNodes)
        AddEmpAllceInd(EPSNodes)
        AddDeMinimisStateAid(EPSNodes)
        AddYTDVal2015(EPSNodes)
        AddAppLevy(EPSNodes)
        AddAccount(EPSNodes)
        EndDoc(MaxSL)
    End Sub

    ''' <summary>
    ''' Returns the calendar year of m_PeriodEnd as parsed by Date.TryParse under the current
    ''' culture. A period end of 2021-04-05 gives 2021, but 2020-05-05 gives 2020. An empty or
    ''' unparsable value leaves the result at 0, which turns off every year-gated block.
    ''' </summary>
    Protected ReadOnly Property UseTaxYearEnd() As Long
        Get
            Dim dt As Date
            If Date.TryParse(m_PeriodEnd, dt) Then
                UseTaxYearEnd = dt.Year
            End If
        End Get
    End Property


End Class
