Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports Xunit

Public Class FpsIRmarkTests

    <Fact>
    Public Sub FpsCarriesIRmarkOverItsBody()
        Dim F As New HmrcRtiXml.cFPS
        F.Init()
        F.SndrName = "ISV123" : F.SndrPassword = "testing1"
        F.HMRCOfficeNo = "123" : F.HMRCOfficeRef = "AB45678"
        F.URI = "1234" : F.PROD = "RTI" : F.VER = "1.0" : F.TIMESTAMP = "2025-06-30T10:00:00"
        F.DocumentNS = "http://www.govtalk.gov.uk/taxation/PAYE/RTI/FullPaymentSubmission/25-26/1"
        F.ECON = "E1234567890" : F.RelatedTaxYear = "25-26"
        F.StartDoc2013()
        F.InitEmployee2013()
        ' The employee, employment, payment and NI calls come after StartDoc2013 and
        ' InitEmployee2013 and before EndDocument2013, which produces F.XML.
        F.AddFullEmploymentDetails2013("AB123456C", "Mr", "John", "", "J", "Smith", "1 High St", "Town", "", "", "AB1 2CD", "",
                                       "1980-01-01", "M", "", "", "", "", "", "")
        F.AddEmployments2013(2026, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "E001", "", "", "", "", "",
                             "6000.00", "1200.00", "", "", "", "", "", "")
        F.AddEmploymentPayt(2026, "", False, "M1", "2025-06-30", "", "", "3", "1", "", "", "A", "1257L", "", "",
                             "3000.00", "", "", "2443.84", "", "", "", "", "", "400.00", "", "", "", "", "", "",
                             "", "", "", "", "", "", False, "", False, "", "", False, "", "", "", "", "")
        F.AddEmptNIRec2016("A", "3000.00", "9000.00", "1599.00", "1563.00", "5856.00", "387.45", "1162.35", "156.16", "468.48")
        F.EndDocument2013(0)

        ' Recompute the mark as the rule states: the GovTalk Body without its IRmark,
        ' canonicalised (XmlDsigC14N), SHA-1, Base64.
        Dim Doc As New XmlDocument With {.PreserveWhitespace = True}
        ' PreserveWhitespace keeps the text exactly as generated, since any change in whitespace
        ' would change the canonical bytes and so the digest.
        Doc.LoadXml(F.XML)
        Dim NS As New XmlNamespaceManager(Doc.NameTable)
        NS.AddNamespace("g", "http://www.govtalk.gov.uk/CM/envelope")
        NS.AddNamespace("r", F.DocumentNS)
        Dim Body As XmlNode = Doc.SelectSingleNode("/g:GovTalkMessage/g:Body", NS)
        Dim Mark As XmlElement = Body.SelectSingleNode("r:IRenvelope/r:IRheader/r:IRmark", NS)
        Assert.NotNull(Mark)
        Assert.Equal("generic", Mark.GetAttribute("Type"))
        ' The mark must be the IRheader child that comes directly before Sender.
        Assert.Equal("Sender", Mark.NextSibling.LocalName)
        Assert.Equal(F.GenIRMArk, Mark.InnerText)
        ' Removing the mark from this parsed copy leaves the Body over which the mark is computed.
        Mark.ParentNode.RemoveChild(Mark)

        Dim BodyDoc As New XmlDocument With {.PreserveWhitespace = True}
        ' The Body is loaded as a document of its own, so that canonicalisation covers only the
        ' Body.
        BodyDoc.LoadXml(Body.OuterXml)
        Dim C14N As New XmlDsigC14NTransform()
        C14N.LoadInput(BodyDoc)
        ' The canonical output is hashed with SHA-1 and Base64-encoded, and must equal the mark
        ' generated for the message.
        Dim Expected As String = Convert.ToBase64String(C14N.GetDigestedOutput(SHA1.Create()))
        Assert.Equal(Expected, F.GenIRMArk)
        Assert.Equal(28, F.GenIRMArk.Length)
        ' The payment must sit under Employee/Employment inside the same Body that the mark
        ' covers.
        Assert.NotNull(Body.SelectSingleNode("r:IRenvelope/r:FullPaymentSubmission/r:Employee/r:Employment/r:Payment", NS))
    End Sub

End Class
