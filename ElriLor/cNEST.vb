' Builds XML request documents in memory, one at a time, and saves each to a file. A start method
' calls CreateRoot, which replaces XDoc, rebuilds the prefix map NMS and creates the root element
' with its namespace declarations, then writes the header. Detail methods then append one member
' block per call, and CloseFile saves the document and releases it. Elements are made through
' AddNode or AddYNNode, which turn a prefixed name such as "sch:DueDate" into a namespaced element
' using NMS. Calls must run in the order start, details, close, and the detail method must match
' the started request type, because it appends to Root or to ewrRoot.
Imports System.Xml
Imports VELROLIXBase.Converters
Public Class cNEST
    Protected m_xslfile As String = ""
    ''' <summary>
    ''' When non-empty, CreateRoot puts an xml-stylesheet processing instruction pointing at this
    ''' path ahead of the root element. It must therefore be set before a start method is called;
    ''' changing it later has no effect on the current document.
    ''' </summary>
    Public Property XSLFile As String
        Get
            Return m_xslfile
        End Get
        Set(value As String)
            m_xslfile = value
        End Set
    End Property
    ''' <summary>
    ''' Maps prefixes such as "sch" or "mem" to namespace URIs so that AddNode can qualify prefixed
    ''' names. It is rebuilt for each document, and the request-specific prefix is registered only
    ''' for the matching request type.
    ''' </summary>
    Protected NMS As XmlNamespaceManager
    Protected XDoc As New XmlDocument
    Protected Root As XmlElement
    ''' <summary>
    ''' The Detail element created once by StartDocEWR; each AddDetailsEWR call appends one Member
    ''' under it.
    ''' </summary>
    Protected ewrRoot As XmlElement
    Protected Hdr As XmlElement
    ''' <summary>
    ''' Writes the employer reference, schedule reference and total amount. An empty bulk-update
    ''' flag leaves that element out entirely; any other value is converted with SToB, and true
    ''' writes "Y" while false writes "N".
    ''' </summary>
    Public Sub StartDocApprove(ByVal EmpRef As String, ByVal SchRef As String, ByVal TotAmt As Decimal, ByVal fBulkUpdateToNoContributionFlag As String)
        CreateRoot("apr:ApproveForPaymentRequest", "APP")
        Dim Emp As XmlElement = AddNode(Root, "apr:Employer")
        AddNode(Emp, "emp:NESTEmployerReferenceNumber", EmpRef)
        Dim Sch As XmlElement = AddNode(Root, "apr:Schedule")
        AddNode(Sch, "sch:ScheduleRefNumber", SchRef)
        AddNode(Sch, "sch:TotalAmountPayable", FormatC2(TotAmt))
        If fBulkUpdateToNoContributionFlag <> "" Then
            If SToB(fBulkUpdateToNoContributionFlag) Then
                AddNode(Sch, "sch:BulkUpdateToNoContributionFlag", "Y")
            Else
                AddNode(Sch, "sch:BulkUpdateToNoContributionFlag", "N")
            End If
        End If
    End Sub
    Public Sub StartDocUCR(ByVal fBulkUpdateToNoContributionFlag As String, ByVal fNESTEmployerRef As String, ByVal fEarningsPeriodEndDate As String, ByVal fEarningsPeriodStartDate As String, ByVal fPaymentSource As String, ByVal fPaymentDueDate As String, ByVal fFrequency As String)
        CreateRoot("ucr:UpdateContributionsRequest", "UCR")
        CreateHdrUCR("ucr:Header", fBulkUpdateToNoContributionFlag, fNESTEmployerRef, fEarningsPeriodEndDate, fEarningsPeriodStartDate, fPaymentSource, fPaymentDueDate, fFrequency)
    End Sub
    Public Sub StartDocEWR(ByVal fNESTEmployerRef As String)
        CreateRoot("ewr:EnrolWorkersRequest", "EWR")
        CreateHdrEWR("ewr:Header", fNESTEmployerRef)

        ' Created here rather than per member, so all enrolled members share a single Detail
        ' container.
        ewrRoot = AddNode(Root, "ewr:Detail")
    End Sub
    ''' <summary>
    ''' Each call appends its own ucr:Detail directly under Root, so a UCR document must have been
    ''' started. Every optional argument passed as an empty string is left out of the output.
    ''' UniqueRecordIdentifier is always written, as an empty element if it is blank.
    ''' </summary>
    Public Sub AddDetailsUCR(ByVal Surname As String,
         ByVal NINumber As String,
         ByVal AlternativeUniqueIdentifyer As String,
         ByVal PensionableEarnings As String,
         ByVal FamilyLeaveEarnings As String,
         ByVal EmployerContribution As String,
         ByVal MemberContribution As String,
         ByVal PartialorNonPaymentReason As String,
         ByVal PartialorNonPaymentEffectiveDate As String,
         ByVal Group2Name As String,
         ByVal GroupChangeEffectiveDate As String,
         ByVal NewPaymentSource As String,
         ByVal Group2PensionableEarnings As String,
         ByVal Group2EmployerContributions As String,
         ByVal Group2MemberContributions As String,
         ByVal OptoutReference As String,
         ByVal Optoutwithinallowedperiod As String,
         ByVal SecondEnrolmentPensionableEarnings As String,
         ByVal SecondEnrolmentEmployerContribution As String,
         ByVal SecondEnrolmentMemberContribution As String,
         ByVal UniqueRecordIdentifier As String)
        Dim det As XmlElement = AddNode(Root, "ucr:Detail")
        Dim mem As XmlElement = AddNode(det, "ucr:Member")

        AddNode(mem, "mem:UniqueRecordIdentifier", UniqueRecordIdentifier)
        If Surname <> "" Then AddNode(mem, "mem:Surname", Surname)
        If NINumber <> "" Then AddNode(mem, "mem:NINumber", NINumber)
        If AlternativeUniqueIdentifyer <> "" Then AddNode(mem, "mem:AlternativeUniqueId", AlternativeUniqueIdentifyer)
        Dim sch As XmlElement = AddNode(det, "ucr:Schedule")
        If PensionableEarnings <> "" Then AddNode(sch, "sch:PensionableEarnings", FormatC2(PensionableEarnings))
        If EmployerContribution <> "" Then AddNode(sch, "sch:EmployerContribution", FormatC2(EmployerContribution))
        If MemberContribution <> "" Then AddNode(sch, "sch:MemberContribution", FormatC2(MemberContribution))
        ' Drops the Schedule block when none of the three amounts was supplied, so no empty
        ' Schedule element is emitted.
        If sch.ChildNodes.Count = 0 Then det.RemoveChild(sch)
        ' This block is always built first and then removed later if nothing was added to it. Its
        ' optional sub-blocks each appear only when at least one of their own fields is non-empty.
        Dim crr As XmlElement = AddNode(det, "ucr:ContributionReasonsRelatedFields")
        If PartialorNonPaymentReason <> "" Then AddNode(crr, "sch:Reason", PartialorNonPaymentReason)
        If PartialorNonPaymentEffectiveDate <> "" Then AddNode(crr, "sch:ContributionReasonEffectiveDate", toDBDt(PartialorNonPaymentEffectiveDate))
        If FamilyLeaveEarnings <> "" Then
            Dim el As XmlElement = AddNode(crr, "sch:MemberEarningsForFamilyLeave")
            AddNode(el, "sch:EmployeeEarningsFamilyLeave", FormatC2(FamilyLeaveEarnings))
        End If
        If NewPaymentSource <> "" Then
            Dim el As XmlElement = AddNode(crr, "sch:NewPaymentSource")
            AddNode(el, "pms:PaymentSourceName", NewPaymentSource)
        End If
        If Group2Name <> "" Or GroupChangeEffectiveDate <> "" Then
            Dim el As XmlElement = AddNode(crr, "sch:Group")
            If Group2Name <> "" Then AddNode(el, "grp:NewOrSecondGroupName", Group2Name)
            If GroupChangeEffectiveDate <> "" Then AddNode(el, "grp:GroupChangeEffectiveDate", toDBDt(GroupChangeEffectiveDate))
        End If
        If Group2PensionableEarnings <> "" Or Group2MemberContributions <> "" Or Group2EmployerContributions <> "" Then
            Dim el As XmlElement = AddNode(crr, "sch:NewOrSecondGroupContributions")
            If Group2PensionableEarnings <> "" Then AddNode(el, "sch:PensionableEarnings", FormatC2(Group2PensionableEarnings))
            If Group2EmployerContributions <> "" Then AddNode(el, "sch:EmployerContribution", FormatC2(Group2EmployerContributions))
            If Group2MemberContributions <> "" Then AddNode(el, "sch:MemberContribution", FormatC2(Group2MemberContributions))
        End If
        ' The in-time flag is written only as "Y" when SToB is true; a false value never produces
        ' "N". OptOutDetails therefore appears only when there is a reference or a true flag.
        If OptoutReference <> "" Or SToB(Optoutwithinallowedperiod) Then
            Dim el As XmlElement = AddNode(crr, "sch:OptOutDetails")
            If OptoutReference <> "" Then AddNode(el, "mem:OptOutReferenceNumber", OptoutReference)
            If SToB(Optoutwithinallowedperiod) Then AddNode(el, "mem:OptOutNoticeReceivedInTime", "Y")
        End If
        If SecondEnrolmentPensionableEarnings <> "" Or SecondEnrolmentMemberContribution <> "" Or SecondEnrolmentEmployerContribution <> "" Then
            Dim el As XmlElement = AddNode(crr, "sch:SecondEnrolmentContributions")
            If SecondEnrolmentPensionableEarnings <> "" Then AddNode(el, "sch:PensionableEarnings", FormatC2(SecondEnrolmentPensionableEarnings))
            If SecondEnrolmentEmployerContribution <> "" Then AddNode(el, "sch:EmployerContribution", FormatC2(SecondEnrolmentEmployerContribution))
            If SecondEnrolmentMemberContribution <> "" Then AddNode(el, "sch:MemberContribution", FormatC2(SecondEnrolmentMemberContribution))
        End If
        ' Removes the reasons block when it stayed empty. For example, a member with only amounts
        ' produces Member and Schedule but no ContributionReasonsRelatedFields.
        If crr.ChildNodes.Count = 0 Then det.RemoveChild(crr)
    End Sub
    Private Sub CreateRoot(ByVal Nm As String, ByVal fTyp As String)
        ' Trimmed and upper-cased, so " ucr" and "UCR" select the same namespaces.
        Dim fTyp2 As String = Trim(UCase(fTyp))
        ' A fresh document discards anything built since the last start, including unsaved
        ' details.
        XDoc = New XmlDocument
        If m_xslfile <> "" Then
            Dim n As XmlProcessingInstruction = XDoc.CreateProcessingInstruction("xml-stylesheet", "type=""text/xsl"" href=""" & m_xslfile & """")
            XDoc.AppendChild(n)
        End If

        XDoc.CreateXmlDeclaration("1.0", "ISO-8859-1", "")
        NMS = New XmlNamespaceManager(XDoc.NameTable)
        NMS.AddNamespace("add", "http://www.ws.nestpensions.org.uk/ns/Address")

        ' Each AddNamespace is followed by PushScope. Lookups still see prefixes from outer
        ' scopes, so every prefix added here stays resolvable for the life of the document.
        NMS.PushScope()
        If fTyp2 = "APP" Then
            NMS.AddNamespace("apr", "http://www.ws.nestpensions.org.uk/ns/ApproveForPaymentRequest")
            NMS.PushScope()
        End If

        NMS.AddNamespace("cnr", "http://www.ws.nestpensions.org.uk/ns/ContributionRates")
        NMS.PushScope()

        NMS.AddNamespace("com", "http://www.ws.nestpensions.org.uk/ns/CommonTypes")
        NMS.PushScope()

        NMS.AddNamespace("emp", "http://www.ws.nestpensions.org.uk/ns/Employer")
        NMS.PushScope()
        If fTyp2 = "EWR" Then
            NMS.AddNamespace("ewr", "http://www.ws.nestpensions.org.uk/ns/EnrolWorkersRequest")
            NMS.PushScope()
        End If

        NMS.AddNamespace("grp", "http://www.ws.nestpensions.org.uk/ns/Group")
        NMS.PushScope()

        NMS.AddNamespace("mem", "http://www.ws.nestpensions.org.uk/ns/Member")
        NMS.PushScope()

        NMS.AddNamespace("per", "http://www.ws.nestpensions.org.uk/ns/Person")
        NMS.PushScope()

        NMS.AddNamespace("pms", "http://www.ws.nestpensions.org.uk/ns/PaymentSource")
        NMS.PushScope()


        NMS.AddNamespace("sch", "http://www.ws.nestpensions.org.uk/ns/Schedule")
        NMS.PushScope()

        If fTyp2 = "UCR" Then

            NMS.AddNamespace("ucr", "http://www.ws.nestpensions.org.uk/ns/UpdateContributionsRequest")
            NMS.PushScope()
        End If

        ' Uses the XmlDocument overload of AddNode, so the request element becomes the document
        ' element, after the stylesheet instruction when one was added.
        Root = AddNode(XDoc, Nm)
        ' Declaring every prefix on the root keeps them in scope for all descendants when the
        ' document is saved. The apr, ewr and ucr prefixes are declared only for their own request
        ' type, matching what NMS registered.
        Root.SetAttribute("xmlns:add", "http://www.ws.nestpensions.org.uk/ns/Address")

        If fTyp2 = "APP" Then Root.SetAttribute("xmlns:apr", "http://www.ws.nestpensions.org.uk/ns/ApproveForPaymentRequest")
        Root.SetAttribute("xmlns:cnr", "http://www.ws.nestpensions.org.uk/ns/ContributionRates")
        Root.SetAttribute("xmlns:com", "http://www.ws.nestpensions.org.uk/ns/CommonTypes")
        Root.SetAttribute("xmlns:emp", "http://www.ws.nestpensions.org.uk/ns/Employer")
        If fTyp2 = "EWR" Then Root.SetAttribute("xmlns:ewr", "http://www.ws.nestpensions.org.uk/ns/EnrolWorkersRequest")
        Root.SetAttribute("xmlns:grp", "http://www.ws.nestpensions.org.uk/ns/Group")
        Root.SetAttribute("xmlns:mem", "http://www.ws.nestpensions.org.uk/ns/Member")
        Root.SetAttribute("xmlns:per", "http://www.ws.nestpensions.org.uk/ns/Person")
        Root.SetAttribute("xmlns:pms", "http://www.ws.nestpensions.org.uk/ns/PaymentSource")
        Root.SetAttribute("xmlns:sch", "http://www.ws.nestpensions.org.uk/ns/Schedule")
        If fTyp2 = "UCR" Then Root.SetAttribute("xmlns:ucr", "http://www.ws.nestpensions.org.uk/ns/UpdateContributionsRequest")
        Root.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")


        ' Sets xsi:schemaLocation through the namespace-URI overload. The same
        ' update-contributions schema value is written whatever the request type.
        Root.SetAttribute("schemaLocation", "http://www.w3.org/2001/XMLSchema-instance", "http://www.ws.nestpensions.org.uk/ns/UpdateContributionsRequest UpdateContributionsRequest.xsd ")


    End Sub
    ''' <summary>
    ''' Children are appended in a fixed order: Employer, PaymentSource, Frequency, then the
    ''' schedule details. The earnings end date is always written, while the due date and start date
    ''' appear only when supplied, with the due date ahead of the start date.
    ''' </summary>
    Private Sub CreateHdrUCR(ByVal Nm As String, ByVal fBulkUpdateToNoContributionFlag As String, ByVal fNESTEmployerRef As String, ByVal fEarningsPeriodEndDate As String, ByVal fEarningsPeriodStartDate As String, ByVal fPaymentSource As String, ByVal fPaymentDueDate As String, ByVal fFrequency As String)

        Hdr = AddNode(Root, Nm)

        Dim el As XmlElement = AddNode(Hdr, "ucr:Employer")
        AddNode(el, "emp:NESTEmployerReferenceNumber", fNESTEmployerRef)

        Dim el2 As XmlElement = AddNode(Hdr, "ucr:PaymentSource")
        AddNode(el2, "pms:PaymentSourceName", fPaymentSource)
        Dim el4 As XmlElement = AddNode(Hdr, "ucr:Frequency")
        AddNode(el4, "grp:PaymentFrequency", fFrequency)

        Dim el3 As XmlElement = AddNode(Hdr, "ucr:ScheduleAndBulkUpdateDetails")

        AddNode(el3, "sch:EarningsPeriodEndDate", toDBDt(fEarningsPeriodEndDate))
        If fPaymentDueDate <> "" Then AddNode(el3, "sch:DueDate", toDBDt(fPaymentDueDate))
        If fEarningsPeriodStartDate <> "" Then AddNode(el3, "sch:EarningsPeriodStartDate", toDBDt(fEarningsPeriodStartDate))

        If fBulkUpdateToNoContributionFlag <> "" Then
            If SToB(fBulkUpdateToNoContributionFlag) Then
                AddNode(el3, "sch:BulkUpdateToNoContributionFlag", "Y")
            Else
                AddNode(el3, "sch:BulkUpdateToNoContributionFlag", "N")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Takes the text before the first colon as the prefix and looks it up in NMS. When it
    ''' resolves, the element is created with that namespace, so "sch:DueDate" gets the Schedule
    ''' namespace. An unknown prefix returns Nothing, which Visual Basic's &lt;&gt; "" treats as
    ''' empty, so the name is then created without a namespace. An empty V leaves the element with
    ''' no text.
    ''' </summary>
    Private Function AddNode(ByVal PNd As XmlElement, ByVal Nm As String, Optional ByVal V As String = "") As XmlElement
        Dim Nd As XmlElement
        If Nm.Contains(":") Then
            Dim Pos As Integer = InStr(Nm, ":")
            Dim S As String = Mid(Nm, 1, Pos - 1)
            Dim NmSp As String = NMS.LookupNamespace(S)
            If NmSp <> "" Then

                Nd = XDoc.CreateElement(Nm, NmSp)
            Else
                Nd = XDoc.CreateElement(Nm)
            End If

        Else
            Nd = XDoc.CreateElement(Nm)
        End If
        If V <> "" Then
            Nd.InnerText = V
        End If
        PNd.AppendChild(Nd)
        Return Nd
    End Function
    ''' <summary>
    ''' Resolves the name the same way as AddNode, but always writes text, "Y" for true and "N" for
    ''' false. It returns nothing, so it suits leaf values only.
    ''' </summary>
    Public Sub AddYNNode(ByVal PNd As XmlElement, ByVal Nm As String, ByVal Vl As Boolean)
        Dim Nd As XmlElement
        If Nm.Contains(":") Then
            Dim Pos As Integer = InStr(Nm, ":")
            Dim S As String = Mid(Nm, 1, Pos - 1)
            Dim NmSp As String = NMS.LookupNamespace(S)
            If NmSp <> "" Then

                Nd = XDoc.CreateElement(Nm, NmSp)
            Else
                Nd = XDoc.CreateElement(Nm)
            End If

        Else
            Nd = XDoc.CreateElement(Nm)
        End If
        If Vl Then
            Nd.InnerText = "Y"
        Else
            Nd.InnerText = "N"
        End If

        PNd.AppendChild(Nd)

    End Sub
    ''' <summary>
    ''' Same name resolution as the element overload, but it appends to the document itself;
    ''' CreateRoot uses it to create the root element.
    ''' </summary>
    Private Function AddNode(ByVal PNd As XmlDocument, ByVal Nm As String, Optional ByVal V As String = "") As XmlElement
        Dim Nd As XmlElement
        If Nm.Contains(":") Then
            Dim Pos As Integer = InStr(Nm, ":")
            Dim S As String = Mid(Nm, 1, Pos - 1)
            Dim NmSp As String = NMS.LookupNamespace(S)
            If NmSp <> "" Then

                Nd = XDoc.CreateElement(Nm, NmSp)
            Else
                Nd = XDoc.CreateElement(Nm)
            End If

        Else
            Nd = XDoc.CreateElement(Nm)
        End If
        If V <> "" Then
            Nd.InnerText = V
        End If
        PNd.AppendChild(Nd)
        Return Nd
    End Function
    ''' <summary>
    ''' Only the employer reference goes in the EWR header; the member data is added later under
    ''' ewrRoot.
    ''' </summary>
    Private Sub CreateHdrEWR(ByVal Nm As String, ByVal fNESTEmployerRef As String)

        Hdr = AddNode(Root, Nm)

        Dim el As XmlElement = AddNode(Hdr, "ewr:Employer")
        AddNode(el, "emp:NESTEmployerReferenceNumber", fNESTEmployerRef)


    End Sub
    ''' <summary>
    ''' Needs StartDocEWR first, since members are appended to ewrRoot. Empty arguments are skipped,
    ''' except that an Address element is always added, even when every address line is blank.
    ''' </summary>
    Public Sub AddDetailsEWR(ByVal NESTEmployerRef As String,
        ByVal Title As String,
        ByVal Forename As String,
        ByVal Middlename As String,
        ByVal Surname As String,
        ByVal DateOfBirth As String,
        ByVal NINumber As String,
        ByVal IsNiNumberUnavailable As String,
        ByVal AlternativeUniqueIdentifyer As String,
        ByVal Address1 As String,
        ByVal Address2 As String,
        ByVal TownOrCity As String,
        ByVal County As String,
        ByVal PostCode As String,
        ByVal CountryName As String,
        ByVal WorkEmail As String,
        ByVal PersonalEmail As String,
        ByVal Gender As String,
        ByVal EnrolmentType As String,
        ByVal GroupName As String,
        ByVal PaymentSource As String,
        ByVal StartDate As String,
        ByVal IsMemberOverseasNationalAwaitingNINumber As String,
        ByVal UniqueRecordIdentifier As String)
        Dim mem As XmlElement = AddNode(ewrRoot, "ewr:Member")

        If UniqueRecordIdentifier <> "" Then AddNode(mem, "mem:UniqueRecordIdentifier", UniqueRecordIdentifier)
        If Title <> "" Then AddNode(mem, "mem:Title", Title)
        If Forename <> "" Then AddNode(mem, "mem:Forename", Forename)
        If Middlename <> "" Then AddNode(mem, "mem:Middlename", Middlename)
        If Surname <> "" Then AddNode(mem, "mem:Surname", Surname)
        If DateOfBirth <> "" Then AddNode(mem, "mem:DateOfBirth", toDBDt(DateOfBirth))
        ' The NI number is upper-cased before writing.
        If NINumber <> "" Then AddNode(mem, "mem:NINumber", UCase(NINumber))
        ' Unlike the opt-out flag, a non-empty value here writes either "Y" or "N" through
        ' AddYNNode.
        If IsNiNumberUnavailable <> "" Then AddYNNode(mem, "mem:IsNINumberUnavailable", SToB(IsNiNumberUnavailable))
        If AlternativeUniqueIdentifyer <> "" Then AddNode(mem, "mem:AlternativeUniqueId", AlternativeUniqueIdentifyer)
        Dim add As XmlElement = AddNode(mem, "mem:Address")
        If Address1 <> "" Then AddNode(add, "add:AddressLine1", Address1)
        If Address2 <> "" Then AddNode(add, "add:AddressLine2", Address2)
        If TownOrCity <> "" Then AddNode(add, "add:TownOrCity", TownOrCity)
        If County <> "" Then AddNode(add, "add:County", County)
        If PostCode <> "" Then AddNode(add, "add:PostCode", PostCode)
        If CountryName <> "" Then AddNode(add, "add:CountryName", CountryName)
        add = Nothing
        If WorkEmail <> "" Then AddNode(mem, "mem:WorkEmailAddress", WorkEmail)
        If PersonalEmail <> "" Then AddNode(mem, "mem:PersonalEmailAddress", PersonalEmail)
        ' Only the first character is kept and upper-cased, so "female" becomes "F".
        If Gender <> "" Then AddNode(mem, "mem:Gender", UCase(Left(Gender, 1)))
        If EnrolmentType <> "" Then AddNode(mem, "mem:EnrolmentType", UCase(EnrolmentType))
        If GroupName <> "" Then
            Dim gr As XmlElement = AddNode(mem, "mem:Group")
            AddNode(gr, "grp:GroupName", GroupName)
            gr = Nothing
        End If
        If PaymentSource <> "" Then
            Dim gr As XmlElement = AddNode(mem, "mem:PaymentSource")

            AddNode(gr, "pms:PaymentSourceName", PaymentSource)
        End If


        If StartDate <> "" Then AddNode(mem, "mem:StartDate", toDBDt(StartDate))
        ' A non-empty flag writes "Y" or "N"; an empty string omits the element.
        If IsMemberOverseasNationalAwaitingNINumber <> "" Then AddYNNode(mem, "mem:IsMemberAnOverseasNationalAwaitinganNINumber", SToB(IsMemberOverseasNationalAwaitingNINumber))

    End Sub
    Public Sub CloseFile(ByVal P As String)

        ' Saves to the path P. Clearing the fields afterwards means any further detail call fails
        ' on Nothing until a start method creates a new document.
        XDoc.Save(P)
        Hdr = Nothing
        Root = Nothing
        XDoc = Nothing

    End Sub
End Class
