Imports Xunit

Public Class EyuTests

    <Fact>
    Public Sub AnEmploymentWithEveryStarterFlagNoHasNoStarter()
        Dim E As New HmrcRtiXml.EarlierYearUpdateBuilder
        E.Init()
        E.SndrName = "ISV123" : E.SndrPassword = "testing1" : E.HMRCOfficeNo = "123" : E.HMRCOfficeRef = "AB45678"
        E.TaxRef = "123PA00012345" : E.PeriodEnd = "2026-04-05" : E.RelatedTaxYear = "25-26" : E.TIMESTAMP = "2026-05-01T10:00:00"
        E.DocumentNS = "http://www.govtalk.gov.uk/taxation/PAYE/RTI/EarlierYearUpdate/25-26/1"
        ' The calls build outward in: the document first, then the employee, then the employment,
        ' and EndDocument last, before E.XML is read.
        E.StartDoc2013()
        E.InitEmployee2013()
        ' As the EYU import passes a sheet's N answers: student loan, seconded, EEA citizen, EPM6.
        E.AddEmployments2014("", "", "N", "N", "N", "N", "N", "N", "", "", "E001", "", "N", "N")
        E.EndDocument(0)

        Dim Doc As New XmlDocument
        Doc.LoadXml(E.XML)
        ' local-name() lets the path match without binding the RTI namespace.
        Assert.NotNull(Doc.SelectSingleNode("//*[local-name()='Employment']/*[local-name()='PayId']"))
        Assert.Null(Doc.SelectSingleNode("//*[local-name()='Starter']"))
    End Sub

End Class
