Imports System.IO
Imports Xunit

''' <summary>
''' mainMenu's NVR: the file validated by cNVRImport as RefsCol.Validate sets it up, then the NVR
''' form as RefsCol.SubNVR opens it: generate for the payroll and submit to the gateway.
''' </summary>
Public Class NVRTests
    Implements IDisposable

    Private ReadOnly W As New Returns

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub

    Private Shared Function Emp(ByVal NINO As String, ByVal Fore As String, ByVal Sur As String, ByVal PayId As String) As String
        Return "<Employee><EmployeeDetails><NINO>" & NINO & "</NINO><Name><Ttl>Mr</Ttl><Fore>" & Fore & "</Fore><Sur>" & Sur & "</Sur></Name>" &
            "<Address><Line>1 High St</Line><Line>Town</Line><UKPostcode>AB1 2CD</UKPostcode></Address><BirthDate>1980-01-01</BirthDate><Gender>M</Gender></EmployeeDetails>" &
            "<Employment><PayId>" & PayId & "</PayId></Employment></Employee>"
    End Function

    Private Function Import(ByVal ParamArray Emps() As String) As ElriLor.cNVRImport
        Dim F As String = Path.Combine(W.Dir, "NVR import.xml")
        File.WriteAllText(F, "<NINOverificationRequest>" & String.Join("", Emps) & "</NINOverificationRequest>")
        ' RefsCol.SetImporter(cNVRImport) and the "NVR" branch of RefsCol.Validate.
        Dim I As New ElriLor.cNVRImport
        I.MoveNVR = AddressOf W.Nothing0
        I.NextFileName = AddressOf W.NextFileName
        I.LoadPRData = AddressOf W.LoadPRData
        I.AppDataPath = W.Dir : I.APP_REF = "RTISUB" : I.SubTyp = "" : I.NVRFolder = W.Folder("NVR")
        I.PRODNM = "RTI" : I.PRODVER = "1.0" : I.SetYearFlag = False : I.CurrentTaxYearStartDate = #4/6/2025#
        I.PB = New ProgressBar : I.Lbl = New Label
        Dim OK As Boolean
        W.Run(Sub() OK = I.ProcessSheet2013(F, True))
        Return If(OK, I, Nothing)
    End Function

    <Fact>
    Public Sub TwoEmployeesAreVerifiedThroughTheGateway()
        Dim I = Import(Emp("AB123456C", "John", "Smith", "E001"), Emp("CE654321A", "Tom", "Jones", "E002"))
        Assert.NotNull(I)

        ' RefsCol.SubNVR
        Dim N As New ElriLor.NVR
        N.ExtImporter = I
        N.ValidateFolder = AddressOf W.ValidateFolder
        N.DataCon = W.DC
        N.ValidSenderDetails = AddressOf W.ValidSenderDetails
        N.MoveNVR = AddressOf W.Nothing0
        N.NextFileName = AddressOf W.NextFileName
        N.LoadPRData = AddressOf W.LoadPRData
        N.AppDataPath = W.Dir : N.APP_REF = "RTISUB" : N.SubTyp = "" : N.NVRFolder = W.Folder("NVR")
        N.PRODNM = "RTI" : N.PRODVER = "1.0" : N.SetYearFlag = False : N.CurrentTaxYearStartDate = #4/6/2025#
        N.Show()
        Application.DoEvents()
        N.lstPayroll.SelectedIndex = 0
        W.Click(N, "GFileBtn")
        Assert.Equal({"Generate File"}, W.Shown.ToArray())
        Dim Sent As String = File.ReadAllText(Directory.GetFiles(W.Folder("NVR"), "NVR *.xml").Single())
        Assert.Contains("<NINO>AB123456C</NINO>", Sent)
        Assert.Contains("<NINO>CE654321A</NINO>", Sent)
        W.Click(N, "SubFileBtn")

        Assert.True(N.Submitted, String.Join("; ", W.Shown))
        Dim Rec As XmlDocument = Returns.Receipt(N.RecFile.Single())
        Assert.Equal("response", Rec.GetElementsByTagName("Qualifier")(0).InnerText)
        Assert.Equal("HMRC-PAYE-RTI-NVR", Rec.GetElementsByTagName("Class")(0).InnerText)
    End Sub

    <Fact>
    Public Sub AnEmployeeWithoutASurnameIsReported()
        Assert.Null(Import(Emp("AB123456C", "John", "", "E001")))
        Assert.Contains(W.Shown, Function(S) S.StartsWith("1") AndAlso S.Contains("Surname"))
    End Sub

End Class
