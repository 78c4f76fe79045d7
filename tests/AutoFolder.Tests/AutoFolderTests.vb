Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' The folder auto import as 017 runs it: the cAutoFolder it makes at startup, with the auto import
''' enabled in its settings, processes the returns dropped into the folder to process (import,
''' generate, submit to the gateway stand-in, move, log). Both stand-ins are started here on 127.0.0.1.
''' </summary>
Public Class AutoFolderTests
    Implements IDisposable

    Private Shared ReadOnly Servers As String() = StartServers()
    ''' <summary>
    ''' A GUID in the name keeps each test's files apart, since xUnit builds a new instance, and so
    ''' runs the constructor, for every test.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "AutoFolderTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Xml As String = Dir & "\Settings\xml\"
    ' The last tax year the importers know.
    Private Const TYEnd As Integer = 2026
    Private ReadOnly AF As BraroLix.cAutoFolder

    Private Shared Function FreePort() As Integer
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        FreePort = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
    End Function

    ''' <summary>
    ''' Index 0 is the gateway's submission address, used below for both the Main and Test servers;
    ''' index 1 is the statistics server's lictest.aspx page, used as the LicTest address.
    ''' </summary>
    Private Shared Function StartServers() As String()
        Dim G As String = "http://127.0.0.1:" & FreePort() & "/"
        Dim S As String = "http://127.0.0.1:" & FreePort() & "/"
        Gateway.Gateway.Start(G)
        StatsServer.StatsServer.Start(S)
        Return {G & "submission", S & "lictest.aspx"}
    End Function

    Public Sub New()
        ' The run's windows are the test thread's, which shows the screen: one the worker made and
        ' the screen's thread then touches throws here, where it would use the display from two
        ' threads and fail at random.
        Control.CheckForIllegalCrossThreadCalls = True
        Directory.CreateDirectory(Xml)
        Directory.CreateDirectory(Dir & "\Settings\Database")
        Dim Bin As String = AppDomain.CurrentDomain.BaseDirectory
        File.Copy(Path.Combine(Bin, "RegExps.xml"), Xml & "RegExps.xml")
        Dim SD As New XmlDocument
        SD.Load(Path.Combine(Bin, "Settings.xml"))
        SD.SelectSingleNode("HSDRTI/Servers/Main").InnerText = Servers(0)
        SD.SelectSingleNode("HSDRTI/Servers/Test").InnerText = Servers(0)
        SD.SelectSingleNode("HSDRTI/Servers/LicTest").InnerText = Servers(1)
        SD.DocumentElement.InnerXml &= "<NamesSpaces><FPS StartDate=""2025-04-06"">" & NS("FullPaymentSubmission") & "</FPS>" &
            "<EPS StartDate=""2025-04-06"">" & NS("EmployerPaymentSummary") & "</EPS></NamesSpaces>"
        SD.Save(Xml & "Settings.xml")
        ' The FPS and EPS folders named here are where the receipts are written, which the first
        ' test counts.
        File.WriteAllText(Xml & "UserSettings.xml", "<HSDRTI><Folders><FPS>" & Dir & "\UserDocs\FPS</FPS><EPS>" & Dir & "\UserDocs\EPS</EPS></Folders></HSDRTI>")
        Directory.CreateDirectory(Dir & "\UserDocs\FPS")
        Directory.CreateDirectory(Dir & "\UserDocs\EPS")
        ' The payroll database as the Converter leaves it, with the employer the returns are for.
        Using C As New SqliteConnection("Data Source=" & Dir & "\Settings\Database\Blank Payrolls.mdb")
            C.Open()
            Using Cmd As New SqliteCommand(File.ReadAllText(Path.Combine(Bin, "BlankPayrolls.sql")), C)
                Cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The conversion must succeed before the Payrolls.mdb on the next line is opened and the
        ' employer saved into it.
        Assert.True(New LantaLio.Converter(Dir, False, "DATABASE_PASSWORD").BeginDBOnly())
        Dim DC As New AlveNia.DataConnection(Dir & "\Settings\Database\Payrolls.mdb", "DATABASE_PASSWORD")
        Dim PR As New VELROLIXDataClasses.Payroll
        PR.InitNew(False)
        ' Office number 123 and reference AB45678 match the EmpRefs the dropped FPS and EPS carry,
        ' so the returns belong to this payroll.
        PR.payrollName = "Acme Ltd" : PR.HMRCOfficeNo = "123" : PR.HMRCOfficeRef = "AB45678" : PR.TaxRef = "123PA00045678"
        DC.SavePayroll(PR)
        ' The sender details, as the advanced settings screen keeps them.
        Dim Adv As New VELROLIXAdvancedSettings.AdvSettings("RTIPRO1", Xml & "UserSettings.xml", "", False)
        ' The sender ID and password match what DropFPS puts in each FPS.
        Adv.SenderID = "ISV123" : Adv.SenderPassword = "testing1"

        ' As 017's startup makes it, and its settings form sets it.
        AF = New BraroLix.cAutoFolder(Xml & "UserSettings.xml", Xml & "Settings.xml", Xml, "SER1", "LIC1-0000-0001", "RTISUB", Dir & "\Settings", Dir, "1234")
        AF.FldrToProcess = Dir & "\In"
        AF.FldrProcessed = Dir & "\Out"
        AF.AIFEnabled = True
        ' This must follow the folder settings, because the tests write into In\XML and read
        ' Out\Processed, Out\Failed and Out\Logs.
        AF.CreateFolderStructure()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, so the run's output goes with it.
        Directory.Delete(Dir, True)
    End Sub

    Private Shared Function NS(ByVal Doc As String) As String
        ' For TYEnd 2026 the year part is Format(25, "00") & "-" & Format(26, "00"), giving
        ' ".../FullPaymentSubmission/25-26/1".
        Return "http://www.govtalk.gov.uk/taxation/PAYE/RTI/" & Doc & "/" & Format(TYEnd - 2001, "00") & "-" & Format(TYEnd - 2000, "00") & "/1"
    End Function

    ''' <summary>An FPS for the payroll, from the program's own builder, dropped into the folder.</summary>
    Private Sub DropFPS(ByVal FN As String, ByVal NINO As String, ByVal PayID As String)
        Dim F As New HmrcRtiXml.cFPS
        F.Init()
        F.SndrName = "ISV123" : F.SndrPassword = "testing1"
        F.HMRCOfficeNo = "123" : F.HMRCOfficeRef = "AB45678"
        F.URI = "1234" : F.PROD = "RTI" : F.VER = "1.0" : F.TIMESTAMP = "2025-06-30T10:00:00"
        F.DocumentNS = NS("FullPaymentSubmission")
        F.RelatedTaxYear = Format(TYEnd - 2001, "00") & "-" & Format(TYEnd - 2000, "00")
        F.StartDoc2013()
        F.InitEmployee2013()
        F.AddFullEmploymentDetails2013(NINO, "Mr", "John", "", "J", "Smith", "1 High St", "Town", "", "", "AB1 2CD", "",
                                       "1980-01-01", "M", "", "", "", "", "", "")
        ' The first argument is the tax year, passed as TYEnd.
        F.AddEmployments2013(TYEnd, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", PayID, "", "", "", "", "",
                             "6000.00", "1200.00", "", "", "", "", "", "")
        F.AddEmploymentPayt(TYEnd, "", False, "M1", "2025-06-30", "", "", "3", "1", "", "", "A", "1257L", "", "",
                             "3000.00", "", "", "2443.84", "", "", "", "", "", "400.00", "", "", "", "", "", "",
                             "", "", "", "", "", "", False, "", False, "", "", False, "", "", "", "", "")
        F.AddEmptNIRec2016("A", "3000.00", "9000.00", "1599.00", "1563.00", "5856.00", "387.45", "1162.35", "156.16", "468.48")
        F.EndDocument2013(0)
        File.WriteAllText(Dir & "\In\XML\" & FN, F.XML)
    End Sub

    ''' <summary>An EPS for the payroll (no payment this period), as a payroll program writes one.</summary>
    Private Sub DropEPS(ByVal FN As String)
        Dim RTY As String = Format(TYEnd - 2001, "00") & "-" & Format(TYEnd - 2000, "00")
        ' PeriodEnd comes out as 2026-04-05, the end of the 25-26 tax year named in
        ' RelatedTaxYear.
        File.WriteAllText(Dir & "\In\XML\" & FN,
            "<GovTalkMessage xmlns=""http://www.govtalk.gov.uk/CM/envelope""><EnvelopeVersion>2.0</EnvelopeVersion><Header/><GovTalkDetails/><Body>" &
            "<IRenvelope xmlns=""" & NS("EmployerPaymentSummary") & """><IRheader><PeriodEnd>" & TYEnd & "-04-05</PeriodEnd></IRheader>" &
            "<EmployerPaymentSummary><EmpRefs><OfficeNo>123</OfficeNo><PayeRef>AB45678</PayeRef></EmpRefs>" &
            "<NoPaymentForPeriod>yes</NoPaymentForPeriod><NoPaymentDates><From>2025-06-06</From><To>2025-07-05</To></NoPaymentDates><RelatedTaxYear>" & RTY & "</RelatedTaxYear></EmployerPaymentSummary></IRenvelope></Body></GovTalkMessage>")
    End Sub

    ''' <summary>The lines of the run's log, its fixed-length records trimmed.</summary>
    Private Function Log() As String()
        ' Single throws unless the run wrote exactly one log file.
        Dim L As String = Directory.GetFiles(Dir & "\Out\Logs").Single()
        Return File.ReadAllLines(L).Select(Function(S) S.Trim()).Where(Function(S) S <> "").ToArray()
    End Function

    Private Function Moved(ByVal Where As String) As String()
        Dim D As String = Dir & "\Out\" & Where & "\XML"
        If Not Directory.Exists(D) Then Return New String() {}
        ' Sub-folders are searched and the names sorted, so the assertions do not depend on layout
        ' or listing order.
        Return Directory.GetFiles(D, "*.xml", SearchOption.AllDirectories).Select(Function(F) Path.GetFileName(F)).OrderBy(Function(F) F).ToArray()
    End Function

    <Fact>
    Public Sub ReturnsDroppedInAreSubmittedMovedAndLogged()
        DropFPS("FPS-A.xml", "AB123456C", "E001")
        DropFPS("FPS-B.xml", "CE654321A", "E002")
        DropEPS("EPS-A.xml")
        ' The statistics server keeps one shared list for the whole class, so the count is taken
        ' before the run and compared as a difference.
        Dim Stats = Function() StatsServer.StatsServer.Records.Where(Function(R) R.Contains("<LicNo>LIC1-0000-0001</LicNo>") AndAlso R.Contains("<TestInLive>No</TestInLive>")).Count()
        Dim Before As Integer = Stats()

        AF.PerformProcess()

        Dim L As String() = Log()
        ' Sorted by name, so the EPS comes first.
        Assert.Equal({"EPS-A.xml", "FPS-A.xml", "FPS-B.xml"}, Moved("Processed"))
        Assert.Empty(Directory.GetFiles(Dir & "\In\XML"))
        ' Expects one "File submitted" line per dropped return.
        Assert.Equal(3, L.Count(Function(S) S.EndsWith(",File submitted")))
        Assert.Contains(L, Function(S) S.EndsWith("Complete - No Errors"))
        ' Each return's receipt came back from the gateway, and its statistics record (the test-in-live
        ' flag unset) reached the server (each kept under the document's name, and under its
        ' correlation ID too).
        Assert.Equal(2, Directory.GetFiles(Dir & "\UserDocs\FPS", "Rec FPS*").Length)
        Assert.Single(Directory.GetFiles(Dir & "\UserDocs\EPS", "Rec EPS*"))
        ' The run must add one statistics record per return, each with this licence number and
        ' TestInLive set to No.
        Assert.Equal(Before + 3, Stats())
    End Sub

    <Fact>
    Public Sub MergedFPSFilesGoAsOneSubmission()
        DropFPS("FPS-A.xml", "AB123456C", "E001")
        DropFPS("FPS-B.xml", "CE654321A", "E002")
        ' Merging is set after the constructor and before the run, so only this test sends the two
        ' FPS together.
        AF.MergeFPS = True

        AF.PerformProcess()

        Assert.Equal({"FPS-A.xml", "FPS-B.xml"}, Moved("Processed"))
        ' Single confirms that only one receipt was written for the two files.
        Dim Rec As String = Directory.GetFiles(Dir & "\UserDocs\FPS", "Rec FPS*").Single()
        Dim Sent As New XmlDocument
        ' With "Rec " removed, the receipt's path names the document that was sent, which must
        ' hold both files' employees.
        Sent.Load(Rec.Replace("Rec ", ""))
        Assert.Equal(2, Sent.GetElementsByTagName("Employee").Count)
    End Sub

    <Fact>
    Public Sub ClosingTheRunWhileItWaitsAsksFirstAndNoLetsItFinish()
        DropFPS("FPS-A.xml", "AB123456C", "E001")
        Dim Asked As String = Nothing, Closed As Boolean = False
        ' This is a Windows Forms timer, so its Tick runs on the test thread while PerformProcess
        ' shows its screen and pumps messages; every 50 ms it looks through the open forms.
        Dim T As New Timer With {.Interval = 50}
        AddHandler T.Tick, Sub()
                               For Each O As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   ' The message box is found by its type name, and its text is
                                   ' read from a private field by reflection before it is answered
                                   ' No.
                                   If O.GetType().Name = "MessageBoxForm" Then
                                       Asked = CStr(O.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(O))
                                       O.Controls.OfType(Of Button).First(Function(B) B.Text.Replace("&", "") = "No").PerformClick()
                                   ElseIf O.Name = "frmProcess" AndAlso Not Closed Then
                                       ' The user closes the screen while the run waits (here for the gateway's answer).
                                       Dim W = CType(O.GetType().GetField("Worker", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(O), Threading.Thread)
                                       ' The screen is closed only once its worker thread is
                                       ' blocked, which is the waiting this test aims at; Closed
                                       ' makes that happen a single time.
                                       If W IsNot Nothing AndAlso (W.ThreadState And Threading.ThreadState.WaitSleepJoin) <> 0 Then
                                           Closed = True
                                           ' BeginInvoke queues the close on the form's own thread
                                           ' instead of closing it from inside the tick.
                                           O.BeginInvoke(Sub() O.Close())
                                       End If
                                   End If
                               Next
                           End Sub
        T.Start()
        AF.PerformProcess()
        T.Stop()
        ' Answering No to the abort prompt must let the run go on, so the file is still processed
        ' and the log shows a clean finish.
        Assert.Equal("Are you sure that you want to abort the process?", Asked)
        Assert.Equal({"FPS-A.xml"}, Moved("Processed"))
        Assert.Contains(Log(), Function(S) S.EndsWith("Complete - No Errors"))
    End Sub

    <Fact>
    Public Sub BrokenFileGoesToFailed()
        ' The envelope is well formed, but its Body holds no return, so the run must fail the file
        ' as invalid.
        File.WriteAllText(Dir & "\In\XML\Broken.xml", "<GovTalkMessage xmlns=""http://www.govtalk.gov.uk/CM/envelope""><Body><Nothing/></Body></GovTalkMessage>")

        AF.PerformProcess()

        Assert.Equal({"Broken.xml"}, Moved("Failed"))
        Assert.Contains(Log(), Function(S) S.EndsWith("Broken.xml,Failed - Invalid File"))
        Assert.Contains(Log(), Function(S) S.EndsWith("Complete - With Errors"))
    End Sub

End Class
