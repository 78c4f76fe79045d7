Imports System.IO
Imports System.Threading.Tasks
Imports Xunit

''' <summary>
''' A data folder as the start lays it: "Blank Payrolls.mdb" made from data/BlankPayrolls.sql by
''' sqlite3, and a user settings file that names no other database; then the Converter's upgrade.
''' </summary>
Friend Module PayrollDb

    Function NewDataFiles() As String
        Dim D As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(D, "Settings", "xml"))
        Directory.CreateDirectory(Path.Combine(D, "Settings", "Database"))
        File.WriteAllText(Path.Combine(D, "Settings", "xml", "UserSettings.xml"), "<HSDRTI/>")
        Dim P As New ProcessStartInfo("sqlite3", """" & Path.Combine(D, "Settings", "Database", "Blank Payrolls.mdb") & """") With {
            .RedirectStandardInput = True, .UseShellExecute = False}
        Using S As Process = Process.Start(P)
            S.StandardInput.Write(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlankPayrolls.sql")))
            S.StandardInput.Close()
            S.WaitForExit()
            Assert.Equal(0, S.ExitCode)
        End Using
        Return D
    End Function

    ''' <summary>The upgraded Payrolls.mdb of a new data folder.</summary>
    Function Upgraded() As String
        Return Upgrade(NewDataFiles())
    End Function

    Function Upgrade(ByVal D As String) As String
        Dim OK As Boolean
        Within(Sub() OK = New LantaLio.Converter(D, False, "secret").BeginDBOnly())
        Assert.True(OK)
        Return Path.Combine(D, "Settings", "Database", "Payrolls.mdb")
    End Function

    ''' <summary>Runs a job of the program; on an error it shows a message box and would wait there.</summary>
    Sub Within(ByVal Job As Action)
        Assert.True(Task.Run(Job).Wait(TimeSpan.FromMinutes(2)), "the job showed a message box")
    End Sub

    ''' <summary>Runs a job of the program on this thread; the message boxes it shows are counted and closed.</summary>
    Function Messages(ByVal Job As Action) As Integer
        Dim Shown As Integer = 0
        Dim T As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               For Each O As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray()
                                   If O.GetType().Name = "MessageBoxForm" Then Shown += 1 : O.Close()
                               Next
                           End Sub
        T.Start()
        Try
            Job()
        Finally
            T.Stop()
        End Try
        Return Shown
    End Function

    Sub Exec(ByVal Db As String, ByVal Sql As String)
        Using C As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Db)
            C.Open()
            Using Cmd As New Mono.Data.Sqlite.SqliteCommand(Sql, C)
                Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Module
