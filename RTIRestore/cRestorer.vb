' Restores a backup folder into the application's shared data folder: the user settings and
' mappings XML files, the user documents folder tree, and the payroll data file in either MDB or
' XML form. Restore drives the work. It checks the backup path and contents through
' ValidateBackup, then runs each enabled step in a fixed order and raises events so a caller can
' show progress and status text. Most paths come from properties that join RestoreLoc or the
' common application data folder with fixed names, or from locations that GetPayrollsFile and
' GetUserDocFldr read out of a settings XML file. The settings file is copied first because the
' later steps read the installed copy to learn where documents and the data file belong. Option
' Compare Text makes plain string comparisons in this class case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Xml
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.OleDb
Imports System.Text

Friend Class cRestorer

#Region "Public"
    ''' <summary>
    ''' Restore raises StartProcess once, then InitPB with the total step count (only after the path
    ''' passes its check), IncPB once per step, UpdateMsg for status text, and EndProcess once with
    ''' the result, even after an error.
    ''' </summary>
    Public Event StartProcess()
    Public Event EndProcess(ByVal Success As Boolean)
    Public Event InitPB(ByVal Max As Integer)
    Public Event IncPB()
    Public Event UpdateMsg(ByVal Msg As String)

    ''' <summary>
    ''' Each pattern is anchored at both ends, and a path segment may not contain &lt; &gt; : " / \
    ''' | ? *, so "C:\a?b" fails.
    ''' </summary>
    Public Const DriveRegExp As String = "^[a-zA-Z]:\\$"
    Public Const PathRegExp As String = "^[a-zA-Z]:(\\[^<>:\""/\\|\?\*]+)+\\?$"
    Public Const UNCRegExp As String = "^\\\\[^<>:\""/\\|\?\*]+\\[^<>:\""/\\|\?\*]+(\\[^<>:\""/\\|\?\*]+)*\\?$"
    Public Const UnixPathRegExp As String = "^/([^<>:\""/\\|\?\*]+[/\\])*[^<>:\""/\\|\?\*]*$"
    ''' <summary>
    ''' Each alternative is anchored separately. Examples that pass are "C:\", "C:\Backups\Weekly",
    ''' "\\server\share\dir" and "/srv/backups/weekly".
    ''' </summary>
    Public Const FullPathRegExp As String = "(" & DriveRegExp & ")|(" & PathRegExp & ")|(" & UNCRegExp & ")|(" & UnixPathRegExp & ")"
    ''' <summary>
    ''' Milliseconds that Restore pauses after each enabled step.
    ''' </summary>
    Public Const SleepInterval As Integer = 10

    ''' <summary>
    ''' Blocks the current thread for the given number of milliseconds.
    ''' </summary>
    Protected Shared Sub Sleep(ByVal dwMilliseconds As Integer)
        Threading.Thread.Sleep(dwMilliseconds)
    End Sub

#End Region

    Protected m_AppName As String
    Protected m_RestoreSettings As Boolean
    Protected m_RestoreDatabase As Boolean
    Protected m_RestoreSubFiles As Boolean

    Property AppName As String
        Get
            Return m_AppName
        End Get
        Set(ByVal Value As String)
            m_AppName = Value
        End Set
    End Property

    Property RestoreSettings As Boolean
        Get
            Return m_RestoreSettings
        End Get
        Set(ByVal Value As Boolean)
            m_RestoreSettings = Value
        End Set
    End Property

    Property RestoreDatabase As Boolean
        Get
            Return m_RestoreDatabase
        End Get
        Set(ByVal Value As Boolean)
            m_RestoreDatabase = Value
        End Set
    End Property

    Property RestoreSubFiles As Boolean
        Get
            Return m_RestoreSubFiles
        End Get
        Set(ByVal Value As Boolean)
            m_RestoreSubFiles = Value
        End Set
    End Property

#Region "Settings Location"
    ''' <summary>
    ''' Raw location as set; read it through RestoreLoc, which adds the trailing backslash.
    ''' </summary>
    Protected _RestoreLoc As String = ""
    Property RestoreLoc As String
        Get
            Dim TempRestoreLoc As String = _RestoreLoc
            ' Guarantees a trailing backslash so callers can append a file name directly. An unset
            ' location reads as "\", which IsValidPath rejects, so Restore stops with a message.
            If TempRestoreLoc.EndsWith("\") = False Then TempRestoreLoc &= "\"
            Return TempRestoreLoc
        End Get
        Set(ByVal Value As String)
            ' Anything that is not a drive root, a drive path, a UNC share path or a Unix path throws, so
            ' relative paths are refused.
            If IsValidPath(Value) = False Then Throw New Exception("Invalid Restore Location")
            _RestoreLoc = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds only the file name of an alternative data file. GetPayrollsFile(USF, VP) sets it and
    ''' each Restore clears it at the start; the property joins it to RestoreLoc and returns ""
    ''' while it is empty.
    ''' </summary>
    Protected _PayrollsFile As String = ""
    Protected ReadOnly Property PayrollsFile As String
        Get
            If _PayrollsFile <> "" Then
                Return RestoreLoc & _PayrollsFile
            Else
                Return ""
            End If
        End Get
    End Property


#End Region

    ''' <summary>
    ''' The backup's copies of the settings file, the mappings file and the documents folder all sit
    ''' directly under RestoreLoc with these fixed names.
    ''' </summary>
    Protected ReadOnly Property RestoreUserSettingFile As String
        Get
            Return RestoreLoc & "Usersettings.xml"
        End Get
    End Property

    Protected ReadOnly Property RestoreMappingsFile As String
        Get
            Return RestoreLoc & "Mappings.xml"
        End Get
    End Property

    Protected ReadOnly Property RestoreDocsFldr As String
        Get
            Return RestoreLoc & "Documents"
        End Get
    End Property

    Protected Const DB_Password As String = "<database-password>"
    ''' <summary>
    ''' Builds the data file name expected in the backup from the backup's own settings file. With a
    ''' standard location the name is fixed by VP. With an alternative location it is the stored
    ''' path's file name with its extension swapped, e.g. "D:\Data\Firm.mdb" with Ext "xml" gives
    ''' "Firm.xml". If the settings file or its location element is missing, SType stays "Std".
    ''' </summary>
    Protected ReadOnly Property RestoreFileNameExt(ByVal Ext As String, ByVal VP As Boolean) As String
        Get
            Dim FN As String
            Dim SType As String = "Std"
            Dim PFile As String = ""
            GetPayrollsFile(RestoreUserSettingFile, SType, PFile, VP)
            If UCase(SType) = "STD" Then
                If VP = True Then
                    FN = "VAT Pro." & Ext
                Else
                    FN = "Payrolls." & Ext
                End If
            Else
                ' Strips the folder, then everything from the last dot onward, leaving the bare
                ' base name.
                Dim lngPos As Integer = InStrRev(PFile, "\", , CompareMethod.Text)
                If lngPos > 0 Then PFile = Mid(PFile, lngPos + 1)
                lngPos = InStrRev(PFile, ".", , CompareMethod.Text)
                If lngPos > 0 Then PFile = Mid(PFile, 1, lngPos - 1)
                FN = PFile & "." & Ext
            End If
            Return FN
        End Get
    End Property

    ''' <summary>
    ''' Maps a path recorded on the original machine to the same file name inside the backup folder,
    ''' e.g. "D:\Data\Firm.mdb" with RestoreLoc "E:\Bak\" gives "E:\Bak\Firm.mdb".
    ''' </summary>
    Protected Function GetRestorePayrollFile(ByVal FilePath As String) As String
        Dim strFile As String = FilePath
        Dim lngPos As Integer = InStrRev(strFile, "\", , CompareMethod.Text)
        If lngPos > 0 Then strFile = Mid(strFile, lngPos + 1)
        Return RestoreLoc & strFile
    End Function

    ''' <summary>
    ''' Each read calls RestoreFileNameExt and so reloads the backup settings file.
    ''' </summary>
    Protected ReadOnly Property RestorePayrollXML(ByVal VP As Boolean) As String
        Get
            Return RestoreLoc & RestoreFileNameExt("xml", VP)
        End Get
    End Property

    Protected ReadOnly Property RestorePayrollMDB(ByVal VP As Boolean) As String
        Get
            Return RestoreLoc & RestoreFileNameExt("mdb", VP)
        End Get
    End Property

    ''' <summary>
    ''' Root of the installed data: the common application data folder, then the assembly's company
    ''' name, then AppName. It has no trailing backslash, so the properties below add their own
    ''' leading "\".
    ''' </summary>
    Protected ReadOnly Property AppDataPath As String
        Get
            Dim strPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            If strPath.EndsWith("\") = False Then strPath &= "\"
            strPath &= My.Application.Info.CompanyName
            strPath &= "\" & AppName
            Return strPath
        End Get
    End Property

    ''' <summary>
    ''' Path of the empty database matching VP, under Settings\Database.
    ''' </summary>
    Protected ReadOnly Property BlankDBPath(ByVal VP As Boolean) As String
        Get
            If VP = True Then
                Return AppDataPath & "\Settings\Database\Blank VAT Pro.mdb"
            Else
                Return AppDataPath & "\Settings\Database\Blank Payrolls.mdb"
            End If
        End Get
    End Property


    ''' <summary>
    ''' The destination paths below are where the installed application keeps its files; restored
    ''' copies overwrite these.
    ''' </summary>
    Protected ReadOnly Property DestUserSettingFile As String
        Get
            Return AppDataPath & "\Settings\xml\UserSettings.xml"
        End Get
    End Property

    Protected ReadOnly Property DesMappingsFile As String
        Get
            Return AppDataPath & "\Settings\xml\Mappings.xml"
        End Get
    End Property

    ''' <summary>
    ''' Default data file locations, used when the settings mark the data file as standard.
    ''' </summary>
    Protected ReadOnly Property DefPayrollXML(ByVal VP As Boolean) As String
        Get
            If VP = True Then
                Return AppDataPath & "\Settings\xml\VAT Pro.xml"
            Else
                Return AppDataPath & "\Settings\xml\Payrolls.xml"
            End If
        End Get
    End Property

    Protected ReadOnly Property DefPayrollMDB(ByVal VP As Boolean) As String
        Get
            If VP = True Then
                Return AppDataPath & "\Settings\Database\VAT Pro.mdb"
            Else
                Return AppDataPath & "\Settings\Database\Payrolls.mdb"
            End If
        End Get
    End Property

    Protected ReadOnly Property DefPayrollUserDocs As String
        Get
            Return AppDataPath & "\UserDocs"
        End Get
    End Property

#Region "Messaging Variables"

    ''' <summary>
    ''' Total ticks for the progress bar: the 6 fixed IncPB calls in Restore, plus, when documents
    ''' are restored, one per folder from CreateFolderStruture and one per file from CopyFiles. A
    ''' backup with 2 subfolders holding 3 files gives 6 + 3 + 2 = 11.
    ''' </summary>
    Protected ReadOnly Property NoSteps As Integer
        Get
            Dim intNoFiles As Integer = 6
            If RestoreSubFiles = True Then
                If My.Computer.FileSystem.DirectoryExists(RestoreDocsFldr) = True Then
                    ' Both counts search all levels, matching the recursive listings in
                    ' CreateFolderStruture and CopyFiles, so a complete run fills the bar exactly.
                    intNoFiles += My.Computer.FileSystem.GetFiles(RestoreDocsFldr, FileIO.SearchOption.SearchAllSubDirectories).Count
                    intNoFiles += My.Computer.FileSystem.GetDirectories(RestoreDocsFldr, FileIO.SearchOption.SearchAllSubDirectories).Count
                End If
            End If
            Return intNoFiles
        End Get
    End Property

#End Region

#Region "Is Location Right?"
    'Checks if the database file location is the default location
    Protected Function IsDefaultDatabaseLoc(ByVal VP As Boolean, ByRef CLoc As String) As Boolean
        ' Reads the backup's settings when they are being restored, since those are the settings
        ' in force afterwards; otherwise it reads the installed ones. CLoc receives the data file
        ' path stored in that file.
        Dim strUSF As String = DestUserSettingFile
        If RestoreSettings = True Then strUSF = RestoreUserSettingFile
        Return CheckPayrollsLocIsDef(strUSF, VP, CLoc)
    End Function

    ' Is documents in correct location
    Protected ReadOnly Property IsDefaultDocumentsLoc(ByVal VP As Boolean) As Boolean
        Get
            'Selects the right location of the file
            Dim IsDefLoc As Boolean
            Dim strUSF As String = DestUserSettingFile
            If RestoreSettings = True Then strUSF = RestoreUserSettingFile
            ' GetUserDocFldr falls back to the default documents folder, so a missing settings
            ' file or an empty entry counts as the default location.
            Dim strMainDide As String = GetUserDocFldr(strUSF, VP)
            Dim strDefDide As String = DefPayrollUserDocs
            ' Both sides get a trailing backslash so "C:\X\UserDocs" and "C:\X\UserDocs\" compare
            ' equal; the comparison also ignores case.
            If strMainDide <> "" Then
                If strMainDide.EndsWith("\") = False Then strMainDide &= "\"
            End If
            If strDefDide <> "" Then
                If strDefDide.EndsWith("\") = False Then strDefDide &= "\"
            End If

            If UCase(strDefDide) <> UCase(strMainDide) Then
                IsDefLoc = False
            Else
                IsDefLoc = True
            End If
            Return IsDefLoc
        End Get
    End Property
#End Region

#Region "Checks if the Path is valid"
    ''' <summary>
    ''' Returns False for an empty string or for text that none of the four FullPathRegExp forms
    ''' match. It checks the form only and does not touch the disk.
    ''' </summary>
    Public Shared Function IsValidPath(ByVal Path As String) As Boolean
        Dim bIsValid As Boolean
        'Checks if a path is entered
        If Path = "" Then
            bIsValid = False
            'Checks if the path is valid
        ElseIf Regex.IsMatch(Path, FullPathRegExp) = False Then
            bIsValid = False
        Else
            bIsValid = True
        End If
        Return bIsValid
    End Function

    ''' <summary>
    ''' Adds a disk check: the path must have a valid form and must name an existing directory.
    ''' </summary>
    Public Shared Function IsValidLoc(ByVal Path As String) As Boolean
        'Checks if the path is valid
        If IsValidPath(Path) = True Then
            'Checks if the directory Exists
            Return My.Computer.FileSystem.DirectoryExists(Path)
        Else
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    ''' Calls Restore on the caller's thread and drops its Boolean result; progress still arrives
    ''' through the events.
    ''' </summary>
    Public Sub RestoreAsync()
        Restore()
    End Sub


    ''' <summary>
    ''' Runs the whole restore and returns True only when every enabled step finished. Failures are
    ''' shown to the user in message boxes rather than thrown. An invalid path or a failed
    ''' validation shows a warning, and any exception from a step is caught and shown. EndProcess is
    ''' raised in every case.
    ''' </summary>
    Public Function Restore() As Boolean
        Dim bSuccess As Boolean = False
        Dim strMsg As String = ""
        _ClearMsg()
        ' Cleared so a file name left from an earlier run cannot carry into this one;
        ' ValidateBackup sets it again.
        _PayrollsFile = ""
        RaiseEvent StartProcess()
        Try
            Dim bVP As Boolean = False
            ' An AppName starting with "VAT", in any case, switches every path, XPath and file
            ' name below to the VP variants.
            If Not (m_AppName = "") Then
                If m_AppName.ToUpper.StartsWith("VAT") Then bVP = True
            End If
            'Checks for correct Restore location
            If IsValidPath(RestoreLoc) = False Then
                MsgBox("Invalid Restore Location", vbOKOnly + vbExclamation, "Invalid Option")
            Else
                ' Progress starts here, and the first tick marks path validation. ValidateBackup
                ' may still stop the run, or switch off the database step after the user answers
                ' its prompt.
                _InitPB()
                _UpdateMsg("Validating Restore Location")
                _IncPB()
                'Checks if the location is a backup folder
                If ValidateBackup(strMsg, bVP) = False Then
                    ' ValidateBackup sets a message on each of its False returns, so every refusal
                    ' shows a warning.
                    If strMsg <> "" Then MsgBox(strMsg, vbOKOnly + vbExclamation, "Invalid Option")
                Else
                    Sleep(SleepInterval)
                    _IncPB()
                    'Restore default user settings file
                    If m_RestoreSettings = True Then
                        _UpdateMsg("Checking User Settings File")
                        ' Settings go first because RestoreFolderStruture, RestoreDocuments and
                        ' RestorePayrollsFile read the installed settings file to find their
                        ' targets. The mappings file is restored under the same option.
                        RestoreUSerSettings()
                        RestoreMappings()
                        Sleep(SleepInterval)
                    End If
                    _IncPB()
                    'Restores Folders
                    If m_RestoreSubFiles = True Then
                        _UpdateMsg("Restoring Folders")
                        ' The folder pass renames any existing documents folder and rebuilds the
                        ' tree, so the file pass that follows copies into a fresh structure.
                        RestoreFolderStruture(bVP)
                        Sleep(SleepInterval)
                    End If
                    _IncPB()
                    'Restores Files
                    If m_RestoreSubFiles = True Then
                        _UpdateMsg("Restoring Files")
                        RestoreDocuments(bVP)
                        Sleep(SleepInterval)
                    End If
                    _IncPB()

                    'Restore the database
                    If m_RestoreDatabase = True Then
                        If bVP = True Then
                            _UpdateMsg("Restoring Database")
                        Else
                            _UpdateMsg("Restoring Payrolls File")
                        End If
                        ' RestorePayrollsFile keeps the replaced data file under a timestamped
                        ' name before it copies the backup over it.
                        RestorePayrollsFile(bVP)
                        Sleep(SleepInterval)
                    End If
                    ' Sixth fixed tick; together with the per-folder and per-file ticks this
                    ' brings the count to NoSteps.
                    _IncPB()
                    _UpdateMsg("The backup has been restored")
                    'Compleated
                    MsgBox("The backup has been restored.", vbOKOnly + vbInformation, "RTI Restore")
                    bSuccess = True

                End If
            End If

        Catch ex As Exception
            ' Any exception from validation or from a step ends here. Steps already completed are
            ' not undone, and the result stays False.
            MsgBox(ex.Message, vbOKOnly + vbExclamation, "Error Occurred")
        End Try

        RaiseEvent EndProcess(bSuccess)
        Return bSuccess
    End Function

#Region "Restoring the files"

    ''' <summary>
    ''' Copies only when the backup holds the file; if it is absent, the installed settings stay
    ''' unchanged.
    ''' </summary>
    Protected Sub RestoreUSerSettings()

        'Restore user settings file if it is there
        If My.Computer.FileSystem.FileExists(RestoreUserSettingFile) = True Then
            HCopyFile(RestoreUserSettingFile, DestUserSettingFile)
        End If

    End Sub

    Protected Sub RestoreMappings()
        'Restore mappings file if it is there
        If My.Computer.FileSystem.FileExists(RestoreMappingsFile) = True Then
            HCopyFile(RestoreMappingsFile, DesMappingsFile)
        End If
    End Sub

    ''' <summary>
    ''' Copies the backup's data file over the installed one. The source is the alternative file
    ''' named in the backup settings, else the MDB, else the XML in the backup folder. The target is
    ''' the alternative path from the installed settings, else the default MDB or XML path matching
    ''' the source's extension. An existing target is first renamed in its own folder to a timestamp
    ''' plus the data name and extension.
    ''' </summary>
    Protected Sub RestorePayrollsFile(ByVal VP As Boolean)
        Dim strSType As String = "Std"
        Dim strPFile As String = ""
        'Finds the payrolls file location in the restore location
        GetPayrollsFile(RestoreUserSettingFile, strSType, strPFile, VP)
        'Selects the right location of the file
        Dim bMDB As Boolean = False
        Dim strRestorePayrollFile As String = ""
        Dim strDestDBfile As String = ""
        If UCase(strSType) = "ALT" Then
            strRestorePayrollFile = GetRestorePayrollFile(strPFile)
        ElseIf My.Computer.FileSystem.FileExists(RestorePayrollMDB(VP)) = True Then
            strRestorePayrollFile = RestorePayrollMDB(VP)
        ElseIf My.Computer.FileSystem.FileExists(RestorePayrollXML(VP)) = True Then
            strRestorePayrollFile = RestorePayrollXML(VP)
        End If
        ' The source's extension decides both the default target and the extension kept on the
        ' renamed old file.
        bMDB = strRestorePayrollFile.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase)

        'Finds the payrolls file location to restore to
        GetPayrollsFile(DestUserSettingFile, strSType, strPFile, VP)
        ' Installed settings are read here because the backup's settings, when enabled, have
        ' already been copied over them.
        If UCase(strSType) = "ALT" Then
            strDestDBfile = strPFile
        ElseIf bMDB = True Then
            strDestDBfile = DefPayrollMDB(VP)
        Else
            strDestDBfile = DefPayrollXML(VP)
        End If

        Dim strDBfile As String = " Payrolls"
        If VP = True Then strDBfile = " VAT Pro"
        If Not bMDB AndAlso My.Computer.FileSystem.FileExists(strDestDBfile) = True Then
            RenameFile(strDestDBfile, Format(Now, "yyyyMMdd_HHmmss") & strDBfile & ".xml")
        End If
        ' RenameFile takes only a new name, so the old copy stays beside the target, e.g.
        ' "Payrolls.mdb" becomes "yyyyMMdd_HHmmss Payrolls.mdb" in the same folder.
        If bMDB AndAlso My.Computer.FileSystem.FileExists(strDestDBfile) = True Then
            RenameFile(strDestDBfile, Format(Now, "yyyyMMdd_HHmmss") & strDBfile & ".mdb")
        End If
        'Restores Database
        HCopyFile(strRestorePayrollFile, strDestDBfile)
    End Sub

    ''' <summary>
    ''' Tries the rename up to five times and waits 100 ms after each failure. If every try fails,
    ''' this costs about 500 ms before the last exception is rethrown to the caller.
    ''' </summary>
    Private Sub RenameFile(ByVal OFN As String, ByVal NFN As String)
        Dim Success As Boolean = False
        Dim LastException As Exception = Nothing
        For i As Integer = 1 To 5
            Try
                My.Computer.FileSystem.RenameFile(OFN, NFN)
                Success = True
            Catch ex As Exception
                LastException = ex
                Sleep(100)
                Continue For
            End Try
            Exit For
        Next
        If Success = False AndAlso LastException IsNot Nothing Then Throw LastException
    End Sub

    ' Documents

    Protected Sub RestoreFolderStruture(ByVal VP As Boolean)
        ' The target comes from the installed settings, which the backup's settings have already
        ' replaced when settings were restored first.
        Dim strUPF As String = GetUserDocFldr(DestUserSettingFile, VP)
        If My.Computer.FileSystem.DirectoryExists(strUPF) Then
            ' rename old folder
            Dim D As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(strUPF)
            ' The old folder keeps its name behind a timestamp prefix in the same parent, with no
            ' separator, e.g. "UserDocs" becomes "yyyyMMdd_HHmmssUserDocs".
            Dim strDirTo As String = Format(Now, "yyyyMMdd_HHmmss") & D.Name
            My.Computer.FileSystem.RenameDirectory(strUPF, strDirTo)
        End If

        ' Rebuilds every subfolder of the backup's Documents folder under the target, with one
        ' progress tick per folder.
        CreateFolderStruture(RestoreDocsFldr, strUPF)

    End Sub

    ' Restores Doccument Folder
    Protected Sub RestoreDocuments(ByVal VP As Boolean)
        'Copies files in subfolders
        Dim strUPF As String = GetUserDocFldr(DestUserSettingFile, VP)
        ' Copies every file at all levels with overwrite, placing each one at the same relative
        ' path under the target.
        CopyFiles(RestoreDocsFldr, strUPF)
    End Sub

#End Region

#Region "Restore validation"

    ''' <summary>
    ''' Checks the backup before anything is written and returns False, with a message in msg, on
    ''' the first rule that fails. It also changes state. A No to the overwrite prompt turns
    ''' RestoreDatabase off for the rest of the run, and the final step sets _PayrollsFile.
    ''' </summary>
    Protected Function ValidateBackup(ByRef msg As String, ByVal VP As Boolean) As Boolean
        msg = ""
        ' With documents enabled, the backup must contain its Documents folder.
        If RestoreSubFiles = True Then
            'check to see if folders are in correct location
            If My.Computer.FileSystem.DirectoryExists(RestoreDocsFldr) = False Then
                msg = "Invalid Backup"
                Return False
            End If
        End If
        'Can only load VAT Pro setting from backup
        If VP = False Then
            'check to see if usersettings is in correct location
            If Not My.Computer.FileSystem.FileExists(RestoreUserSettingFile) Then
                ' Outside VP mode, the backup must contain its settings file.
                msg = "Invalid Backup"
                Return False
            End If
        End If


        Dim CurrentDBLoc As String = ""
        'get database location only if settings file is also found
        If RestoreDatabase = True And IsDefaultDatabaseLoc(VP, CurrentDBLoc) = False Then
            ' Prompts only when the settings in force point to an alternative data file that
            ' exists. No is the default button, and answering No keeps that file in place.
            If My.Computer.FileSystem.FileExists(CurrentDBLoc) = True Then
                'Notifies if the database file is not in the default location
                Dim strData As New StringBuilder
                strData.AppendFormat("Restoring the database will overwrite the current version of the database in location [{0}] with the backup copy.  Are you sure that you wish to restore the database?  If you select ""no"" the software will use the current version of the database in location [{0}] instead of overwriting it.", CurrentDBLoc)
                If MsgBox(strData.ToString, vbYesNo + vbQuestion + vbDefaultButton2, "   Restore Database") = vbNo Then
                    RestoreDatabase = False
                End If
            End If
        End If
        ' Runs after the prompt, so a No answer skips the version check.
        If RestoreDatabase = True And ValidDBVersion(VP) = False Then
            msg = "Cannot restore the database because the database is from a newer version of the software."
            Return False
        End If

        ' Documents are refused when the settings in force point the documents folder anywhere
        ' other than the default UserDocs folder.
        If RestoreSubFiles = True And Not IsDefaultDocumentsLoc(VP) Then
            msg = "Cannot restore the submission files as they are not in the default location."
            Return False
        End If

        ' Sets _PayrollsFile from the backup settings before the final check.
        GetPayrollsFile(RestoreUserSettingFile, VP)
        'checks if payrolls file is in the folder
        If ValidPayrollsFile(VP) = False Then
            msg = "Database file cannot be found in selected backup location!"
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' True when the backup folder holds the data file, under the name from RestoreFileNameExt, in
    ''' either MDB or XML form.
    ''' </summary>
    Protected Function ValidPayrollsFile(ByVal VP As Boolean) As Boolean
        Return My.Computer.FileSystem.FileExists(RestorePayrollMDB(VP)) OrElse My.Computer.FileSystem.FileExists(RestorePayrollXML(VP))
    End Function

    ''' <summary>
    ''' Compares the version stored in the installed data file with the version in the backup's MDB.
    ''' The installed file comes from RestoreDBLoc. The backup file is the alternative file or the
    ''' standard MDB; an XML-only backup leaves strRestorDB empty, which allows the restore.
    ''' Example: current 12 with backup 12 allows the restore, and current 12 with backup 13 refuses
    ''' it.
    ''' </summary>
    Protected Function ValidDBVersion(ByVal VP As Boolean) As Boolean
        'This method will make sure the restore database file currently being used to run the software is of the same or a lower version as the
        ' backup database it is trying to replace.  If the database it tries to restore is of a higher version then we can not risk overwriting it
        ' with the lower version so we stop the restore process

        Dim blnIsValid As Boolean = False
        Dim strSType As String = ""
        Dim strPFile As String = ""
        Dim strCurrentDB As String = ""
        Dim strRestorDB As String = ""

        'Get the path for the database that the software is currently running off of
        strCurrentDB = RestoreDBLoc(VP)
        GetPayrollsFile(RestoreUserSettingFile, strSType, strPFile, VP)
        If UCase(strSType) = "ALT" Then
            strRestorDB = GetRestorePayrollFile(strPFile)
        ElseIf My.Computer.FileSystem.FileExists(RestorePayrollMDB(VP)) Then
            strRestorDB = RestorePayrollMDB(VP)
        End If

        ' Any empty path or missing file skips the version read and allows the restore.
        If (strCurrentDB = "" OrElse My.Computer.FileSystem.FileExists(strCurrentDB) = False) Or strRestorDB = "" OrElse My.Computer.FileSystem.FileExists(strRestorDB) = False Then
            'If the database we are currently using does not exist in its current location, please allow the restore for the DB
            'If the database in the backup folder is not there, there is no need to restore it
            blnIsValid = True
        Else
            'Determine database versions
            Dim linVerCurrent As Long = GetDBVersion(strCurrentDB)
            Dim linVerRestore As Long = GetDBVersion(strRestorDB)

            ' GetDBVersion returns 0 on any read failure, so an unreadable current database reads
            ' as 0 and never blocks the restore.
            If linVerCurrent = 0 Or linVerRestore <= linVerCurrent Then
                'If the version in the current database is less than or equal to the one we are trying to restore
                'please allow restore of the database
                blnIsValid = True
            End If
        End If

        Return blnIsValid

    End Function

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Copies SF to DF, replacing any existing DF and creating DF's folder first. It does nothing
    ''' when SF is missing or DF contains no backslash, so a missing optional file passes silently.
    ''' </summary>
    Protected Sub HCopyFile(ByVal SF As String, ByVal DF As String)
        Dim strFolder As String = ""
        Dim lngPos As Integer = InStrRev(DF, "\", , CompareMethod.Text)
        If lngPos > 0 And My.Computer.FileSystem.FileExists(SF) = True Then
            strFolder = Mid(DF, 1, lngPos - 1)
            If My.Computer.FileSystem.DirectoryExists(strFolder) = False Then My.Computer.FileSystem.CreateDirectory(strFolder)
            DeleteFile(DF)
            My.Computer.FileSystem.CopyFile(SF, DF, True)
        End If
    End Sub

    ''' <summary>
    ''' An empty name and a missing file are both no-ops.
    ''' </summary>
    Protected Sub DeleteFile(ByVal F As String)
        If F <> "" Then
            If My.Computer.FileSystem.FileExists(F) = True Then
                My.Computer.FileSystem.DeleteFile(F)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares extensions with the dot added and upper-cased, e.g. "Pay.mdb" with "mdb" gives
    ''' ".MDB" = ".MDB", which is True.
    ''' </summary>
    Protected Function IsFileType(ByVal filename As String, ByVal Ext As String) As Boolean
        Dim strExt As String = My.Computer.FileSystem.GetFileInfo(filename).Extension.ToUpper
        If strExt.StartsWith(".") = False Then strExt = "." & strExt
        Dim strExt1 As String = Ext
        If strExt1.StartsWith(".") = False Then strExt1 = "." & strExt1.ToUpper
        Return strExt = strExt1
    End Function

    ''' <summary>
    ''' Compares the text after the last dot, trimmed and upper-cased. Names with no dot give "", so
    ''' two such names match.
    ''' </summary>
    Protected Function IsMatchingFileType(ByVal filename1 As String, ByVal filename2 As String) As Boolean
        Dim strExt1 As String = ""
        Dim strExt2 As String = ""
        Dim lngPos As Integer = InStrRev(filename1, ".", , CompareMethod.Text)
        If lngPos > 0 Then strExt1 = Mid(filename1, lngPos + 1)
        Dim lngPos2 As Integer = InStrRev(filename2, ".", , CompareMethod.Text)
        If lngPos2 > 0 Then strExt2 = Mid(filename2, lngPos2 + 1)
        Return UCase(Trim(strExt1)) = UCase(Trim(strExt2))
    End Function

    ''' <summary>
    ''' Replaces everything from the last dot onward, or appends when there is no dot:
    ''' "C:\d\Pay.mdb" with "xml" gives "C:\d\Pay.xml", and "Pay" gives "Pay.xml".
    ''' </summary>
    Protected Function ChangeExt(ByVal Filename As String, ByVal Ext As String) As String
        Dim strBase As String = Filename
        Dim lngPos As Integer = InStrRev(strBase, ".", , CompareMethod.Text)
        If lngPos > 0 Then strBase = Mid(strBase, 1, lngPos - 1)
        Dim strExt As String = Ext
        If strExt.StartsWith(".") = False Then strExt = "." & strExt
        Return strBase & strExt
    End Function

    ''' <summary>
    ''' Places Src at P with Ext's extension, after removing both the old P and any file already at
    ''' the new name. It then records the new path with type "Alt" in the installed settings file.
    ''' </summary>
    Protected Sub CopyFileAndUpdUS(ByVal Src As String, ByVal P As String, ByVal Ext As String, ByVal VP As Boolean)
        Dim strPf As String = ChangeExt(P, Ext)
        DeleteFile(P)
        DeleteFile(strPf)
        HCopyFile(Src, strPf)

        Dim strUSF As String = DestUserSettingFile
        Dim strSType As String = "Alt"
        SetAltPayRollLoc(strUSF, strSType, strPf, VP)
    End Sub

    Protected Sub CreateFolderStruture(ByVal SFldr As String, ByVal DFldr As String)
        'Creates the subfolders

        Dim strSFldr As String = IO.Path.GetFullPath(SFldr)
        Dim strDFldr As String = IO.Path.GetFullPath(DFldr)
        ' Both roots are written as full paths, as the listing below writes them (under Mono a "\"
        ' becomes "/"), and the trailing backslash is removed so that Replace swaps one folder
        ' prefix for the other. For example, "E:\Bak\Documents\Letters" becomes the user documents
        ' folder plus "\Letters". Replace matches case-insensitively.
        If strSFldr.EndsWith("\") = True Then strSFldr = Mid(strSFldr, 1, Len(strSFldr) - 1)
        If strDFldr.EndsWith("\") = True Then strDFldr = Mid(strDFldr, 1, Len(strDFldr) - 1)
        Dim strFldrLst As ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetDirectories(SFldr, FileIO.SearchOption.SearchAllSubDirectories)
        For Each strFdr As String In strFldrLst
            Dim strDFdr As String = Replace(strFdr, strSFldr, strDFldr, 1, , CompareMethod.Text)
            _UpdateMsg("Restoring Folder: " & strDFdr)
            ' Existing folders are kept, so running the pass over a partly built tree only adds
            ' what is missing.
            If My.Computer.FileSystem.DirectoryExists(strDFdr) = False Then My.Computer.FileSystem.CreateDirectory(strDFdr)
            _IncPB()
        Next

    End Sub

    ''' <summary>
    ''' Applies the same prefix swap as CreateFolderStruture to every file at every level, and each
    ''' copy overwrites. Restore runs the folder pass first, so the destination folders are in
    ''' place.
    ''' </summary>
    Protected Sub CopyFiles(ByVal SFldr As String, ByVal DFldr As String)
        'Copies files in subfolders

        Dim strSFldr As String = IO.Path.GetFullPath(SFldr)
        Dim strDFldr As String = IO.Path.GetFullPath(DFldr)
        If strSFldr.EndsWith("\") = True Then strSFldr = Mid(strSFldr, 1, Len(strSFldr) - 1)
        If strDFldr.EndsWith("\") = True Then strDFldr = Mid(strDFldr, 1, Len(strDFldr) - 1)
        Dim strFldrLst As ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(SFldr, FileIO.SearchOption.SearchAllSubDirectories)
        For Each strFN As String In strFldrLst
            Dim strDFN As String = Replace(strFN, strSFldr, strDFldr, 1, , CompareMethod.Text)
            _UpdateMsg("Restoring File: " & strDFN)
            My.Computer.FileSystem.CopyFile(strFN, strDFN, True)
            _IncPB()
        Next
    End Sub

#End Region

#Region "Messaging"
    ''' <summary>
    ''' Sends an empty status text so a previous run's message disappears.
    ''' </summary>
    Protected Sub _ClearMsg()
        _UpdateMsg("")
    End Sub

    Protected Sub _UpdateMsg(ByVal Msg As String)
        RaiseEvent UpdateMsg(Msg)
    End Sub

    ''' <summary>
    ''' NoSteps is computed here, once, from the options and the backup contents at that moment.
    ''' </summary>
    Protected Sub _InitPB()
        RaiseEvent InitPB(NoSteps)
    End Sub

    Protected Sub _IncPB()
        RaiseEvent IncPB()
    End Sub
#End Region

#Region "Payrolls Helper Functions"

    ''' <summary>
    ''' Declared Default, so the class can be indexed by a Boolean to get the documents XPath. These
    ''' paths have no leading slash and are evaluated from the document node, so their first step
    ''' must match the root element's name.
    ''' </summary>
    Default Protected ReadOnly Property DOCSXPath(ByVal VP As Boolean) As String
        Get
            If VP = True Then
                Return VPDOCSXPath
            Else
                Return PRDOCSXPath
            End If
        End Get
    End Property
    Protected Const PRDOCSXPath As String = "HSDRTI/Folders/DOCS"
    ''' <summary>
    ''' The same VP switch for the data file location element; both variants read the location type
    ''' from the "Type" attribute.
    ''' </summary>
    Protected ReadOnly Property FileLocXPath(ByVal VP As Boolean) As String
        Get
            If VP = True Then
                Return VPXPath
            Else
                Return PRXPath
            End If
        End Get
    End Property
    Protected Const PRXPath As String = "HSDRTI/Locations/Payroll"
    Protected ReadOnly Property FileLocAtt(ByVal VP As Boolean) As String
        Get
            If VP = True Then
                Return VPTypeAtt
            Else
                Return PRTypeAtt
            End If
        End Get
    End Property
    Protected Const PRTypeAtt As String = "@Type"

    Protected Const VPDOCSXPath As String = "VATPRO/Folders/DOCS"
    Protected Const VPXPath As String = "VATPRO/Locations/Senders"
    Protected Const VPTypeAtt As String = "@Type"

    ''' <summary>
    ''' Opens the database through OLE DB and returns the highest Number in its Version table. Any
    ''' failure, from a missing file to a missing table, is swallowed and returns 0. An empty table
    ''' also gives 0, because its MAX is NULL.
    ''' </summary>
    Private Function GetDBVersion(ByVal Pth As String) As Long
        Dim lngVer As Long = 0
        Dim cn As OleDbConnection = Nothing
        Dim ds As OleDbDataReader = Nothing

        Try
            cn = New OleDbConnection
            cn.ConnectionString = BuildConStr(Pth)
            cn.Open()
            ds = GetRecordset(cn, "SELECT MAX(Number) AS Vers FROM Version;")
            If ds.Read = True Then lngVer = GetLong(ds, "Vers")
            ds.Close()
            cn.Close()
        Catch ex As Exception
            If ds Is Nothing = False Then ds.Close()
            ds = Nothing
            If cn Is Nothing = False Then cn.Close()
            cn = Nothing
        End Try

        Return lngVer
    End Function

    ''' <summary>
    ''' The caller owns the returned reader and closes it.
    ''' </summary>
    Protected Function GetRecordset(ByVal Con As OleDbConnection, ByVal Q As String) As OleDbDataReader
        Dim Cm As OleDbCommand = New OleDbCommand(Q, Con)
        Return Cm.ExecuteReader
    End Function

    ''' <summary>
    ''' Returns 0 for a NULL column; otherwise the value is converted to Long implicitly.
    ''' </summary>
    Protected Function GetLong(ByVal DR As OleDbDataReader, ByVal Nm As String) As Long
        Dim lngVal As Int64 = 0
        Dim lngOF As Integer = DR.GetOrdinal(Nm)
        If DR.IsDBNull(lngOF) = False Then lngVal = DR.Item(lngOF)
        Return lngVal
    End Function

    ''' <summary>
    ''' Builds a Jet 4.0 OLE DB connection string for pth, and adds the database password property
    ''' when the constant is not empty.
    ''' </summary>
    Protected Function BuildConStr(ByVal pth As String) As String
        Dim CnBuilder As OleDbConnectionStringBuilder = New OleDbConnectionStringBuilder

        CnBuilder.DataSource = pth
        CnBuilder.Provider = "Microsoft.Jet.Oledb.4.0"

        If DB_Password <> "" Then
            CnBuilder("Jet OLEDB:Database Password") = DB_Password
        End If

        Return CnBuilder.ConnectionString

    End Function

#End Region

#Region "User Doc Folder"
    ''' <summary>
    ''' Reads the documents folder from the settings file at USF. Dir returns "" for a missing file,
    ''' so a missing file, a missing element or empty text all give DefPayrollUserDocs.
    ''' </summary>
    Protected Function GetUserDocFldr(ByVal USF As String, ByVal VP As String) As String
        Dim strUDocFldr = ""
        If Dir(USF) <> "" Then
            'open file as xml
            Dim doc As XmlDocument = New XmlDocument
            doc.Load(USF)

            ' get node (elements)
            Dim node As XmlNode = doc.SelectSingleNode(DOCSXPath(VP))

            If Not node Is Nothing Then
                strUDocFldr = node.InnerText
            End If

            node = Nothing
        End If

        If strUDocFldr = "" Then strUDocFldr = DefPayrollUserDocs

        Return strUDocFldr
    End Function

#End Region

#Region "Payroll Location"
    'Get what file the the software is using
    Public ReadOnly Property RestoreDBLoc(ByVal VP As Boolean) As String
        Get
            ' Reports the data file the installed settings point to: the stored path when it is
            ' marked alternative, otherwise the default MDB path. ValidDBVersion uses this as the
            ' current database.
            Dim strSType As String = "Std"
            Dim strPFile As String = ""
            GetPayrollsFile(DestUserSettingFile, strSType, strPFile, VP)
            If UCase(strSType) = "ALT" Then
                Return strPFile
            Else
                Return DefPayrollMDB(VP)
            End If
        End Get
    End Property

    ''' <summary>
    ''' CLoc is cleared first, so a missing settings file or element yields "" rather than leftover
    ''' text.
    ''' </summary>
    Protected Function CheckPayrollsLocIsDef(ByVal USF As String, ByVal VP As Boolean, ByRef CLoc As String) As Boolean
        'Returns TRUE if the current location of payrolls file = default location or false if not.
        'If the location is ALT it will pass back the current location in CLoc
        Dim strSType As String = "Std"
        CLoc = ""
        GetPayrollsFile(USF, strSType, CLoc, VP)
        ' Any type other than "Alt" counts as default, including the preset "Std" kept when the
        ' file or attribute is missing.
        Return UCase(strSType) <> "ALT"
    End Function

    ''' <summary>
    ''' This overload keeps only the file name of an alternative location in _PayrollsFile, e.g.
    ''' "D:\Data\Firm.mdb" gives "Firm.mdb"; a standard location clears it.
    ''' </summary>
    Protected Sub GetPayrollsFile(ByVal USF As String, ByVal VP As Boolean)

        'Gets the location and type of the payrolls directory.
        Dim strSType As String = "Std"
        Dim strPFile As String = ""
        'Takes the type and the payrolls file location
        GetPayrollsFile(USF, strSType, strPFile, VP)
        'Selects the right location of the file
        If strSType = "Alt" Then
            Dim lngPos As Integer = InStrRev(strPFile, "\", , CompareMethod.Text)
            If lngPos > 0 Then strPFile = Mid(strPFile, lngPos + 1)
            _PayrollsFile = strPFile
        Else
            _PayrollsFile = ""
        End If

    End Sub

    ''' <summary>
    ''' Writes P and Type into the settings file at USF and saves it, first creating the location
    ''' element path and the Type attribute when they are absent. Type and P are only read. The file
    ''' must already exist, because Load throws otherwise.
    ''' </summary>
    Protected Sub SetAltPayRollLoc(ByVal USF As String, ByRef Type As String, ByRef P As String, ByVal vp As Boolean)
        'open file as xml
        Dim doc As XmlDocument = New XmlDocument
        doc.Load(USF)

        ' get node (elements)
        Dim node As XmlNode
        node = GetNode(doc, FileLocXPath(vp))

        ' get node (attributes)
        Dim attrib As XmlNode = GetAttribute(node, FileLocAtt(vp))

        'Set new values
        node.InnerText = P
        attrib.Value = Type

        ' save file
        doc.Save(USF)

        node = Nothing
        doc = Nothing
    End Sub

    ''' <summary>
    ''' Core reader: it sets Type to "Alt" or "Std" and P to the location element's text. When the
    ''' file or element is missing, both keep the values the caller passed in, which is why callers
    ''' preset "Std" and "". A missing attribute leaves Type as passed but still sets P.
    ''' </summary>
    Protected Sub GetPayrollsFile(ByVal USF As String, ByRef Type As String, ByRef P As String, ByVal VP As Boolean)
        If Dir(USF) <> "" Then
            'open file as xml
            Dim doc As XmlDocument = New XmlDocument
            doc.Load(USF)

            Dim node As XmlNode
            ' get node (elements)
            node = doc.SelectSingleNode(FileLocXPath(VP))

            ' get node (attributes)
            If Not node Is Nothing Then
                Dim attrib As XmlNode = node.SelectSingleNode(FileLocAtt(VP))
                If Not attrib Is Nothing Then
                    ' "A", "ALT" and "ALTERNATIVE", in any case, mean alternative; any other
                    ' value, including an empty one, means standard.
                    Select Case UCase(attrib.Value)
                        Case "A", "ALT", "ALTERNATIVE"
                            Type = "Alt"
                        Case Else
                            Type = "Std"
                    End Select
                End If

                P = node.InnerText

                attrib = Nothing
            End If

            node = Nothing
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Returns the element at the slash-separated path N and creates whatever is missing. For
    ''' "a/b/c" where only "a" exists, it reuses "a", appends new "b" and "c" beneath it, and
    ''' returns "c".
    ''' </summary>
    Protected Function GetNode(ByRef Doc As XmlDocument, ByRef N As String) As XmlElement
        Dim Nd As XmlElement = Nothing
        Dim Nm As XmlElement = Nothing
        Nd = Doc.SelectSingleNode(N)
        If Nd Is Nothing Then
            Dim STr() As String = Split(N, "/")
            For I As Integer = 0 To UBound(STr)
                ' Nm is Nothing only on the first step, so that step is searched and, if missing,
                ' appended at document level rather than under a parent.
                If Nm Is Nothing Then
                    ' need to find root firstly
                    Nd = Doc.SelectSingleNode(STr(I))
                    If Nd Is Nothing Then
                        Nd = Doc.CreateElement(STr(I))
                        Doc.AppendChild(Nd)
                    End If
                Else
                    ' need to look for immediate child nodes
                    Nd = Nm.SelectSingleNode(STr(I))
                    If Nd Is Nothing Then
                        Nd = Doc.CreateElement(STr(I))
                        Nm.AppendChild(Nd)
                    End If
                End If
                Nm = Nd
            Next
            Nm = Nothing
        End If
        Return Nd
    End Function

    Protected Function GetAttribute(ByVal Nd As XmlNode, ByVal N As String) As XmlNode
        Dim Att As XmlAttribute
        Att = Nd.SelectSingleNode(N)
        If Att Is Nothing Then
            Att = Nd.OwnerDocument.CreateAttribute(N.Replace("@", ""))
            Nd.Attributes.Append(Att)
        End If
        Return Att
    End Function

End Class
