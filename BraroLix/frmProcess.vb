' Runs one unattended pass that imports the XML files waiting in a processing folder, submits
' them, and reports on the screen, in a log file and optionally by email. Loading the form starts
' RunProcess on a worker thread. RunProcess gets the files from GetFiles, sorts them and sends
' each one either to a per-file Process function or, when merging is switched on for FPS or EPS,
' into a shared importer per group that SendMergedFPS or SendMergedEPS validates and submits at
' the end. Every outcome moves the source files to a success or failure archive and may send a
' mail. The Exit flags turn chosen failures into an ExitProcess that ends the run early. The
' Running flag and the Worker thread are shared with FormClosing so the user can abort, and a
' finished run closes the form itself.
Imports System.Threading
Imports System.IO
Imports System.Collections.ObjectModel
Imports ElriLor

Public Class frmProcess
    ''' <summary>
    ''' The caller fills these public fields before the form loads, because Load starts the worker
    ''' at once and RunProcess reads SettingObj and the folder paths straight away.
    ''' </summary>
    Public SettingObj As cAutoFolder
    Public LogFile As String
    Public ProcessingFolder As String
    Public CompletedFolder As String
    ''' <summary>
    ''' Used as the last folder segment of every failure and exception folder built below, and
    ''' passed to each cFile.
    ''' </summary>
    Public FldrName As String
    Public FailedFolder As String
    'flags
    Public ExitMissingPayroll As Boolean
    ''' <summary>
    ''' When one of these Exit flags is set, the matching failure branch throws ExitProcess after
    ''' the file has been moved, logged and mailed. RunProcess catches it, skips all remaining files
    ''' and closes the log with errors.
    ''' </summary>
    Public ExitValidation As Boolean
    Public ExitSubmissionErrors As Boolean
    'emails
    Public SendEmailComp As Boolean
    ''' <summary>
    ''' SendEmail reads these two switches; when the one for the outcome is off, nothing is mailed
    ''' for it.
    ''' </summary>
    Public SendEmailFail As Boolean
    ''' <summary>
    ''' Both addresses may hold several recipients separated by semicolons, which SendEmail splits.
    ''' </summary>
    Public CompEmail As String
    Public FailEmail As String
    Public SenderName As String
    Public SenderAddress As String
    Public EmailServer As String
    ''' <summary>
    ''' Kept as text and converted by CDecI when a mail is sent. A result of 0 or less means the
    ''' SMTP client is built without an explicit port.
    ''' </summary>
    Public EmailPort As String

    ''' <summary>
    ''' True while RunProcess is working. It is set on the worker thread and cleared before
    ''' CloseScreen, so FormClosing asks the user only during a live run.
    ''' </summary>
    Protected Running As Boolean = False

