Imports System.IO
Imports JalriLix
Imports Xunit

''' <summary>
''' Usage statistics through SubmitStats as 012's SubStats sends them (new mode): queued in
''' xmlPath\submissions and posted to the LicTest address, here the statistics stand-in (started
''' here on 127.0.0.1).
''' </summary>
Public Class SubmitStatsTests
    Implements IDisposable

    Private Shared ReadOnly ServerStarted As Boolean = StartServer()
    ' The code adds file names straight onto xmlPath, as the program's "...\xml\" paths.
    Private ReadOnly XmlPath As String = Path.Combine(Path.GetTempPath(), "StatsTests" & Guid.NewGuid().ToString("N")) & "\"
    Private ReadOnly USF As String = XmlPath & "UserSettings.xml"

    Private Shared Function StartServer() As Boolean
        StatsServer.StatsServer.Start()
        Return True
    End Function

    Public Sub New()
        Assert.True(ServerStarted)
        Directory.CreateDirectory(XmlPath)
        File.WriteAllText(USF, "<HSDRTI />")
        SetLicTest("http://127.0.0.1:8733/lictest.aspx")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each F As String In {"Settings.xml", "UserSettings.xml", "submissions"}
            File.Delete(XmlPath & F)
        Next
        Directory.Delete(XmlPath, True)
    End Sub

    Private Sub SetLicTest(ByVal URL As String)
        File.WriteAllText(XmlPath & "Settings.xml", "<HSDRTI><Servers><LicTest>" & URL & "</LicTest></Servers></HSDRTI>")
    End Sub

    Private Shared Function Record(ByVal CorrID As String) As String
        Return SubmitStats.BuildXML("RTI Submission", "1.0", "FPS", "RTIPRO1", "LIC1", "SER1", "123", "AB45678", "3",
                                    "", "", "", "1", "", "", "", "", "", False, "0", True, "Accepted", CorrID, "9123", "")
    End Function

    Private Shared Function Taken(ByVal CorrID As String) As Boolean
        SyncLock StatsServer.StatsServer.Records
            Return StatsServer.StatsServer.Records.Exists(Function(R) R.Contains("<CorrelationID>" & CorrID & "</CorrelationID>"))
        End SyncLock
    End Function

    <Fact>
    Public Sub QueuedRecordReachesTheServerAndQueueIsCleared()
        Dim CorrID As String = Guid.NewGuid().ToString("N")
        Assert.True(SubmitStats.SubmitXML(XmlPath, Record(CorrID), False, False, USF))
        Assert.True(Taken(CorrID))
        Assert.Equal("", File.ReadAllText(XmlPath & "submissions"))
    End Sub

    ' A post that does not get through leaves the record queued; the next post carries it too.
    <Fact>
    Public Sub RecordStaysQueuedUntilAPostIsTaken()
        Dim First As String = Guid.NewGuid().ToString("N"), Second As String = Guid.NewGuid().ToString("N")
        SetLicTest("http://127.0.0.1:1/lictest.aspx")
        Assert.False(SubmitStats.SubmitXML(XmlPath, Record(First), False, False, USF))
        Assert.NotEqual("", File.ReadAllText(XmlPath & "submissions"))
        Assert.False(Taken(First))

        SetLicTest("http://127.0.0.1:8733/lictest.aspx")
        Assert.True(SubmitStats.SubmitXML(XmlPath, Record(Second), False, False, USF))
        Assert.True(Taken(First) AndAlso Taken(Second))
        Assert.Equal("", File.ReadAllText(XmlPath & "submissions"))
    End Sub

    ' A queue that another program keeps locked costs this record, not the caller's wait.
    <Fact>
    Public Sub ALockedQueueGivesUpInsteadOfWaiting()
        Using Held As New FileStream(XmlPath & "submissions", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            Dim Post = Threading.Tasks.Task.Run(Function() SubmitStats.SubmitXML(XmlPath, Record(Guid.NewGuid().ToString("N")), False, False, USF))
            Assert.True(Post.Wait(TimeSpan.FromSeconds(30)))
            Assert.False(Post.Result)
        End Using
    End Sub

End Class
