Imports Xunit

Public Class EpsTests

    <Fact>
    Public Sub Eps2025BlocksFollowTheSchemaOrderWithSNCP()
        Dim E As New HmrcRtiXml.EmployerPaymentSummary
        ' Init comes before any field is set; the second half of the test depends on it clearing
        ' every optional block.
        E.Init()
        E.SndrName = "ISV123" : E.SndrPassword = "testing1" : E.HMRCOfficeNo = "123" : E.HMRCOfficeRef = "AB45678"
        E.TaxRef = "123PA00012345" : E.PeriodEnd = "2026-04-05" : E.RelatedTaxYear = "25-26" : E.TIMESTAMP = "2025-07-01T10:00:00"
        E.DocumentNS = "http://www.govtalk.gov.uk/taxation/PAYE/RTI/EmployerPaymentSummary/25-26/1"
        E.EmpAllInd = "yes" : E.TaxMonth = "3"
        E.RecAmntsYTDSMPRecovered = "100.00" : E.RecAmntsYTDSNCPRecovered = "50.00" : E.RecAmntsYTDNICCompensationOnSNCP = "1.50"
        E.ALLevyDueYTD = "0" : E.ALAnnAllowance = "15000" : E.ALTaxMonth = "03"
        E.ForYear = True
        ' GenerateDoc2017 leaves the document in E.XML, which is loaded below.
        E.GenerateDoc2017(0)

        Dim Doc As New XmlDocument
        Doc.LoadXml(E.XML)
        Dim NS As New XmlNamespaceManager(Doc.NameTable)
        NS.AddNamespace("e", E.DocumentNS)
        ' Names joins the local names of a node's children with spaces, so each assertion checks
        ' both which blocks are present and their order.
        Dim Names = Function(Path As String) String.Join(" ", Doc.SelectSingleNode(Path, NS).ChildNodes.Cast(Of XmlNode).Select(Function(N) N.LocalName))
        Assert.Equal("EmpRefs EmpAllceInd RecoverableAmountsYTD ApprenticeshipLevy RelatedTaxYear FinalSubmission", Names("//e:EmployerPaymentSummary"))
        Assert.Equal("TaxMonth SMPRecovered SNCPRecovered NICCompensationOnSNCP", Names("//e:RecoverableAmountsYTD"))
        ' A SHA-1 digest is 20 bytes, and Base64 rounds these up to 21 bytes, that is 7 groups of
        ' 4 characters, 28 in all.
        Assert.Equal(28, E.GenIRMArk.Length)

        ' The object used again: after Init nothing of the summary above goes into the next one.
        E.Init()
        ' Only the header fields are set again; with no allowance, recovery or levy values, the
        ' summary holds just EmpRefs and RelatedTaxYear.
        E.SndrName = "ISV123" : E.SndrPassword = "testing1" : E.HMRCOfficeNo = "123" : E.HMRCOfficeRef = "AB45678"
        E.TaxRef = "123PA00012345" : E.PeriodEnd = "2026-04-05" : E.RelatedTaxYear = "25-26" : E.TIMESTAMP = "2025-08-01T10:00:00"
        E.DocumentNS = "http://www.govtalk.gov.uk/taxation/PAYE/RTI/EmployerPaymentSummary/25-26/1"
        E.GenerateDoc2017(0)
        Doc.LoadXml(E.XML)
        Assert.Equal("EmpRefs RelatedTaxYear", Names("//e:EmployerPaymentSummary"))
    End Sub

End Class
