' Runs the automatic folder import: it keeps its settings under keys read through Boolean_Setting
' and String_Setting, builds the expected folder tree, and launches the processing form.
' ShowSettings lets the user edit those settings in AFSettings, then rebuilds the folders and
' raises SettingUpdate. PerformProcess checks that the feature is enabled and both folders are
' set, and ensures the tree exists. It then takes the lock file in the processing folder and hands
' frmProcess the folders, quit options and email settings. Once the modal form closes, it releases
' the lock, so other users or computers are refused while a run is open.
Imports System.Runtime.CompilerServices
Imports System.IO

Public Class ExitProcess

    Inherits Exception

End Class


''' <summary>
''' Every property below reads or writes the settings store by key on each access rather than
''' keeping a value on the object.
''' </summary>
Public Class cAutoFolder
    ' Just logic required for process
    Public Enum FolderTyp

        ' Do not alter even if not used, otherwise any existing settings will not work!
        Payrolls
        ''' <summary>
        ''' Stored settings depend on position: Payrolls is 0, FPS 1, EPS 2, NVR 3 and EYU 4.
        ''' </summary>
        FPS
        EPS
        NVR
        EYU

    End Enum

    ''' <summary>
    ''' Raised only by ShowSettings, after a changed setting has been followed by rebuilding the
    ''' folder tree.
    ''' </summary>
    Public Event SettingUpdate()

    ' The actual auto checking process
    Public Sub New(ByVal f_UserSettingsFile As String, _
                    ByVal f_settingsFile As String, _
                    ByVal f_XMLPath As String, _
                    ByVal f_SerNo As String, _
                    ByVal f_LicNo As String, _
                    ByVal f_APP_REF As String, _
                    ByVal f_AppSettingsPath As String, _
                    ByVal f_AppDataPath As String, _
                    ByVal f_PinNo As String)


        UserSettingsFile = f_UserSettingsFile
        SettingsFile = f_settingsFile
        XMLPath = f_XMLPath
        AppSettingsPath = f_AppSettingsPath
        AppDataPath = f_AppDataPath
        SerNo = f_SerNo
        LicNo = f_LicNo
        APP_REF = f_APP_REF
        PinNo = f_PinNo
        ' Worked out once at construction rather than on each use.
        CurrentTaxYearStartDate = GetCurrentTaxYearStartDate()

    End Sub

    ''' <summary>
    ''' Backed by BraroLix.AutoProcess rather than an instance field, so every cAutoFolder reads and
    ''' writes the same value; ExportExcept works the same way.
    ''' </summary>
    Public Property AutoProcess() As Boolean
        Get
            AutoProcess = BraroLix.AutoProcess
        End Get
        Set(ByVal Value As Boolean)
            BraroLix.AutoProcess = Value
        End Set
    End Property

    Public Property ExportExcept() As Boolean
        Get
            Return BraroLix.ExportExcept
        End Get
        Set(ByVal Value As Boolean)
            BraroLix.ExportExcept = Value
        End Set
    End Property


    Public Sub ShowSettings()

        ' ShowDialog blocks until AFSettings closes, so IsUpdated reflects the finished edit made
        ' through SettingObj.
        Dim _UD As New AFSettings
        _UD.SettingObj = Me
        _UD.ShowDialog()

        If _UD.IsUpdated Then

            CreateFolderStructure()
            RaiseEvent SettingUpdate()

        End If

    End Sub


    ''' <summary>
    ''' Does nothing unless AIFEnabled. With processing folder D:\In and processed folder D:\Out, it
    ''' ensures D:\In\XML, D:\Out\Logs, D:\Out\Failed\XML and D:\Out\Processed\XML exist, making a
    ''' child only when its parent was found or created.
    ''' </summary>
    Public Function CreateFolderStructure()
        Dim ret As Integer = 0
        If AIFEnabled Then

            'make base folders
            Dim RD As String = FldrToProcess
            If CreateFolder(RD) Then
                SubFolderNoStruct(RD, "XML")
            End If

            Dim SD As String = FldrProcessed
            If CreateFolder(SD) Then

                ' The names below are appended directly, so the trailing backslash is added here,
                ' whereas SubFolderNoStruct adds its own.
                If Not SD.EndsWith("\") Then SD &= "\"
                CreateFolder(SD & "Logs")

                If CreateFolder(SD & "Failed") Then
                    SubFolderNoStruct(SD & "Failed", "XML")
                End If

                If CreateFolder(SD & "Processed") Then
                    SubFolderNoStruct(SD & "Processed", "XML")
                End If

            End If

        End If
        Return CBool(ret)
    End Function

#Disable Warning IDE0051 ' Remove unused private members
    Private Sub SubFolderStructure(ByVal Rt As String, ByVal Nm As String)
#Enable Warning IDE0051 ' Remove unused private members

        'create the folder
        Dim F As String = Rt
        If Not Microsoft.VisualBasic.Right(F, 1) = "\" Then F = F & "\"
        F = F & Nm

        If CreateFolder(F) Then
            'create sub folders
            CreateFolder(F & "\FPS")
            CreateFolder(F & "\EPS")
            CreateFolder(F & "\NVR")
            CreateFolder(F & "\EYU")

            CreateFolder(F & "\Nest_Employers")
            CreateFolder(F & "\Nest_Workers")
            CreateFolder(F & "\Nest_Contributions")
        End If

    End Sub

    ''' <summary>
    ''' Joins Rt and Nm with exactly one backslash, so D:\Out\Failed and XML give D:\Out\Failed\XML,
    ''' then ensures that folder exists.
    ''' </summary>
    Private Sub SubFolderNoStruct(ByVal Rt As String, ByVal Nm As String)

        'create the folder
        Dim F As String = Rt
        If Not Microsoft.VisualBasic.Right(F, 1) = "\" Then F = F & "\"
        F = F & Nm

        CreateFolder(F)

    End Sub


    ''' <summary>
    ''' Returns True when the folder exists or is created along with any missing parents; any
    ''' failure, such as a bad path or denied access, is swallowed as False.
    ''' </summary>
    Private Function CreateFolder(ByVal Rt As String) As Boolean

        Try
            If My.Computer.FileSystem.DirectoryExists(Rt) Then
                Return True
            Else
                My.Computer.FileSystem.CreateDirectory(Rt)
                Return True
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Only checks that both settings are non-blank after trimming; whether the folders exist is
    ''' left to CreateFolderStructure.
    ''' </summary>
    Private Function CheckFldr(ByVal Proc As String, ByVal comp As String) As Boolean

        Dim P As String = Trim(Proc)
        Dim C As String = Trim(comp)

        If P = "" Or C = "" Then
            CheckFldr = False
        Else
            CheckFldr = True
        End If

    End Function


    ''' <summary>
    ''' Runs one import pass under the processing folder's lock file; if LockFolder refuses, nothing
    ''' is processed.
    ''' </summary>
    Public Function PerformProcess() As Boolean

        'checks input and output folder before starting process
        'locks folder and moves files to process

        PerformProcess = False

        Dim R2P As String = FldrToProcess
        Dim RD As String = FldrProcessed

        ' A disabled feature and a blank folder setting show the same message and stop before any
        ' folder is touched.
        If AIFEnabled = False OrElse _
                CheckFldr(R2P, RD) = False Then

            MsgBox("This process has not been enabled", MsgBoxStyle.Exclamation, "   Not Enabled")
            Exit Function

        End If

        'check folder directory structure is correct
        CreateFolderStructure()

        'lock processing folder
        If LockFolder(R2P) Then

            Dim ProcessObj As New frmProcess
            ProcessObj.SettingObj = Me

            ' Names the run by its start time to the second, so names sort chronologically; the
            ' log file below takes the same name.
            ProcessObj.FldrName = Format(Now, "yyyyMMdd_HHmmss")
            ' The log lands in the Logs folder that CreateFolderStructure makes under the
            ' processed folder.
            ProcessObj.LogFile = RD & "\Logs\" & ProcessObj.FldrName & " progress.log"

            ProcessObj.ProcessingFolder = FldrToProcess
            ProcessObj.CompletedFolder = FldrProcessed

            ' Folders, quit options and email settings are copied onto the form before it opens;
            ' MergeFPS and MergeEPS are not copied, though the form holds this object as
            ' SettingObj.
            ProcessObj.ExitMissingPayroll = QuitPayroll
            ProcessObj.ExitValidation = QuitValidation
            ProcessObj.ExitSubmissionErrors = QuitSubmission

            ProcessObj.SenderName = EmailSenderName
            ProcessObj.SenderAddress = EmailSenderAddress
            ProcessObj.EmailServer = EmailServer
            ProcessObj.EmailPort = EmailPort

            ProcessObj.SendEmailComp = EmailComp
            ProcessObj.SendEmailFail = EmailFail

            ProcessObj.CompEmail = EmailCompAddress
            ProcessObj.FailEmail = EmailFailAddress

            ' Modal, so the unlock below runs only after the form closes. An exception from the
            ' form skips the unlock and leaves this computer and user recorded as owner. A later
            ' LockFolder by that same user and computer still succeeds, because FileLock.Lock
            ' treats the entry as a refresh.
            ProcessObj.ShowDialog()

            'unlock processing folder
            UnlockFolder(R2P)

        End If

    End Function

    Public Property FldrToProcess() As String
        Get
            ' FldrToProcess and FldrProcessed pass True as the second argument of String_Setting,
            ' unlike the other string settings.
            Return String_Setting(RootPath_AutoFolder_Settings__Folder & "Processing", True)
        End Get
        Set(ByVal value As String)
            String_Setting(RootPath_AutoFolder_Settings__Folder & "Processing", True) = value
        End Set
    End Property

    Public Property FldrProcessed() As String
        Get
            Return String_Setting(RootPath_AutoFolder_Settings__Folder & "Processed", True)
        End Get
        Set(ByVal value As String)
            String_Setting(RootPath_AutoFolder_Settings__Folder & "Processed", True) = value
        End Set
    End Property
    Public Property AIFEnabled() As Boolean
        Get
            ' When False, CreateFolderStructure does nothing and PerformProcess refuses to run.
            Return Boolean_Setting(RootPath_AutoFolder_Settings & "Enabled")
        End Get
        Set(ByVal value As Boolean)
            Boolean_Setting(RootPath_AutoFolder_Settings & "Enabled") = value
        End Set
    End Property
    Public Property MergeFPS() As Boolean
        Get
            Return Boolean_Setting(RootPath_AutoFolder_Settings__Merge & "FPS")
        End Get
        Set(ByVal value As Boolean)
            Boolean_Setting(RootPath_AutoFolder_Settings__Merge & "FPS") = value
        End Set
    End Property

    Public Property MergeEPS() As Boolean
        Get
            Return Boolean_Setting(RootPath_AutoFolder_Settings__Merge & "EPS")
        End Get
        Set(ByVal value As Boolean)
            Boolean_Setting(RootPath_AutoFolder_Settings__Merge & "EPS") = value
        End Set
    End Property

    ''' <summary>
    ''' EmailComp and EmailFail only switch the two emails; their addresses are separate keys,
    ''' copied separately to frmProcess.
    ''' </summary>
    Public Property EmailComp() As Boolean
        Get
            Return Boolean_Setting(RootPath_AutoFolder_Settings__Email & "Complete")
        End Get
        Set(ByVal value As Boolean)
            Boolean_Setting(RootPath_AutoFolder_Settings__Email & "Complete") = value
        End Set
    End Property

    Public Property EmailCompAddress() As String
        Get
            Return String_Setting(RootPath_AutoFolder_Settings__Email & "CompleteAddress")
        End Get
        Set(ByVal value As String)
            String_Setting(RootPath_AutoFolder_Settings__Email & "CompleteAddress") = value
        End Set
    End Property

    Public Property EmailFail() As Boolean
        Get
            Return Boolean_Setting(RootPath_AutoFolder_Settings__Email & "Fail")
        End Get
        Set(ByVal value As Boolean)
            Boolean_Setting(RootPath_AutoFolder_Settings__Email & "Fail") = value
        End Set
    End Property


    Public Property EmailFailAddress() As String
        Get
            Return String_Setting(RootPath_AutoFolder_Settings__Email & "FailAddress")
        End Get
        Set(ByVal value As String)
            String_Setting(RootPath_AutoFolder_Settings__Email & "FailAddress") = value
        End Set
    End Property


    ''' <summary>
    ''' The three Quit settings reach frmProcess as ExitMissingPayroll, ExitValidation and
    ''' ExitSubmissionErrors.
    ''' </summary>
    Public Property QuitPayroll() As Boolean
        Get
            Return Boolean_Setting(RootPath_AutoFolder_Settings__Quit & "MissingPayroll")
        End Get
        Set(ByVal value As Boolean)
            Boolean_Setting(RootPath_AutoFolder_Settings__Quit & "MissingPayroll") = value
        End Set
    End Property


    Public Property QuitValidation() As Boolean
        Get
            Return Boolean_Setting(RootPath_AutoFolder_Settings__Quit & "Validation")
        End Get
        Set(ByVal value As Boolean)
            Boolean_Setting(RootPath_AutoFolder_Settings__Quit & "Validation") = value
        End Set
    End Property


    Public Property QuitSubmission() As Boolean
        Get
            Return Boolean_Setting(RootPath_AutoFolder_Settings__Quit & "Submission")
        End Get
        Set(ByVal value As Boolean)
            Boolean_Setting(RootPath_AutoFolder_Settings__Quit & "Submission") = value
        End Set
    End Property


    Public Property EmailSenderAddress() As String
        Get
            Return String_Setting(RootPath_AutoFolder_Settings__Email & "FromAddress")
        End Get
        Set(ByVal value As String)
            String_Setting(RootPath_AutoFolder_Settings__Email & "FromAddress") = value
        End Set
    End Property

    Public Property EmailSenderName() As String
        Get
            Return String_Setting(RootPath_AutoFolder_Settings__Email & "FromName")
        End Get
        Set(ByVal value As String)
            String_Setting(RootPath_AutoFolder_Settings__Email & "FromName") = value
        End Set
    End Property

    Public Property EmailServer() As String
        Get
            Return String_Setting(RootPath_AutoFolder_Settings__Email & "Server")
        End Get
        Set(ByVal value As String)
            String_Setting(RootPath_AutoFolder_Settings__Email & "Server") = value
        End Set
    End Property

    ''' <summary>
    ''' Kept and passed to frmProcess as text, not as a number.
    ''' </summary>
    Public Property EmailPort() As String
        Get
            Return String_Setting(RootPath_AutoFolder_Settings__Email & "Port")
        End Get
        Set(ByVal value As String)
            String_Setting(RootPath_AutoFolder_Settings__Email & "Port") = value
        End Set
    End Property

End Class
