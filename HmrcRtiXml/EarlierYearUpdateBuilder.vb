' Builds the XML for an earlier-year update return inside a GovTalk envelope, one node at a time.
' StartDoc2013 lays down the envelope, headers, body, IR envelope and the EarlierYearUpdate node.
' InitEmployee2013 then opens an Employee node, held in LastEmp, and AddEmployments2013/2014 open
' an Employment node under it, held in LastEmpt. The details, payment and NI methods append to
' whichever node those two fields hold, so the call order decides where every element lands. The
' numbered variants differ only in which elements they write, and EndDocument hands the finished
' document to mMisc.AddIRMark.
Imports System.Xml

Partial Public Class EarlierYearUpdateBuilder
    Inherits cBase
    'Compiled XMLs will be last, Emp level and Empt (Empyt /paymeny level)
    Protected LastEmp As XmlNode
    ''' <summary>
    ''' Holds the Employment node most recently opened by AddEmployments2013/2014. Every Payment and
    ''' NIlettersAndValues node is appended here, so those methods must follow an employment call
    ''' for the same employee.
    ''' </summary>
    Protected LastEmpt As XmlNode

    Protected Overrides ReadOnly Property msgClass() As String
        Get
            ' The test-in-live flag only changes the message class: when set, the "-TIL" form is
            ' returned instead of the plain one.
            If mMisc.StringToBool(m_TESTINLIVE) Then
                Return "HMRC-PAYE-RTI-EYU-TIL"
            Else
                Return "HMRC-PAYE-RTI-EYU"
            End If
        End Get
    End Property

    Protected ReadOnly Property EYUNodes2013() As XmlNode
        Get
            ' Finds the return node by its unprefixed element path. Before StartDoc2013 has built
            ' this chain, SelectSingleNode returns Nothing and every caller would receive no
            ' parent.
            Return XMLDoc.SelectSingleNode("GovTalkMessage/Body/IRenvelope/EarlierYearUpdate")
        End Get
    End Property

    ''' <summary>
    ''' Replaces the document and blanks the sender, header and employer fields, so nothing from a
    ''' previous return carries into the next one built on this instance.
    ''' </summary>
    Public Sub Init()
        XMLDoc = New XmlDocument()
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
        'Empref props
        m_PeriodEnd = ""
        m_ContTtl = ""
        m_ContFore1 = ""
        m_ContFore2 = ""
        m_ContSur = ""
        m_ContTelNo = ""
        m_TaxRef = ""
        m_ECON = ""
    End Sub

    ''' <summary>
    ''' Drops the two cursor nodes and the document together, so no stale Employee or Employment
    ''' node can be reused without a new document.
    ''' </summary>
    Protected Sub Class_Terminate_Renamed()
        LastEmp = Nothing
        LastEmpt = Nothing
        XMLDoc = Nothing
    End Sub

    Public Sub StartDoc2013()
        ' SetDefs runs before anything is created, so defaults are in place when the header and
        ' body are written.
        SetDefs()
        ''EYU 2013
        Dim Obj As XmlNode
        Obj = CreateRoot("GovTalkMessage", "")
        'env version
        AddNode(Obj, "EnvelopeVersion", "2.0", False)
        'Header
        AppendHeader(Obj)
        ' The GovTalk details must exist before CreateEYUIRHeader runs, because that helper
        ' deep-clones GovTalkMessage/GovTalkDetails/Keys out of this document. The nodes returned
        ' by the creators below are discarded; later steps reach them through BodyNode, IREnvNode
        ' and EYUNodes2013.
        AppendGovTalkDetails(Obj)
        'Body
        GenNode(Obj, "Body", "")
        'IR env
        CreateEYUIREnv(BodyNode)
        'IR header
        CreateEYUIRHeader(IREnvNode)
        'IR ret specific node
        CreateEYURet(IREnvNode)
        'EmpRef
        AddEmpRefElement2013(EYUNodes2013, True)
        'tax year
        AddNodeV3(EYUNodes2013, "RelatedTaxYear", m_RelatedTaxYear)

        Obj = Nothing
    End Sub

    'Employee
    Public Sub InitEmployee2013()
        ' Each call adds a new Employee under EarlierYearUpdate and moves LastEmp to it. Details
        ' and employments added afterwards belong to this employee until the next call.
        LastEmp = GenNode(EYUNodes2013, "Employee", "")
    End Sub

    'EmployeeDetails
    Public Sub AddFullEmploymentDetails2013(ByRef EDNINO As String, ByRef EDTtl As String, ByRef EDFore1 As String, _
            ByRef EDFore2 As String, ByRef EDInitials As String, ByRef EDSur As String, ByRef EDAddLine1 As String, _
            ByRef EDAddLine2 As String, ByRef EDAddLine3 As String, ByRef EDAddLine4 As String, _
            ByRef EDAddUKPostcode As String, ByRef EDAddForeignCountry As String, _
            ByRef EDBirthDate As String, ByRef EDGender As String, ByRef EDPassportNumber As String, _
            ByRef EDPtnrNINO As String, ByRef EDPtnrFore1 As String, ByRef EDPtnrFore2 As String, _
            ByRef EDPtnrInitials As String, ByRef EDPtnrSur As String)
        Dim DetailsNode As XmlNode
        Dim GenderCode As String

        ' Hangs under LastEmp, so InitEmployee2013 must have been called first. The NINO is
        ' upper-cased before it is written.
        DetailsNode = GenNode(LastEmp, "EmployeeDetails", "")
        'Employee Details
        AddNINode(DetailsNode, "NINO", UCase(EDNINO))
        AddNameV2(DetailsNode, EDTtl, EDFore1, EDFore2, EDSur, EDInitials)
        AddAddressV2(DetailsNode, EDAddLine1, EDAddLine2, EDAddLine3, EDAddLine4, EDAddUKPostcode, EDAddForeignCountry)
        AddNode(DetailsNode, "BirthDate", EDBirthDate, True)
        'Gender - old ones were blank ...
        GenderCode = UCase(Left(EDGender, 1))
        ' Only the first character is kept and upper-cased: "male" gives "M" and "f" gives "F". A
        ' blank value, or one starting with another letter, writes no Gender element at all.
        If GenderCode = "M" Or GenderCode = "F" Then AddNode(DetailsNode, "Gender", GenderCode, False)
        AddNode(DetailsNode, "PassportNumber", EDPassportNumber, False)
        'The EYU partner detals are a bit weird.
        If EDPtnrNINO <> "" Or EDPtnrFore1 <> "" Or EDPtnrFore2 <> "" _
                Or EDPtnrInitials <> "" Or EDPtnrSur <> "" Then
            Dim PartnerNode As XmlNode
            ' PartnerDetails is created only when at least one partner field is non-empty. There
            ' is no partner title parameter, so an empty title is passed, and the partner NINO is
            ' upper-cased even when it is blank.
            PartnerNode = GenNode(DetailsNode, "PartnerDetails", "")
            AddNINode(PartnerNode, "NINO", UCase(EDPtnrNINO))
            AddNameV2(PartnerNode, "", EDPtnrFore1, EDPtnrFore2, EDPtnrSur, EDPtnrInitials)
            PartnerNode = Nothing
        End If
        DetailsNode = Nothing
    End Sub

    Protected Function TaxYear() As Long
        '1 based not 0 based - i.e. 2016-17 not 2017
        Dim Yr As Long = 0
        Dim Posn As Integer
        Posn = InStr(m_RelatedTaxYear, "-")
        ' Takes the text after the first dash as a two-digit year. For "2016-17", InStr gives 5,
        ' Mid from position 6 yields "17", and 17 + 2000 gives 2017.
        If Posn > 0 Then
            If Long.TryParse(Mid(m_RelatedTaxYear, Posn + 1), Yr) Then
                Yr = Yr + 2000
            End If
        End If

        ' With no dash or no number, the result is the year of the most recent 5 April on or
        ' before today. In March, this year's 5 April is still ahead, so the previous year is
        ' used; from 5 April on, the current year is used.
        If Yr = 0 Then
            Dim TY As New Date(Now.Year, 4, 5)
            If TY > Now.Date Then
                TY = TY.AddYears(-1)
            End If
            Yr = TY.Year
        End If


        Return Yr
    End Function

    ''EYU/Employmentt 2014
    ''EYU/Employmentt/Paymenyt 2014
    Public Sub AddEmployments2014(ByRef StartDate As String, ByRef StartDec As String, ByRef StudentLoan As String, _
                ByRef StayOver183Days As String, ByRef StayLessThan183Days As String, ByRef InOutUK As String, ByRef EEACitizen As String, _
                ByRef EPM6 As String, ByRef OccPensionBereaved As String, ByRef OccPensionAmount As String, ByRef PayID As String, _
                ByRef LeavingDate As String, ByRef PayToNonInd As String, Optional ByVal PGL As String = "")


        Dim PostGradLoan As String = ""
        ' The postgraduate loan flag is passed on only when the related tax year resolves to 2020
        ' or later. "2019-20" gives 2020 and keeps it; "2018-19" gives 2019 and drops it, so
        ' AddEYUEmpStart writes no PostgradLoan element.
        If TaxYear() >= 2020 Then PostGradLoan = PGL

        'new employment
        LastEmpt = GenNode(LastEmp, "Employment", "")
        'start
        AddEYUEmpStart(LastEmpt, StartDate, StartDec, StudentLoan, PostGradLoan)
        'seconded
        AddSeconded2013(LastEmpt, StayOver183Days, StayLessThan183Days, InOutUK, EEACitizen, EPM6)

        ' AddEYUEmpStart always creates a fresh Starter, while AddSeconded2013 and AddPension
        ' reuse an existing Starter or create one. That is why the start step must come first: run
        ' later, it would add a second Starter beside theirs.
        AddPension(LastEmpt, "OccPension", OccPensionBereaved, OccPensionAmount)
        AddPayID(LastEmpt, PayID)
        ' The text flag is turned into a Boolean before AddYNode writes it.
        AddYNode(LastEmpt, "PaymentToANonIndividual", mMisc.StringToBool(PayToNonInd))
        AddNode(LastEmpt, "LeavingDate", LeavingDate, True)

    End Sub

    ''EYU/Employmentt 2013
    ''EYU/Employmentt/Paymenyt 2013
    Public Sub AddEmployments2013(ByRef StartDate As String, ByRef StartDec As String, ByRef StudentLoan As String, _
                ByRef StayOver183Days As String, ByRef StayLessThan183Days As String, ByRef InOutUK As String, ByRef EEACitizen As String, _
                ByRef EPM6 As String, ByRef OccPensionBereaved As String, ByRef OccPensionAmount As String, ByRef PayID As String, _
                ByRef LeavingDate As String)
        'new employment
        LastEmpt = GenNode(LastEmp, "Employment", "")
        'start
        AddEYUEmpStart(LastEmpt, StartDate, StartDec, StudentLoan)
        'seconded
        AddSeconded2013(LastEmpt, StayOver183Days, StayLessThan183Days, InOutUK, EEACitizen, EPM6)

        ' Same sequence as AddEmployments2014, without the postgraduate loan flag or
        ' PaymentToANonIndividual.
        AddPension(LastEmpt, "OccPension", OccPensionBereaved, OccPensionAmount)
        AddPayID(LastEmpt, PayID)
        AddNode(LastEmpt, "LeavingDate", LeavingDate, True)
    End Sub

    Public Sub AddEmploymentPayt2013(ByRef TaxCode As String, ByRef TaxCodeSVR As String, ByRef TaxCodeBasisNonCumulative As String, _
            ByRef TaxablePay As String, ByRef StudentLoanRecovered As String, ByRef Tax As String, _
            ByRef SSP As String, ByRef SMP As String, ByRef OSPP As String, ByRef SAP As String, ByRef ASPP As String)
        'payment
        Dim Obj As XmlNode
        ' Every call adds another Payment under the current Employment. The elements appear in the
        ' order these calls run.
        Obj = GenNode(LastEmpt, "Payment", "")
        AddTaxCodeElem(Obj, "TaxCode", TaxCode, mMisc.StringToBool(TaxCodeBasisNonCumulative), TaxCodeSVR)
        AddNodeAmt(Obj, "TaxablePay", TaxablePay, "A", False)
        AddNodeAmt(Obj, "StudentLoanRecovered", StudentLoanRecovered, "NZ", True)
        AddNodeAmt(Obj, "Tax", Tax, "A", False)
        AddNodeAmt(Obj, "SSP", SSP, "NZ", False)
        AddNodeAmt(Obj, "SMP", SMP, "NZ", False)
        AddNodeAmt(Obj, "OSPP", OSPP, "NZ", False)
        AddNodeAmt(Obj, "SAP", SAP, "NZ", False)
        AddNodeAmt(Obj, "ASPP", ASPP, "NZ", False)
        Obj = Nothing
    End Sub

    Public Sub AddEmploymentPayt2014(ByRef TaxCode As String, ByRef TaxCodeSVR As String, ByRef TaxCodeBasisNonCumulative As String, _
            ByRef TaxablePay As String, ByRef StudentLoanRecovered As String, ByRef Tax As String, _
            ByRef SSP As String, ByRef SMP As String, ByRef OSPP As String, ByRef SAP As String, ByRef ASPP As String, _
            ByRef BenefitsTaxedViaPayroll As String, ByRef EmpeePenContribnsPaid As String, _
            ByRef EmpeePenContribnsNotPaid As String, _
            ByRef TCP1 As String, ByRef TCP1T As String, ByRef TCP2 As String, ByRef TCP2T As String, _
            ByRef TCP3 As String, ByRef TCP3T As String)
        'payment
        Dim Obj As XmlNode
        ' Extends the 2013 payment with benefits and pension contribution amounts. It also adds up
        ' to three AddTCPNode entries, each built from a value and its paired type argument.
        Obj = GenNode(LastEmpt, "Payment", "")
        AddTaxCodeElem(Obj, "TaxCode", TaxCode, mMisc.StringToBool(TaxCodeBasisNonCumulative), TaxCodeSVR)
        AddNodeAmt(Obj, "TaxablePay", TaxablePay, "A", False)
        AddNodeAmt(Obj, "BenefitsTaxedViaPayroll", BenefitsTaxedViaPayroll, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsPaid", EmpeePenContribnsPaid, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsNotPaid", EmpeePenContribnsNotPaid, "NZ", False)
        AddNodeAmt(Obj, "StudentLoanRecovered", StudentLoanRecovered, "NZ", True)
        AddNodeAmt(Obj, "Tax", Tax, "A", False)
        AddNodeAmt(Obj, "SSP", SSP, "NZ", False)
        AddNodeAmt(Obj, "SMP", SMP, "NZ", False)
        AddNodeAmt(Obj, "OSPP", OSPP, "NZ", False)
        AddNodeAmt(Obj, "SAP", SAP, "NZ", False)
        AddNodeAmt(Obj, "ASPP", ASPP, "NZ", False)
        AddTCPNode(Obj, TCP1, TCP1T)
        AddTCPNode(Obj, TCP2, TCP2T)
        AddTCPNode(Obj, TCP3, TCP3T)
        Obj = Nothing
    End Sub
    Public Sub AddEmploymentPayt2015(ByRef TaxCode As String, ByRef TaxCodeSVR As String, ByRef TaxCodeBasisNonCumulative As String, _
            ByRef TaxablePay As String, ByRef StudentLoanRecovered As String, ByRef Tax As String, _
            ByRef SMP As String, ByRef OSPP As String, ByRef SAP As String, ByRef ASPP As String, _
            ByRef BenefitsTaxedViaPayroll As String, ByRef EmpeePenContribnsPaid As String, _
            ByRef EmpeePenContribnsNotPaid As String, _
            ByRef TCP1 As String, ByRef TCP1T As String, ByRef TCP2 As String, ByRef TCP2T As String, _
            ByRef TCP3 As String, ByRef TCP3T As String)
        'payment
        Dim Obj As XmlNode
        ' Same as the 2014 payment except that SSP is no longer written.
        Obj = GenNode(LastEmpt, "Payment", "")
        AddTaxCodeElem(Obj, "TaxCode", TaxCode, mMisc.StringToBool(TaxCodeBasisNonCumulative), TaxCodeSVR)
        AddNodeAmt(Obj, "TaxablePay", TaxablePay, "A", False)
        AddNodeAmt(Obj, "BenefitsTaxedViaPayroll", BenefitsTaxedViaPayroll, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsPaid", EmpeePenContribnsPaid, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsNotPaid", EmpeePenContribnsNotPaid, "NZ", False)
        AddNodeAmt(Obj, "StudentLoanRecovered", StudentLoanRecovered, "NZ", True)
        AddNodeAmt(Obj, "Tax", Tax, "A", False)
        AddNodeAmt(Obj, "SMP", SMP, "NZ", False)
        AddNodeAmt(Obj, "OSPP", OSPP, "NZ", False)
        AddNodeAmt(Obj, "SAP", SAP, "NZ", False)
        AddNodeAmt(Obj, "ASPP", ASPP, "NZ", False)
        AddTCPNode(Obj, TCP1, TCP1T)
        AddTCPNode(Obj, TCP2, TCP2T)
        AddTCPNode(Obj, TCP3, TCP3T)
        Obj = Nothing
    End Sub
    Public Sub AddEmploymentPayt2016(ByRef TaxCode As String, ByRef TaxCodeSVR As String, ByRef TaxCodeBasisNonCumulative As String, _
            ByRef TaxablePay As String, ByRef StudentLoanRecovered As String, ByRef Tax As String, _
            ByRef SMP As String, ByRef OSPP As String, ByRef SPP As String, ByRef SAP As String, ByRef ASPP As String, ByRef ShPP As String, _
            ByRef BenefitsTaxedViaPayroll As String, ByRef EmpeePenContribnsPaid As String, _
            ByRef EmpeePenContribnsNotPaid As String, _
            ByRef TCP1 As String, ByRef TCP1T As String, ByRef TCP2 As String, ByRef TCP2T As String, _
            ByRef TCP3 As String, ByRef TCP3T As String, ByRef FPAR As Boolean)
        'payment
        Dim Obj As XmlNode
        Obj = GenNode(LastEmpt, "Payment", "")
        AddTaxCodeElem(Obj, "TaxCode", TaxCode, mMisc.StringToBool(TaxCodeBasisNonCumulative), TaxCodeSVR)
        AddNodeAmt(Obj, "TaxablePay", TaxablePay, "A", False)
        AddNodeAmt(Obj, "BenefitsTaxedViaPayroll", BenefitsTaxedViaPayroll, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsPaid", EmpeePenContribnsPaid, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsNotPaid", EmpeePenContribnsNotPaid, "NZ", False)
        AddNodeAmt(Obj, "StudentLoanRecovered", StudentLoanRecovered, "NZ", True)
        AddNodeAmt(Obj, "Tax", Tax, "A", False)
        AddNodeAmt(Obj, "SMP", SMP, "NZ", False)
        ' The SPP element is built from both the OSPP and SPP values through AddNodeSAmt, and ShPP
        ' from ASPP and ShPP. No separate OSPP or ASPP element is written.
        AddNodeSAmt(Obj, "SPP", OSPP, SPP, "NZ", False)
        AddNodeAmt(Obj, "SAP", SAP, "NZ", False)
        AddNodeSAmt(Obj, "ShPP", ASPP, ShPP, "NZ", False)
        AddTCPNode(Obj, TCP1, TCP1T)
        AddTCPNode(Obj, TCP2, TCP2T)
        AddTCPNode(Obj, TCP3, TCP3T)
        ' Here the flexible-access flag is a plain "yes" element directly under Payment, and it is
        ' omitted when false.
        If FPAR Then AddNode(Obj, "FlexiblyAccessingPensionRights", "yes", False)
        Obj = Nothing
    End Sub
    Public Sub AddEmploymentPayt2017(ByRef TaxCode As String, ByRef TaxCodeSVR As String, ByRef TaxRegime As String, ByRef TaxCodeBasisNonCumulative As String, _
            ByRef TaxablePay As String, ByRef StudentLoanRecovered As String, ByRef Tax As String, _
            ByRef SMP As String, ByRef OSPP As String, ByRef SPP As String, ByRef SAP As String, ByRef ASPP As String, ByRef ShPP As String, _
            ByRef BenefitsTaxedViaPayroll As String, ByRef EmpeePenContribnsPaid As String, _
            ByRef EmpeePenContribnsNotPaid As String, _
            ByRef TCP1 As String, ByRef TCP1T As String, ByRef TCP2 As String, ByRef TCP2T As String, _
            ByRef TCP3 As String, ByRef TCP3T As String, ByRef FPAR As Boolean, ByRef PDB As Boolean, _
            ByRef FDTxAmt As String, ByRef FDNnTxAmt As String)
        'payment
        Dim Obj As XmlNode
        Obj = GenNode(LastEmpt, "Payment", "")
        ' Uses AddTaxCodeElemTR so the tax regime travels with the tax code. The flexible-access
        ' flag moves into AddFPNode's FlexibleDrawdown group, with the serious ill-health flag
        ' fixed at False.
        AddTaxCodeElemTR(Obj, "TaxCode", TaxCode, mMisc.StringToBool(TaxCodeBasisNonCumulative), TaxRegime, TaxCodeSVR)
        AddNodeAmt(Obj, "TaxablePay", TaxablePay, "A", False)
        AddNodeAmt(Obj, "BenefitsTaxedViaPayroll", BenefitsTaxedViaPayroll, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsPaid", EmpeePenContribnsPaid, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsNotPaid", EmpeePenContribnsNotPaid, "NZ", False)
        AddNodeAmt(Obj, "StudentLoanRecovered", StudentLoanRecovered, "NZ", True)
        AddNodeAmt(Obj, "Tax", Tax, "A", False)
        AddNodeAmt(Obj, "SMP", SMP, "NZ", False)
        AddNodeSAmt(Obj, "SPP", OSPP, SPP, "NZ", False)
        AddNodeAmt(Obj, "SAP", SAP, "NZ", False)
        AddNodeSAmt(Obj, "ShPP", ASPP, ShPP, "NZ", False)
        AddTCPNode(Obj, TCP1, TCP1T)
        AddTCPNode(Obj, TCP2, TCP2T)
        AddTCPNode(Obj, TCP3, TCP3T)
        AddFPNode(Obj, FPAR, PDB, FDTxAmt, FDNnTxAmt, False)
        Obj = Nothing
    End Sub

    'this is either 3 or 4 params different
    Public Sub AddEmploymentPayt2018(ByVal UseTaxYr As Long, ByRef TaxCode As String, ByRef TaxCodeSVR As String, ByRef TaxRegime As String, ByRef TaxCodeBasisNonCumulative As String, _
            ByRef TaxablePay As String, ByRef StudentLoanRecovered As String, ByRef Tax As String, _
            ByRef SMP As String, ByRef OSPP As String, ByRef SPP As String, ByRef SAP As String, ByRef ASPP As String, ByRef ShPP As String, _
            ByRef BenefitsTaxedViaPayroll As String, ByRef EmpeePenContribnsPaid As String, _
            ByRef EmpeePenContribnsNotPaid As String, _
            ByRef TCP1 As String, ByRef TCP1T As String, ByRef TCP2 As String, ByRef TCP2T As String, _
            ByRef TCP3 As String, ByRef TCP3T As String, ByRef FPAR As Boolean, ByRef PDB As Boolean, _
            ByRef FDTxAmt As String, ByRef FDNnTxAmt As String, _
            ByVal SerILLHlthLS As Boolean, ByVal DRInc As String, Optional ByVal PGL As String = "")


        ' The year comes from the caller's UseTaxYr, not from TaxYear(). With UseTaxYr at 2019,
        ' any PGL value is discarded; at 2020, it is kept.
        Dim PostGradLoan As String = ""
        If UseTaxYr >= 2020 Then PostGradLoan = PGL

        'payment
        Dim Obj As XmlNode
        Obj = GenNode(LastEmpt, "Payment", "")


        AddTaxCodeElemTR(Obj, "TaxCode", TaxCode, mMisc.StringToBool(TaxCodeBasisNonCumulative), TaxRegime, TaxCodeSVR)
        AddNodeAmt(Obj, "TaxablePay", TaxablePay, "A", False)
        AddNodeAmt(Obj, "BenefitsTaxedViaPayroll", BenefitsTaxedViaPayroll, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsPaid", EmpeePenContribnsPaid, "NZ", False)
        AddNodeAmt(Obj, "EmpeePenContribnsNotPaid", EmpeePenContribnsNotPaid, "NZ", False)
        AddNodeAmt(Obj, "StudentLoanRecovered", StudentLoanRecovered, "NZ", True)
        ' PostgradLoanRecovered appears only when the gate above kept a non-empty value, and it
        ' sits directly after StudentLoanRecovered.
        If PostGradLoan <> "" Then AddNodeAmt(Obj, "PostgradLoanRecovered", PostGradLoan, "NZ", True)

        AddNodeAmt(Obj, "Tax", Tax, "A", False)
        AddNodeAmt(Obj, "SMP", SMP, "NZ", False)
        AddNodeSAmt(Obj, "SPP", OSPP, SPP, "NZ", False)
        AddNodeAmt(Obj, "SAP", SAP, "NZ", False)
        AddNodeSAmt(Obj, "ShPP", ASPP, ShPP, "NZ", False)
        AddTCPNode(Obj, TCP1, TCP1T)
        AddTCPNode(Obj, TCP2, TCP2T)
        AddTCPNode(Obj, TCP3, TCP3T)
        ' Unlike 2017, the serious ill-health flag is passed through, so it alone can cause a
        ' FlexibleDrawdown group to be written.
        AddFPNode(Obj, FPAR, PDB, FDTxAmt, FDNnTxAmt, SerILLHlthLS)

        ' DRincome is written only for years 2019 and later, and only when a value was given. It
        ' comes after the flexible drawdown data.
        If UseTaxYr >= 2019 Then
            If DRInc <> "" Then AddNodeAmt(Obj, "DRincome", DRInc, "A", False)
        End If


        Obj = Nothing
    End Sub

    'EYU/Employmentt/Paymenyt/NIlettersAndValues
    Public Sub AddEmptNIRec2013(ByRef NIletter As String, ByRef AtLEL As String, ByRef LELtoPT As String, ByRef PTtoUAP As String, _
            ByRef UAPtoUEL As String, ByRef TotalEmpNIC As String, ByRef EmpeeContribns As String, ByRef NICRefund As String)

        ' If every input is empty, no NIlettersAndValues node is created. A single non-empty field
        ' is enough to create the node.
        If NIletter <> "" Or AtLEL <> "" Or LELtoPT <> "" Or PTtoUAP <> "" Or UAPtoUEL <> "" Or _
                TotalEmpNIC <> "" Or EmpeeContribns <> "" Or NICRefund <> "" Then
            Dim Obj As XmlNode
            Obj = GenNode(LastEmpt, "NIlettersAndValues", "")
            ' Only the first character of the NI letter is written, upper-cased, so "a" and "A1"
            ' both give "A".
            AddNode(Obj, "NIletter", UCase(Left(NIletter, 1)), False)
            AddNodeAmt2(Obj, "AtLEL", AtLEL, "A", True)
            AddNodeAmt2(Obj, "LELtoPT", LELtoPT, "A", False)
            AddNodeAmt2(Obj, "PTtoUAP", PTtoUAP, "A", False)
            AddNodeAmt2(Obj, "UAPtoUEL", UAPtoUEL, "A", False)
            AddNodeAmt2(Obj, "TotalEmpNIC", TotalEmpNIC, "A", False)
            AddNodeAmt2(Obj, "EmpeeContribns", EmpeeContribns, "A", False)
            ' NICRefund is written only when supplied; its text is turned into a Boolean for
            ' AddYNNode.
            If NICRefund <> "" Then AddYNNode(Obj, "NICRefund", mMisc.StringToBool(NICRefund))
            Obj = Nothing
        End If
    End Sub
    'EYU/Employmentt/Paymenyt/NIlettersAndValues
    Public Sub AddEmptNIRec2014(ByRef NIletter As String, ByRef AtLEL As String, ByRef LELtoPT As String, ByRef PTtoUAP As String, _
            ByRef UAPtoUEL As String, ByRef TotalEmpNIC As String, ByRef EmpeeContribns As String, ByRef NICRefund As String, _
            ByRef SCON As String, ByRef GrossEarningsForNICs As String)

        ' Adds SCON and GrossEarningsForNICs to the 2013 layout, and either one alone is enough to
        ' create the node.
        If NIletter <> "" Or AtLEL <> "" Or LELtoPT <> "" Or PTtoUAP <> "" Or UAPtoUEL <> "" Or _
                TotalEmpNIC <> "" Or EmpeeContribns <> "" Or NICRefund <> "" Or GrossEarningsForNICs <> "" Or SCON <> "" Then
            Dim Obj As XmlNode
            Obj = GenNode(LastEmpt, "NIlettersAndValues", "")
            AddNode(Obj, "NIletter", UCase(Left(NIletter, 1)), False)
            AddNode(Obj, "SCON", SCON, False)
            AddNodeAmt2(Obj, "GrossEarningsForNICs", GrossEarningsForNICs, "A", False)
            AddNodeAmt2(Obj, "AtLEL", AtLEL, "A", True)
            AddNodeAmt2(Obj, "LELtoPT", LELtoPT, "A", False)
            AddNodeAmt2(Obj, "PTtoUAP", PTtoUAP, "A", False)
            AddNodeAmt2(Obj, "UAPtoUEL", UAPtoUEL, "A", False)
            AddNodeAmt2(Obj, "TotalEmpNIC", TotalEmpNIC, "A", False)
            AddNodeAmt2(Obj, "EmpeeContribns", EmpeeContribns, "A", False)
            If NICRefund <> "" Then AddYNNode(Obj, "NICRefund", mMisc.StringToBool(NICRefund))
            Obj = Nothing
        End If
    End Sub
    'EYU/Employmentt/Paymenyt/NIlettersAndValues
    Public Sub AddEmptNIRec2017(ByRef NIletter As String, ByRef AtLEL As String, ByRef LELtoPT As String, ByRef PTtoUEL As String, _
            ByRef TotalEmpNIC As String, ByRef EmpeeContribns As String, ByRef NICRefund As String, ByRef GrossEarningsForNICs As String)

        ' Replaces the PTtoUAP and UAPtoUEL bands with a single PTtoUEL band and writes no SCON.
        If NIletter <> "" Or AtLEL <> "" Or LELtoPT <> "" Or PTtoUEL <> "" Or _
                TotalEmpNIC <> "" Or EmpeeContribns <> "" Or NICRefund <> "" Or GrossEarningsForNICs <> "" Then
            Dim Obj As XmlNode
            Obj = GenNode(LastEmpt, "NIlettersAndValues", "")
            AddNode(Obj, "NIletter", UCase(Left(NIletter, 1)), False)
            AddNodeAmt2(Obj, "GrossEarningsForNICs", GrossEarningsForNICs, "A", False)
            AddNodeAmt2(Obj, "AtLEL", AtLEL, "A", True)
            AddNodeAmt2(Obj, "LELtoPT", LELtoPT, "A", False)
            AddNodeAmt2(Obj, "PTtoUEL", PTtoUEL, "A", False)
            AddNodeAmt2(Obj, "TotalEmpNIC", TotalEmpNIC, "A", False)
            AddNodeAmt2(Obj, "EmpeeContribns", EmpeeContribns, "A", False)
            If NICRefund <> "" Then AddYNNode(Obj, "NICRefund", mMisc.StringToBool(NICRefund))
            Obj = Nothing
        End If
    End Sub

    Public Sub EndDocument(ByVal MaxSL As Long)
        ' Hands the whole document, GenIRMArk and MaxSL to mMisc.AddIRMark. It works on XMLDoc as
        ' it stands at that moment, so it belongs after every other node has been added.
        mMisc.AddIRMark(XMLDoc, GenIRMArk, MaxSL)
    End Sub

    ''Helpers
    Protected Function CreateEYUIREnv(ByRef Obj As XmlNode) As XmlNode
        Dim NewObj As XmlNode
        NewObj = GenNode(Obj, "IRenvelope", "")
        ' The envelope gets DocumentNS as an xmlns attribute. The node is returned, but
        ' StartDoc2013 reaches it again through IREnvNode.
        mMisc.AddAttribute(XMLDoc, NewObj, "xmlns", DocumentNS)
        Return NewObj
    End Function
    Protected Sub CreateEYUIRHeader(ByRef Obj As XmlNode)
        Dim NewObj As XmlNode
        NewObj = GenNode(Obj, "IRheader", "")
        ' Deep-clones the Keys subtree from GovTalkDetails so the IR header carries its own copy.
        ' If the GovTalk details were not appended first, SelectSingleNode returns Nothing and
        ' CloneNode throws a NullReferenceException.
        NewObj.AppendChild(XMLDoc.SelectSingleNode("GovTalkMessage/GovTalkDetails/Keys").CloneNode(True))
        'empref
        AddNode(NewObj, "PeriodEnd", m_PeriodEnd, True)
        GenPRCont(NewObj, m_ContTtl, m_ContFore1, m_ContFore2, m_ContSur, m_ContTelNo)
        AddNode(NewObj, "DefaultCurrency", "GBP", False)
        ' IIf returns Object, hence the CStr. An empty sender type falls back to "Employer".
        AddNode(NewObj, "Sender", CStr(IIf(m_SenderType <> "", m_SenderType, "Employer")), False)
        NewObj = Nothing
    End Sub
    Protected Function CreateEYURet(ByRef Obj As XmlNode) As XmlNode
        ' Only creates the return node; StartDoc2013 reaches it afterwards through EYUNodes2013.
        Return GenNode(Obj, "EarlierYearUpdate", "")
    End Function

    ''Specific for EYU 2013/2014
    ''No TaxRefs
    Protected Sub AddSeconded2013(ByRef Obj As XmlNode, ByRef O6M As String, ByRef LT6M As String, ByRef IOUK As String, ByRef EEACC As String, ByRef EPM6 As String)
        Dim ObjSec As XmlNode = Nothing
        Dim ObjStr As XmlNode = Nothing
        ' Nothing is written unless at least one of the five flags is true. When something is
        ' written, it goes under the employment's existing Starter, or under a new one if none
        ' exists.
        If StringToBool(O6M) Or StringToBool(LT6M) Or StringToBool(IOUK) Or StringToBool(EEACC) Or _
                    StringToBool(EPM6) Then
            ObjStr = Obj.SelectSingleNode("Starter")
            If ObjStr Is Nothing Then ObjStr = GenNode(Obj, "Starter", "")
            ' The three stay flags are exclusive through ElseIf, in this priority: 183 days or
            ' more, then less than 183 days, then in/out of the UK. With O6M and IOUK both "yes",
            ' only Stay183DaysOrMore is written.
            If StringToBool(O6M) Then
                ObjSec = GenNode(ObjStr, "Seconded", "")
                AddNode(ObjSec, "Stay183DaysOrMore", "yes", False)
            ElseIf StringToBool(LT6M) Then
                ObjSec = GenNode(ObjStr, "Seconded", "")
                AddNode(ObjSec, "StayLessThan183Days", "yes", False)
            ElseIf StringToBool(IOUK) Then
                ObjSec = GenNode(ObjStr, "Seconded", "")
                AddNode(ObjSec, "InOutUK", "yes", False)
            End If
            ' EEACitizen and EPM6 are added independently. Either one creates the Seconded node if
            ' no stay flag already did.
            If StringToBool(EEACC) Then
                If ObjSec Is Nothing Then ObjSec = GenNode(ObjStr, "Seconded", "")
                AddNode(ObjSec, "EEACitizen", "yes", False)
            End If
            If StringToBool(EPM6) Then
                If ObjSec Is Nothing Then ObjSec = GenNode(ObjStr, "Seconded", "")
                AddNode(ObjSec, "EPM6", "yes", False)
            End If
        End If
        ObjStr = Nothing : ObjSec = Nothing
    End Sub

    Protected Sub AddPension(ByRef Obj As XmlNode, ByRef Typ As String, ByRef B As String, ByRef Amt As String)
        Dim ObjPen As XmlNode
        Dim ObjStr As XmlNode
        If B <> "" Or Amt <> "" Then
            ' Commas are stripped before Val. "1,250.00" becomes 1250 and passes, but a zero,
            ' blank or non-numeric amount writes nothing, even when the bereaved flag is set.
            If Val(Replace(Amt, ",", "")) > 0 Then
                ObjStr = Obj.SelectSingleNode("Starter")
                If ObjStr Is Nothing Then ObjStr = GenNode(Obj, "Starter", "")
                ObjPen = GenNode(ObjStr, Typ, "")
                If StringToBool(B) Then
                    AddNode(ObjPen, "Bereaved", "yes", False)
                End If
                ' The amount is written with commas removed, using the same cleaned text that
                ' passed the check above.
                AddNodeAmt(ObjPen, "Amount", Replace(Amt, ",", ""), "P", False)
                ObjStr = Nothing : ObjPen = Nothing
            End If
        End If
    End Sub
    Protected Sub AddPayID(ByRef Obj As XmlNode, ByRef ID As String)
        AddNode(Obj, "PayId", ID, False)
    End Sub

    Protected Sub AddEYUEmpStart(ByRef Obj As XmlNode, ByRef StDt As String, ByRef StDec As String, ByRef SL As String, Optional ByVal PGL As String = "")
        ' A Starter is created for a start date, a start declaration, or either loan flag. PGL
        ' defaults to empty for callers that omit it, such as AddEmployments2013.
        If StDt <> "" Or StDec <> "" Or StringToBool(SL) Or StringToBool(PGL) Then
            Dim ObjSt As XmlNode
            ' A new Starter is created without checking for an existing one. This relies on being
            ' the first writer of Starter for this Employment.
            ObjSt = GenNode(Obj, "Starter", "")
            AddNode(ObjSt, "StartDate", StDt, True)
            AddNode(ObjSt, "StartDec", StDec, False)
            If StringToBool(SL) Then AddNode(ObjSt, "StudentLoan", "yes", False)
            If StringToBool(PGL) Then AddNode(ObjSt, "PostgradLoan", "yes", False)
            ObjSt = Nothing
        End If
    End Sub

    Protected Sub AddFPNode(ByRef Obj As XmlNode, ByRef FPAR As Boolean, ByRef PDB As Boolean, _
                            ByRef FDTP As String, ByRef FDNTP As String, ByRef SerIllHlthLS As Boolean)
        Dim ObjFlex As XmlNode
        ' WillAddAmtNode is given the same arguments as the AddNodeAmt calls below. This keeps the
        ' decision to create FlexibleDrawdown consistent with whether the amounts will actually be
        ' written.
        If SerIllHlthLS Or FPAR Or PDB Or WillAddAmtNode(FDTP, "A", False) Or WillAddAmtNode(FDNTP, "A", False) Then
            'flexible drawdown
            ObjFlex = GenNode(Obj, "FlexibleDrawdown", "")
            If FPAR Then AddNode(ObjFlex, "FlexiblyAccessingPensionRights", "yes", False)
            If PDB Then AddNode(ObjFlex, "PensionDeathBenefit", "yes", False)
            If SerIllHlthLS Then AddNode(ObjFlex, "SeriousIllHealthLumpSum", "yes", False)
            AddNodeAmt(ObjFlex, "TaxablePayment", FDTP, "A", False)
            AddNodeAmt(ObjFlex, "NontaxablePayment", FDNTP, "A", False)
            ObjFlex = Nothing
        End If
    End Sub


End Class
