Imports System.IO
Imports Xunit

' The NEST sends of 017 on its start state (the Returns helper), its Settings.xml pointing at the
' NEST stand-in and at the statistics stand-in (started here on 127.0.0.1): the documents of the
' NEST menu's RefsCol.
Partial Public Class NestTests

    Private Shared ReadOnly Stats As String = StartStats()

    Private Shared Function StartStats() As String
        Dim Root As String = Returns.FreeLoopback()
        StatsServer.StatsServer.Start(Root)
        Return Root & "lictest.aspx"
    End Function

    ''' <summary>017 behind its licence check with the employers imported; NEST sends go without the sender details prompt.</summary>
    Private Function Start017() As Returns
        Dim W As New Returns
        Dim SF As String = Path.Combine(W.AppData, "Settings", "xml", "Settings.xml")
        Dim SD As New XmlDocument
        SD.Load(SF)
        SD.SelectSingleNode("HSDRTI/Servers/NESTMAIN").InnerText = Server
        SD.SelectSingleNode("HSDRTI/Servers/NESTTEST").InnerText = Server
        SD.SelectSingleNode("HSDRTI/Servers/LicTest").InnerText = Stats
        SD.Save(SF)
        W.App.AdvSetting.ReqSenderID = False
        W.App.AdvSetting.ReqSenderPassword = False
        Assert.True(ImportEmployers(Employers, Nothing, W.DC))
        Return W
    End Function

    Private Shared Function Posted(ByVal Typ As String) As String()
        SyncLock StatsServer.StatsServer.Records
            Return StatsServer.StatsServer.Records.Where(Function(R) R.Contains("<Type>" & Typ & "</Type>")).ToArray()
        End SyncLock
    End Function

    <Fact>
    Public Sub EnrolmentAndContributionsSentThroughRefsColPostTheirStatistics()
        Using W As Returns = Start017()
            For Each D As String() In {({"NESTEE", "enrol.csv", Enrol}), ({"NESTAE", "contributions.csv", Update})}
                ' The NEST menu's Existing Document (a CSV with headings), Validate and Submit.
                Dim Refs As New RTISub.RefsCol With {.Typ = D(0)}
                Dim R As RTISub.RefsCol.Ref = Nothing
                W.Run(Sub() R = Refs.OpenCSVDoc(W.Write(D(1), D(2))),
                      Sub(F)
                          CType(F.Controls.Find("chkDataIncHdrs", True)(0), CheckBox).Checked = True
                          CType(F.Controls.Find("chkComma", True)(0), CheckBox).Checked = True
                          Returns.Press(F, "NextBtn")
                      End Sub)
                W.Run(Sub() Refs.Validate(New ProgressBar, New Label))
                W.Run(Sub() Refs.SubmitData(New ProgressBar, New Label, Nothing, True))
                Assert.True(R.Status = RTISub.RefsCol.Ref.DocStatus.Submitted, String.Join("; ", W.Shown))
            Next
        End Using
        Dim Enrolled As String = Posted("NstEnrlWrk").Single(), Contributions As String = Posted("NstUpdCnts").Single()
        Assert.Contains("<TaxOffRef>EMP123456789</TaxOffRef>", Enrolled)
        Assert.Contains("<RecordCount>2</RecordCount>", Enrolled)
        Assert.Contains("<Success>yes</Success>", Enrolled)
        Assert.Contains("<RecordCount>2</RecordCount><W1Count></W1Count><W2Count></W2Count><W4Count></W4Count><M1Count>2</M1Count>", Contributions)
    End Sub

End Class
