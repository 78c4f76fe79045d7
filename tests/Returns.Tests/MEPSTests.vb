Imports Xunit

''' <summary>
''' The reports that send an EPS for several payrolls at once through 014's MEPS form, to the
''' gateway stand-in: Period of Inactivity (a no-payment EPS for each payroll with a gap) and the
''' Employment Allowance report (an EPS claiming the allowance for each scheme).
''' </summary>
Public Class MEPSTests
    Implements IDisposable

    Private ReadOnly W As New Returns

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    ''' <summary>
    ''' Lists the report, ticks every payroll and generates; in the MEPS form that opens, all are
    ''' selected, generated and submitted. Returns the payroll ids that were listed.
    ''' </summary>
    Private Function SubmitFromReport(ByVal F As Form, ByVal ParamArray Choices() As String) As Long()
        Dim IDs As New List(Of Long)
        W.Run(Sub()
                  F.Show()
                  For Each C As String In Choices
                      Dim Ctl As Control = F.Controls.Find(C.Split("="c)(0), True)(0)
                      If TypeOf Ctl Is RadioButton Then CType(Ctl, RadioButton).Checked = True Else Ctl.Text = C.Split("="c)(1)
                  Next
                  Returns.Press(F, "listBtn")
                  For Each I As ListViewItem In CType(F.Controls.Find("lvRptF", True)(0), ListView).Items
                      I.Checked = True
                      IDs.Add(CLng(I.Tag))
                  Next
                  Returns.Press(F, "genBtn")
                  F.Close()
              End Sub,
              Sub(D As Form)
                  Returns.Press(D, "SABtn")
                  Returns.Press(D, "GFileBtn")
                  Returns.Press(D, "SubFileBtn")
                  D.Close()
              End Sub)
        Return IDs.ToArray()
    End Function

    ''' <summary>The submissions that a payroll's Submission History lists: their types.</summary>
    Private Function History(ByVal PRID As Long) As String()
        Dim DA = VELROLIXSubmissions.SubmissionRecs.GetDataAccessComp(CStr(Type.GetType("RenveRa.Licensing, RenveRa").GetField("APP_REF").GetValue(Nothing)), W.AppData)
        Dim L = DA.GetSubmissionsLVI(Nothing, PRID).Select(Function(I) I.SubItems(1).Text).ToArray()
        DA.Close()
        Return L
    End Function

    <Fact>
    Public Sub InactivityEPSForTwoPayrollsIsKeptInEachPayrollsHistoryAndClaimsNoAllowance()
        Dim IDs = SubmitFromReport(New RTISub.reportPOI, "endDay=05", "endMonth=05", "endYear=2025")
        Assert.Equal(2, IDs.Length)
        For Each ID As Long In IDs
            Assert.Equal({"EPS"}, History(ID))
            Assert.NotEqual("Y", W.DC.GetPayroll(ID).EAClaimed)
        Next
    End Sub

    <Fact>
    Public Sub EmploymentAllowanceEPSMarksThePayrollsClaimed()
        For Each PRID As Long In W.PRIDs
            Dim PR = W.DC.GetPayroll(PRID)
            PR.EAApplicable = "Y" : PR.EAClaimed = "N"
            W.DC.SavePayroll(PR)
        Next
        Dim IDs = SubmitFromReport(New RTISub.reportEA, "optEAAYes", "optEACNo")
        Assert.Equal(2, IDs.Length)
        For Each PRID As Long In IDs
            Assert.Equal({"EPS"}, History(PRID))
            Assert.Equal("Y", W.DC.GetPayroll(PRID).EAClaimed)
        Next
    End Sub

End Class
