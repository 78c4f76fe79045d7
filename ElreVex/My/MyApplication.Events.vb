' Runs application startup and shutdown. Startup shows a splash form, then does the rest only if
' licensing succeeds: it upgrades the database, archives submissions and sets tax-year and
' test-mode state. It then builds the advanced settings, applies defaults, opens the data
' connection, makes sure the EXB folder exists and initialises the main menu's references. A
' failed licence check, a failed upgrade or any exception cancels startup. Order matters here:
' AdvSetting must exist before SetDefaults writes to it, and DataCon gets its test mode before it
' opens.
Imports System.Threading
Imports ElriLor
Imports VELROLIXDataClasses.GlobalProcs
Imports VELROLIXSubmissions


Namespace My
Partial Friend Class MyApplication

    Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
        Locking.ClearLock()
        'App End
    End Sub

    'START UP OF APPLICATION - CHECKS IF CURRENT SOFTWARE VERSION IS LICENSED AND SETS UP 
    'NECESSARY VARIABLES
    Private Sub MyApplication_Startup(ByVal sender As Object, _
    ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) _
    Handles Me.Startup
        Dim scrn As New SScrn
        Try
            scrn.Show()
            ' Pumping messages around the short sleep lets the splash form paint before the
            ' blocking work below begins.
            Application.DoEvents()
            Thread.Sleep(100)
            Application.DoEvents()

            Licensing.SetDetails()

            If Licensing.IsLicensed Then
                Licensing.SetDetails()
                ' 012's Locking, MoveXSL and SubStats read the paths this sets (as RTISub's start does).
                Dim AF As New BraroLix.cAutoFolder(My.Settings.UserSettingsFile, My.Settings.SettingsFile, My.Settings.xmlPath, Licensing.SerNo, Licensing.LicNo, Licensing.APP_REF, My.Settings.AppSettingsPath, My.Settings.AppDataPath, Licensing.PinNo)
                ' A False result cancels startup before any submission archiving or data
                ' connection takes place.
                If Not UpgradeDB(True) Then
                    e.Cancel = True
                Else
                    VELROLIXSubmissions.SubmissionRecs.ArchiveSubmissions(Licensing.APP_REF, My.Settings.AppDataPath)

                    'RTI - Used to clear Non Sequeltial Receipts
                    RTI.CurrentTaxYearStartDate = RTI.GetCurrentTaxYearStartDate()
                    If RTI.TestMode Then My.Settings.SERVSTAT = "1"

                    AdvSetting = New VELROLIXAdvancedSettings.AdvSettings(Licensing.AppRef, My.Settings.UserSettingsFile, My.Settings.PayrollsFile, RTI.TestMode)
                    SetDefaults()
                    DataCon = New AlveNia.DataConnection(My.Settings.PayrollsFile, "DB_PASSWORD_PLACEHOLDER")

                    DataCon.TestMode = RTI.TestMode
                    DataCon.Open()

                    'top level folder created regardless of user settings or advanced settings settings
                    Dim sTmp As String = ""

                    ' This runs only when no documents folder is stored. An AppDataPath of C:\Data
                    ' gives DOCSFolder C:\Data\UserDocs and EXBFolder C:\Data\UserDocs\EXB,
                    ' replacing any stored EXB path.
                    If My.Settings.DOCSFolder = "" Then
                        Dim s As String = My.Settings.AppDataPath
                        If Not s.EndsWith("\") Then s = s & "\"

                        sTmp = s & "UserDocs"
                        My.Settings.DOCSFolder = sTmp
                        My.Settings.EXBFolder = sTmp & "\EXB"
                    End If

                    sTmp = My.Settings.DOCSFolder
                    ' Adds a trailing backslash only when it is missing, so D:\Docs and D:\Docs\
                    ' both yield D:\Docs\EXB below.
                    sTmp = sTmp & IIf(sTmp.EndsWith("\"), "", "\")
                    If My.Settings.EXBFolder = "" Then
                        My.Settings.EXBFolder = sTmp & "EXB"
                    End If

                    CreateFolder(My.Settings.EXBFolder)

                    mainMenu.InitRefs()
                End If
            Else
                e.Cancel = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
            e.Cancel = True
        End Try
        ' Sits after the Try, so the splash form closes whether startup succeeded, was cancelled
        ' or threw.
        scrn.Close()
    End Sub

    Private Sub CreateFolder(ByVal P As String)
        If Not My.Computer.FileSystem.DirectoryExists(P) Then MkDir(P)
    End Sub

    Private Sub MyApplication_UnhandledException(sender As Object, e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        MsgBox(e.Exception.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
        ' Keeps the application running after the message instead of letting the exception end it.
        e.ExitApplication = False
    End Sub

    ''' <summary>
    ''' True selects BeginPayrollOnly and False selects BeginDBOnly; the result is True only when
    ''' the chosen conversion reports success.
    ''' </summary>
    Function UpgradeDB(ByVal FullDB As Boolean) As Boolean
        UpgradeDB = False
        Dim Conv As New LantaLio.Converter(My.Settings.AppDataPath, RTI.TestMode, "DB_PASSWORD_PLACEHOLDER")
        If Not FullDB Then
            If Conv.BeginDBOnly Then UpgradeDB = True
        Else
            If Conv.BeginPayrollOnly Then UpgradeDB = True
        End If

    End Function


    ''' <summary>
    ''' Defaults records how many default blocks have already run, so each block applies only once.
    ''' Starting from 0, all three run, leaving SplitFiles False and RecordsPerFile 10000 because
    ''' the third block overrides the first; starting from 2, only the third runs.
    ''' </summary>
    Private Sub SetDefaults()
        If My.Settings.Defaults < 1 Then
            My.Settings.FPSExceptionsToFile = False
            My.Settings.SplitFiles = True
            My.Settings.RecordsPerFile = 4000
            My.Settings.MaximumExceptions = 1000
            My.Settings.Defaults = 1
        End If
        If My.Settings.Defaults < 2 Then
            My.Settings.TimeOut = 120
            AdvSetting.BSSubType = "C"
            AdvSetting.SplitFiles = True
            AdvSetting.NoRecPerBatch = 100
            My.Settings.Defaults = 2
        End If
        If My.Settings.Defaults < 3 Then
            My.Settings.SplitFiles = False
            My.Settings.RecordsPerFile = 10000
            My.Settings.Defaults = 3
        End If
        If My.Settings.TimeOut = "" Then My.Settings.TimeOut = 120
    End Sub
End Class
End Namespace
