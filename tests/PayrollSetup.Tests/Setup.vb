Imports System.IO
Imports Mono.Data.Sqlite

' Dialogs are answered among all open forms, and a modal one disables every other form (a button
' on it then does nothing when pressed): the jobs run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A data folder as the start lays it: the blank payroll database from data/BlankPayrolls.sql and
''' an empty user settings file, upgraded by the Converter as the program does at start.
''' </summary>
Friend Module Setup

    Function DataFiles() As String
        Dim D As String = Path.Combine(Path.GetTempPath(), "PayrollSetup" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(D, "Settings", "xml"))
        Directory.CreateDirectory(Path.Combine(D, "Settings", "Database"))
        File.WriteAllText(Path.Combine(D, "Settings", "xml", "UserSettings.xml"), "<HSDRTI/>")
        Using C As New SqliteConnection("Data Source=" & Path.Combine(D, "Settings", "Database", "Blank Payrolls.mdb"))
            C.Open()
            Using Cmd As SqliteCommand = C.CreateCommand()
                Cmd.CommandText = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlankPayrolls.sql"))
                Cmd.ExecuteNonQuery()
            End Using
        End Using
        SqliteConnection.ClearAllPools()
        Xunit.Assert.True(New LantaLio.Converter(D, False, "secret").BeginDBOnly())
        Return D
    End Function

    ''' <summary>Answers each dialog that opens while Job runs, as the user would.</summary>
    Sub Answering(Answer As Action(Of Form), Job As Action)
        Dim Tmr As New Timer With {.Interval = 100}
        AddHandler Tmr.Tick, Sub()
                                 For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                     If F.Visible AndAlso F.Modal Then Answer(F)
                                 Next
                             End Sub
        Tmr.Start()
        Try
            Job()
        Finally
            Tmr.Stop()
        End Try
    End Sub

End Module