#Region "Mail"
    ''' <summary>
    ''' A mail about an unexpected exception is sent as a failure with no file type, so the subject
    ''' gets no type word, and it carries the exception message.
    ''' </summary>
    Protected Sub SendEmailExc(EX As Exception)
        SendEmail(False, "", "EXC", Nothing, EX, Nothing, 0)
    End Sub
    ''' <summary>
    ''' A TY of 0 turns off the tax-year filter when SendEmail lists files; single-file callers pass
    ''' 0.
    ''' </summary>
    Protected Sub SendEmailSucc(Typ As String, F() As cFile, TY As Long)
        SendEmail(True, Typ, "SUC", F, Nothing, Nothing, TY)
    End Sub
    Protected Sub SendEmailNotSubmitted(Typ As String, F() As cFile, TY As Long)
        SendEmail(False, Typ, "NOTSUB", F, Nothing, Nothing, TY)
    End Sub
    Protected Sub SendEmailMissingPayrolls(Typ As String, F() As cFile, TY As Long)
        SendEmail(False, Typ, "PAYROLL", F, Nothing, Nothing, TY)
    End Sub
    Protected Sub SendEmailValidation(Typ As String, F() As cFile, ExcFile As String, TY As Long)
        SendEmail(False, Typ, "VALID", F, Nothing, New String() {ExcFile}, TY)
    End Sub
    ''' <summary>
    ''' Builds a plain-text mail whose body depends on Ref: "EXC" reports an exception, while "SUC",
    ''' "NOTSUB", "PAYROLL" and "VALID" list files. Any other Ref leaves the body empty, and then
    ''' nothing is sent. All errors are logged and never thrown, so mail trouble never stops an
    ''' import run.
    ''' </summary>
    Protected Sub SendEmail(IsSucc As Boolean, FileType As String, Ref As String, F() As cFile, ErrorEx As Exception, attach() As String, TY As Long)
        Try
            ' Success mails go out only when SendEmailComp is set, and failure mails only when
            ' SendEmailFail is set.
            If (IsSucc And SendEmailComp) Or (Not IsSucc And SendEmailFail) Then
                Dim EmailAddress As String = ""
                If IsSucc Then EmailAddress = CompEmail Else EmailAddress = FailEmail
                If EmailAddress <> "" Then
                    ' For example, "a@x;b@y" gives two recipients, and each one is added to the To
                    ' list.
                    Dim ToEmail() As String = Split(EmailAddress, ";")
                    Dim Msg As String = ""
                    Dim Sub_ As String = "RTI"
                    ' For example, FileType "FPS" with IsSucc True gives the subject "RTI FPS -
                    ' Success". The exception mail gives "RTI - Failed".
                    If FileType <> "" Then Sub_ = Sub_ & " " & FileType
                    If IsSucc Then Sub_ = Sub_ & " - Success" Else Sub_ = Sub_ & " - Failed"
                    Select Case UCase(Ref)
                        Case "EXC"
                            AddLine(Msg, "An error occurred whilst trying to submit")
                            If ErrorEx IsNot Nothing Then
                                AddLine(Msg, "")
                                AddLine(Msg, ErrorEx.Message)
                            End If
                        Case "SUC"
                            If F IsNot Nothing Then
                                ' UBound greater than 0 means two or more files, and then the list
                                ' below is filtered. With exactly one element, that file is named
                                ' as it is, without the type or year test.
                                If UBound(F) > 0 Then
                                    AddLine(Msg, "The following files where submitted successfully:")
                                    For i As Integer = 0 To UBound(F)
                                        ' A file is listed only when its Type equals FileType and,
                                        ' unless TY is 0, its TaxYear equals TY. For example, with
                                        ' TY 2019 and FileType "FPS", an FPS file of 2020 in the
                                        ' same array is left out.
                                        If (TY = 0 Or F(i).TaxYear = TY) And F(i).Type = FileType Then
                                            AddLine(Msg, F(i).Name)
                                        End If
                                    Next
                                Else
                                    AddLine(Msg, "The following file was submitted successfully:")
                                    AddLine(Msg, F(0).Name)
                                End If
                            End If
                        Case "NOTSUB"
                            If F IsNot Nothing Then
                                If UBound(F) > 0 Then
                                    AddLine(Msg, "The following files where not submitted:")
                                    For i As Integer = 0 To UBound(F)
                                        If (TY = 0 Or F(i).TaxYear = TY) And F(i).Type = FileType Then
                                            AddLine(Msg, F(i).Name)
                                        End If
                                    Next
                                Else
                                    AddLine(Msg, "The following file was not submitted:")
                                    AddLine(Msg, F(0).Name)
                                End If
                            End If
                        Case "PAYROLL"
                            If F IsNot Nothing Then
                                If UBound(F) > 0 Then
                                    AddLine(Msg, "The following files had 1 or more misisng payrolls:")
                                    For i As Integer = 0 To UBound(F)
                                        If (TY = 0 Or F(i).TaxYear = TY) And F(i).Type = FileType Then
                                            AddLine(Msg, F(i).Name)
                                        End If
                                    Next
                                Else
                                    AddLine(Msg, "The following file had 1 or more missing payrolls:")
                                    AddLine(Msg, F(0).Name)
                                End If
                            End If
                        Case "VALID"
                            If F IsNot Nothing Then
                                If UBound(F) > 0 Then
                                    AddLine(Msg, "The following files where not submitted because of validation issues:")
                                    For i As Integer = 0 To UBound(F)
                                        If (TY = 0 Or F(i).TaxYear = TY) And F(i).Type = FileType Then
                                            AddLine(Msg, F(i).Name)
                                        End If
                                    Next
                                Else
                                    AddLine(Msg, "The following file was not submitted because of validation issues:")
                                    AddLine(Msg, F(0).Name)
                                End If
                            End If
                    End Select
                    ' The body stays empty only for an unknown Ref or a missing file array on a
                    ' file mail, and then no mail is built.
                    If Msg <> "" AndAlso ToEmail IsNot Nothing Then
                        Dim FromDisplay As String = SenderName
                        Dim FromAddress As String = SenderAddress
                        Dim MAILSVR As String = EmailServer
                        Dim MAILPORT As String = EmailPort
                        Dim email As New System.Net.Mail.MailMessage
                        ' From is set only when a sender address is configured; the display name
                        ' is added only when it is also present.
                        If FromAddress <> "" Then
                            Dim FromNm As System.Net.Mail.MailAddress
                            If FromDisplay <> "" Then
                                FromNm = New System.Net.Mail.MailAddress(FromAddress, FromDisplay)
                            Else
                                FromNm = New System.Net.Mail.MailAddress(FromAddress)
                            End If
                            email.From = FromNm
                        End If
                        For i As Integer = 0 To UBound(ToEmail)
                            email.To.Add(ToEmail(i))
                        Next
                        email.Subject = Sub_
                        email.Body = Msg
                        email.IsBodyHtml = False
                        If attach IsNot Nothing Then
                            For i As Integer = 0 To UBound(attach)
                                ' Each entry is a file path. The validation mail attaches the
                                ' importer's exceptions file this way.
                                email.Attachments.Add(New System.Net.Mail.Attachment(attach(i)))
                            Next
                        End If
                        ' For example, EmailPort "25" uses that port. An empty or non-numeric
                        ' value that CDecI turns into 0 falls back to the server-only constructor.
                        Dim port As Integer = VELROLIXDataClasses.GlobalProcs.CDecI(EmailPort)
                        Dim smtp As System.Net.Mail.SmtpClient
                        If port > 0 Then
                            smtp = New System.Net.Mail.SmtpClient(EmailServer, port)
                        Else
                            smtp = New System.Net.Mail.SmtpClient(EmailServer)
                        End If
                        ' Send failures are caught here and logged, so the run continues with its
                        ' next file.
                        Try
                            smtp.Send(email)
                        Catch ex As Exception
                            LogMessageNoFile("Error sending Email - " & ex.Message)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ' Catches failures while the message is built, such as an address the mail classes
            ' reject, and logs them the same way.
            LogMessageNoFile("Error sending Email - " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Joins lines with CRLF and puts no break before the first line. For example, "" + "A" gives
    ''' "A", then + "" gives "A" and CRLF, then + "B" gives a blank line between A and B. This is
    ''' how the exception mail separates its heading from the message.
    ''' </summary>
    Private Sub AddLine(ByRef Msg As String, Line As String)
        If Msg <> "" Then Msg = Msg & vbCrLf
        Msg = Msg & Line
    End Sub
#End Region

    ''' <summary>
    ''' Does something only while a run is active. At other times, including the close that
    ''' RunProcess asks for when it finishes, the form closes normally.
    ''' </summary>
    Private Sub frmProcess_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Running Then
            If Worker IsNot Nothing Then
                ' The prompt and abort happen while the worker is alive, whether it is running or
                ' waiting (a sleep, network I/O or Invoke).
                If Worker.IsAlive Then
                    ' DefaultButton2 makes No the default, so pressing Enter keeps the process
                    ' running. A run that ended while the question was open has cleared Running,
                    ' and its own close of the screen was lost in this one, so the screen closes.
                    If MsgBox("Are you sure that you want to abort the process?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Folder Auto Import") = vbNo Then
                        e.Cancel = Running
                        Exit Sub
                    End If
                    ' Aborting stops RunProcess before its normal ending, so the abort is logged,
                    ' the log is closed with errors and Running is cleared here instead. Then the
                    ' close goes ahead.
                    If Worker IsNot Nothing Then Worker.Abort()
                    LogMessageNoFile("Import process aborted by " & My.User.Name)
                    CloseLog(True)
                    Running = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The form appears at once while the pass runs on the worker. Every screen update from that
    ''' thread goes through Invoke in LogToScreen and CloseScreen.
    ''' </summary>
    Private Sub frmProcess_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Worker = New Thread(AddressOf Me.RunProcess)
        Worker.Start()
    End Sub

    ''' <summary>
    ''' RunProcess calls this first. NewRec True clears the text box before the opening line, and
    ''' the same line starts the log file.
    ''' </summary>
    Public Sub InitLog(Msg As String)
        LogToScreen(Msg, True)
        Logging.CreateLog(LogFile, Msg)
    End Sub

    ''' <summary>
    ''' The final line is both written as an entry and passed to Logging.CloseLog, so the screen and
    ''' the file end on the same status.
    ''' </summary>
    Public Sub CloseLog(Errors As Boolean)
        Dim Msg As String = "Complete - No Errors"
        If Errors Then Msg = "Complete - With Errors"
        LogToScreen(Msg, False)
        Logging.AddToLog(LogFile, Msg)
        Logging.CloseLog(LogFile, Msg)
    End Sub

    Private Sub LogMessageNoFile(Msg As String)
        LogToScreen(Msg, False)
        Logging.AddToLog(LogFile, Msg)
    End Sub
    ''' <summary>
    ''' Log lines have the form "name,message", for example "a.xml,Importing data". The validation
    ''' lines add a third field with the exceptions file path.
    ''' </summary>
    Private Sub LogMessageFile(File As String, Msg As String)
        Dim NewMsg As String = File & "," & Msg
        LogToScreen(NewMsg, False)
        Logging.AddToLog(LogFile, NewMsg)
    End Sub

    ''' <summary>
    ''' Called from the worker thread. It re-enters itself on the UI thread through Invoke, which
    ''' waits until the text has been appended, so lines appear in the order they were logged.
    ''' </summary>
    Private Sub LogToScreen(Msg As String, NewRec As Boolean)
        If txtProc.InvokeRequired Then
            Dim d As New PropertyFunctions.AddStringToLst(AddressOf LogToScreen)
            txtProc.Invoke(d, New Object() {Msg, NewRec})
        Else
            Dim txt As String = ""
            If NewRec Then
                ' A new record clears earlier output. Other calls add a line break first, so no
                ' trailing blank line builds up.
                txtProc.Clear()
                txt = Msg
            Else
                txt = vbCrLf & Msg
            End If
            txtProc.AppendText(txt)
        End If
    End Sub

    ''' <summary>
    ''' Set in Load and read by FormClosing to find out whether the run can still be aborted.
    ''' </summary>
    Protected Worker As Thread
    ''' <summary>
    ''' Runs on the worker thread. Any failure to process a file sets ErrorsFlag, which only affects
    ''' the closing log line. ExitProcess ends the loop early, and any other exception also mails
    ''' its message.
    ''' </summary>
    Private Sub RunProcess()
        Running = True
        Dim ErrorsFlag As Boolean = False
        Dim Wrpr As DtaWrapper = Nothing
        ' Both merge settings are read once, so changing SettingObj during a run has no effect on
        ' it.
        Dim MergeEPSFlag As Boolean = SettingObj.MergeEPS
        Dim MergeFPSFlag As Boolean = SettingObj.MergeFPS
        ' State for the merged batches. PrevFPSFldr holds the subfolder of the last merged FPS
        ' file of any year, and it sets the exception folder for all three FPS batches. The File
        ' variables keep the path of the first file in each group for ValidateMerged.
        Dim PrevEPSFldr As String = ""
        Dim PrevFPSFldr As String = ""
        Dim PrevEPSTY As Integer = 0
        Dim FPS20182019File As String = ""
        Dim FPS20192020File As String = ""
        Dim EPSFile As String = ""
        Dim FPS2021File As String = ""
        Dim FPS2021TY As Integer = 0

        Dim EPS As cEPSBulkImport = Nothing
        Dim FPS2019 As cFPSImport = Nothing
        Dim FPS2020 As cFPSImport = Nothing
        Dim FPS2021 As cFPSImport = Nothing
        Try
            'CreateFolders
            SettingObj.CreateFolderStructure()
            InitLog("Process Started by " & My.User.Name)
            ' One connection and one settings object are opened before scanning and shared by
            ' every importer. Each exit path closes it, either at CloseLg or in a catch block.
            Wrpr = New DtaWrapper
            Wrpr.Init()
            LogMessageNoFile("Scanning folder for files to be submited")
            Dim Files() As cFile = GetFiles(ErrorsFlag)
            If Files Is Nothing Then
                LogMessageNoFile("No files to be submited")
                GoTo CloseLg
            End If
            ' Relies on cFile's own ordering. The sorted order decides the order of processing and
            ' which file's path, subfolder and year set up each merged group.
            Array.Sort(Files)
            Dim count As Long = 0
            For Each f In Files
                ' Files of the three NEST subtypes are skipped: they are not counted, imported or
                ' moved.
                If f.subTypeOrder <> cFile.Sub_Order.NEST_Empl Then
                    If f.subTypeOrder <> cFile.Sub_Order.NEST_Work Then
                        If f.subTypeOrder <> cFile.Sub_Order.NEST_Cont Then
                            If f.subTypeOrder = cFile.Sub_Order.FPS Then
                                count += 1
                                ' With merging on, each FPS file goes into one of three shared
                                ' importers, chosen by Is1819, Is1920 or anything else. MergeFPS's
                                ' return value is not used here; a batch is judged only when
                                ' SendMergedFPS validates it.
                                If MergeFPSFlag Then
                                    If f.Is1819 Then
                                        MergeFPS(FPS2019, f, Wrpr)
                                        PrevFPSFldr = f.SubFolder
                                        If FPS20182019File = "" Then FPS20182019File = f.Path
                                    ElseIf f.Is1920 Then
                                        MergeFPS(FPS2020, f, Wrpr)
                                        PrevFPSFldr = f.SubFolder
                                        If FPS20192020File = "" Then FPS20192020File = f.Path
                                    Else
                                        MergeFPS(FPS2021, f, Wrpr)
                                        PrevFPSFldr = f.SubFolder
                                        ' In a single-line If, both statements after the colon
                                        ' belong to the Then part, so FPS2021TY is the TaxYear of
                                        ' the first file in that group.
                                        If FPS2021File = "" Then FPS2021File = f.Path : FPS2021TY = f.TaxYear
                                    End If
                                Else
                                    If Not ProcessFPS(f, Wrpr) Then
                                        ErrorsFlag = True
                                    End If
                                End If
                            ElseIf f.subTypeOrder = cFile.Sub_Order.EPS Then
                                count += 1
                                If MergeEPSFlag Then
                                    MergeEPS(EPS, f, Wrpr)
                                    PrevEPSFldr = f.SubFolder
                                    ' The last merged EPS file's year becomes the year of the
                                    ' whole EPS batch. For example, EPS files of 2020 then 2021
                                    ' are submitted with 2021; all EPS files are archived, but a
                                    ' mail listing several files names only the 2021 ones.
                                    PrevEPSTY = f.TaxYear
                                    If EPSFile = "" Then EPSFile = f.Path
                                Else
                                    If Not ProcessEPS(f, Wrpr) Then
                                        ErrorsFlag = True
                                    End If

                                End If
                            ElseIf f.subTypeOrder = cFile.Sub_Order.NVR Then
                                count += 1
                                If Not ProcessNVR(f, Wrpr) Then
                                    ErrorsFlag = True
                                End If
                            ElseIf f.subTypeOrder = cFile.Sub_Order.EYU Then
                                count += 1
                                If Not ProcessEYU(f, Wrpr) Then
                                    ErrorsFlag = True
                                End If

                            End If
                        End If
                    End If
                End If
            Next
            ' A count of 0 covers both an empty folder and one that holds only skipped subtypes.
            ' The merged batches are sent in a fixed order: 2019 FPS, 2020 FPS, the remaining FPS,
            ' then EPS.
            If count > 0 Then
                If MergeFPSFlag Then
                    If FPS2019 IsNot Nothing Then
                        ' Files are archived and listed only where f.TaxYear equals the year
                        ' passed here, so an Is1819 file joins this batch's archive and email only
                        ' when its TaxYear is 2019. The same rule applies to 2020 below; the last group takes the year of its first file.
                        If Not SendMergedFPS(FPS2019, Wrpr, 2019, PrevFPSFldr, Files, FPS20182019File) Then
                            ErrorsFlag = True
                        End If
                    End If
                End If
                If MergeFPSFlag Then
                    If FPS2020 IsNot Nothing Then
                        If Not SendMergedFPS(FPS2020, Wrpr, 2020, PrevFPSFldr, Files, FPS20192020File) Then
                            ErrorsFlag = True
                        End If
                    End If
                End If
                If MergeFPSFlag Then
                    If FPS2021 IsNot Nothing Then
                        If Not SendMergedFPS(FPS2021, Wrpr, FPS2021TY, PrevFPSFldr, Files, FPS2021File) Then
                            ErrorsFlag = True
                        End If
                    End If
                End If
                If MergeEPSFlag Then
                    If EPS IsNot Nothing Then
                        If Not SendMergedEPS(EPS, Wrpr, PrevEPSTY, PrevEPSFldr, Files, EPSFile) Then
                            ErrorsFlag = True
                        End If
                    End If
                End If
            Else
                LogMessageNoFile("No files to be submited")
            End If

' Reached after the loop, or by the GoTo when there is no file array. Closing the wrapper here is
' the normal-path release.
CloseLg:
            Wrpr.Close()
        Catch exs As ExitProcess
            If Wrpr IsNot Nothing Then Wrpr.Close()
            ErrorsFlag = True
        Catch ex As Exception
            ' An unexpected exception is the only case that sends the exception mail; its stack
            ' trace goes to the log.
            If Wrpr IsNot Nothing Then Wrpr.Close()
            SendEmailExc(ex)
            LogMessageNoFile("Error: " & ex.Message & ">>>>" & ex.StackTrace)
            ErrorsFlag = True
        End Try
        ' Running is cleared before CloseScreen, so the close this run asks for passes FormClosing
        ' without a prompt.
        CloseLog(ErrorsFlag)
        Running = False
        CloseScreen()
    End Sub

    ''' <summary>
    ''' Archives every file of the given subtype whose TaxYear equals TY, or every one of that
    ''' subtype when TY is 0. For example, Type FPS with TY 2020 moves only the 2020 FPS files and
    ''' leaves the 2019 batch for its own call. Both outcomes log the same text.
    ''' </summary>
    Private Sub MoveSubmission(Files() As cFile, IsSuc As Boolean, Type As cFile.Sub_Order, TY As Long)
        For Each f In Files
            If f.subTypeOrder = Type And (TY = 0 Or TY = f.TaxYear) Then
                If IsSuc Then
                    LogMessageFile(f.Name, "Archiving File")
                    f.MoveSuccess()
                Else
                    LogMessageFile(f.Name, "Archiving File")
                    f.MoveFailed()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' currTaxYear is the year of the current tax-year start moved forward one year. For example, a
    ''' start in year Y gives Y+1, which each cFile receives. Files that cannot become a cFile are
    ''' moved to the failed XML folder and flag errors, but scanning continues.
    ''' </summary>
    Public Function GetFiles(ByRef ErrorsFlag As Boolean) As cFile()
        Dim mDateCurrStart As Date = PropertyFunctions.GetCurrentTaxYearStartDate()
        mDateCurrStart = mDateCurrStart.AddYears(1)
        Dim currTaxYear As Integer = mDateCurrStart.Year

        Dim lst As New List(Of cFile)
        ' Only the top level of ProcessingFolder\XML is read; subfolders are ignored.
        Dim FleName As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(ProcessingFolder & "\XML", FileIO.SearchOption.SearchTopLevelOnly)
        For Each fl As String In FleName
            Dim finfo As FileInfo = My.Computer.FileSystem.GetFileInfo(fl)
            ' UCase makes the test case-insensitive, so "A.Xml" passes while "a.txt" is moved out
            ' as a failure.
            If UCase(finfo.Extension) = ".XML" Then
                Try
                    ' The cFile constructor may reject the file. Both catch branches move it away,
                    ' so the next run does not scan it again.
                    Dim f As New cFile(finfo, "XML", CompletedFolder, currTaxYear, FldrName)
                    lst.Add(f)
                    LogMessageFile(finfo.Name, f.Summary)
                Catch exIF As cFile.InvalidFileException
                    MoveFailedXMLFile(finfo)
                    LogMessageFile(finfo.Name, "Failed - Invalid File")
                    ErrorsFlag = True
                Catch ex As Exception
                    MoveFailedXMLFile(finfo)
                    LogMessageFile(finfo.Name, "Failed - " & ex.Message)
                    ErrorsFlag = True
                End Try
            Else
                MoveFailedXMLFile(finfo)
                LogMessageFile(finfo.Name, "Failed - not an XML file")
                ErrorsFlag = True
            End If
        Next
        ' Returns an empty array rather than Nothing when no file is accepted. RunProcess then
        ' reaches the count of 0.
        Return lst.ToArray
    End Function
    ''' <summary>
    ''' The target is CompletedFolder\Failed\XML\FldrName, created on demand, and the file keeps its
    ''' name.
    ''' </summary>
    Private Sub MoveFailedXMLFile(ByRef fInfo As FileInfo)
        Dim FailedFolder As String = CompletedFolder & "\Failed\XML\" & FldrName
        If Not My.Computer.FileSystem.DirectoryExists(FailedFolder) Then
            My.Computer.FileSystem.CreateDirectory(FailedFolder)
        End If
        fInfo.MoveTo(FailedFolder & "\" & fInfo.Name)
    End Sub

#Region "Import"
    ''' <summary>
    ''' Imports and submits one FPS file on its own. There are four outcomes: submitted; not
    ''' submitted, either because no submission was generated or because AutoSub did not submit;
    ''' missing payroll; or failed validation. Only the first returns True, and each outcome moves
    ''' the file, logs and mails once.
    ''' </summary>
    Public Function ProcessFPS(f As cFile, Wrpr As DtaWrapper) As Boolean
        Dim Sucess As Boolean = False

        Dim XMLFiles() As String = Nothing
        Dim DateFlds() As String = Nothing
        Dim NoRcds() As Integer = Nothing
        Dim MultiRcds() As Long = Nothing
        LogMessageFile(f.Name, "Importing data")
        Dim FPS As New cFPSImport
        ' The importer gets its own progress bar and label that are never placed on this form, so
        ' it can report progress without touching the visible screen.
        FPS.PB = New ProgressBar
        FPS.Lbl = New Label
        Me.SetFPSImporter(FPS, Wrpr, f.TaxYear)
        FPS.FPS_ExceptionsToFile = True
        FPS.FPS_ExceptionsFolder = Me.CompletedFolder & "\Failed\" & f.SubFolder & "\" & Me.FldrName
        FPS.FPS_MaxExc = 0
        ' The last argument is False here for a fresh import. MergeFPS passes True to add to an
        ' existing importer.
        If FPS.ProcessSheet2013(Wrpr.Con, f.Path, f.IsXML, f.IsCSV, False) Then
            Dim NoRows As Long = FPS.RC
            LogMessageFile(f.Name, "Import completed")

            LogMessageFile(f.Name, "Submitting File")
            ' Groups the rows by PAYEREF, giving one payroll id per employer reference and, in
            ' MultiRcds, the row count of each.
            DateFlds = getPRID(FPS.Rows, MultiRcds)
            ' FPS takes the file's TaxYear as it stands, while NVR and EYU first pass it through
            ' ConvertYearToTaxYearEnd.
            FPS.SetRTY(f.TaxYear)
            Dim subM() As String = FPS.GenerateFileForMulitPayroll(DateFlds, NoRows, XMLFiles, NoRcds, MultiRcds)
            ' No generated submission is handled as not submitted, with the same move, mail and
            ' exit rule as a rejected AutoSub.
            If subM IsNot Nothing Then
                FPS.BypassCheck = True
                FPS.AutoSub(subM, XMLFiles, DateFlds, NoRcds, True)
                If FPS.Submitted Then
                    'move files, send email - success
                    f.MoveSuccess()
                    LogMessageFile(f.Name, "File submitted")
                    SendEmailSucc("FPS", New cFile() {f}, 0)
                    Sucess = True
                Else
                    'move files, send email - not submitted
                    f.MoveFailed()
                    LogMessageFile(f.Name, "File not submitted")
                    SendEmailNotSubmitted("FPS", New cFile() {f}, 0)
                    If ExitSubmissionErrors Then Throw New ExitProcess
                End If
            Else
                f.MoveFailed()
                LogMessageFile(f.Name, "File not submitted")
                SendEmailNotSubmitted("FPS", New cFile() {f}, 0)
                If ExitSubmissionErrors Then Throw New ExitProcess
            End If
        Else
            ' A failed import is reported as a missing payroll when the file's employer reference
            ' is empty or GetPRID finds no payroll for it. Otherwise it is reported as a
            ' validation failure.
            If FPS.Loaded_XML_EmpRefTaxOff = "" OrElse FPS.GetPRID(FPS.Loaded_XML_EmpRefTaxOff) = "" Then
                'move file, send email - missing payroll 
                f.MoveFailed()
                LogMessageFile(f.Name, "Missing Payroll")
                SendEmailMissingPayrolls("FPS", New cFile() {f}, 0)
                If ExitMissingPayroll Then Throw New ExitProcess
            Else
                'move file, send email - validation
                f.MoveFailed()
                LogMessageFile(f.Name, "Failed Validation," & FPS.FPS_ExceptionsFile)
                SendEmailValidation("FPS", New cFile() {f}, FPS.FPS_ExceptionsFile, 0)
                If ExitValidation Then Throw New ExitProcess
            End If
        End If
        Return Sucess
    End Function
    ''' <summary>
    ''' Follows the same outcomes as ProcessFPS, but the EPS importer takes the connection in its
    ''' constructor. The EPS getPRID gives one entry per row and fills STY with each row's payroll
    ''' id. GenerateFile handles no multi-payroll counts, and AutoSub gets STY where FPS passes
    ''' DateFlds; NoRcds stays Nothing.
    ''' </summary>
    Public Function ProcessEPS(f As cFile, Wrpr As DtaWrapper) As Boolean
        Dim Sucess As Boolean = False
        Dim XMLFiles() As String = Nothing
        Dim DateFlds() As String = Nothing
        Dim NoRcds() As Integer = Nothing
        Dim MultiRcds() As Long = Nothing
        Dim STY() As String = Nothing
        LogMessageFile(f.Name, "Importing data")
        Dim EPS As New cEPSBulkImport(Wrpr.Con)
        EPS.PB = New ProgressBar
        EPS.Lbl = New Label
        Me.SetEPSImporter(EPS, Wrpr, f.TaxYear)
        EPS.FPS_ExceptionsToFile = True
        EPS.FPS_ExceptionsFolder = Me.CompletedFolder & "\Failed\" & f.SubFolder & "\" & Me.FldrName
        EPS.FPS_MaxExc = 0
        If EPS.ProcessSheet2013(f.Path, f.IsXML, f.IsCSV, False) Then
            Dim NoRows As Long = EPS.RC
            LogMessageFile(f.Name, "Import completed")

            LogMessageFile(f.Name, "Submitting File")
            DateFlds = getPRID(EPS.Rows, MultiRcds, STY)
            EPS.SetRTY(f.TaxYear)
            Dim subM() As String = EPS.GenerateFile(DateFlds, NoRows, XMLFiles)
            If subM IsNot Nothing Then
                EPS.BypassCheck = True
                EPS.AutoSub(subM, XMLFiles, STY, NoRcds, True)
                If EPS.Submitted Then
                    'move files, send email - success
                    f.MoveSuccess()
                    LogMessageFile(f.Name, "File submitted")
                    SendEmailSucc("EPS", New cFile() {f}, 0)
                    Sucess = True
                Else
                    'move files, send email - not submitted
                    f.MoveFailed()
                    LogMessageFile(f.Name, "File not submitted")
                    SendEmailNotSubmitted("EPS", New cFile() {f}, 0)
                    If ExitSubmissionErrors Then Throw New ExitProcess
                End If
            Else
                f.MoveFailed()
                LogMessageFile(f.Name, "File not submitted")
                SendEmailNotSubmitted("EPS", New cFile() {f}, 0)
                If ExitSubmissionErrors Then Throw New ExitProcess
            End If
        Else
            ' EPS decides between missing payroll and validation from the importer's _HasAllPRIDS
            ' flag instead of looking up the employer reference.
            If Not EPS._HasAllPRIDS Then
                'move file, send email - missing payroll 
                f.MoveFailed()
                LogMessageFile(f.Name, "Missing Payroll")
                SendEmailMissingPayrolls("EPS", New cFile() {f}, 0)
                If ExitMissingPayroll Then Throw New ExitProcess
            Else
                'move file, send email - validation
                f.MoveFailed()
                LogMessageFile(f.Name, "Failed Validation," & EPS.FPS_ExceptionsFile)
                SendEmailValidation("EPS", New cFile() {f}, EPS.FPS_ExceptionsFile, 0)
                If ExitValidation Then Throw New ExitProcess
            End If
        End If
        Return Sucess
    End Function
    ''' <summary>
    ''' Same flow as ProcessFPS for an NVR file. Its import takes only the path and the XML flag.
    ''' </summary>
    Public Function ProcessNVR(f As cFile, Wrpr As DtaWrapper) As Boolean
        Dim Sucess As Boolean = False

        Dim XMLFiles() As String = Nothing
        Dim DateFlds() As String = Nothing
        Dim NoRcds() As Integer = Nothing
        Dim MultiRcds() As Long = Nothing
        LogMessageFile(f.Name, "Importing data")
        Dim NVR As New cNVRImport
        NVR.PB = New ProgressBar
        NVR.Lbl = New Label
        Me.SetNVRImporter(NVR, Wrpr, f.TaxYear)
        NVR.FPS_ExceptionsToFile = True
        NVR.FPS_ExceptionsFolder = Me.CompletedFolder & "\Failed\" & f.SubFolder & "\" & Me.FldrName
        NVR.FPS_MaxExc = 0
        If NVR.ProcessSheet2013(f.Path, f.IsXML) Then
            Dim NoRows As Long = NVR.RC
            LogMessageFile(f.Name, "Import completed")

            LogMessageFile(f.Name, "Submitting File")
            DateFlds = getPRID(NVR.Rows, MultiRcds)
            ' The tax year is turned into a formatted year-end value before SetRTY, unlike FPS and
            ' EPS.
            NVR.SetRTY(ConvertYearToTaxYearEnd(CStr(f.TaxYear)))
            Dim subM() As String = NVR.GenerateFileForMulitPayroll(DateFlds, NoRows, XMLFiles, NoRcds, MultiRcds)
            If subM IsNot Nothing Then
                NVR.BypassCheck = True
                NVR.AutoSub(subM, XMLFiles, DateFlds, NoRcds, True)
                If NVR.Submitted Then
                    'move files, send email - success
                    f.MoveSuccess()
                    LogMessageFile(f.Name, "File submitted")
                    SendEmailSucc("NVR", New cFile() {f}, 0)
                    Sucess = True
                Else
                    'move files, send email - not submitted
                    f.MoveFailed()
                    LogMessageFile(f.Name, "File not submitted")
                    SendEmailNotSubmitted("NVR", New cFile() {f}, 0)
                    If ExitSubmissionErrors Then Throw New ExitProcess
                End If
            Else
                f.MoveFailed()
                LogMessageFile(f.Name, "File not submitted")
                SendEmailNotSubmitted("NVR", New cFile() {f}, 0)
                If ExitSubmissionErrors Then Throw New ExitProcess
            End If
        Else
            If NVR.Loaded_XML_EmpRefTaxOff = "" OrElse NVR.GetPRID(NVR.Loaded_XML_EmpRefTaxOff) = "" Then
                'move file, send email - missing payroll 
                f.MoveFailed()
                LogMessageFile(f.Name, "Missing Payroll")
                SendEmailMissingPayrolls("NVR", New cFile() {f}, 0)
                If ExitMissingPayroll Then Throw New ExitProcess
            Else
                'move file, send email - validation
                f.MoveFailed()
                LogMessageFile(f.Name, "Failed Validation," & NVR.FPS_ExceptionsFile)
                SendEmailValidation("NVR", New cFile() {f}, NVR.FPS_ExceptionsFile, 0)
                If ExitValidation Then Throw New ExitProcess
            End If
        End If
        Return Sucess
    End Function
    ''' <summary>
    ''' Same flow as ProcessNVR for an EYU file, including the converted year for SetRTY.
    ''' </summary>
    Public Function ProcessEYU(f As cFile, Wrpr As DtaWrapper) As Boolean
        Dim Sucess As Boolean = False

        Dim XMLFiles() As String = Nothing
        Dim DateFlds() As String = Nothing
        Dim NoRcds() As Integer = Nothing
        Dim MultiRcds() As Long = Nothing
        LogMessageFile(f.Name, "Importing data")
        Dim EYU As New cEYUImport
        EYU.PB = New ProgressBar
        EYU.Lbl = New Label
        Me.SetEYUImporter(EYU, Wrpr, f.TaxYear)
        EYU.FPS_ExceptionsToFile = True
        EYU.FPS_ExceptionsFolder = Me.CompletedFolder & "\Failed\" & f.SubFolder & "\" & Me.FldrName
        EYU.FPS_MaxExc = 0
        ' The third argument is False, as in the other non-merged imports.
        If EYU.ProcessSheet2013(f.Path, f.IsXML, False) Then
            Dim NoRows As Long = EYU.RC
            LogMessageFile(f.Name, "Import completed")

            LogMessageFile(f.Name, "Submitting File")
            DateFlds = getPRID(EYU.Rows, MultiRcds)
            EYU.SetRTY(ConvertYearToTaxYearEnd(CStr(f.TaxYear)))
            Dim subM() As String = EYU.GenerateFileForMulitPayroll(DateFlds, NoRows, XMLFiles, NoRcds, MultiRcds)
            If subM IsNot Nothing Then
                EYU.BypassCheck = True
                EYU.AutoSub(subM, XMLFiles, DateFlds, NoRcds, True)
                If EYU.Submitted Then
                    'move files, send email - success
                    f.MoveSuccess()
                    LogMessageFile(f.Name, "File submitted")
                    SendEmailSucc("EYU", New cFile() {f}, 0)
                    Sucess = True
                Else
                    'move files, send email - not submitted
                    f.MoveFailed()
                    LogMessageFile(f.Name, "File not submitted")
                    SendEmailNotSubmitted("EYU", New cFile() {f}, 0)
                    If ExitSubmissionErrors Then Throw New ExitProcess
                End If
            Else
                f.MoveFailed()
                LogMessageFile(f.Name, "File not submitted")
                SendEmailNotSubmitted("EYU", New cFile() {f}, 0)
                If ExitSubmissionErrors Then Throw New ExitProcess
            End If
        Else
            If EYU.Loaded_XML_EmpRefTaxOff = "" OrElse EYU.GetPRID(EYU.Loaded_XML_EmpRefTaxOff) = "" Then
                'move file, send email - missing payroll 
                f.MoveFailed()
                LogMessageFile(f.Name, "Missing Payroll")
                SendEmailMissingPayrolls("EYU", New cFile() {f}, 0)
                If ExitMissingPayroll Then Throw New ExitProcess
            Else
                'move file, send email - validation
                f.MoveFailed()
                LogMessageFile(f.Name, "Failed Validation," & EYU.FPS_ExceptionsFile)
                SendEmailValidation("EYU", New cFile() {f}, EYU.FPS_ExceptionsFile, 0)
                If ExitValidation Then Throw New ExitProcess
            End If
        End If
        Return Sucess
    End Function
#End Region

#Region "Merging Import"
    ''' <summary>
    ''' FPS is ByRef, so the importer created on the first call is stored in RunProcess's variable,
    ''' and later files in the same group are added to it in merge mode. The first file's TaxYear
    ''' and SubFolder set up the importer, and Rows, RC and _HasAllPRIDS are reset so the batch
    ''' starts empty.
    ''' </summary>
    Public Function MergeFPS(ByRef FPS As cFPSImport, f As cFile, Wrpr As DtaWrapper) As Boolean
        Dim Sucess As Boolean = False

        LogMessageFile(f.Name, "Merging FPS data")

        If FPS Is Nothing Then
            FPS = New cFPSImport
            FPS.PB = New ProgressBar
            FPS.Lbl = New Label
            Me.SetFPSImporter(FPS, Wrpr, f.TaxYear)
            FPS.FPS_ExceptionsToFile = True
            FPS.FPS_ExceptionsFolder = Me.CompletedFolder & "\Failed\" & f.SubFolder & "\" & Me.FldrName
            FPS.FPS_MaxExc = 0
            FPS.Rows = Nothing
            FPS.RC = 0
            FPS._HasAllPRIDS = False
        End If
        If FPS.ProcessSheet2013(Wrpr.Con, f.Path, f.IsXML, f.IsCSV, True) Then
            Sucess = True
        End If

        Return Sucess
    End Function
    ''' <summary>
    ''' Works like MergeFPS for the single EPS batch; the importer is built on the shared
    ''' connection.
    ''' </summary>
    Public Function MergeEPS(ByRef EPS As cEPSBulkImport, f As cFile, Wrpr As DtaWrapper) As Boolean
        Dim Sucess As Boolean = False
        LogMessageFile(f.Name, "Merging EPS data")
        If EPS Is Nothing Then
            EPS = New cEPSBulkImport(Wrpr.Con)
            EPS.PB = New ProgressBar
            EPS.Lbl = New Label
            Me.SetEPSImporter(EPS, Wrpr, f.TaxYear)
            EPS.FPS_ExceptionsToFile = True
            EPS.FPS_ExceptionsFolder = Me.CompletedFolder & "\Failed\" & f.SubFolder & "\" & Me.FldrName
            EPS.FPS_MaxExc = 0
            EPS.Rows = Nothing
            EPS.RC = 0
            EPS._HasAllPRIDS = False
        End If
        If EPS.ProcessSheet2013(f.Path, f.IsXML, f.IsCSV, True) Then
            Sucess = True
        End If

        Return Sucess
    End Function
    ''' <summary>
    ''' Submits one merged FPS batch. The importer gets fresh progress objects and is set up again
    ''' for TaxYr, so the batch year and SubFldr replace what the first file set. ValidateMerged
    ''' receives the first file's path. Each outcome moves all FPS files of TaxYr through
    ''' MoveSubmission and mails the full array filtered by that year.
    ''' </summary>
    Public Function SendMergedFPS(ByRef FPS As cFPSImport, Wrpr As DtaWrapper, TaxYr As Integer, SubFldr As String, Files() As cFile, File As String) As Boolean
        Dim Sucess As Boolean = False

        Dim XMLFiles() As String = Nothing
        Dim DateFlds() As String = Nothing
        Dim NoRcds() As Integer = Nothing
        Dim MultiRcds() As Long = Nothing
        LogMessageNoFile("Validating data")

        FPS.PB = New ProgressBar
        FPS.Lbl = New Label
        Me.SetFPSImporter(FPS, Wrpr, TaxYr)
        FPS.FPS_ExceptionsToFile = True
        FPS.FPS_ExceptionsFolder = Me.CompletedFolder & "\Failed\" & SubFldr & "\" & Me.FldrName
        FPS.FPS_MaxExc = 0
        FPS.SetRTY(TaxYr)
        If FPS.ValidateMerged(Wrpr.Con, File) Then
            LogMessageNoFile("Validation Complete")
            Dim NoRows As Long = FPS.RC
            LogMessageNoFile("Submitting File")
            DateFlds = getPRID(FPS.Rows, MultiRcds)

            Dim subM() As String = FPS.GenerateFileForMulitPayroll(DateFlds, NoRows, XMLFiles, NoRcds, MultiRcds)
            If subM IsNot Nothing Then
                FPS.BypassCheck = True
                FPS.AutoSub(subM, XMLFiles, DateFlds, NoRcds, True)
                If FPS.Submitted Then
                    'move files, send email - success
                    MoveSubmission(Files, True, cFile.Sub_Order.FPS, TaxYr)
                    LogMessageNoFile("File submitted")
                    SendEmailSucc("FPS", Files, TaxYr)
                    Sucess = True
                Else
                    'move files, send email - not submitted
                    MoveSubmission(Files, False, cFile.Sub_Order.FPS, TaxYr)
                    LogMessageNoFile("File not submitted")
                    SendEmailNotSubmitted("FPS", Files, TaxYr)
                    If ExitSubmissionErrors Then Throw New ExitProcess
                End If
            Else
                'move files, send email - not submitted
                MoveSubmission(Files, False, cFile.Sub_Order.FPS, TaxYr)
                LogMessageNoFile("File not submitted")
                SendEmailNotSubmitted("FPS", Files, TaxYr)
                If ExitSubmissionErrors Then Throw New ExitProcess
            End If
        Else
            If Not FPS._HasAllPRIDS Then
                'move file, send email - missing payroll 
                MoveSubmission(Files, False, cFile.Sub_Order.FPS, TaxYr)
                LogMessageNoFile("Missing Payroll")
                SendEmailMissingPayrolls("FPS", Files, TaxYr)
                If ExitMissingPayroll Then Throw New ExitProcess
            Else
                'move file, send email - validation
                MoveSubmission(Files, False, cFile.Sub_Order.FPS, TaxYr)
                LogMessageNoFile("Failed Validation," & FPS.FPS_ExceptionsFile)
                SendEmailValidation("FPS", Files, FPS.FPS_ExceptionsFile, TaxYr)
                If ExitValidation Then Throw New ExitProcess
            End If
        End If
        Return Sucess
    End Function
    ''' <summary>
    ''' Works like SendMergedFPS, but archives with a year of 0, so every EPS file in the run moves
    ''' whatever its year, while the mails still filter by TaxYr.
    ''' </summary>
    Public Function SendMergedEPS(ByRef EPS As cEPSBulkImport, Wrpr As DtaWrapper, TaxYr As Integer, SubFldr As String, Files() As cFile, File As String) As Boolean
        Dim Sucess As Boolean = False

        Dim XMLFiles() As String = Nothing
        Dim DateFlds() As String = Nothing
        Dim NoRcds() As Integer = Nothing
        Dim MultiRcds() As Long = Nothing
        Dim STY() As String = Nothing
        LogMessageNoFile("Validating data")

        EPS.PB = New ProgressBar
        EPS.Lbl = New Label
        Me.SetEPSImporter(EPS, Wrpr, TaxYr)
        EPS.FPS_ExceptionsToFile = True
        EPS.FPS_ExceptionsFolder = Me.CompletedFolder & "\Failed\" & SubFldr & "\" & Me.FldrName
        EPS.FPS_MaxExc = 0
        EPS.SetRTY(TaxYr)
        If EPS.ValidateMerged(Wrpr.Con, File) Then
            LogMessageNoFile("Validation Complete")
            Dim NoRows As Long = EPS.RC
            LogMessageNoFile("Submitting File")
            DateFlds = getPRID(EPS.Rows, MultiRcds, STY)

            Dim subM() As String = EPS.GenerateFile(DateFlds, NoRows, XMLFiles)
            If subM IsNot Nothing Then
                EPS.BypassCheck = True
                EPS.AutoSub(subM, XMLFiles, STY, NoRcds, True)
                If EPS.Submitted Then
                    'move files, send email - success
                    MoveSubmission(Files, True, cFile.Sub_Order.EPS, 0)
                    LogMessageNoFile("File submitted")
                    SendEmailSucc("EPS", Files, TaxYr)
                    Sucess = True
                Else
                    'move files, send email - not submitted
                    MoveSubmission(Files, False, cFile.Sub_Order.EPS, 0)
                    LogMessageNoFile("File not submitted")
                    SendEmailNotSubmitted("EPS", Files, TaxYr)
                    If ExitSubmissionErrors Then Throw New ExitProcess
                End If
            Else
                'move files, send email - not submitted
                MoveSubmission(Files, False, cFile.Sub_Order.EPS, 0)
                LogMessageNoFile("File not submitted")
                SendEmailNotSubmitted("EPS", Files, TaxYr)
                If ExitSubmissionErrors Then Throw New ExitProcess
            End If
        Else
            If Not EPS._HasAllPRIDS Then
                'move file, send email - missing payroll 
                MoveSubmission(Files, False, cFile.Sub_Order.EPS, 0)
                LogMessageNoFile("Missing Payroll")
                SendEmailMissingPayrolls("EPS", Files, TaxYr)
                If ExitMissingPayroll Then Throw New ExitProcess
            Else
                'move file, send email - validation
                MoveSubmission(Files, False, cFile.Sub_Order.EPS, 0)
                LogMessageNoFile("Failed Validation," & EPS.FPS_ExceptionsFile)
                SendEmailValidation("EPS", Files, EPS.FPS_ExceptionsFile, TaxYr)
                If ExitValidation Then Throw New ExitProcess
            End If
        End If
        Return Sucess
    End Function
#End Region

#Region "Setters"
    ''' <summary>
    ''' Wires one FPS importer to this application's callbacks and settings. The payroll lookup is
    ''' read again from the database on each call, and the batch year goes to UseTaxYearEnd.
    ''' SetYearFlag False and IsAuto True set it up for unattended use.
    ''' </summary>
    Private Sub SetFPSImporter(obj As cFPSImport, Wrpr As DtaWrapper, TaxYEnd As Integer)
        obj.CDGOpen = New OpenFileDialog
        obj.MoveFPS = New ElriLor.MoveFPS(AddressOf MoveXSL.MoveFPS)
        obj.SubmitStatistics = New VELROLIXSubmitter.Misc.SubmitStatistics(AddressOf SubStats.SubmitStatistics)
        obj.MoveReceipt = New VELROLIXSubmitter.Misc.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        obj.NextFileName = New ElriLor.NextFileName(AddressOf PropertyFunctions.NextFileName)
        ' Bound to this run's wrapper, so the importer reads payroll details over the same open
        ' connection.
        obj.LoadPRData = New ElriLor.LoadPRData(AddressOf Wrpr.LoadPRData)
        obj.AppDataPath = PropertyFunctions.AppDataPath()
        obj.APP_REF = PropertyFunctions.APP_REF
        obj.IsVista = PropertyFunctions.IsVista()
        obj.SubTyp = Wrpr.AdvSet.BSSubType
        obj.FPSFolder = PropertyFunctions.FPSFolder()
        obj.PRODNM = PropertyFunctions.PRODNM()
        obj.PRODVER = PropertyFunctions.PRODVER()
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = PropertyFunctions.CurrentTaxYearStartDate
        obj.PayrollIDLookup = Wrpr.Con.PopulatePRList(Nothing)
        obj.UseTaxYearEnd = TaxYEnd
        obj.Verbose = False
        obj.IsAuto = True
    End Sub
    ''' <summary>
    ''' Does the same wiring as SetFPSImporter for EPS, with the EPS folder and move callback, but
    ''' leaves UseTaxYearEnd unset.
    ''' </summary>
    Private Sub SetEPSImporter(obj As cEPSBulkImport, Wrpr As DtaWrapper, TaxYEnd As Integer)
        obj.CDGOpen = New OpenFileDialog
        obj.MoveEPS = New ElriLor.MoveEPS(AddressOf MoveXSL.MoveEPS)
        obj.SubmitStatistics = New VELROLIXSubmitter.Misc.SubmitStatistics(AddressOf SubStats.SubmitStatistics)
        obj.MoveReceipt = New VELROLIXSubmitter.Misc.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        obj.NextFileName = New ElriLor.NextFileName(AddressOf PropertyFunctions.NextFileName)
        obj.LoadPRData = New ElriLor.LoadPRData(AddressOf Wrpr.LoadPRData)
        obj.AppDataPath = PropertyFunctions.AppDataPath()
        obj.APP_REF = PropertyFunctions.APP_REF
        obj.IsVista = PropertyFunctions.IsVista()
        obj.SubTyp = Wrpr.AdvSet.BSSubType
        obj.EPSFolder = PropertyFunctions.EPSFolder()
        obj.PRODNM = PropertyFunctions.PRODNM()
        obj.PRODVER = PropertyFunctions.PRODVER()
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = PropertyFunctions.CurrentTaxYearStartDate
        obj.PayrollIDLookup = Wrpr.Con.PopulatePRList(Nothing)
        obj.Verbose = False
        obj.IsAuto = True
    End Sub
    ''' <summary>
    ''' Does the same wiring for NVR, setting UsePR where the FPS and EPS setters set IsAuto.
    ''' </summary>
    Private Sub SetNVRImporter(obj As cNVRImport, Wrpr As DtaWrapper, TaxYEnd As Integer)
        obj.CDGOpen = New OpenFileDialog
        obj.MoveNVR = New ElriLor.MoveNVR(AddressOf MoveXSL.MoveNVR)
        obj.SubmitStatistics = New VELROLIXSubmitter.Misc.SubmitStatistics(AddressOf SubStats.SubmitStatistics)
        obj.MoveReceipt = New VELROLIXSubmitter.Misc.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        obj.NextFileName = New ElriLor.NextFileName(AddressOf PropertyFunctions.NextFileName)
        obj.LoadPRData = New ElriLor.LoadPRData(AddressOf Wrpr.LoadPRData)
        obj.AppDataPath = PropertyFunctions.AppDataPath()
        obj.APP_REF = PropertyFunctions.APP_REF
        obj.IsVista = PropertyFunctions.IsVista()
        obj.SubTyp = Wrpr.AdvSet.BSSubType
        obj.NVRFolder = PropertyFunctions.NVRFolder()
        obj.PRODNM = PropertyFunctions.PRODNM()
        obj.PRODVER = PropertyFunctions.PRODVER()
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = PropertyFunctions.CurrentTaxYearStartDate
        obj.PayrollIDLookup = Wrpr.Con.PopulatePRList(Nothing)
        obj.UsePR = True
        obj.Verbose = False
    End Sub
    ''' <summary>
    ''' Does the same wiring for EYU, also with UsePR set.
    ''' </summary>
    Private Sub SetEYUImporter(obj As cEYUImport, Wrpr As DtaWrapper, TaxYEnd As Integer)
        obj.CDGOpen = New OpenFileDialog
        obj.MoveEYU = New ElriLor.MoveEYU(AddressOf MoveXSL.MoveEYU)
        obj.SubmitStatistics = New VELROLIXSubmitter.Misc.SubmitStatistics(AddressOf SubStats.SubmitStatistics)
        obj.MoveReceipt = New VELROLIXSubmitter.Misc.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        obj.NextFileName = New ElriLor.NextFileName(AddressOf PropertyFunctions.NextFileName)
        obj.LoadPRData = New ElriLor.LoadPRData(AddressOf Wrpr.LoadPRData)
        obj.AppDataPath = PropertyFunctions.AppDataPath()
        obj.APP_REF = PropertyFunctions.APP_REF
        obj.IsVista = PropertyFunctions.IsVista()
        obj.SubTyp = Wrpr.AdvSet.BSSubType
        obj.EYUFolder = PropertyFunctions.EYUFolder()
        obj.PRODNM = PropertyFunctions.PRODNM()
        obj.PRODVER = PropertyFunctions.PRODVER()
        obj.SetYearFlag = False
        obj.CurrentTaxYearStartDate = PropertyFunctions.CurrentTaxYearStartDate
        obj.PayrollIDLookup = Wrpr.Con.PopulatePRList(Nothing)
        obj.UsePR = True
        obj.Verbose = False
    End Sub
#End Region

    ''' <summary>
    ''' Holds the connection to the payrolls file and the advanced settings for one run. Init must
    ''' run before Con or AdvSet is used.
    ''' </summary>
    Public Class DtaWrapper
        Public Con As AlveNia.DataConnection = Nothing
        Public AdvSet As VELROLIXAdvancedSettings.AdvSettings = Nothing
        Public Sub Init()
            Con = New AlveNia.DataConnection(PropertyFunctions.PayrollsFile, "DATABASE_PASSWORD")
            Con.Open()
            AdvSet = New VELROLIXAdvancedSettings.AdvSettings("RTIPRO1", PropertyFunctions.UserSettingsFile, PropertyFunctions.PayrollsFile, PropertyFunctions.TestMode)
        End Sub
        ''' <summary>
        ''' Clears every output to "" first, so a payroll id of 0 or less returns all blanks. For a
        ''' real id it copies the payroll record's fields. The sender id and password come from the
        ''' advanced settings when set; otherwise test mode uses fixed test values and live mode
        ''' decrypts the payroll's own stored values.
        ''' </summary>
        Public Sub LoadPRData(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef HOR As String, ByRef HON As String, ByRef PN As String, ByRef tr As String, ByRef A1 As String, ByRef A2 As String,
         ByRef A3 As String, ByRef A4 As String, ByRef PC As String, ByRef CT As String, ByRef CF1 As String, ByRef CF2 As String, ByRef CS As String, ByRef CTN As String, ByRef ST As String,
         Optional ByRef ECON As String = "", Optional ByRef SAUTR As String = "", Optional ByRef COTAXRef As String = "")
            'populate variables with payroll info
            SN = ""
            SP = ""
            HOR = ""
            HON = ""
            PN = ""
            tr = ""
            A1 = ""
            A2 = ""
            A3 = ""
            A4 = ""
            PC = ""
            CT = ""
            CF1 = ""
            CF2 = ""
            CS = ""
            CTN = ""
            ST = ""
            SAUTR = ""
            ECON = ""
            COTAXRef = ""
            If i > 0 Then
                Dim PR As VELROLIXDataClasses.Payroll = Con.GetPayroll(i, Nothing)
                PN = PR.payrollName
                ST = PR.senderType
                SN = AdvSet.SenderID
                SP = AdvSet.SenderPassword
                If PropertyFunctions.TestMode Then
                    If SN = "" Then SN = "TEST_SENDER_ID"
                    If SP = "" Then SP = "TEST_SENDER_PASSWORD"
                Else
                    If SN = "" Then SN = AdvSet.StringDec(PR.SenderID)
                    If SP = "" Then SP = AdvSet.StringDec(PR.SenderPassword)
                End If
                HOR = PR.HMRCOfficeRef
                HON = PR.HMRCOfficeNo
                tr = PR.TaxRef
                A1 = PR.empAddress1
                A2 = PR.empAddress2
                A3 = PR.empAddress3
                A4 = PR.empAddress4
                PC = PR.empPostcode
                CT = PR.ContactTtl
                CF1 = PR.ContactFore1
                CF2 = PR.ContactFore2
                CS = PR.ContactSur
                CTN = PR.contactTelNo
                SAUTR = PR.SelfAssUnTaxRef
                COTAXRef = PR.CorpTaxRef
            End If
        End Sub
        ''' <summary>
        ''' Calling it again does nothing more, because Con is checked before Close and then
        ''' cleared.
        ''' </summary>
        Public Sub Close()
            If Con IsNot Nothing Then Con.Close()
            Con = Nothing
            AdvSet = Nothing
        End Sub
    End Class

    'FPS
    Private Function getPRID(R() As cFPSImport.FPSRow, ByRef NoRC() As Long) As String()
        ' Builds one entry per distinct PAYEREF in order of first appearance. For example, rows
        ' with references A, B, A give PR = {PRID of the first A row, PRID of the B row} and NoRC
        ' = {2, 1}. With no rows, both results stay Nothing.
        Dim RefIndex As New Dictionary(Of String, Long)
        Dim PR() As String = Nothing
        Dim empRef As Long = 0
        NoRC = Nothing
        If R IsNot Nothing Then
            For i As Integer = 0 To UBound(R)
                If Not RefIndex.ContainsKey(R(i).PAYEREF) Then
                    RefIndex.Add(R(i).PAYEREF, empRef)
                    ' The arrays grow by one slot for each new reference, so their indexes match
                    ' the positions stored in RefIndex.
                    ReDim Preserve PR(empRef)
                    PR(empRef) = R(i).PRID
                    ReDim Preserve NoRC(empRef)
                    NoRC(empRef) = 1
                    empRef += 1
                Else
                    ' For a repeated reference, the row is counted in its first occurrence's slot.
                    Dim Loc As Long = RefIndex(R(i).PAYEREF)
                    NoRC(Loc) += 1
                End If
            Next
        End If
        Return PR
    End Function
    'EPS
    Private Function getPRID(R() As cEPSBulkImport.EPSRow, ByRef NoRC() As Long, ByRef SndrIDs() As String) As String()
        ' EPS rows are not grouped. Three rows give {"0","1","2"}, SndrIDs with each row's PRID,
        ' and NoRC {1,1,1}. With no rows, the two returned arrays are empty and NoRC stays
        ' Nothing.
        Dim RefIndex As New Dictionary(Of String, Long)
        Dim PRLst As New List(Of String)
        Dim SndrLst As New List(Of String)
        NoRC = Nothing
        If R IsNot Nothing Then
            Dim empRef As Long = 0
            For i As Integer = 0 To UBound(R)
                SndrLst.Add(R(i).PRID)
                PRLst.Add(CStr(i))
                ReDim Preserve NoRC(empRef)
                NoRC(empRef) = 1
                empRef += 1
            Next
        End If
        SndrIDs = SndrLst.ToArray
        Return PRLst.ToArray
    End Function
    'NVR
    Private Function getPRID(R() As cNVRImport.NVRRow, ByRef NoRC() As Long) As String()
        ' Uses the same grouping by PAYEREF as the FPS overload, applied to NVR rows.
        Dim RefIndex As New Dictionary(Of String, Long)
        Dim PR() As String = Nothing
        Dim empRef As Long = 0
        NoRC = Nothing
        If R IsNot Nothing Then
            For i As Integer = 0 To UBound(R)
                If Not RefIndex.ContainsKey(R(i).PAYEREF) Then
                    RefIndex.Add(R(i).PAYEREF, empRef)
                    ReDim Preserve PR(empRef)
                    PR(empRef) = R(i).PRID
                    ReDim Preserve NoRC(empRef)
                    NoRC(empRef) = 1
                    empRef += 1
                Else
                    Dim Loc As Long = RefIndex(R(i).PAYEREF)
                    NoRC(Loc) += 1
                End If
            Next
        End If
        Return PR
    End Function
    'EYU
    Private Function getPRID(R() As cEYUImport.EYURow, ByRef NoRC() As Long) As String()
        ' Uses the same grouping by PAYEREF as the FPS overload, applied to EYU rows.
        Dim RefIndex As New Dictionary(Of String, Long)
        Dim PR() As String = Nothing
        Dim empRef As Long = 0
        NoRC = Nothing
        If R IsNot Nothing Then
            For i As Integer = 0 To UBound(R)
                If Not RefIndex.ContainsKey(R(i).PAYEREF) Then
                    RefIndex.Add(R(i).PAYEREF, empRef)
                    ReDim Preserve PR(empRef)
                    PR(empRef) = R(i).PRID
                    ReDim Preserve NoRC(empRef)
                    NoRC(empRef) = 1
                    empRef += 1
                Else
                    Dim Loc As Long = RefIndex(R(i).PAYEREF)
                    NoRC(Loc) += 1
                End If
            Next
        End If
        Return PR
    End Function

    ''' <summary>
    ''' Called by the worker, it moves onto the UI thread to close the form. Any failure to close,
    ''' such as the form's handle no longer existing, is ignored.
    ''' </summary>
    Private Sub CloseScreen()
        Try
            If Me.InvokeRequired Then
                Dim d As New PropertyFunctions.NoPSub(AddressOf CloseScreen)
                Me.Invoke(d)
            Else
                Me.Close()
            End If
        Catch x As Exception
            'ignore
        End Try
    End Sub

    ''' <summary>
    ''' Builds a Date from the given year with month 4 and day 5, then formats it with FormatXD. A
    ''' string that is not a whole number makes CInt throw.
    ''' </summary>
    Private Function ConvertYearToTaxYearEnd(s As String) As String
        Return VELROLIXDataClasses.GlobalProcs.FormatXD(New Date(CInt(s), 4, 5))
    End Function
End Class
