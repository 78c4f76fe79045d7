' Builds a GovTalk NINO verification request as XML on the state inherited from cBase. A caller
' resets with Init, sets the sender and contact fields, and calls StartDoc or StartDoc2013 to
' build the envelope, header and empty request element. It then calls the matching AddEmploymee
' method once per employee and finishes with EndDocument, which adds the IRmark. The two layouts
' differ in where NINOverificationRequest sits. Each add method finds its parent through its own
' XPath property, so a layout and its add method must be used as a pair.
Imports System.Xml
Partial Public Class NinoVerificationMessage
    Inherits cBase
    Protected Counter As String
    Public Sub New()

        MyBase.New()

    End Sub
    Protected Overrides ReadOnly Property msgClass() As String
        Get
            ' StringToBool accepts "1", "TRUE", "YES", "T" or "Y" in any case. Empty or any other
            ' text selects the live class.
            If StringToBool(m_TESTINLIVE) Then
                Return "HMRC-PAYE-RTI-NVR-TIL"
            Else
                Return "HMRC-PAYE-RTI-NVR"
            End If
        End Get
    End Property
    Protected ReadOnly Property NVRNodes() As XmlNode
        Get
            Return XMLDoc.SelectSingleNode("GovTalkMessage/Body/IRenvelope/RTI/NINOverificationRequest")
        End Get
    End Property
    Protected ReadOnly Property NVRNodes2013() As XmlNode
        Get
            Return XMLDoc.SelectSingleNode("GovTalkMessage/Body/IRenvelope/NINOverificationRequest")
        End Get
    End Property

    ''' <summary>
    ''' Replaces the document and blanks every field. Empty values fall back to defaults later, such
    ''' as Sender "Employer" and the live message class. Set the fields after this call and before
    ''' StartDoc.
    ''' </summary>
    Public Sub Init()
        XMLDoc = New XmlDocument
        Me.m_SenderType = ""
        Me.m_SndrName = ""
        Me.m_SndrPassword = ""
        Me.m_HMRCOfficeRef = ""
        Me.m_HMRCOfficeNo = ""
        Me.m_PayRollName = ""
        Me.m_URI = ""
        Me.m_PROD = ""
        Me.m_VER = ""
        Me.m_TS = ""
        Me.m_TESTINLIVE = ""
        Me.m_sndrEmail = ""
        Me.m_TIMESTAMP = ""
        Me.m_Namespace = ""
        Me.m_PeriodEnd = ""
        Me.m_ContTtl = ""
        Me.m_ContFore1 = ""
        Me.m_ContFore2 = ""
        Me.m_ContSur = ""
        Me.m_ContTelNo = ""
        Me.m_TaxRef = ""
    End Sub
    Protected Sub Class_Terminate_Renamed()
        XMLDoc = Nothing
    End Sub
    ''' <summary>
    ''' Each step hangs its element under one created by an earlier step, so the order cannot
    ''' change. The header also clones Keys from GovTalkDetails, so AppendGovTalkDetails must come
    ''' before CreateNVRIRHeader.
    ''' </summary>
    Public Sub StartDoc()
        Dim oRoot As XmlNode
        SetDefs()
        oRoot = CreateRoot("GovTalkMessage", "")
        AddNode(oRoot, "EnvelopeVersion", "2.0", False)
        AppendHeader(oRoot)
        AppendGovTalkDetails(oRoot)
        GenNode(oRoot, "Body", "")

        CreateNVRIREnv(BodyNode)
        CreateNVRIRHeader(IREnvNode)
        CreateRTIRet(IREnvNode)
        ' In this layout the request element sits inside an RTI wrapper, which is the path
        ' NVRNodes looks up.
        CreateNVRRet(RTINode)

        AddEmpRefElement(NVRNodes)

        oRoot = Nothing
    End Sub
    ''' <summary>
    ''' Same as StartDoc except there is no RTI wrapper, so the request element sits directly under
    ''' IRenvelope, where NVRNodes2013 looks. Use AddEmploymee2013 with this layout.
    ''' </summary>
    Public Sub StartDoc2013()
        Dim oRoot As XmlNode
        SetDefs()
        oRoot = CreateRoot("GovTalkMessage", "")
        AddNode(oRoot, "EnvelopeVersion", "2.0", False)
        AppendHeader(oRoot)
        AppendGovTalkDetails(oRoot)
        GenNode(oRoot, "Body", "")
        CreateNVRIREnv(BodyNode)
        CreateNVRIRHeader(IREnvNode)
        CreateNVRRet(IREnvNode)
        AddEmpRefElement(NVRNodes2013)
        oRoot = Nothing
    End Sub
    Public Function CreateRTIRet(ByRef Obj As XmlNode) As XmlNode
        Return GenNode(Obj, "RTI", "")
    End Function
    Public Function AddEmploymee(ByRef NINO As String, ByRef Ttl As String, ByRef Fore1 As String, ByRef Fore2 As String, ByRef Initials As String, ByRef Sur As String, ByRef AL1 As String, ByRef AL2 As String, ByRef AL3 As String, ByRef AL4 As String, ByRef PC As String, ByRef FC As String, ByRef BD As String, ByRef Gndr As String, ByRef PayID As String) As Integer
        Dim Emp As XmlNode, EmpDtls As XmlNode, Gend As String

        Emp = GenNode(NVRNodes, "Employee", "")
        EmpDtls = GenNode(Emp, "EmployeeDetails", "")
        ' AddNINode pads or cuts the NINO to nine characters, so "ab123456" becomes "AB123456 ". A
        ' blank NINO adds no element.
        AddNINode(EmpDtls, "NINO", UCase(NINO))
        AddNameV2(EmpDtls, Ttl, Fore1, Fore2, Sur, Initials)
        AddAddressV2(EmpDtls, AL1, AL2, AL3, AL4, PC, FC)
        AddNode(EmpDtls, "BirthDate", BD, True)
        ' Only the first letter counts, so "female" gives "F". A blank value or any other letter
        ' adds no Gender element.
        Gend = UCase(Left(Gndr, 1))
        If Gend = "M" Or Gend = "F" Then AddNode(EmpDtls, "Gender", Gend, False)

        EmpDtls = Nothing
        Emp = Nothing

    End Function
    Public Function AddEmploymee2013(ByRef NINO As String, ByRef Ttl As String, ByRef Fore1 As String, ByRef Fore2 As String, ByRef Initials As String, ByRef Sur As String, ByRef AL1 As String, ByRef AL2 As String, ByRef AL3 As String, ByRef AL4 As String, ByRef PC As String, ByRef FC As String, ByRef BD As String, ByRef Gndr As String, ByRef PayID As String) As Integer
        Dim Emp As XmlNode, EmpDtls As XmlNode, Gend As String
        Dim Myemployment As XmlNode

        Emp = GenNode(Me.NVRNodes2013, "Employee", "")
        EmpDtls = GenNode(Emp, "EmployeeDetails", "")
        AddNINode(EmpDtls, "NINO", UCase(NINO))
        AddNameV2(EmpDtls, Ttl, Fore1, Fore2, Sur, Initials)
        AddAddressV2(EmpDtls, AL1, AL2, AL3, AL4, PC, FC)
        AddNode(EmpDtls, "BirthDate", BD, True)

        Gend = UCase(Left(Gndr, 1))
        If Gend = "M" Or Gend = "F" Then AddNode(EmpDtls, "Gender", Gend, False)

        ' Unlike AddEmploymee, this adds an Employment sibling after EmployeeDetails that carries
        ' the PayId.
        Myemployment = GenNode(Emp, "Employment", "")
        AddNodeV3(Myemployment, "PayId", PayID)

        EmpDtls = Nothing
        Emp = Nothing
        Myemployment = Nothing

    End Function
    ''' <summary>
    ''' Must run last, because the mark hashes the finished Body. MaxSL is a byte limit on the saved
    ''' document, and zero or less skips the size check.
    ''' </summary>
    Public Sub EndDocument(ByVal MaxSL As Long)
        AddIRMark(XMLDoc, GenIRMArk, MaxSL)
    End Sub
    Protected Function CreateNVRIREnv(ByRef Obj As XmlNode) As XmlNode
        Dim o As XmlNode

        o = GenNode(Obj, "IRenvelope", "")
        AddAttribute(XMLDoc, o, "xmlns", DocumentNS)

        Return o
    End Function
    ''' <summary>
    ''' Children go in the order Keys, PeriodEnd, contact, DefaultCurrency, Sender. AddIRMark later
    ''' inserts IRmark before Sender.
    ''' </summary>
    Protected Sub CreateNVRIRHeader(ByRef Obj As XmlNode)
        Dim o As XmlNode
        o = GenNode(Obj, "IRheader", "")
        o.AppendChild(XMLDoc.SelectSingleNode("GovTalkMessage/GovTalkDetails/Keys").CloneNode(True))
        AddNode(o, "PeriodEnd", m_PeriodEnd, True)
        GenPRCont(o, m_ContTtl, m_ContFore1, m_ContFore2, m_ContSur, m_ContTelNo)
        AddNode(o, "DefaultCurrency", "GBP", False)
        ' A blank sender type falls back to "Employer".
        AddNode(o, "Sender", IIf(m_SenderType <> "", m_SenderType, "Employer"), False)
        o = Nothing
    End Sub
    Protected Function CreateNVRRet(ByRef Obj As XmlNode) As XmlNode
        Return GenNode(Obj, "NINOverificationRequest", "")
    End Function

End Class
