Imports System.IO
Imports Xunit

''' <summary>
''' mainMenu's NVR menu: the file taken in by its RefsCol (OpenXMLDoc, as Import File does for an
''' XML file), Validate Data (RefsCol.Validate with cNVRImport) and Submit Data behind its licence
''' check (RefsCol.SubmitData, SubNVR's form): generated for the payroll and submitted to the gateway.
''' </summary>
Public Class NVRTests
    Implements IDisposable

    Private ReadOnly W As New Returns
    Private Refs As RTISub.RefsCol

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    Private Shared Function Emp(ByVal NINO As String, ByVal Fore As String, ByVal Sur As String, ByVal PayId As String) As String
        Return "<Employee><EmployeeDetails><NINO>" & NINO & "</NINO><Name><Ttl>Mr</Ttl><Fore>" & Fore & "</Fore><Sur>" & Sur & "</Sur></Name>" &
            "<Address><Line>1 High St</Line><Line>Town</Line><UKPostcode>AB1 2CD</UKPostcode></Address><BirthDate>1980-01-01</BirthDate><Gender>M</Gender></EmployeeDetails>" &
            "<Employment><PayId>" & PayId & "</PayId></Employment></Employee>"
    End Function

    ''' <summary>Imports and validates the file through mainMenu's NVR menu; returns the document.</summary>
    Private Function Validated(ByVal Main As Form, ByVal ParamArray Emps() As String) As RTISub.RefsCol.Ref
        Refs = Main.GetType().GetField("NVRRefs", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Main)
        Refs.Typ = "NVR"
        Dim R = Refs.OpenXMLDoc(W.Write("NVR import.xml", "<NINOverificationRequest>" & String.Join("", Emps) & "</NINOverificationRequest>"))
        W.Run(Sub() Item(Main, "ValidateDataToolStripMenuItem").PerformClick())
        Return R
    End Function

    Private Shared Function Item(ByVal Main As Form, ByVal Name As String) As ToolStripMenuItem
        Return Main.GetType().GetProperty(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Main)
    End Function

    <Fact>
    Public Sub TwoEmployeesAreVerifiedThroughTheGateway()
        Dim Main As Form = Activator.CreateInstance(Returns.Friendly("RTISub.mainMenu"), True)
        Dim R = Validated(Main, Emp("AB123456C", "John", "Smith", "E001"), Emp("CE654321A", "Tom", "Jones", "E002"))
        Assert.Equal({"Validate Data"}, W.Shown.ToArray())
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Validated, R.Status)

        Dim Sent As String = ""
        ' Submit Data (SubmitNVR) behind its licence check, which refuses here: first the file is
        ' generated and the form closed unsubmitted, then generated and submitted.
        For Each Submit As Boolean In {False, True}
            W.Run(Sub() Refs.SubmitData(New ProgressBar, Nothing, Nothing, True),
                  Sub(F As Form)
                      CType(F.Controls.Find("lstPayroll", True)(0), ListControl).SelectedIndex = 0
                      Returns.Press(F, "GFileBtn")
                      Sent = W.Made("NVR").Single()
                      If Submit Then Returns.Press(F, "SubFileBtn")
                      F.Close()
                  End Sub)
            ' The form deletes the files it generated when it closes.
            Assert.Empty(W.Made("NVR"))
        Next

        Assert.Equal({"Validate Data", "Generate File", "Generate File"}, W.Shown.ToArray())
        Assert.Contains("<NINO>AB123456C</NINO>", Sent)
        Assert.Contains("<NINO>CE654321A</NINO>", Sent)
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Submitted, R.Status)
        Dim Rec As XmlDocument = Returns.Receipt(R.RecFile.Single())
        Assert.Equal("response", Rec.GetElementsByTagName("Qualifier")(0).InnerText)
        Assert.Equal("HMRC-PAYE-RTI-NVR", Rec.GetElementsByTagName("Class")(0).InnerText)
        ' Submission History > View Submission opens the document sent.
        Assert.Contains("CE654321A", History.ViewSubmission(AddressOf W.Run))
    End Sub

    <Fact>
    Public Sub AnEmployeeWithoutASurnameIsReported()
        Dim Main As Form = Activator.CreateInstance(Returns.Friendly("RTISub.mainMenu"), True)
        Dim R = Validated(Main, Emp("AB123456C", "John", "", "E001"))
        Assert.Equal(RTISub.RefsCol.Ref.DocStatus.Errored, R.Status)
        Assert.Contains(W.Shown, Function(S) S.StartsWith("1") AndAlso S.Contains("Surname"))
    End Sub

End Class
