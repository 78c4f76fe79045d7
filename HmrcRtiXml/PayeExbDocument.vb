''' <summary>
''' Builds an IR-PAYE-EXB GovTalk message as an XML document. StartDoc2013 creates the
''' GovTalkMessage root with envelope version, header and GovTalk details, then adds a Body holding
''' an IRenvelope. That envelope's IRheader copies the GovTalk Keys and adds period end, contact,
''' currency and sender, and the caller's body follows it. An IR mark is added last.
''' </summary>
Public Class PayeExbDocument
	Inherits cBase
	Protected LastEmp As Xml.XmlNode
	Protected LastEmpt As Xml.XmlNode
	
	Protected Overrides ReadOnly Property msgClass() As String
		Get
			Return "IR-PAYE-EXB"
		End Get
	End Property
	
	Public Sub Init()
		XMLDoc = New Xml.XmlDocument()
		m_SenderType = ""
		m_SndrName = ""
		m_SndrPassword = ""
		m_HMRCOfficeRef =  ""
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
		m_TaxRef =  ""
		m_ECON = ""
	End Sub
	
	Protected Sub Class_Terminate_Renamed()
		LastEmp = Nothing
		LastEmpt = Nothing
		XMLDoc = Nothing
	End Sub
	
	Public Sub StartDoc2013(Body As Xml.XmlNode)
		Dim A, C As Xml.XmlNode
		Dim N1, N2, V As String
		Dim t1 As Boolean
		SetDefs
		
		N1 = "GovTalkMessage"
		N2 = ""
		A = CreateRoot(N1, N2)
		
		N2 = "EnvelopeVersion"
		V = "2.0"
		t1 = False
		AddNode(A, N2, V, t1)
		
		AppendHeader(A)
		AppendGovTalkDetails(A)
		
		
		' Add the body part of the root node
		N1 = "Body"
		N2 = ""
		
		GenNode(A, N1, N2)
		
		CreateEXBIREnv(BodyNode)
		
		CreateEXBIRHeader(IREnvNode)
		
		' ImportNode copies the caller's node, which may belong to another document, so it can be
		' appended here.
		C = XMLDoc.ImportNode(Body, True)
		IREnvNode.AppendChild(C)
		
		A = Nothing
		' Runs only after the whole document, body included, has been assembled.
		AddIRMark(XMLDoc, GenIRMArk, 0)
	End Sub
	
	Protected Function CreateEXBIREnv(ByRef Obj As Xml.XmlNode) As Xml.XmlNode
		Dim A As Xml.XmlNode
		Dim N, D As String
		N = "IRenvelope"
		D = ""
		A = GenNode(Obj, N, D)
		AddAttribute(XMLDoc, A, "xmlns", DocumentNS)
		Return A
	End Function
	
	Protected Sub CreateEXBIRHeader(ByRef Obj As Xml.XmlNode)
		Dim A As Xml.XmlNode
		Dim N, D As String
		Dim opt As Boolean
		N = "IRheader"
		D = ""
		A = GenNode(Obj, N, D)
		
		' The Keys node is read back from the document, so AppendGovTalkDetails must have run
		' before this header is built.
		A.AppendChild(XMLDoc.SelectSingleNode("GovTalkMessage/GovTalkDetails/Keys").CloneNode(True))
		
		N = "PeriodEnd"
		opt = True
		AddNode(A, N, m_PeriodEnd, opt)
		
		GenPRCont(A, m_ContTtl, m_ContFore1, m_ContFore2, m_ContSur, m_ContTelNo)
		
		N = "DefaultCurrency"
		D = "GBP"
		opt = False
		AddNode(A, N, D, opt)
		
		N = "Sender"
		' An empty sender type falls back to "Employer".
		D = CStr(IIf(m_SenderType <> "", m_SenderType, "Employer"))
		opt = False
		AddNode(A, N, D, opt)
		A = Nothing
	End Sub
End Class
