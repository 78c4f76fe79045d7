''' <summary>
''' Writes a log file as fixed-width random-access records. Each record is a timestamped message cut
''' or padded with spaces to 512 characters, plus a line break. CreateLog replaces any existing
''' file, puts the message in record 1 and reserves a blank record 2; CloseLog later writes its
''' message into record 2. AddToLog appends after the last whole record. Every call opens and closes
''' the file itself under an exclusive lock, so no handle is shared.
''' </summary>
Module Logging
    Structure LogRecord
        <VBFixedString(512 + 2)>
        Public Msg As String
    End Structure

    Public Function NewMsg(ByVal V As String) As LogRecord
        Dim m As String = ""
        If V <> "" Then m = Format(Now, "yyyy-MM-dd HH:mm") & "," & V
        Dim l As New LogRecord
        l.Msg = Mid(m & Space(512), 1, 512) & vbNewLine
        Return l
    End Function

    Public Sub CreateLog(ByVal F As String, ByVal Msg As String)
        Dim MyD As LogRecord
        MyD = NewMsg(Msg)
        Dim MyN As Integer = FreeFile()
        If My.Computer.FileSystem.FileExists(F) Then My.Computer.FileSystem.DeleteFile(F)
        FileOpen(MyN, F, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, Len(MyD))
        FilePut(MyN, MyD)
        FilePut(MyN, NewMsg(""))
        FileClose(MyN)
    End Sub

    Public Sub AddToLog(ByVal F As String, ByVal Msg As String)
        Dim MyD As LogRecord
        MyD = NewMsg(Msg)
        Dim MyN As Integer = FreeFile()
        FileOpen(MyN, F, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, Len(MyD))
        Dim NRec As Long = LOF(MyN) / Len(MyD) + 1
        FilePut(MyN, MyD, NRec)
        FileClose(MyN)
    End Sub

    Public Sub CloseLog(ByVal F As String, ByVal Msg As String)
        Dim MyD As LogRecord
        MyD = NewMsg(Msg)
        Dim MyN As Integer = FreeFile()
        FileOpen(MyN, F, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, Len(MyD))
        FilePut(MyN, MyD, 2)
        FileClose(MyN)
    End Sub

End Module
