Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Submissions through cSubmit to the gateway stand-in (started here on 127.0.0.1), and the archive
''' rule of the submission records, on a payroll database laid out as the program finds it.
''' </summary>
Public Class SubmitterTests
    Implements IDisposable

    ''' <summary>
    ''' A Shared field initializer runs once for the class, so the gateway is started once and every
    ''' test posts to the same URL.
    ''' </summary>
    Private Shared ReadOnly URL As String = StartGateway()
    Private ReadOnly AppData As String = Path.Combine(Path.GetTempPath(), "SubmitterTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Ends with the directory separator because the code under test builds paths by plain
    ''' concatenation, as in Fldr &amp; "Rec FPS-1.xml".
    ''' </summary>
    Private ReadOnly Fldr As String = Path.Combine(AppData, "FPS") & Path.DirectorySeparatorChar

    ''' <summary>The stand-in on a free port of 127.0.0.1, so a gateway already running on its usual port does not clash.</summary>
    Private Shared Function StartGateway() As String
        ' Port 0 makes the OS pick a free port; the listener is stopped at once so the gateway can
        ' bind that port.
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Dim Port As Integer = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
        ' The gateway listens on the root prefix, while posts go to the /submission path returned
        ' below.
        Gateway.Gateway.Start("http://127.0.0.1:" & Port & "/")
        Return "http://127.0.0.1:" & Port & "/submission"
    End Function

    ''' <summary>
    ''' Each test gets its own AppData with an empty payroll database in Settings\Database, the
    ''' place that Query and the archive routine open, under the same AppData given to cSubmit and
    ''' SubmissionRecs.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Fldr)
        Dim DB As String = Path.Combine(AppData, "Settings", "Database")
        Directory.CreateDirectory(DB)
        Using C As New SqliteConnection("Data Source=" & Path.Combine(DB, "Payrolls.mdb"))
            C.Open()
            ' Both submission tables share one column list so rows can move across column for
            ' column; SQLite accepts type names such as MEMO, BIT and TEXT(50) and maps them by
            ' its affinity rules.
            Const Cols As String = "[SubmissionType] TEXT(50), [SenderID] TEXT(50), [TimeStamp] DATETIME, [xmlFile] MEMO, [IRmark] TEXT(255), [Status] TEXT(50), [ClassString] TEXT(50), [documentRef] TEXT(50), [CorrelationID] TEXT(255), [RecFile] MEMO, [ErrorFile] MEMO, [MinDate] DATETIME, [MaxDate] DATETIME, [SubToServer] BIT, [TestServer] BIT, [TestInLive] BIT, [doNotRequestResp] BIT"
            Exec(C, "CREATE TABLE submissions([subID] INTEGER PRIMARY KEY AUTOINCREMENT, " & Cols & ")")
            ' Unlike submissions, ArcSubmissions does not generate subID, so an archived row keeps
            ' the ID it had; the archive test checks for "1".
            Exec(C, "CREATE TABLE ArcSubmissions([subID] LONG PRIMARY KEY, " & Cols & ")")
            Exec(C, "CREATE TABLE Version([Number] LONG, [SubmissionArchiveDate] DATETIME)")
            ' The Version row starts with a null SubmissionArchiveDate; the archive test expects
            ' it to be set to today.
            Exec(C, "INSERT INTO Version([Number]) VALUES (16)")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(AppData, True)
    End Sub

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row, or Nothing for statements with no
    ''' result set, so one helper serves DDL, inserts and single-value queries.
    ''' </summary>
    Private Shared Function Exec(ByVal C As SqliteConnection, ByVal SQL As String) As Object
        Using Cmd As New SqliteCommand(SQL, C)
            Return Cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Opens a fresh connection for every query, so no connection of the test stays open while the
    ''' code under test uses the same file.
    ''' </summary>
    Private Function Query(ByVal SQL As String) As Object
        Using C As New SqliteConnection("Data Source=" & Path.Combine(AppData, "Settings", "Database", "Payrolls.mdb"))
            C.Open()
            Return Exec(C, SQL)
        End Using
    End Function

    ''' <summary>An FPS built by the program's own builder, IRmark included, kept as a file.</summary>
    Private Function WriteFPS(ByVal FN As String, ByRef IRmark As String) As String
        ' The builder's calls run in order: Init, header fields, StartDoc2013, the employee parts,
        ' EndDocument2013. The IRmark is read only after the body is complete.
        Dim F As New HmrcRtiXml.cFPS
        F.Init()
        F.SndrName = "ISV123" : F.SndrPassword = "testing1"
        F.HMRCOfficeNo = "123" : F.HMRCOfficeRef = "AB45678"
        F.URI = "1234" : F.PROD = "RTI" : F.VER = "1.0" : F.TIMESTAMP = "2025-06-30T10:00:00"
        F.DocumentNS = "http://www.govtalk.gov.uk/taxation/PAYE/RTI/FullPaymentSubmission/25-26/1"
        F.ECON = "E1234567890" : F.RelatedTaxYear = "25-26"
        F.StartDoc2013()
        F.InitEmployee2013()
        F.AddFullEmploymentDetails2013("AB123456C", "Mr", "John", "", "J", "Smith", "1 High St", "Town", "", "", "AB1 2CD", "",
                                       "1980-01-01", "M", "", "", "", "", "", "")
        F.AddEmployments2013(2026, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "E001", "", "", "", "", "",
                             "6000.00", "1200.00", "", "", "", "", "", "")
        F.AddEmploymentPayt(2026, "", False, "M1", "2025-06-30", "", "", "3", "1", "", "", "A", "1257L", "", "",
                             "3000.00", "", "", "2443.84", "", "", "", "", "", "400.00", "", "", "", "", "", "",
                             "", "", "", "", "", "", False, "", False, "", "", False, "", "", "", "", "")
        F.AddEmptNIRec2016("A", "3000.00", "9000.00", "1599.00", "1563.00", "5856.00", "387.45", "1162.35", "156.16", "468.48")
        F.EndDocument2013(0)
        ' The IRmark comes back ByRef because the return value is the XML; the file goes into
        ' Fldr, where HMRCSubmitXML reads it by name.
        IRmark = F.GenIRMArk
        File.WriteAllText(Fldr & FN, F.XML)
        Return F.XML
    End Function

    Private Function NewSubmitter(ByVal IRmark As String, ByVal Subs As List(Of String)) As VELROLIXSubmitter.cSubmit
        Dim S As New VELROLIXSubmitter.cSubmit
        ' Sender "7" here is the same 7 that the late-answer test uses for its record and its list
        ' filter.
        S.AppPath = AppData : S.RegPath = "RTISUB" : S.DOCDESC = "FPS" : S.Sender = "7"
        ' Single-element arrays, one entry per document submitted.
        S.GenIRMark = {IRmark} : S.GenClass = {"HMRC-PAYE-RTI-FPS"} : S.GenOffNo = {"123"} : S.GenOffRef = {"AB45678"}
        ' The callbacks append "set ID" or "clear ID" to Subs in call order, so tests can check
        ' which ran and in what sequence.
        S.SetSubmitted = Sub(CorrID As String, ID As String) Subs.Add("set " & ID)
        S.ClearSubmitted = Sub(CorrID As String, ID As String) Subs.Add("clear " & ID)
        Return S
    End Function

    <Fact>
    Public Sub FPSSubmittedComesBackAcceptedWithItsIRmark()
        Dim IRmark As String = ""
        WriteFPS("FPS-1.xml", IRmark)
        Dim Subs As New List(Of String)
        Dim Moved As New List(Of String)
        Dim Rec As String = ""
        ' Rec is ByRef and receives the path of the saved answer. Moved collects each string the
        ' code hands to the second-argument callback.
        Dim Ok As Boolean = NewSubmitter(IRmark, Subs).HMRCSubmitXML(Nothing, Sub(T As String) Moved.Add(T), URL, Fldr, "FPS-1.xml", "Report Type: Full Payment Submission", "FPS", Rec, True)

        Assert.True(Ok)
        Assert.Equal(Fldr & "Rec FPS-1.xml", Rec)
        Dim R As New XmlDocument
        R.Load(Rec)
        Assert.Equal("response", R.GetElementsByTagName("Qualifier")(0).InnerText)
        Assert.Contains(IRmark, R.GetElementsByTagName("IRmarkReceipt")(0).InnerText)
        ' Exactly one callback call, with "FPS".
        Assert.Equal({"FPS"}, Moved.ToArray())
        ' On success the record is only set, never cleared; compare the error test, which gets
        ' "set 1" then "clear 1".
        Assert.Equal({"set 1"}, Subs.ToArray())
        Assert.Equal("SUCCESS", Query("SELECT Status FROM submissions WHERE subID=1"))
        Assert.Equal(IRmark, Query("SELECT IRmark FROM submissions WHERE subID=1"))
        ' The record points at the answer named by its correlation ID too.
        Dim CorrID As String = Query("SELECT CorrelationID FROM submissions WHERE subID=1")
        ' The answer exists twice: under the plain "Rec " & name (Rec above) and under "Rec " &
        ' CorrID & name, which RecFile points at. Both copies hold the same text.
        Assert.Equal(Fldr & "Rec " & CorrID & " FPS-1.xml", Query("SELECT RecFile FROM submissions WHERE subID=1"))
        Assert.Equal(File.ReadAllText(Rec), File.ReadAllText(Fldr & "Rec " & CorrID & " FPS-1.xml"))
        ' The answer was deleted from the gateway once kept.
        Assert.Contains("<Qualifier>error</Qualifier>", Gateway.Gateway.Handle(
            "<GovTalkMessage xmlns='http://www.govtalk.gov.uk/CM/envelope'><EnvelopeVersion>2.0</EnvelopeVersion><Header><MessageDetails><Class>HMRC-PAYE-RTI-FPS</Class><Qualifier>poll</Qualifier><Function>submit</Function><CorrelationID>" & CorrID & "</CorrelationID></MessageDetails></Header></GovTalkMessage>", URL))
    End Sub

    <Fact>
    Public Sub WrongIRmarkComesBackWithTheError()
        Dim IRmark As String = ""
        Dim Xml As String = WriteFPS("FPS-2.xml", IRmark)
        ' One figure changed after the mark was made: the mark no longer matches the body.
        Xml = Xml.Replace("3000.00", "3000.01")
        Dim Subs As New List(Of String)
        Dim Rec() As String = Nothing
        ' The string variant takes documents and file names as parallel arrays; it returns one
        ' Boolean per document and fills Rec with one path per document.
        Dim Res() As Boolean = NewSubmitter(IRmark, Subs).HMRCSubmitXMLString(Nothing, Nothing, URL, {Xml}, Fldr, {"FPS-2.xml"}, "FPS", "FPS", Rec, True)

        Assert.False(Res(0))
        ' An error answer is saved as "Err " & name, and ErrorFile points at "Err " & CorrID &
        ' name.
        Assert.Equal(Fldr & "Err FPS-2.xml", Rec(0))
        Dim E As New XmlDocument
        E.Load(Rec(0))
        Assert.Equal("error", E.GetElementsByTagName("Qualifier")(0).InnerText)
        Assert.Equal("2021", E.GetElementsByTagName("Number")(0).InnerText)
        Assert.StartsWith("The supplied IRmark is incorrect: received " & IRmark, E.GetElementsByTagName("Text")(0).InnerText)
        Assert.Equal({"set 1", "clear 1"}, Subs.ToArray())
        Assert.Equal("ERROR", Query("SELECT Status FROM submissions WHERE subID=1"))
        Assert.Equal(Fldr & "Err " & Query("SELECT CorrelationID FROM submissions WHERE subID=1") & " FPS-2.xml", Query("SELECT ErrorFile FROM submissions WHERE subID=1"))
    End Sub

    <Fact>
    Public Sub ASecondDocumentOfTheSameNameKeepsTheFirstAndItsAnswerWhereItsRecordPoints()
        ' The forms name a document by type, payroll and day, and delete it when they close.
        Dim IRmark As String = ""
        Dim Rec As String = ""
        ' Two passes write, submit and delete a file of the same name, as the forms do. The fixed
        ' TIMESTAMP makes both passes build the same document and mark, so IRmark, which holds the
        ' second pass's mark, fits both kept files.
        For Each Pass As Integer In {1, 2}
            WriteFPS("FPS-1.xml", IRmark)
            Assert.True(NewSubmitter(IRmark, New List(Of String)).HMRCSubmitXML(Nothing, Nothing, URL, Fldr, "FPS-1.xml", "FPS", "FPS", Rec, True))
            File.Delete(Fldr & "FPS-1.xml")
        Next
        ' xmlFile holds the path of each kept copy; different paths show that the second copy did
        ' not overwrite the first.
        Dim Kept() As String = {CStr(Query("SELECT xmlFile FROM submissions WHERE subID=1")), CStr(Query("SELECT xmlFile FROM submissions WHERE subID=2"))}
        Assert.NotEqual(Kept(0), Kept(1))
        Assert.All(Kept, Sub(K) Assert.Contains(IRmark, File.ReadAllText(K)))
        ' Each record points at its own answer; the answer under the plain name is the latest.
        Dim CorrIDs() As String = {CStr(Query("SELECT CorrelationID FROM submissions WHERE subID=1")), CStr(Query("SELECT CorrelationID FROM submissions WHERE subID=2"))}
        Assert.NotEqual(CorrIDs(0), CorrIDs(1))
        For i As Integer = 0 To 1
            Assert.Contains("<CorrelationID>" & CorrIDs(i) & "</CorrelationID>", File.ReadAllText(CStr(Query("SELECT RecFile FROM submissions WHERE subID=" & (i + 1)))))
        Next
        ' Rec comes from the last pass, so the plain-named answer carries the second correlation
        ' ID.
        Assert.Contains("<CorrelationID>" & CorrIDs(1) & "</CorrelationID>", File.ReadAllText(Rec))
    End Sub

    <Fact>
    Public Sub ALateAnswerFetchedByRequestResponsesIsKeptUnderTheDocumentsName()
        Dim IRmark As String = ""
        Dim Xml As String = WriteFPS("FPS-1.xml", IRmark)
        ' Acknowledged, its answer not polled yet: the record stays AWAITING and points at the copy kept as sent, as cSubmit leaves it.
        Dim Ack As New XmlDocument
        ' Posting through Gateway.Handle directly yields an acknowledgement with a correlation ID,
        ' with no poll and no cSubmit.
        Ack.LoadXml(Gateway.Gateway.Handle(Xml, URL))
        Dim CorrID As String = Ack.GetElementsByTagName("CorrelationID")(0).InnerText
        File.WriteAllText(Fldr & "Sub " & CorrID & " FPS-1.xml", Xml)
        Dim DA As VELROLIXSubmissions.cDataAccess = VELROLIXSubmissions.SubmissionRecs.GetDataAccessComp("RTISUB", AppData)
        DA.AddSubmission("7", "FPS", Fldr & "Sub " & CorrID & " FPS-1.xml", VELROLIXSubmissions.cDataAccess.AWAITING, IRmark, "HMRC-PAYE-RTI-FPS", "123/AB45678", CorrID, "", "")
        Using R As New VELROLIXSubmitter.reqResp With {.SData = DA, .SubServer = URL}
            ' The list is filled as the form would show it, filtered by {7}, the sender the record
            ' was added with.
            R.ListView1.Items.AddRange(DA.GetAwaitingResponseLVI(Nothing, {7}).ToArray())
            R.Show()
            ' The button is found by its caption. The status check right after the click relies on
            ' the click handler finishing the poll before it returns; column 3 shows the status.
            R.Controls.OfType(Of Button)().Single(Function(B) B.Text = "Request Responses").PerformClick()
            Assert.Equal("SUCCESS", R.ListView1.Items(0).SubItems(3).Text)
        End Using
        ' Closed only after the form is disposed, since the form uses DA through SData.
        DA.Close()
        ' View Receipt opens the plain name, View Response the record's: both hold this answer.
        Assert.Contains("<CorrelationID>" & CorrID & "</CorrelationID>", File.ReadAllText(Fldr & "Rec FPS-1.xml"))
        Assert.Equal(Fldr & "Rec " & CorrID & " FPS-1.xml", Query("SELECT RecFile FROM submissions WHERE subID=1"))
        Assert.Contains("<CorrelationID>" & CorrID & "</CorrelationID>", File.ReadAllText(Fldr & "Rec " & CorrID & " FPS-1.xml"))
    End Sub

    <Fact>
    Public Sub ArchiveSubmissionsMovesAnsweredRecordsOlderThanThePreviousTaxYear()
        ' The current tax year starts on 6 April, a year earlier if today is before it. For
        ' example, on 2025-03-01 TYStart is 2024-04-06, Before is 2023-04-05 and After is
        ' 2023-04-07, either side of the previous tax year's start.
        Dim TYStart As New Date(Today.Year, 4, 6)
        If Today < TYStart Then TYStart = TYStart.AddYears(-1)
        Dim Before As String = TYStart.AddYears(-1).AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss")
        Dim After As String = TYStart.AddYears(-1).AddDays(1).ToString("yyyy-MM-dd HH:mm:ss")
        Using C As New SqliteConnection("Data Source=" & Path.Combine(AppData, "Settings", "Database", "Payrolls.mdb"))
            C.Open()
            Exec(C, "INSERT INTO submissions(SubmissionType, SenderID, [TimeStamp], Status) VALUES ('FPS', '7', '" & Before & "', 'SUCCESS')")
            Exec(C, "INSERT INTO submissions(SubmissionType, SenderID, [TimeStamp], Status) VALUES ('FPS', '7', '" & Before & "', 'AWAITING')")
            ' Only row 1 is both answered and older than the previous tax year; row 2 is old but
            ' AWAITING, and row 3 is answered but too recent.
            Exec(C, "INSERT INTO submissions(SubmissionType, SenderID, [TimeStamp], Status) VALUES ('EPS', '7', '" & After & "', 'SUCCESS')")
        End Using

        VELROLIXSubmissions.SubmissionRecs.ArchiveSubmissions("RTISUB", AppData)

        Assert.Equal("1", CStr(Query("SELECT group_concat(subID) FROM ArcSubmissions")))
        Assert.Equal("2,3", CStr(Query("SELECT group_concat(subID) FROM submissions")))
        ' The run stamps today's date into Version.
        Assert.Equal(Today, CDate(Query("SELECT SubmissionArchiveDate FROM Version")))
        ' Run again the same day, the rule does nothing more.
        Query("UPDATE submissions SET Status='SUCCESS' WHERE subID=2")
        VELROLIXSubmissions.SubmissionRecs.ArchiveSubmissions("RTISUB", AppData)
        Assert.Equal("2,3", CStr(Query("SELECT group_concat(subID) FROM submissions")))
    End Sub
End Class
