Imports System.IO
Imports System.Threading.Tasks
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Retrieving notices as the notices windows do (HSDDPS.cDPS), from the notices service stand-in started
''' on a free port of 127.0.0.1, into a payroll database made from data/BlankPayrolls.sql.
''' </summary>
Public Class NoticesTests
    Implements IDisposable
    ''' <summary>
    ''' Each instance gets its own temporary folder. Served holds the XML files the notices service
    ''' returns, and Db is created inside the same folder.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "NoticesTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Served As String = Path.Combine(Dir, "served")
    Private ReadOnly DC As AlveNia.DataConnection
    Private ReadOnly DPS As HSDDPS.cDPS
    Private ReadOnly Db As String = Path.Combine(Dir, "Payrolls.mdb")
    ' As the program's PayrollsData.LoadPRDataForDPS: the payroll's sender details, reference and mark.
    Private ReadOnly LoadPR As HSDDPS.LoadPRDataForDPS =
        Sub(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef tr As String, ByRef HWM As Integer, ByRef Typ As String)
            SN = "SENDER1" : SP = "secret" : tr = "123/A6" : HWM = DC.HighWaterMark(Typ, i)
        End Sub

    Public Sub New()
        Directory.CreateDirectory(Served)
        Dim Root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Climbs from the test binary's folder to the first ancestor whose data folder holds
        ' BlankPayrolls.sql.
        Do Until File.Exists(Path.Combine(Root.FullName, "data", "BlankPayrolls.sql"))
            Root = Root.Parent
        Loop
        Using C As New SqliteConnection("Data Source=" & Db)
            C.Open()
            Using Cmd As SqliteCommand = C.CreateCommand()
                ' The whole script runs as one command text, and SQLite executes each statement in
                ' it in turn.
                Cmd.CommandText = File.ReadAllText(Path.Combine(Root.FullName, "data", "BlankPayrolls.sql"))
                Cmd.ExecuteNonQuery()
            End Using
        End Using
        DC = New AlveNia.DataConnection(Db, "")
        ' Binding to port 0 makes the OS pick a free port. The listener is stopped so the notices
        ' service can bind that port itself.
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Dim Port As Integer = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
        NoticesService.NoticesService.Start("http://127.0.0.1:" & Port & "/", Served)
        ' The DPS server address cDPS reads from its settings file points at the port just chosen.
        File.WriteAllText(Path.Combine(Dir, "Settings.xml"), "<HSDRTI><Servers><DPS>http://127.0.0.1:" & Port & "/dps</DPS></Servers></HSDRTI>")
        DPS = New HSDDPS.cDPS(Path.Combine(Dir, "Settings.xml"), "1234", DC, LoadPR)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        NoticesService.NoticesService.Stop()
        ' Pooled SQLite connections would keep the database file open. Clearing the pools lets the
        ' recursive delete remove it.
        SqliteConnection.ClearAllPools()
        Directory.Delete(Dir, True)
    End Sub

    Private Shared Function Notice(ByVal Typ As String, ByVal EmpRef As String, ByVal Seq As Integer) As String
        ' The issue date is written year first, with a fixed NINO and surname. Type, employer
        ' reference and sequence number vary per call.
        Return "<Notice Type=""" & Typ & """ EmployerRef=""" & EmpRef & """ SequenceNumber=""" & Seq & """ Issued=""2026-12-01""><NINO>AB123456C</NINO><Surname>Smith</Surname></Notice>"
    End Function

    ''' <summary>Runs a job of the program; on an error it shows a message box and would wait there.</summary>
    Private Shared Sub Within(ByVal Job As Action)
        ' The job runs on a pool thread and gets a minute. A message box left open blocks the job,
        ' so Wait returns False and the assertion reports why.
        Assert.True(Task.Run(Job).Wait(TimeSpan.FromMinutes(1)), "the job showed a message box")
    End Sub

    <Fact>
    Public Sub TwoKindsAreFetchedKeptInTheirFoldersAndListedForThePayroll()
        ' Two notices are for the reference LoadPR gives the payroll. The P6 with another
        ' reference sits in Served as well.
        File.WriteAllText(Path.Combine(Served, "a.xml"), Notice("P6", "123/A6", 1))
        File.WriteAllText(Path.Combine(Served, "b.xml"), Notice("SL1", "123/A6", 1))
        File.WriteAllText(Path.Combine(Served, "c.xml"), Notice("P6", "999/ZZ", 2))
        Dim P6 As String = Directory.CreateDirectory(Path.Combine(Dir, "P6NOT")).FullName
        Dim SL1 As String = Directory.CreateDirectory(Path.Combine(Dir, "SL1NOT")).FullName
        ' The P6 folder already holds another reference's notice. Listing still returns only the
        ' fetched file, so List filters by payroll.
        File.WriteAllText(Path.Combine(P6, "other.xml"), Notice("P6", "999/ZZ", 2))
        Within(
            Sub()
                Dim N As Integer = 0
                ' N is shared between both fetches, so the P6 file is numbered 1 and the SL1 file
                ' 2, as the listings below expect.
                Assert.Single(DPS.Fetch(1, "P6", Function() Path.Combine(P6, "P6NOT-" & Threading.Interlocked.Increment(N) & ".xml")))
                Assert.Single(DPS.Fetch(1, "SL1", Function() Path.Combine(SL1, "SL1NOT-" & Threading.Interlocked.Increment(N) & ".xml")))
                ' After the fetch, the high water mark stored for P6 on payroll 1 equals the
                ' fetched notice's sequence, 1.
                Assert.Equal(1, DC.HighWaterMark("P6", 1))
                ' Past the high water mark there is nothing new.
                Assert.Empty(DPS.Fetch(1, "P6", Function() Path.Combine(P6, "again.xml")))
                Dim L6 As List(Of String) = DPS.List(1, P6), L1 As List(Of String) = DPS.List(1, SL1)
                Assert.Equal({Path.Combine(P6, "P6NOT-1.xml")}, L6.ToArray())
                Assert.Equal({Path.Combine(SL1, "SL1NOT-2.xml")}, L1.ToArray())
                Assert.Contains("SL1", File.ReadAllText(L1(0)))
            End Sub)
    End Sub

    <Fact>
    Public Sub ExportWritesEachNoticesIssueDateInTheImportExportDateFormat()
        ' The export needs a payroll name, which its output file name carries.
        Using C As New SqliteConnection("Data Source=" & Db)
            C.Open()
            Using Cmd As New SqliteCommand("INSERT INTO payrolls (payrollName) VALUES (@N)", C)
                Cmd.Parameters.AddWithValue("@N", "Acme Ltd")
                Cmd.ExecuteNonQuery()
            End Using
        End Using
        File.WriteAllText(Path.Combine(Served, "a.xml"), Notice("P6", "123/A6", 1))
        Dim Out As String = Directory.CreateDirectory(Path.Combine(Dir, "export")).FullName
        ' Notifications > Export Messages as mainMenu opens it, the dates in the Import\Export option's
        ' format (AdvSettings.DateFormat, DD/MM/YYYY unless changed; Advanced Settings takes it in lower case too).
        Dim F As New HSDDPS.frmDPSExp With {.DataCon = DC, .P6NOTFolder = Directory.CreateDirectory(Path.Combine(Dir, "P6NOT")).FullName,
            .VENDORID = "1234", .AppSettingsFile = Path.Combine(Dir, "Settings.xml"), .LoadPRDataForDPS = LoadPR, .DefPath = Out, .CSVDateFormat = "dd/mm/yyyy",
            .ValidateFolder = Function(T, Caption) True, .MoveDPS = Sub(T, Fldr) Return,
            .DPSNextFileName = Function(Fldr As String, T As String, PR As String, Ext As String, ByRef FN As String) Path.Combine(Fldr, T & "-" & PR & "." & Ext)}
        F.Show()
        ' Export, its message box closed as the user would.
        Dim Tmr As New Timer With {.Interval = 100}
        AddHandler Tmr.Tick, Sub()
                                 ' Forms are matched by class name, and only MessageBoxForm
                                 ' instances are closed. The ticks run while the Export click's
                                 ' message box pumps messages.
                                 For Each O As Form In Application.OpenForms.Cast(Of Form).Where(Function(X) X.GetType().Name = "MessageBoxForm").ToArray()
                                     O.Close()
                                 Next
                             End Sub
        Tmr.Start()
        ' The Export button sits one level down inside a container, so the search goes through
        ' each top-level control's children.
        F.Controls.Cast(Of Control).SelectMany(Function(P) P.Controls.Cast(Of Control)).OfType(Of Button).First(Function(B) B.Text = "Export").PerformClick()
        Tmr.Stop()
        F.Close()
        ' The year-first issue date from Notice comes out day first, as the dd/mm/yyyy format
        ' orders it.
        Assert.Equal({"Type,SequenceNumber,Issued,NINO,Surname", "P6,1,01/12/2026,AB123456C,Smith"}, File.ReadAllLines(Path.Combine(Out, "P6-Acme Ltd.csv")))
    End Sub

    <Fact>
    Public Sub FetchingWithNoPayrollChosenIsRefused()
        File.WriteAllText(Path.Combine(Served, "a.xml"), Notice("P6", "123/A6", 1))
        ' Payroll 0 is refused with an ApplicationException. Within keeps a message box from
        ' hanging the test.
        Within(Sub() Assert.Throws(Of ApplicationException)(Function() DPS.Fetch(0, "P6", Function() Path.Combine(Dir, "kept.xml"))))
        ' The refusal happens before any file is written.
        Assert.False(File.Exists(Path.Combine(Dir, "kept.xml")))
    End Sub
End Class
