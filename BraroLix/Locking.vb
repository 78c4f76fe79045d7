' Coordinates exclusive use of a folder, or of one payroll-file job, between users and computers
' through a small XML lock file named Nm plus _LOCK.velrolix. LockFolder and UnlockFolder each
' open that file with no sharing, retrying briefly. They deserialize a FileLock, let it decide
' whether this computer and user may take or release the entry, and rewrite the file only when it
' agrees. The exclusive stream is held only for that read-check-write, so the real lock is the
' owner recorded inside the file. LockPRFile and UnlockPRFile keep HeldLocks in step so that
' ClearLock can release every job name still held.
Imports System.Xml.Serialization
Imports System.IO

Public Module Locking

    ''' <summary>
    ''' Blocks the calling thread; GetFileStream uses it for a 100 ms pause between attempts to open
    ''' the lock file.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    ''' <summary>
    ''' Raised only by GetFileStream when the lock file cannot be opened; LockFolder and
    ''' UnlockFolder catch it separately to show its message, while other errors just close the
    ''' stream.
    ''' </summary>
    Private Class LockException
        Inherits Exception

        Public Sub New()
            MyBase.New("Issue With File Lock")
        End Sub

    End Class

    ''' <summary>
    ''' A newly created empty file, or content that fails to deserialize, yields a fresh FileLock
    ''' whose FolderLock is Nothing, which FileLock.Lock treats as free.
    ''' </summary>
    Private Function GetLockObj(ByVal FS As System.IO.FileStream) As FileLock

        Try
            Dim xmlSerializer As New XmlSerializer(GetType(FileLock))
            Return xmlSerializer.Deserialize(FS)

        Catch ex As Exception
            Return New FileLock
        End Try

    End Function

    Private Sub SetLockObj(ByVal FS As System.IO.FileStream, ByVal LO As FileLock)
        Dim xmlSerializer As New XmlSerializer(LO.GetType)
        xmlSerializer.Serialize(FS, LO)
    End Sub

    ''' <summary>
    ''' FileShare.None stops two processes from reading and rewriting the lock file at the same
    ''' moment. A failed open waits 100 ms and retries, for up to 10 attempts (about one second),
    ''' and then LockException is thrown.
    ''' </summary>
    Private Function GetFileStream(ByVal P As String) As System.IO.FileStream

        'tries 10 times to open file before throwing an error

        Dim FStrm As System.IO.FileStream = Nothing
        Dim Started As Boolean = True
        Dim NoOfAttempts As Long = 0

        Do
            Try
                FStrm = New FileStream(P, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
                Started = False
            Catch ex As Exception
                Sleep(100)
                NoOfAttempts += 1
            End Try

        Loop While Started And NoOfAttempts < 10

        If FStrm Is Nothing Then
            Throw New LockException
        Else
            Return FStrm
        End If

    End Function

    ''' <summary>
    ''' Folder C:\Run with Nm PAYROLL gives C:\Run\PAYROLL_LOCK.velrolix, and with no Nm gives
    ''' C:\Run\_LOCK.velrolix. Returns True only when FileLock.Lock grants the entry; any error
    ''' returns False, with a message only when the file could not be opened.
    ''' </summary>
    Public Function LockFolder(ByVal Folder As String, Optional ByVal Nm As String = "") As Boolean

        'does what it says on the tin

        Dim LockFile As String = Folder
        If Not LockFile.EndsWith("\") Then LockFile += "\"
        LockFile += Nm & "_LOCK.velrolix"

        Dim FS As System.IO.FileStream = Nothing
        LockFolder = False

        Try
            FS = GetFileStream(LockFile)

            Dim LO As FileLock = GetLockObj(FS)

            If LO.Lock Then
                ' Truncating first stops leftover bytes of a longer earlier document from trailing
                ' the new XML.
                FS.SetLength(0)
                SetLockObj(FS, LO)
                LockFolder = True
            End If

            FS.Close()

        Catch ex As LockException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "File Lock Error")

        Catch ex As Exception
            If FS IsNot Nothing Then FS.Close()
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the file only when the entry names this computer and user; another owner or an
    ''' empty entry leaves it untouched.
    ''' </summary>
    Public Sub UnlockFolder(ByVal Folder As String, Optional ByVal Nm As String = "")

        'does what it says on the tin

        Dim LockFile As String = Folder
        If Not LockFile.EndsWith("\") Then LockFile += "\"
        LockFile += Nm & "_LOCK.velrolix"

        Dim FS As System.IO.FileStream = Nothing

        Try
            FS = GetFileStream(LockFile)

            Dim LO As FileLock = GetLockObj(FS)

            If LO.ClearLock Then
                FS.SetLength(0)
                SetLockObj(FS, LO)
            End If

            FS.Close()

        Catch ex As LockException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "File Lock Error")

        Catch ex As Exception
            If FS IsNot Nothing Then FS.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Locks one job (PAYROLL, DPS, NESTEMPLOYERS ...) on the payroll file, with a lock file of that
    ''' name beside it, so two users sharing the payroll file do not run it at once.
    ''' </summary>
    Public Function LockPRFile(ByVal Typ As String) As Boolean
        LockPRFile = LockFolder(PRFileFolder, Typ)
        ' Recorded only after a successful lock and never twice, so ClearLock releases each held
        ' job once.
        If LockPRFile AndAlso Not HeldLocks.Contains(Typ) Then HeldLocks.Add(Typ)
    End Function

    Public Sub UnlockPRFile(ByVal Typ As String)
        UnlockFolder(PRFileFolder, Typ)
        HeldLocks.Remove(Typ)
    End Sub

    ''' <summary>
    ''' Releases every payroll file lock this program still holds.
    ''' </summary>
    Public Sub ClearLock()
        ' Iterates over a copy because UnlockPRFile removes each name from HeldLocks during the
        ' loop.
        For Each Typ As String In HeldLocks.ToArray
            UnlockPRFile(Typ)
        Next
    End Sub

    Private ReadOnly HeldLocks As New List(Of String)

    Private Function PRFileFolder() As String
        Dim P As String = PayrollsFile
        Return Left(P, Math.Max(InStrRev(P, "\"), InStrRev(P, "/")))
    End Function

    Public Class [lock]
        Public Property UserName As String
        Public Property CompName As String
        Public Property LockTime As Date
    End Class

    ''' <summary>
    ''' Forms the lock file's content; the ByRef helpers below write back into the FolderLock field,
    ''' so a newly created entry is saved by SetLockObj.
    ''' </summary>
    Public Class FileLock

        Public FolderLock As [lock]

        Public Function Unlock() As Boolean
            Unlock = Unlock(FolderLock)

        End Function

        ''' <summary>
        ''' Clears the owner and returns True only when the entry belongs to this computer and user;
        ''' another owner, or a Nothing entry, returns False.
        ''' </summary>
        Protected Function Unlock(ByRef LO As [lock]) As Boolean
            If LO IsNot Nothing Then
                If LO.CompName = My.Computer.Name AndAlso LO.UserName = My.User.Name Then
                    LO.CompName = ""
                    LO.UserName = ""
                    LO.LockTime = Nothing
                    Return True
                End If
                Return False
            End If
        End Function

        Public Function Lock() As Boolean
            Return Lock(FolderLock)
        End Function

        ''' <summary>
        ''' Select Case True takes the first true case. An entry already owned by this computer and
        ''' user only gets its time refreshed, and an entry with both names set belongs to someone
        ''' else and is refused with a message. Anything else, such as an entry blanked by Unlock,
        ''' falls through and is claimed; VB string comparison treats Nothing as empty, so missing
        ''' names also count as free.
        ''' </summary>
        Protected Function Lock(ByRef LO As [lock]) As Boolean

            If LO Is Nothing Then
                InitLOC(LO)
                Return True
            Else
                Dim ErrMsg As Text.StringBuilder
                Select Case True

                    Case LO.CompName = My.Computer.Name And LO.UserName = My.User.Name
                        LO.LockTime = Date.Now
                        Return True

                    Case LO.CompName <> "" And LO.UserName <> ""
                        ErrMsg = New Text.StringBuilder
                        ErrMsg.AppendFormat("'Auto Import' is being run by {1} on {2}.{0}{0}Please try later.", ControlChars.NewLine, LO.UserName, LO.CompName, Format(LO.LockTime, "dd/MM/yyyy HH:mm"))
                        MsgBox(ErrMsg.ToString, MsgBoxStyle.Information, "Folder Auto Import")
                        Return False

                End Select
            End If

            InitLOC(LO)
            Return True

        End Function


        ''' <summary>
        ''' Creates the entry when it is Nothing, which the ByRef parameter writes back, and stamps
        ''' it with this computer, user and time.
        ''' </summary>
        Protected Sub InitLOC(ByRef LO As [lock])

            If LO Is Nothing Then LO = New [lock]
            LO.CompName = My.Computer.Name
            LO.UserName = My.User.Name
            LO.LockTime = Date.Now

        End Sub

        Function ClearLock() As Boolean
            Return Unlock(FolderLock)
        End Function


    End Class

End Module
