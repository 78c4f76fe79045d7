Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Tools > Backup and Tools > Restore from backup: cBackUp as the menus set it up, then the
''' worker beneath the restore form (cRestorer), with the form's options all ticked.
''' </summary>
Public Class BackupRestoreTests
    Implements IDisposable

    Private ReadOnly AppName As String = "Backup Tests " & Path.GetRandomFileName()
    Private ReadOnly AppDataPath As String
    Private ReadOnly BackUpFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    ''' <summary>
    ''' The data folder where the program keeps it (Properties.AppDataPath), with the user
    ''' settings naming the backup folder, a blank database holding one payroll, and a document.
    ''' </summary>
    Public Sub New()
        Dim P As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        If Not P.EndsWith("\") Then P &= "\"
        AppDataPath = P & My.Application.Info.CompanyName & "\" & AppName
        Directory.CreateDirectory(Path.Combine(AppDataPath, "Settings", "xml"))
        Directory.CreateDirectory(Path.Combine(AppDataPath, "Settings", "Database"))
        Directory.CreateDirectory(Path.Combine(AppDataPath, "UserDocs", "Submission History"))
        File.WriteAllText(UserSettings, "<HSDRTI><Locations><Backup>" & BackUpFolder & "</Backup></Locations></HSDRTI>")
        Sql(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlankPayrolls.sql")))
        Sql("INSERT INTO payrolls(payrollName) VALUES(?)", "Acme Ltd")
        File.WriteAllText(Document, "first")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(AppDataPath, True)
        If Directory.Exists(BackUpFolder) Then Directory.Delete(BackUpFolder, True)
    End Sub

    Private ReadOnly Property UserSettings As String
        Get
            Return Path.Combine(AppDataPath, "Settings", "xml", "UserSettings.xml")
        End Get
    End Property

    Private ReadOnly Property Document As String
        Get
            Return Path.Combine(AppDataPath, "UserDocs", "Submission History", "FPS-1.xml")
        End Get
    End Property

    <Fact>
    Public Sub RestoreBringsBackWhatWasBackedUp()
        Dim Where As String = BackUp()
        Assert.StartsWith(Path.Combine(BackUpFolder, AppName), Where)
        Sql("UPDATE payrolls SET payrollName=?", "Changed")
        File.WriteAllText(Document, "second")

        Assert.True(Restore(Where, "RTI Restore"))
        Assert.Equal("Acme Ltd", Sql("SELECT payrollName FROM payrolls"))
        Assert.Equal("first", File.ReadAllText(Document))
    End Sub

    <Fact>
    Public Sub BackupOfANewerDatabaseIsRefused()
        Sql("UPDATE Version SET [Number]=?", 2)
        Dim Where As String = BackUp()
        Sql("UPDATE Version SET [Number]=?", 1)
        Sql("UPDATE payrolls SET payrollName=?", "Changed")

        Assert.False(Restore(Where, "Invalid Option"))
        Assert.Equal("Changed", Sql("SELECT payrollName FROM payrolls"))
    End Sub

    <Fact>
    Public Sub BackupOfAnOlderDatabaseIsRestoredThenUpgraded()
        Dim Where As String = BackUp()
        Assert.True(Upgrade())
        Dim Current As Long = CLng(Sql("SELECT MAX(Number) FROM Version"))
        Assert.True(Current > 1)

        Assert.True(Restore(Where, "RTI Restore"))
        Assert.Equal(1L, CLng(Sql("SELECT MAX(Number) FROM Version")))
        ' The menu then reconnects and runs UpgradeDB(True).
        Assert.True(Upgrade())
        Assert.Equal(Current, CLng(Sql("SELECT MAX(Number) FROM Version")))
        Assert.Equal("Acme Ltd", Sql("SELECT payrollName FROM payrolls"))
    End Sub

    ''' <summary>As mainMenu's Backup does it, once its message box is answered OK.</summary>
    Private Function BackUp() As String
        Dim B As New HSDRTIBackUp.cBackUp()
        B.AppDataPath = AppDataPath
        B.UserSettings = UserSettings
        B.AppName = AppName
        Dim Where As String = B.NextLocation
        Assert.True(B.BackUpProcess())
        Assert.Equal(Where, B.Location)
        Return Where
    End Function

    ''' <summary>
    ''' What frmMain's Restore button starts; the message box the restore ends with is answered
    ''' and must carry Caption.
    ''' </summary>
    Private Function Restore(ByVal Folder As String, ByVal Caption As String) As Boolean
        Dim R As New RTIRestore.cRestorer
        R.RestoreLoc = Folder
        R.AppName = AppName
        R.RestoreSettings = True
        R.RestoreDatabase = True
        R.RestoreSubFiles = True
        Dim Captions As New List(Of String)
        Dim Done As Boolean = Answering(AddressOf R.Restore, Captions)
        Assert.Equal({Caption}, Captions)
        Return Done
    End Function

    ''' <summary>Runs Job, pressing OK on each message box it shows; gives their captions in order.</summary>
    Private Function Answering(ByVal Job As Func(Of Boolean), ByVal Captions As List(Of String)) As Boolean
        Dim Running As Boolean = True
        Dim Seen As New HashSet(Of Form)
        Dim Presser As New Threading.Thread(
            Sub()
                Do While Running
                    Try
                        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                            If F.GetType().Name.Contains("MessageBox") AndAlso Seen.Add(F) Then
                                Captions.Add(F.Text.Trim())
                                F.BeginInvoke(New MethodInvoker(AddressOf F.Close))
                            End If
                        Next
                    Catch ex As InvalidOperationException
                    End Try
                    Threading.Thread.Sleep(100)
                Loop
            End Sub)
        Presser.IsBackground = True
        Presser.Start()
        Try
            Return Job()
        Finally
            Running = False
        End Try
    End Function

    Private Function Upgrade() As Boolean
        Return New LantaLio.Converter(AppDataPath, False, "secret").BeginPayrollOnly()
    End Function

    ''' <summary>Runs one statement on the program's database; gives the first value it reads.</summary>
    Private Function Sql(ByVal Q As String, ByVal ParamArray Values() As Object) As Object
        Dim DB As String = Path.GetFullPath(Path.Combine(AppDataPath, "Settings", "Database", "Payrolls.mdb"))
        Using C As New SqliteConnection("Data Source=" & DB)
            C.Open()
            Using Cmd As New SqliteCommand(Q, C)
                For Each V As Object In Values
                    Cmd.Parameters.Add(New SqliteParameter With {.Value = V})
                Next
                Return Cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Class
