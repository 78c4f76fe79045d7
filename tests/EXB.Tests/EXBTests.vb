Imports System.IO
Imports Xunit

''' <summary>
''' Expenses and benefits as 008's and 017's menus send them (RefsCol.SubmitData): the file is
''' imported again by cBENSImport, handed to the EXB form, generated for the payroll and
''' submitted to the gateway stand-in (started here on 127.0.0.1). The program's own calls the
''' form is handed are small working stand-ins.
''' </summary>
Public Class EXBTests
    Implements IDisposable

    Private Shared ReadOnly Server As String = StartGateway()
    Private ReadOnly Dir As String = PayrollDb.NewDataFiles()
    Private ReadOnly EXBFldr As String = Path.Combine(Dir, "EXB") & Path.DirectorySeparatorChar
    Private ReadOnly DC As AlveNia.DataConnection
    Private ReadOnly PRID As Integer
    ''' <summary>The captions of the message boxes shown, each closed as it came.</summary>
    Private ReadOnly Shown As New List(Of String)

    Private Shared Function StartGateway() As String
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Dim G As String = "http://127.0.0.1:" & CType(L.LocalEndpoint, Net.IPEndPoint).Port & "/"
        L.Stop()
        Gateway.Gateway.Start(G)
        Return G & "submission"
    End Function

    Public Sub New()
        File.WriteAllText(Path.Combine(Dir, "Settings", "xml", "Settings.xml"), "<HSDRTI><Servers><Main>" & Server & "</Main><Test>" & Server & "</Test></Servers></HSDRTI>")
        Directory.CreateDirectory(EXBFldr)
        DC = New AlveNia.DataConnection(PayrollDb.Upgrade(Dir), "secret")
        Dim PR As New VELROLIXDataClasses.Payroll
        PR.InitNew(False)
        PR.payrollName = "Acme Ltd" : PR.HMRCOfficeNo = "123" : PR.HMRCOfficeRef = "AB45678" : PR.TaxRef = "123PA00045678"
        DC.SavePayroll(PR)
        PRID = PR.ID
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>An EXB return as another program leaves it: a GovTalk message sent under its own sender.</summary>
    Private Function EXBFile(Optional ByVal PeriodEnd As String = "<PeriodEnd>2025-04-05</PeriodEnd>") As String
        Dim F As String = Path.Combine(Dir, "P11D.xml")
        File.WriteAllText(F, "<GovTalkMessage xmlns=""http://www.govtalk.gov.uk/CM/envelope""><EnvelopeVersion>2.0</EnvelopeVersion>" &
            "<Header><SenderDetails><IDAuthentication><SenderID>OTHER</SenderID></IDAuthentication></SenderDetails></Header><Body>" &
            "<IRenvelope xmlns=""http://www.govtalk.gov.uk/taxation/EXB/24-25/1""><IRheader><Keys><Key Type=""TaxOfficeNumber"">123</Key>" &
            "<Key Type=""TaxOfficeReference"">AB45678</Key></Keys>" & PeriodEnd & "<IRmark Type=""generic"">old=</IRmark><Sender>Employer</Sender></IRheader>" &
            "<ExpensesAndBenefits><P11Db><Class1ANICs>1380.00</Class1ANICs></P11Db>" &
            "<P11D><NINO>AB123456C</NINO><MedicalInsurance>1200.00</MedicalInsurance></P11D><P11D><NINO>AB654321D</NINO><Loans>8800.00</Loans></P11D>" &
            "<P46Car><NINO>AB123456C</NINO><Make>Ford</Make></P46Car></ExpensesAndBenefits></IRenvelope></Body></GovTalkMessage>")
        Return F
    End Function

    Private Sub LoadPRData(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef HOR As String, ByRef HON As String, ByRef PN As String, ByRef tr As String, ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef PC As String, ByRef CT As String, ByRef CF1 As String, ByRef CF2 As String, ByRef CS As String, ByRef CTN As String, ByRef ST As String, ByRef ECON As String, ByRef SAUTR As String, ByRef COTAXRef As String)
        Dim PR As VELROLIXDataClasses.Payroll = DC.GetPayroll(i)
        SN = "ISV123" : SP = "testing1" : HOR = PR.HMRCOfficeRef : HON = PR.HMRCOfficeNo : PN = PR.payrollName : tr = PR.TaxRef
        CF1 = "Jane" : CS = "Payne" : CTN = "01234567890" : ST = "Employer"
    End Sub

    Private Function NextFileName(ByVal Typ As String, ByVal PN As String, ByRef FN As String) As String
        FN = Typ & "-" & PN & ".xml"
        Return EXBFldr & FN
    End Function

    ''' <summary>The importer as RefsCol.SetImporter sets it up, reporting on a bar and label.</summary>
    Private Function Importer() As ElriLor.cBENSImport
        Dim I As New ElriLor.cBENSImport
        I.MoveEXB = Sub()
                    End Sub
        I.NextFileName = AddressOf NextFileName
        I.LoadPRData = AddressOf LoadPRData
        I.AppDataPath = Dir
        I.APP_REF = "SOFTWARE\Valvatec Software\ElreVex"
        I.EXBFolder = EXBFldr
        I.PRODNM = "Expenses and Benefits Submissions" : I.PRODVER = "1.0"
        I.SetYearFlag = False
        I.PB = New ProgressBar
        I.Lbl = New Label
        Return I
    End Function

    ''' <summary>Clicks a button of the form; each message box it shows is noted and closed.</summary>
    Private Sub Click(ByVal B As Button)
        Dim T As New Timer With {.Interval = 200}
        AddHandler T.Tick, Sub()
                               For Each O As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If O.GetType().Name = "MessageBoxForm" Then Shown.Add(O.Text) : O.Close()
                               Next
                           End Sub
        T.Start()
        B.PerformClick()
        T.Stop()
    End Sub

    <Fact>
    Public Sub AnEXBFileIsImportedSubmittedAndItsReceiptKept()
        Dim I As ElriLor.cBENSImport = Importer()
        Assert.True(I.ProcessXML2013(EXBFile()))
        Assert.Equal("2025", I.xmlRTY)

        ' As RefsCol.SubBENS opens the form.
        Dim F As New ElriLor.EXB
        F.ExtImporter = I
        F.SetYear(I.xmlRTY)
        F.DataCon = DC
        F.ValidateFolder = Function(T As String, C As String) True
        F.ValidSenderDetails = Function(P As Integer) True
        F.MoveEXB = Sub()
                    End Sub
        F.NextFileName = AddressOf NextFileName
        F.LoadPRData = AddressOf LoadPRData
        F.AppRef = "EXPBEN" : F.AppDataPath = Dir : F.APP_REF = "SOFTWARE\Valvatec Software\ElreVex"
        F.EXBFldr = EXBFldr
        F.SubServer = Server : F.SERVSTAT = ""
        F.Show()
        Application.DoEvents()
        ' The payroll whose PAYE reference the file carries is chosen.
        Assert.Equal("Acme Ltd", F.lstPayroll.Text)
        Assert.Equal("2024-2025", F.Controls.Find("txtTY", True)(0).Text)

        Click(F.GFileBtn)
        Assert.Equal({"Generate File"}, Shown.ToArray())
        Click(F.SubFileBtn)
        For Each O As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If O.GetType().Name = "frmSubmit" Then O.Close()
        Next

        Assert.True(F.Submitted)
        Dim Receipt As String = File.ReadAllText(F.RecFile(0))
        Assert.Contains("HMRC has received the IR-PAYE-EXB document", Receipt)
        ' Generated files go when the form closes.
        Assert.False(File.Exists(EXBFldr & "EXB-Acme Ltd.xml"))
    End Sub

    <Fact>
    Public Sub TheFilesBodyGoesOutUnderThePayrollsSenderWithANewIRmark()
        Dim I As ElriLor.cBENSImport = Importer()
        Assert.True(I.ProcessXML2013(EXBFile()))
        Assert.Equal("123/AB45678", I.Loaded_XML_EmpRefTaxOff)
        Assert.Equal(2, I.P11DRecCount)
        Assert.Equal(1, I.P46CarRecordCount)
        I.SetRTY("2025-04-05")
        Dim Conts() As String = Nothing
        Dim FN() As String = I.GenerateFile(PRID, CInt(I.RC), Conts)

        Assert.Equal({"EXB-Acme Ltd.xml"}, FN)
        Assert.True(File.Exists(EXBFldr & FN(0)))
        Dim Doc As New XmlDocument With {.PreserveWhitespace = True}
        Doc.LoadXml(Conts(0))
        Dim M As New XmlNamespaceManager(Doc.NameTable)
        M.AddNamespace("g", Gateway.Gateway.GT)
        Dim V = Function(X As String) Doc.SelectSingleNode(X, M).InnerText
        Assert.Equal("IR-PAYE-EXB", V("//g:Class"))
        Assert.Equal("ISV123", V("//g:SenderID"))
        Assert.Equal("2025-04-05", V("//*[local-name()='PeriodEnd']"))
        Assert.Equal(2, Doc.SelectNodes("//*[local-name()='ExpensesAndBenefits']/*[local-name()='P11D']").Count)
        Assert.Equal("1380.00", V("//*[local-name()='Class1ANICs']"))
        Dim Sent As String = ""
        Assert.Equal(Gateway.Gateway.IRmark(Doc.SelectSingleNode("//g:Body", M), Sent), Sent)
        Assert.Equal(Sent, I.GenIRMark(0))
        Assert.Equal({3L}, I.RecCount)
    End Sub

    <Fact>
    Public Sub AFileThatIsNotEXBOrHasNoPeriodEndIsRefused()
        Dim NotEXB As String = Path.Combine(Dir, "FPS.xml")
        File.WriteAllText(NotEXB, "<GovTalkMessage xmlns=""http://www.govtalk.gov.uk/CM/envelope""><Body><IRenvelope><IRheader><PeriodEnd>2025-04-05</PeriodEnd></IRheader>" &
            "<FullPaymentSubmission/></IRenvelope></Body></GovTalkMessage>")
        For Each F As String In {NotEXB, EXBFile("")}
            Dim I As ElriLor.cBENSImport = Importer()
            I.FPS_ExceptionsToFile = True
            I.Verbose = False
            Assert.False(I.ProcessXML2013(F))
            Assert.Contains(If(F = NotEXB, "Error Loading File - Invalid File Format", "no period end"), File.ReadAllText(I.FPS_ExceptionsFile))
        Next
    End Sub

End Class
