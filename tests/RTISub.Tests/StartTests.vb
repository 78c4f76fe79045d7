Imports System.IO
Imports System.Reflection
Imports System.Threading.Tasks
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' RTISub's start behind the licence check, on a data folder freshly laid by data/install.sh. The
''' licence details are set as a passed check leaves them; the check itself is not run.
''' </summary>
Public Class StartTests
    Implements IDisposable

    ''' <summary>
    ''' This is the fixed folder install.sh lays out and the start works on.
    ''' </summary>
    Private Const Data As String = "/usr/share/RTI Submission"
    ''' <summary>
    ''' A unique name, so an existing install can be set aside and put back unharmed.
    ''' </summary>
    Private ReadOnly Kept As String = Data & " kept " & Guid.NewGuid().ToString("N")

    Public Sub New()
        If Directory.Exists(Data) Then Directory.Move(Data, Kept)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled SQLite connections are closed first so that none still holds the database while
        ' the folder is deleted.
        SqliteConnection.ClearAllPools()
        If Directory.Exists(Data) Then Directory.Delete(Data, True)
        If Directory.Exists(Kept) Then Directory.Move(Kept, Data)
    End Sub

    Private Shared Function Friendly(Asm As String, TypeName As String) As Type
        Return Assembly.Load(Asm).GetType(TypeName, True)
    End Function

    <Fact>
    Public Sub StartUpgradesTheDatabaseCreatesTheFoldersAndSetsTheDefaults()
        Dim Root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' The loop walks up from the build output to the folder holding data/install.sh; if none
        ' has it, Root.Parent becomes Nothing and the loop throws.
        Do Until File.Exists(Path.Combine(Root.FullName, "data", "install.sh"))
            Root = Root.Parent
        Loop
        ' UseShellExecute False starts bash directly; the quotes keep the spaced paths as single
        ' arguments.
        Using P As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Root.FullName, "data", "install.sh") & """ ""RTI Submission""") With {.UseShellExecute = False})
            P.WaitForExit()
            Assert.Equal(0, P.ExitCode)
        End Using

        Dim Lic As Type = Friendly("RenveRa", "RenveRa.Licensing")
        Lic.GetMethod("SetDetails").Invoke(Nothing, {"P"})
        For Each F As String In {"LicNo", "SerNo", "PinNo"}
            Lic.GetField(F).SetValue(Nothing, "")
        Next
        Dim App As Object = Friendly("RTISub", "RTISub.My.MyProject").GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing)
        Dim Args As Object() = {False}
        ' StartLicensed runs on a worker task so that a blocking message box shows up as a timeout
        ' instead of a hang. If its parameter is ByRef, Invoke writes the new value back into
        ' Args, which is where Args(0) is read from.
        Assert.True(Task.Run(Sub() App.GetType().GetMethod("StartLicensed", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(App, Args)).Wait(TimeSpan.FromMinutes(2)), "the start showed a message box")
        Assert.False(CBool(Args(0)))

        Using C As New SqliteConnection("Data Source=" & Data & "/Settings/Database/Payrolls.mdb")
            C.Open()
            ' The Version table's highest number shows how far the upgrade ran.
            Assert.Equal(16L, CLng(New SqliteCommand("SELECT Max([Number]) FROM Version", C).ExecuteScalar()))
        End Using
        For Each F As String In {"FPS", "EPS", "EAS", "NVR", "EYU", "P45", "P60", "EXB", "NESTAE", "PAYROLL", "RTINOT"}
            Assert.True(Directory.Exists(Data & "/UserDocs/" & F), F)
        Next
        Dim USF As New Xml.XmlDocument
        USF.Load(Data & "/Settings/xml/UserSettings.xml")
        Assert.Equal("4", USF.SelectSingleNode("HSDRTI/Defaults").InnerText)
        Assert.Equal("C", USF.SelectSingleNode("HSDRTI/AdvancedSettings/BSSubType").InnerText)
    End Sub

End Class
