Imports System.IO
Imports Xunit

''' <summary>
''' Expenses and benefits as 017's EXB menu sends them: the file taken in by its RefsCol
''' (OpenXMLDoc, as Import File does) and Submit behind its licence check (RefsCol.SubmitData:
''' cBENSImport checks the file again, SubBENS's form generates it for the payroll whose PAYE
''' reference it carries and submits it to the gateway).
''' </summary>
Public Class EXBTests
    Implements IDisposable

    Private ReadOnly W As New Returns

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    ''' <summary>An EXB return as another program leaves it: a GovTalk message sent under its own sender.</summary>
    Friend Shared Function EXBFile(ByVal W As Returns, Optional ByVal PeriodEnd As String = "<PeriodEnd>2025-04-05</PeriodEnd>", Optional ByVal Name As String = "P11D.xml") As String
        Return W.Write(Name, "<GovTalkMessage xmlns=""http://www.govtalk.gov.uk/CM/envelope""><EnvelopeVersion>2.0</EnvelopeVersion>" &
            "<Header><SenderDetails><IDAuthentication><SenderID>OTHER</SenderID></IDAuthentication></SenderDetails></Header><Body>" &
            "<IRenvelope xmlns=""http://www.govtalk.gov.uk/taxation/EXB/24-25/1""><IRheader><Keys><Key Type=""TaxOfficeNumber"">123</Key>" &
            "<Key Type=""TaxOfficeReference"">AB45678</Key></Keys>" & PeriodEnd & "<IRmark Type=""generic"">old=</IRmark><Sender>Employer</Sender></IRheader>" &
            "<ExpensesAndBenefits><P11Db><Class1ANICs>1380.00</Class1ANICs></P11Db>" &
            "<P11D><NINO>AB123456C</NINO><MedicalInsurance>1200.00</MedicalInsurance></P11D><P11D><NINO>AB654321D</NINO><Loans>8800.00</Loans></P11D>" &
            "<P46Car><NINO>AB123456C</NINO><Make>Ford</Make></P46Car></ExpensesAndBenefits></IRenvelope></Body></GovTalkMessage>")
    End Function

    ''' <summary>Sends the file through the EXB menu; the form it opens is handed to OnForm. Returns the document.</summary>
    Private Function Send(ByVal F As String, ByVal OnForm As Action(Of Form)) As RTISub.RefsCol.Ref
        Dim M As Form = Activator.CreateInstance(Returns.Friendly("RTISub.EXBMenu"), True)
        M.Show()
        Dim Refs As RTISub.RefsCol = M.GetType().GetField("Refs").GetValue(M)
        ' Import File (ExistEnBDoc) for an .xml file.
        Refs.UseTaxYearEnd = 2025
        Refs.Typ = "BENS"
        Dim R = Refs.OpenXMLDoc(F)
        ' Submit (SubmitBENS) behind its licence check, which refuses here.
        W.Run(Sub() Refs.SubmitData(New ProgressBar, New Label, M, False), OnForm)
        M.Close()
        Return R
    End Function

    <Fact>
    Public Sub AnEXBFileGoesOutUnderThePayrollsSenderAndItsReceiptIsKept()
        Dim Sent As String = ""
        Dim Chosen As String = ""
        Dim R = Send(EXBFile(W), Sub(F As Form)
                                    Chosen = F.Controls.Find("lstPayroll", True)(0).Text
                                    Returns.Press(F, "GFileBtn")
                                    Sent = W.Made("EXB").Single()
                                    Returns.Press(F, "SubFileBtn")
                                    F.Close()
                                End Sub)

        ' The payroll whose PAYE reference the file carries was chosen.
        Assert.Equal("Acme Ltd", Chosen)
        Assert.Contains("Generate File", W.Shown)
        Dim Doc As New XmlDocument With {.PreserveWhitespace = True}
        Doc.LoadXml(Sent)
        Dim NS As New XmlNamespaceManager(Doc.NameTable)
        NS.AddNamespace("g", Gateway.Gateway.GT)
        Assert.Equal("ISV123", Doc.SelectSingleNode("//g:SenderID", NS).InnerText)
        Assert.Equal(2, Doc.SelectNodes("//*[local-name()='P11D']").Count)
        ' The new envelope carries the EXB namespace of the shipped Settings.xml.
        Assert.Equal("http://www.govtalk.gov.uk/taxation/EXB/25-26/1", Doc.SelectSingleNode("//*[local-name()='IRenvelope']").NamespaceURI)
        ' The gateway accepts it only with an IRmark of the body as sent.
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Submitted, R.Status)
        Assert.Contains("HMRC has received the IR-PAYE-EXB document", File.ReadAllText(R.RecFile(0)))
    End Sub

    <Fact>
    Public Sub AFileWithNoPeriodEndIsRefused()
        Dim R = Send(EXBFile(W, ""), Sub(F As Form) F.Close())
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Errored, R.Status)
    End Sub

End Class
