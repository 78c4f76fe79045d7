Public MustInherit Class cBase
    'Local variable(s) to hold property value(s)
    Protected XMLDoc As Xml.XmlDocument

    ''' <summary>
    ''' Backing fields for the public properties. The envelope and EmpRefs builders below read them
    ''' directly, so a value only reaches the XML if it is set before those builders run.
    ''' </summary>
    Protected m_HMRCOfficeRef As String
    Protected m_HMRCOfficeNo As String
    Protected m_TaxRef As String
    Protected m_ECON As String
    Protected m_SAUTR As String
    Protected m_COTAXRef As String
    Protected m_SndrName As String
    Protected m_SndrPassword As String
    Protected m_PayRollName As String
    Protected m_URI As String
    Protected m_PROD As String
    Protected m_VER As String
    Protected m_TS As String
    Protected m_TESTINLIVE As String
    Protected m_sndrEmail As String
    Protected m_TIMESTAMP As String
    Protected m_Namespace As String
    Protected m_PeriodEnd As String
    Protected m_ContTtl As String
    Protected m_ContFore1 As String
    Protected m_ContFore2 As String
    Protected m_ContSur As String
    Protected m_ContTelNo As String
    Protected m_SenderType As String
    Protected m_RelatedTaxYear As String

    'Generic Message Stuff
    Public GenIRMArk As String
    Public GenClass As String

    Public GenMinDate As String
    Public GenMaxDate As String

    Public GenHMRCOffRef As String
    Public GenHMRCOffNo As String

    ''' <summary>
    ''' Each subclass supplies the message class text; AppendHeader writes it into
    ''' MessageDetails/Class and copies it to GenClass.
    ''' </summary>
    Protected MustOverride ReadOnly Property msgClass As String

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Clears all six Gen* fields to empty strings, so values from an earlier message do not carry
    ''' over.
    ''' </summary>
    Protected Sub SetDefs()
        GenIRMArk = ""
        GenClass = ""

        GenMinDate = ""
        GenMaxDate = ""

        GenHMRCOffRef = ""
        GenHMRCOffNo = ""
    End Sub

    Public Property SndrName() As String
        Get
            SndrName = m_SndrName
        End Get
        Set(ByVal Value As String)
            m_SndrName = Value
        End Set
    End Property

    Public Property SndrPassword() As String
        Get
            SndrPassword = m_SndrPassword
        End Get
        Set(ByVal Value As String)
            m_SndrPassword = Value
        End Set
    End Property

    Public Property PayRollName() As String
        Get
            PayRollName = m_PayRollName
        End Get
        Set(ByVal Value As String)
            m_PayRollName = Value
        End Set
    End Property

    Public Property URI() As String
        Get
            URI = m_URI
        End Get
        Set(ByVal Value As String)
            m_URI = Value
        End Set
    End Property

    Public Property PROD() As String
        Get
            PROD = m_PROD
        End Get
        Set(ByVal Value As String)
            m_PROD = Value
        End Set
    End Property

    Public Property VER() As String
        Get
            VER = m_VER
        End Get
        Set(ByVal Value As String)
            m_VER = Value
        End Set
    End Property

    Public Property TS() As String
        Get
            TS = m_TS
        End Get
        Set(ByVal Value As String)
            m_TS = Value
        End Set
    End Property

    Public Property TESTINLIVE() As String
        Get
            TESTINLIVE = m_TESTINLIVE
        End Get
        Set(ByVal Value As String)
            m_TESTINLIVE = Value
        End Set
    End Property

    Public Property sndrEmail() As String
        Get
            sndrEmail = m_sndrEmail
        End Get
        Set(ByVal Value As String)
            m_sndrEmail = Value
        End Set
    End Property

    Public Property TIMESTAMP() As String
        Get
            TIMESTAMP = m_TIMESTAMP
        End Get
        Set(ByVal Value As String)
            m_TIMESTAMP = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes m_Namespace; the property and field names differ.
    ''' </summary>
    Public Property DocumentNS() As String
        Get
            DocumentNS = m_Namespace
        End Get
        Set(ByVal Value As String)
            m_Namespace = Value
        End Set
    End Property

    Public Property PeriodEnd() As String
        Get
            PeriodEnd = m_PeriodEnd
        End Get
        Set(ByVal Value As String)
            m_PeriodEnd = Value
        End Set
    End Property

    Public Property ContTtl() As String
        Get
            ContTtl = m_ContTtl
        End Get
        Set(ByVal Value As String)
            m_ContTtl = Value
        End Set
    End Property

    Public Property ContFore1() As String
        Get
            ContFore1 = m_ContFore1
        End Get
        Set(ByVal Value As String)
            m_ContFore1 = Value
        End Set
    End Property

    Public Property ContFore2() As String
        Get
            ContFore2 = m_ContFore2
        End Get
        Set(ByVal Value As String)
            m_ContFore2 = Value
        End Set
    End Property


    Public Property ContSur() As String
        Get
            ContSur = m_ContSur
        End Get
        Set(ByVal Value As String)
            m_ContSur = Value
        End Set
    End Property

    Public Property ContTelNo() As String
        Get
            ContTelNo = m_ContTelNo
        End Get
        Set(ByVal Value As String)
            m_ContTelNo = Value
        End Set
    End Property

    Public Property SenderType() As String
        Get
            SenderType = m_SenderType
        End Get
        Set(ByVal Value As String)
            m_SenderType = Value
        End Set
    End Property

    Public Property RelatedTaxYear() As String
        Get
            RelatedTaxYear = m_RelatedTaxYear
        End Get
        Set(ByVal Value As String)
            m_RelatedTaxYear = Value
        End Set
    End Property


    ''' <summary>
    ''' True once a subclass has assigned XMLDoc. XML and Save check it, but the node helpers do not
    ''' and will fail on a null document.
    ''' </summary>
    Protected ReadOnly Property IsInit() As Boolean
        Get
            Return XMLDoc IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the serialised document, or an empty string before XMLDoc exists, so callers never
    ''' get Nothing.
    ''' </summary>
    Public ReadOnly Property XML() As String
        Get
            If IsInit() Then
                XML = XMLDoc.OuterXml
            Else
                XML = ""
            End If
        End Get

    End Property

    Public Property HMRCOfficeRef() As String
        Get
            HMRCOfficeRef = m_HMRCOfficeRef
        End Get
        Set(ByVal Value As String)
            m_HMRCOfficeRef = Value
        End Set
    End Property

    Public Property HMRCOfficeNo() As String
        Get
            HMRCOfficeNo = m_HMRCOfficeNo
        End Get
        Set(ByVal Value As String)
            m_HMRCOfficeNo = Value
        End Set
    End Property

    Public Property TaxRef() As String
        Get
            TaxRef = m_TaxRef
        End Get
        Set(ByVal Value As String)
            m_TaxRef = Value
        End Set
    End Property

    Public Property ECON() As String
        Get
            ECON = m_ECON
        End Get
        Set(ByVal Value As String)
            m_ECON = Value
        End Set
    End Property

    Public Property SAUTR() As String
        Get
            SAUTR = m_SAUTR
        End Get
        Set(ByVal Value As String)
            m_SAUTR = Value
        End Set
    End Property

    Public Property COTAXRef() As String
        Get
            COTAXRef = m_COTAXRef
        End Get
        Set(ByVal Value As String)
            m_COTAXRef = Value
        End Set
    End Property

    ''' <summary>
    ''' Unprefixed path lookup; it returns Nothing if the tree lacks this path, for example before
    ''' CreateRoot or the body have been built. XMLDoc must be set.
    ''' </summary>
    Protected ReadOnly Property BodyNode() As Xml.XmlNode
        Get
            Return XMLDoc.SelectSingleNode("GovTalkMessage/Body")
        End Get
    End Property

    Protected ReadOnly Property IREnvNode() As Xml.XmlNode
        Get
            Return XMLDoc.SelectSingleNode("GovTalkMessage/Body/IRenvelope")
        End Get
    End Property

    Protected ReadOnly Property RTINode() As Xml.XmlNode
        Get
            Return XMLDoc.SelectSingleNode("GovTalkMessage/Body/IRenvelope/RTI")
        End Get
    End Property

    ''' <summary>
    ''' Writes nothing when the document is uninitialised or the path is empty, and gives no signal
    ''' in either case.
    ''' </summary>
    Public Sub Save(ByRef P As String)

        If IsInit() And P <> "" Then
            XMLDoc.Save(P)
        End If
    End Sub

    ''' <summary>
    ''' Unlike Save, this needs XMLDoc to be set, because it touches the document before the IsInit
    ''' check. The stylesheet instruction stays in XMLDoc after saving, so the XML property includes
    ''' it and each further call inserts another one.
    ''' </summary>
    Public Sub SaveWithSS(ByRef P As String, ByVal SS As String)

        Dim XMLasString = "<?xml-stylesheet type=""text/xsl"" href=""" & SS & """?>"

        Dim oPI As Xml.XmlProcessingInstruction

        oPI = XMLDoc.CreateProcessingInstruction("xml-stylesheet", "type=""text/xsl"" href=""" & SS & """")
        XMLDoc.InsertBefore(oPI, XMLDoc.DocumentElement)
        oPI = Nothing
        Save(P)

    End Sub


    ''' <summary>
    ''' Must be the first call on an empty document, since it appends the declaration-style
    ''' instruction and then the single root element; a second call would add a second root, which
    ''' XmlDocument rejects. The xmlns attribute is added through mMisc.AddAttribute after the root
    ''' is attached.
    ''' </summary>
    Protected Function CreateRoot(ByRef n As String, Optional ByRef v As String = "") As Xml.XmlNode
        XMLDoc.AppendChild(XMLDoc.CreateProcessingInstruction("xml", "version=""1.0"""))

        CreateRoot = XMLDoc.CreateElement(n)

        ' A blank value leaves the element empty instead of adding whitespace text.
        If Trim(v) <> "" Then CreateRoot.InnerText = Trim(v)

        XMLDoc.AppendChild(CreateRoot)

        mMisc.AddAttribute(XMLDoc, CreateRoot, "xmlns", "http://www.govtalk.gov.uk/CM/envelope")

    End Function


    ''' <summary>
    ''' Always appends the element, even with no value, which makes it the tool for container nodes.
    ''' It returns the new node so callers can nest further children under it.
    ''' </summary>
    Protected Function GenNode(ByRef Obj As Xml.XmlNode, ByRef n As String, Optional ByRef v As String = "") As Xml.XmlNode
        GenNode = XMLDoc.CreateElement(n)

        If Trim(v) <> "" Then GenNode.InnerText = Trim(v)

        Obj.AppendChild(GenNode)

    End Function

    ''' <summary>
    ''' Writes a GovTalk Keys/Key entry with its Type attribute, but only when the trimmed value is
    ''' non-empty.
    ''' </summary>
    Protected Sub AddKeyNode(ByRef Obj As Xml.XmlNode, ByRef n As String, ByRef v As String, ByRef IsDt As Boolean)
        If Trim(v) <> "" Then
            Dim ZZ As Xml.XmlNode = XMLDoc.CreateElement("Key")

            mMisc.AddAttribute(XMLDoc, ZZ, "Type", n)

            If IsDt Then
                ' Reformats only values that are non-numeric yet parse as dates: "05/04/2024" goes
                ' through FormatDate, while "20240405" passes IsNumeric and is written as trimmed.
                ' Both sides of And are evaluated.
                If Not IsNumeric(v) And IsDate(v) Then
                    ZZ.InnerText = mMisc.FormatDate(v, "yyyy-MM-dd")
                Else
                    ZZ.InnerText = Trim(v)
                End If
            Else
                ZZ.InnerText = Trim(v)
            End If

            Obj.AppendChild(ZZ)
            ZZ = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Creates the element without attaching it; the caller must append it. Obj is not used.
    ''' </summary>
    Protected Function GenNodeNoAdd(ByRef Obj As Xml.XmlNode, ByRef n As String, Optional ByRef v As String = "") As Xml.XmlNode
        GenNodeNoAdd = XMLDoc.CreateElement(n)

        If Trim(v) <> "" Then GenNodeNoAdd.InnerText = Trim(v)

    End Function

    ''' <summary>
    ''' Always emits the element. Mode "P" or "PZ"/"ZP" turns a negative into 0.00 instead of
    ''' dropping it, and "NZ" does nothing here, so zero is kept. An empty formatted result also
    ''' becomes 0.00.
    ''' </summary>
    Protected Sub AddNodeAmt2(ByRef Obj As Xml.XmlNode, ByRef n As String, Optional ByRef v As String = "", Optional ByRef f As String = "A", Optional ByRef W As Boolean = False)
        Dim intDecplace As Int16

        Dim strTmp = mMisc.FormatCur(v, "0.00")

        ' W truncates to whole units: if FormatCur yields "123.45", InStrRev finds the dot at
        ' position 4, Left gives "123." and the result is "123.00".
        If W Then
            intDecplace = InStrRev(strTmp, ".")
            If intDecplace > 0 Then strTmp = Left(strTmp, intDecplace) & "00"
        End If

        Select Case UCase(f)
            Case "P"
                If Left(strTmp, 1) = "-" Then strTmp = "0.00"
            Case "NZ"

            Case "PZ", "ZP"
                If Left(strTmp, 1) = "-" Then strTmp = "0.00"
        End Select
        If strTmp = "" Then strTmp = "0.00"

        Dim strNewNode As Xml.XmlNode
        strNewNode = XMLDoc.CreateElement(n)
        ' The text is formatted again, so a "0.00" substituted above comes out in the same form as
        ' a real amount.
        strNewNode.InnerText = mMisc.FormatCur(strTmp, "0.00")
        Obj.AppendChild(strNewNode)
        strNewNode = Nothing


    End Sub

    ''' <summary>
    ''' Same rules as AddNodeAmt2 (negatives clamped to 0.00, always emitted), but it returns the
    ''' new element so children or attributes can be added.
    ''' </summary>
    Protected Function GenNodeAmt(ByRef Obj As Xml.XmlNode, ByRef n As String, Optional ByRef v As String = "", Optional ByRef f As String = "A", Optional ByRef W As Boolean = False) As Xml.XmlNode
        Dim intDecplace As Int16

        Dim strTmp = mMisc.FormatCur(v, "0.00")

        If W Then
            intDecplace = InStrRev(strTmp, ".")
            If intDecplace > 0 Then strTmp = Left(strTmp, intDecplace) & "00"

        End If

        Select Case UCase(f)
            Case "P"
                If Left(strTmp, 1) = "-" Then strTmp = "0.00"
            Case "NZ"

            Case "PZ", "ZP"
                If Left(strTmp, 1) = "-" Then strTmp = "0.00"
        End Select
        If strTmp = "" Then strTmp = "0.00"

        GenNodeAmt = XMLDoc.CreateElement(n)
        GenNodeAmt.InnerText = mMisc.FormatCur(strTmp, "0.00")
        Obj.AppendChild(GenNodeAmt)

    End Function

    ''' <summary>
    ''' Filtering variant that drops the element rather than clamping. "P" omits negative or zero
    ''' amounts, "NZ" omits only zero, "PZ"/"ZP" omit only negatives, and any other mode such as the
    ''' default "A" keeps everything.
    ''' </summary>
    Protected Sub AddNodeSAmt(ByRef Obj As Xml.XmlNode, ByRef n As String, Optional ByRef v As String = "", Optional ByRef v2 As String = "", Optional ByRef f As String = "A", Optional ByRef W As Boolean = False)
        Dim strTNode As Xml.XmlNode
        Dim intDecplace As Int16

        Dim strTmp As String

        If v2 = "" Then
            strTmp = mMisc.FormatCur(v, "0.00")
        Else
            If v = "" Then
                strTmp = mMisc.FormatCur(v2, "0.00")
            Else
                ' Both amounts are non-empty, so they are summed after removing thousands
                ' separators: v "1,200.50" and v2 "99.50" give Val 1200.5 + 99.5 = 1300, formatted
                ' as 1300.00. Val reads only the leading number of each string.
                strTmp = mMisc.FormatCur(CStr(Val(Replace(v, ",", "")) + Val(Replace(v2, ",", ""))), "0.00")
            End If
        End If

        If W Then
            intDecplace = InStrRev(strTmp, ".")
            If intDecplace > 0 Then strTmp = Left(strTmp, intDecplace) & "00"

        End If

        Select Case UCase(f)
            Case "P"
                ' The zero test compares text, so it only matches when FormatCur returns exactly
                ' "0.00".
                If Left(strTmp, 1) = "-" Or strTmp = "0.00" Then strTmp = ""
            Case "NZ"
                If strTmp = "0.00" Then strTmp = ""
            Case "PZ", "ZP"
                If Left(strTmp, 1) = "-" Then strTmp = ""
        End Select

        If Trim(strTmp) <> "" Then
            strTNode = XMLDoc.CreateElement(n)
            strTNode.InnerText = mMisc.FormatCur(strTmp, "0.00")
            Obj.AppendChild(strTNode)
        End If

    End Sub

    ''' <summary>
    ''' Always writes the element, with "yes" for True and "no" for False.
    ''' </summary>
    Protected Sub AddYNNode(ByRef Obj As Xml.XmlNode, ByRef n As String, ByRef v As Boolean)

        Dim Nod As Xml.XmlNode
        Nod = XMLDoc.CreateElement(n)
        Nod.InnerText = IIf(v, "yes", "no")
        Obj.AppendChild(Nod)
        Nod = Nothing

    End Sub

    ''' <summary>
    ''' Writes the element only when v is True, so its text is always "yes"; False leaves it out
    ''' entirely.
    ''' </summary>
    Protected Sub AddYNode(ByRef Obj As Xml.XmlNode, ByRef n As String, ByRef v As Boolean)

        If v Then
            Dim Nod As Xml.XmlNode
            Nod = XMLDoc.CreateElement(n)
            Nod.InnerText = IIf(v, "yes", "no")
            Obj.AppendChild(Nod)
            Nod = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The general optional-element helper: blank values produce no element, which is how empty
    ''' properties such as an unset email drop out of the envelope. Date handling matches
    ''' AddKeyNode.
    ''' </summary>
    Protected Sub AddNode(ByRef Obj As Xml.XmlNode, ByRef n As String, ByRef v As String, ByRef IsDt As Boolean)
        If Trim(v) <> "" Then

            Dim ZZ As Xml.XmlNode = XMLDoc.CreateElement(n)

            If IsDt Then
                If Not IsNumeric(v) And IsDate(v) Then
                    ZZ.InnerText = mMisc.FormatDate(v, "yyyy-MM-dd")
                Else
                    ZZ.InnerText = Trim(v)
                End If
            Else
                ZZ.InnerText = Trim(v)
            End If

            Obj.AppendChild(ZZ)
            ZZ = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Always creates Name, even if every part is blank; GenPRCont guards against that. Each part
    ''' is written only if non-empty, in the order Ttl, Fore, Fore, Initials, Sur.
    ''' </summary>
    Protected Sub AddNameV2(ByRef Obj As Xml.XmlNode, ByRef T As String, ByRef F1 As String, ByRef F2 As String, ByRef S As String, Optional ByRef i As String = "")
        Dim Nme As Xml.XmlNode
        Nme = GenNode(Obj, "Name")

        AddNode(Nme, "Ttl", T, False)
        AddNode(Nme, "Fore", F1, False)
        AddNode(Nme, "Fore", F2, False)
        AddNode(Nme, "Initials", i, False)
        AddNode(Nme, "Sur", S, False)

        Nme = Nothing

    End Sub

    ''' <summary>
    ''' The Address block is skipped only when all six inputs are empty. Blank lines are dropped
    ''' rather than kept as placeholders, so L1 and L3 alone produce two consecutive Line elements.
    ''' </summary>
    Protected Sub AddAddressV2(ByRef Obj As Xml.XmlNode, ByRef L1 As String, ByRef L2 As String, ByRef L3 As String, ByRef L4 As String, ByRef PC As String, ByRef C As String)
        If L1 <> "" Or L2 <> "" Or L3 <> "" Or L4 <> "" Or PC <> "" Or C <> "" Then
            Dim Add As Xml.XmlNode
            Add = GenNode(Obj, "Address")

            AddNode(Add, "Line", L1, False)
            AddNode(Add, "Line", L2, False)
            AddNode(Add, "Line", L3, False)
            AddNode(Add, "Line", L4, False)
            AddNode(Add, "UKPostcode", PC, False)
            AddNode(Add, "ForeignCountry", C, False)

            Add = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Principal/Contact is created only if at least one contact value is present. Name is added
    ''' only for name parts, and Telephone/Number only for a phone number, so a phone-only contact
    ''' has no Name element.
    ''' </summary>
    Protected Sub GenPRCont(ByRef Obj As Xml.XmlNode, ByRef ContTtl As String, ByRef ContFore1 As String, ByRef ContFore2 As String, ByRef ContSur As String, ByRef ContTelNo As String)
        Dim PRCont As Xml.XmlNode
        Dim Pdr As Xml.XmlNode
        Dim TelNode As Xml.XmlNode

        If ContTtl <> "" Or ContFore1 <> "" Or ContFore2 <> "" Or ContSur <> "" Or ContTelNo <> "" Then

            Pdr = GenNode(Obj, "Principal")

            PRCont = GenNode(Pdr, "Contact")

            If ContTtl <> "" Or ContFore1 <> "" Or ContFore2 <> "" Or ContSur <> "" Then
                AddNameV2(PRCont, ContTtl, ContFore1, ContFore2, ContSur)
            End If

            If ContTelNo <> "" Then
                TelNode = GenNode(PRCont, "Telephone")

                AddNode(TelNode, "Number", ContTelNo, False)

                TelNode = Nothing

            End If

            PRCont = Nothing
            Pdr = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Writes EmpRefs with OfficeNo, PayeRef and AORef from the office and tax reference fields,
    ''' each left out when empty.
    ''' </summary>
    Protected Sub AddEmpRefElement(ByRef Obj As Xml.XmlNode)
        Dim EmpRef As Xml.XmlNode
        EmpRef = GenNode(Obj, "EmpRefs")

        AddNode(EmpRef, "OfficeNo", m_HMRCOfficeNo, False)
        AddNode(EmpRef, "PayeRef", m_HMRCOfficeRef, False)
        AddNode(EmpRef, "AORef", m_TaxRef, False)

        EmpRef = Nothing
    End Sub

    ''' <summary>
    ''' Same as AddEmpRefElement, plus COTAXRef when that field is set.
    ''' </summary>
    Protected Sub AddEmpRefElementCOTAXRef(ByRef Obj As Xml.XmlNode)
        Dim EmpRef As Xml.XmlNode
        EmpRef = GenNode(Obj, "EmpRefs")

        AddNode(EmpRef, "OfficeNo", m_HMRCOfficeNo, False)
        AddNode(EmpRef, "PayeRef", m_HMRCOfficeRef, False)
        AddNode(EmpRef, "AORef", m_TaxRef, False)

        If m_COTAXRef <> "" Then
            AddNode(EmpRef, "COTAXRef", m_COTAXRef, False)
        End If

        EmpRef = Nothing
    End Sub


    ''' <summary>
    ''' Adds ECON after the base references. When ECONonly is True, SAUTR and COTAXRef are left out
    ''' even if they are set.
    ''' </summary>
    Protected Sub AddEmpRefElement2013(ByRef Obj As Xml.XmlNode, ECONonly As Boolean)
        Dim EmpRef As Xml.XmlNode
        EmpRef = GenNode(Obj, "EmpRefs")

        AddNode(EmpRef, "OfficeNo", m_HMRCOfficeNo, False)
        AddNode(EmpRef, "PayeRef", m_HMRCOfficeRef, False)
        AddNode(EmpRef, "AORef", m_TaxRef, False)

        AddNode(EmpRef, "ECON", m_ECON, False)

        If Not ECONonly Then
            AddNode(EmpRef, "SAUTR", m_SAUTR, False)
            AddNode(EmpRef, "COTAXRef", m_COTAXRef, False)
        End If

        EmpRef = Nothing
    End Sub

    ''' <summary>
    ''' No element is written for a blank code. SVR becomes an attribute only when non-empty, and
    ''' BasisNonCumulative="yes" only when BNC is True.
    ''' </summary>
    Protected Sub AddTaxCodeElem(ByRef Obj As Xml.XmlNode, ByRef n As String, ByRef TC As String, ByRef BNC As Boolean, Optional ByRef SVR As String = "")
        Dim TaxCdN As Xml.XmlNode

        If Trim(TC) <> "" Then
            TaxCdN = GenNode(Obj, n, Trim(TC))

            If SVR <> "" Then
                mMisc.AddAttribute(XMLDoc, TaxCdN, "SVR", SVR)
            End If

            If BNC Then
                mMisc.AddAttribute(XMLDoc, TaxCdN, "BasisNonCumulative", "yes")
            End If

            TaxCdN = Nothing
        End If
    End Sub

    Protected Sub AddTaxCodeElemTR(ByRef Obj As Xml.XmlNode, ByRef n As String, ByRef fTC As String, ByRef BNC As Boolean, ByRef fTCR As String, Optional ByRef SVR As String = "")
        Dim TaxCdN As Xml.XmlNode

        Dim stmp As String
        Dim TCR As String
        Dim TC As String

        ' The code and regime are trimmed and upper-cased before use.
        stmp = UCase(Trim(fTC))
        TCR = UCase(Trim(fTCR))

        TC = Left(stmp, 1)

        ' A leading S or C on the code is moved into the regime and overrides fTCR: "s1257l"
        ' becomes the code "1257L" with TaxRegime "S". A bare "C" leaves an empty code, and no
        ' element is written.
        If TC = "S" Or TC = "C" Then
            stmp = Mid(stmp, 2)
            TCR = TC
        End If

        If stmp <> "" Then
            TaxCdN = GenNode(Obj, n, Trim(stmp))

            If TCR <> "" Then
                mMisc.AddAttribute(XMLDoc, TaxCdN, "TaxRegime", TCR)
            End If

            If BNC Then
                mMisc.AddAttribute(XMLDoc, TaxCdN, "BasisNonCumulative", "yes")
            End If

            TaxCdN = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Writes the trimmed value as an element only when it is non-blank; this matches AddNode
    ''' without the date option.
    ''' </summary>
    Protected Sub AddNodeV3(ByRef Obj As Xml.XmlNode, ByRef n As String, Optional ByRef v As String = "")
        Dim strNewNode As Xml.XmlNode

        If Trim(v) <> "" Then
            strNewNode = XMLDoc.CreateElement(n)
            strNewNode.InnerText = Trim(v)
            Obj.AppendChild(strNewNode)
            strNewNode = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Filtering amount helper: the element is omitted according to f as described for AddNodeSAmt,
    ''' and W truncates pence as in AddNodeAmt2.
    ''' </summary>
    Protected Sub AddNodeAmt(ByRef Obj As Xml.XmlNode, ByRef n As String, Optional ByRef v As String = "", Optional ByRef f As String = "A", Optional ByRef W As Boolean = False)


        Dim intDecplace As Int16
        Dim strNewNode As Xml.XmlNode

        Dim strTmp = mMisc.FormatCur(v, "0.00")

        If W Then
            intDecplace = InStrRev(strTmp, ".")
            If intDecplace > 0 Then strTmp = Left(strTmp, intDecplace) & "00"

        End If

        Select Case UCase(f)
            Case "P"
                If Left(strTmp, 1) = "-" Or strTmp = "0.00" Then strTmp = ""
            Case "NZ"
                If strTmp = "0.00" Then strTmp = ""
            Case "PZ", "ZP"
                If Left(strTmp, 1) = "-" Then strTmp = ""
        End Select

        If Trim(strTmp) <> "" Then
            strNewNode = XMLDoc.CreateElement(n)
            strNewNode.InnerText = mMisc.FormatCur(strTmp, "0.00")
            Obj.AppendChild(strNewNode)
            strNewNode = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Repeats AddNodeAmt's formatting and filtering without touching the document, so a caller can
    ''' learn in advance whether an amount will be emitted. It must be kept in step with AddNodeAmt
    ''' or the two will disagree.
    ''' </summary>
    Protected Function WillAddAmtNode(ByRef v As String, Optional ByRef f As String = "A", Optional ByRef W As Boolean = False) As Boolean
        Dim intDecplace As Int16

        Dim strTmp = mMisc.FormatCur(v, "0.00")

        If W Then
            intDecplace = InStrRev(strTmp, ".")
            If intDecplace > 0 Then strTmp = Left(strTmp, intDecplace) & "00"

        End If

        Select Case UCase(f)
            Case "P"
                If Left(strTmp, 1) = "-" Or strTmp = "0.00" Then strTmp = ""
            Case "NZ"
                If strTmp = "0.00" Then strTmp = ""
            Case "PZ", "ZP"
                If Left(strTmp, 1) = "-" Then strTmp = ""
        End Select
        WillAddAmtNode = False
        If Trim(strTmp) <> "" Then WillAddAmtNode = True

    End Function

    ''' <summary>
    ''' Needs both an amount and a type; if either is empty, nothing is written.
    ''' </summary>
    Protected Sub AddTCPNode(ByRef Obj As Xml.XmlNode, ByRef TCP As String, ByRef Typ As String)
        If TCP <> "" And Typ <> "" Then
            Dim TrCommNode As Xml.XmlNode = GenNode(Obj, "TrivialCommutationPayment", mMisc.FormatCur(TCP, "0.00"))

            mMisc.AddAttribute(XMLDoc, TrCommNode, "type", Typ)
            TrCommNode = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Writes the element only for a non-empty value that Decimal.TryParse accepts and that is not
    ''' zero. Parse failures are dropped without any error.
    ''' </summary>
    Protected Sub AddSLNode(ByRef Obj As Xml.XmlNode, ByRef SLA As String, ByRef SLT As String)

        Dim SLNode As Xml.XmlNode
        Dim dValue As Decimal
        Dim iTypeCode As Integer   'As from 05/01/15 StudentloanType (0,1,2,3 only)

        If SLA <> "" Then
            If Decimal.TryParse(SLA, dValue) Then
                If dValue <> 0 Then
                    ' Format fixes two decimals: 12.5 becomes "12.50".
                    SLNode = GenNode(Obj, "StudentLoanRecovered", Format(dValue, "0.00"))

                    If SLT <> "" Then
                        ' The plan type becomes a two-digit attribute ("1" is written as "01");
                        ' non-integer text leaves the attribute out but keeps the amount.
                        If Integer.TryParse(SLT, iTypeCode) Then
                            mMisc.AddAttribute(XMLDoc, SLNode, "PlanType", Format(iTypeCode, "00"))
                        End If
                    End If

                    SLNode = Nothing
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same rules as AddSLNode but with no attribute: only a parseable, non-zero amount is written.
    ''' </summary>
    Protected Sub AddPGLNode(ByRef Obj As Xml.XmlNode, ByRef PGL As String)

        Dim PGLNode As Xml.XmlNode
        Dim dValue As Decimal

        If PGL <> "" Then
            If Decimal.TryParse(PGL, dValue) Then
                If dValue <> 0 Then
                    PGLNode = GenNode(Obj, "PostgradLoanRecovered", Format(dValue, "0.00"))
                    PGLNode = Nothing
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' A blank value is skipped. Otherwise one space is appended and the result is cut to 9
    ''' characters, so "AB123456" becomes "AB123456 " and a 9-character value is unchanged.
    ''' </summary>
    Protected Sub AddNINode(ByRef Obj As Xml.XmlNode, ByRef n As String, Optional ByRef v As String = "")
        Dim strNewNode As Xml.XmlNode

        If Trim(v) <> "" Then
            strNewNode = XMLDoc.CreateElement(n)
            strNewNode.InnerText = Left(v & " ", 9)
            Obj.AppendChild(strNewNode)
            strNewNode = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Builds Header under the root with MessageDetails, then SenderDetails holding credentials
    ''' from m_SndrName and m_SndrPassword and the optional email. It also records msgClass in
    ''' GenClass.
    ''' </summary>
    Protected Sub AppendHeader(ByRef objRoot As Xml.XmlNode)


        Dim Hdr As Xml.XmlNode
        Dim MsgD As Xml.XmlNode
        Dim SndrD As Xml.XmlNode
        Dim IDAut As Xml.XmlNode
        Dim Autthn As Xml.XmlNode



        Hdr = GenNode(objRoot, "Header")

        MsgD = GenNode(Hdr, "MessageDetails")

        GenClass = msgClass
        AddNode(MsgD, "Class", msgClass, False)

        AddNode(MsgD, "Qualifier", "request", False)


        AddNode(MsgD, "Function", "submit", False)

        ' AddNode skips empty values, so this call writes no TransactionID element.
        AddNode(MsgD, "TransactionID", "", False)


        AddNode(MsgD, "Transformation", "XML", False)

        ' GatewayTest is "1" only when TS converts to True; otherwise the empty value means the
        ' element is left out.
        AddNode(MsgD, "GatewayTest", IIf(mMisc.StringToBool(TS), "1", ""), False)

        SndrD = GenNode(Hdr, "SenderDetails")

        IDAut = GenNode(SndrD, "IDAuthentication")

        AddNode(IDAut, "SenderID", m_SndrName, False)

        Autthn = GenNode(IDAut, "Authentication")

        AddNode(Autthn, "Method", "clear", False)
        AddNode(Autthn, "Role", "principal", False)
        AddNode(Autthn, "Value", m_SndrPassword, False)

        AddNode(SndrD, "EmailAddress", m_sndrEmail, False)

        MsgD = Nothing
        SndrD = Nothing
        Autthn = Nothing
        IDAut = Nothing
        Hdr = Nothing

    End Sub


    ''' <summary>
    ''' Builds GovTalkDetails with the Keys block and the ChannelRouting/Channel details from URI,
    ''' PROD and VER, then passes m_TIMESTAMP to mMisc.AddTimeStamp for the routing node.
    ''' </summary>
    Protected Sub AppendGovTalkDetails(ByRef objRoot As Xml.XmlNode)

        Dim Gv As Xml.XmlNode
        Dim Keys As Xml.XmlNode
        Dim ChanRoute As Xml.XmlNode
        Dim Chan As Xml.XmlNode

        Gv = GenNode(objRoot, "GovTalkDetails")

        Keys = GenNode(Gv, "Keys")

        ' The office number and reference are copied to the Gen* fields as they are written, so
        ' callers can read the values used in this message.
        GenHMRCOffNo = m_HMRCOfficeNo
        GenHMRCOffRef = m_HMRCOfficeRef

        AddKeyNode(Keys, "TaxOfficeNumber", m_HMRCOfficeNo, False)
        AddKeyNode(Keys, "TaxOfficeReference", m_HMRCOfficeRef, False)

        ChanRoute = GenNode(Gv, "ChannelRouting")


        Chan = GenNode(ChanRoute, "Channel")

        AddNode(Chan, "URI", URI, False)
        AddNode(Chan, "Product", PROD, False)
        AddNode(Chan, "Version", VER, False)

        mMisc.AddTimeStamp(m_TIMESTAMP, XMLDoc, ChanRoute)

        Chan = Nothing
        ChanRoute = Nothing
        Keys = Nothing
        Gv = Nothing

    End Sub

End Class
