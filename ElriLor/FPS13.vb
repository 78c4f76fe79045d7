' Windows form that builds and sends a full payment submission file for one chosen payroll. Its
' public properties pass straight through to the shared Properties store. Generate runs GFile,
' which builds a fresh cFPSImport, when no ExtImporter was supplied, and ExtGFile, which reuses
' ExtImporter, when one was. Both validate the inputs, then keep the generated file names,
' contents and per-file IR mark, class, date, office and statistics arrays in form fields.
' SubFileBtn_Click later reads those fields, may compress and regenerate, checks IR marks and
' hands the files to SubmitXML. Any change to the payroll, flags or ceased date disables View and
' Submit, so the file must be generated again before it can be sent.
Imports VELROLIXSubmitter.Misc
Imports AlveNia
Imports VELROLIXBase.Errhandling
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class FPS13
Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These properties hold no value of their own: each get and set passes straight to the member
    ''' of the same name on Properties, so other code reading Properties sees what is set here.
    ''' </summary>
    Public Property AppDataPath As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(value As String)
            Properties.AppDataPath = value
        End Set
    End Property
    Public Property APP_REF As String
        Get
            Return Properties.APP_REF
        End Get
        Set(value As String)
            Properties.APP_REF = value
        End Set
    End Property
    Public Property IsVista As Boolean
        Get
            Return Properties.IsVista
        End Get
        Set(value As Boolean)
            Properties.IsVista = value
        End Set
    End Property
    Public Property SubTyp As String
        Get
            Return Properties.SubTyp
        End Get
        Set(value As String)
            Properties.SubTyp = value
        End Set
    End Property
    Public Property FPSFolder As String
        Get
            Return Properties.FPSFolder
        End Get
        Set(value As String)
            Properties.FPSFolder = value
        End Set
    End Property
    Public Property PRODNM As String
        Get
            Return Properties.PRODNM
        End Get
        Set(value As String)
            Properties.PRODNM = value
        End Set
    End Property
    Public Property PRODVER As String
        Get
            Return Properties.PRODVER
        End Get
        Set(value As String)
            Properties.PRODVER = value
        End Set
    End Property
    Public Property SetYearFlag As Boolean
        Get
            Return Properties.SetYearFlag
        End Get
        Set(value As Boolean)
            Properties.SetYearFlag = value
        End Set
    End Property
    Public Property CurrentTaxYearStartDate As Date
        Get
            Return Properties.CurrentTaxYearStartDate
        End Get
        Set(value As Date)
            Properties.CurrentTaxYearStartDate = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the scheme-ceased flag, ceased date and final-for-year flag from ExtImporter into the
    ''' form through SetControl, then sets the date box to match chkSC. ExtImporter must be assigned
    ''' before this is called, because it is used without a check.
    ''' </summary>
    Public Sub InitVars()

        SetControl(chkSC, ExtImporter.Imported_BecauseSchemeCeased)
        SetControl(ceasedDate, Converters.FormatD(ExtImporter.Imported_CeasedDate))
        SetControl(chkFFY, ExtImporter.Imported_ForYear)

        EnabOpts()

    End Sub
    ''' <summary>
    ''' XMLFile holds the generated file names, which are joined onto FPSFolder. XMLConts holds
    ''' their contents and SubRC a count for each file. The same index refers to the same file in
    ''' all three arrays.
    ''' </summary>
    Private XMLFile() As String
    Private XMLConts() As String
    Private SubRC() As Integer
    Private SenderID As String
    ''' <summary>
    ''' RC is the record count passed to the generators. ExtGFile seeds it from ExtImporter.RC. It
    ''' is compared against FPS_COMPRESS and shown in the submission description.
    ''' </summary>
    Private RC As Integer

    Public ExtImporter As cFPSImport
    Public RecFile() As String
    ''' <summary>
    ''' Only SubmitXML sets these.
    ''' </summary>
    Public Submitted As Boolean = False
    ''' <summary>
    ''' Per-file metadata copied from the importer after each successful generation. SubmitXML
    ''' passes these arrays to the submitter.
    ''' </summary>
    Private GenIRMark() As String
    Private GenClass() As String
    Private GenMinDt() As String
    Private GenMaxDt() As String
    Private GenOffRef() As String
    Private GenOffNo() As String
    Private Stats() As VELROLIXSubmitter.SubmitterStats
    Private RecCount() As Long
    Private Sub CancelBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Generate and Cancel are turned off for the whole run, so the form cannot be closed or
    ''' regenerated part way through.
    ''' </summary>
    Private Sub EnableBtns(ByVal fg As Boolean)

        GFileBtn.Enabled = fg
        CancelBtn.Enabled = fg

    End Sub
    ''' <summary>
    ''' The generated files are removed from FPSFolder each time the form closes, whether or not
    ''' they were sent.
    ''' </summary>
    Private Sub FPS13_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        DeleteFile(FPSFolder, XMLFile)
    End Sub
    ''' <summary>
    ''' If AutosetPR is -1, the user picks the payroll. Any other value selects that payroll ID and
    ''' locks the list, the include-ceased box and Find. When the user picks and an imported file
    ''' carries a reference, a payroll whose list key equals that reference is preselected.
    ''' </summary>
    Private Sub FPS_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        PopLV()

        If AutosetPR > -1 Then
            SetLstOnID(lstPayroll, AutosetPR)
            lstPayroll.Enabled = False
            chkIncCeased.Enabled = False
            FindBtn.Enabled = False
            EnabOpts()
        Else
            lstPayroll.Enabled = True
            chkIncCeased.Enabled = True
            FindBtn.Enabled = True
            EnabOpts()
            If Not ExtImporter Is Nothing Then 'See if the payroll reference matches
                Dim XEmpRef As String = ExtImporter.Loaded_XML_EmpRefTaxOff
                If XEmpRef <> "" Then
                    ' The lookup is an exact key match with no case folding, unlike the
                    ' upper-cased comparison in ValidPAYERef. Val turns the stored ID string into
                    ' a number for SetLstOnID.
                    Dim PRList As Dictionary(Of String, String) = DataCon.PopulatePRList()

                    If PRList.ContainsKey(XEmpRef) Then
                        Dim prid As String
                        prid = PRList.Item(XEmpRef)
                        SetLstOnID(lstPayroll, Val(prid))
                    End If

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The wait cursor is shown for the whole run. After ExtGFile, the form is shrunk back to hide
    ''' the progress area that ExtGFile uncovered.
    ''' </summary>
    Private Sub GFileBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles GFileBtn.Click
        Dim oldcsr As System.Windows.Forms.Cursor
        oldcsr = Me.Cursor
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        EnableBtns(False)

        If ExtImporter Is Nothing Then
            GFile()
        Else

            ExtGFile()
            ' The height becomes the bottom of the Generate button plus a 48-pixel margin, which
            ' cuts off the progress bar placed below it.
            Me.Height = GFileBtn.Height + GFileBtn.Top + 48
            lblGenPB.Text = ""
            Application.DoEvents()
        End If
        EnableBtns(True)
        Me.Cursor = oldcsr
    End Sub
    ''' <summary>
    ''' This check applies only when final-for-year is ticked, or when scheme ceased is ticked with
    ''' a valid date. The cut-off is 19 April of the calendar year optRTY. With optRTY 2026, the
    ''' 19th still passes and any day from 20 April 2026 fails.
    ''' </summary>
    Private ReadOnly Property ValidFinalSub As Boolean 'Final Sub only permitted prior to CTM deadline of 19th April   
        Get
            Dim OK As Boolean = True
            If chkFFY.Checked Or (chkSC.Checked AndAlso IsDate(ceasedDate.Text)) Then
                Dim checkDateForCheck As Date = New Date(optRTY, 4, 19)
                If Date.Compare(Now.Date, checkDateForCheck) > 0 Then OK = False
            End If
            Return OK
        End Get
    End Property
    ''' <summary>
    ''' The tax year runs from 6 April of optRTY-1 to 5 April of optRTY, both days included. For
    ''' optRTY 2026, a ceased date of 5 April 2026 passes and 6 April 2026 fails. An empty or
    ''' unreadable date passes here because the callers reject it earlier.
    ''' </summary>
    Private ReadOnly Property ValidCeasedInTaxYear As Boolean 'Ceased Date must be in the Tax Year selected
        Get
            Dim OK As Boolean = True
            If chkSC.Checked AndAlso IsDate(ceasedDate.Text) Then
                Dim dateCeased As Date = CDate(ceasedDate.Text)
                Dim taxyr As Integer = optRTY - 1
                Dim StartTaxYear As New Date(taxyr, 4, 6)
                Dim EndTaxYear As New Date(taxyr + 1, 4, 5)
                If (Date.Compare(dateCeased, StartTaxYear) < 0) Or (Date.Compare(dateCeased, EndTaxYear) > 0) Then OK = False
            End If
                Return OK
        End Get
    End Property

    ''' <summary>
    ''' This route runs when no importer was supplied. The checks run in order: folder, payroll
    ''' choice, ceased date present, ceased date not in the future, final-submission cut-off, ceased
    ''' date inside the year, then sender details. The first failure shows a message and returns
    ''' without generating. Any runtime error jumps to L0, which drops the importer and reports
    ''' through DispErr.
    ''' </summary>
    Private Sub GFile()
        On Error GoTo L0
        Dim EI As cFPSImport

        If Not ValidateFolder("FPS", Me.Text) Then Exit Sub

        'Validate Entries
        If lstPayroll.SelectedIndex < 0 Then
            MsgBox("Please select a payroll", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "   Missing Value")
            lstPayroll.Focus()
            Exit Sub
        End If

        ' IsDate is tested before the future-date check below because CDate raises an error on
        ' text that is not a date.
        If chkSC.Checked = True Then ' If scheme ceased value
            If Not IsDate(ceasedDate.Text) Then
                MsgBox("Please enter a date ceased", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "   Invalid Value")
                ceasedDate.Focus()
                Exit Sub
            End If
        End If

        If chkSC.Checked = True Then ' If scheme ceased value
            If CDate(ceasedDate.Text) > Now.Date Then
                MsgBox("The [Date Scheme Ceased] must be today or earlier.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "   Invalid Value")
                ceasedDate.Focus()
                Exit Sub
            End If
        End If
        If Not ValidFinalSub Then
            MsgBox("The Final Submission flag cannot be set if the submission is made after the 19th of April.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "   Invalid Value")
            Exit Sub
        End If
        If Not ValidCeasedInTaxYear Then
            MsgBox("The [Date Scheme Ceased] must be within the selected tax year.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "   Invalid Value")
            ceasedDate.Focus()
            Exit Sub
        End If
        If Not ValidSenderDetails(GetItemData(lstPayroll, lstPayroll.SelectedIndex)) Then Exit Sub

        ' The new importer takes the progress bar, tax year, flags and ceased date from the form.
        ' All six declaration answers are fixed to False.
        EI = New cFPSImport
        EI.PB = Prog

        EI.SetRTY(optRTY)
        EI.BecauseSchemeCeased = (chkSC.CheckState > 0)
        EI.ForYear = (chkFFY.CheckState > 0)
        EI.CeasedDate = ceasedDate.Text
        EI.FreeOfTaxPaymentsMadeToEmployee = False
        EI.ExpensesVouchersOrBenefitsFromOthers = False
        EI.PersonEmployeedOutsideUKWorkedFor30DaysOrMore = False
        EI.PayToSomeoneElse = False
        EI.P11DFormsDue = False
        EI.ServiceCompany = False
        Dim PREn As Integer = GetItemData(lstPayroll, lstPayroll.SelectedIndex)
        With EI
            ' Only a result that is not Nothing copies the importer's per-file arrays into the
            ' form and enables Submit. Otherwise the fields from any earlier run stay as they
            ' were.
            Dim ExImFN() As String = .GenerateXMLFile(PREn, RC, XMLConts, SubRC)
            If Not ExImFN Is Nothing Then
                GenIRMark = EI.GenIRMark
                GenClass = EI.GenClass
                GenMinDt = EI.GenMinDt
                GenMaxDt = EI.GenMaxDt
                GenOffRef = EI.GenOffRef
                GenOffNo = EI.GenOffNo
                Stats = EI.Stats
                RecCount = EI.RecCount
                ' SenderID keeps the selected payroll ID. The submitter uses it as its sender, and
                ' the submit calls convert it to a number.
                SenderID = GetItemData(lstPayroll, lstPayroll.SelectedIndex)
                XMLFile = ExImFN
                ViewFileBtn.Enabled = ViewBtnEnabled
                SubFileBtn.Enabled = True
                MsgBox("The FPS File was successfully generated and is now ready to submit.", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "Generate File")
            End If
        End With
        EI = Nothing
        Exit Sub
L0:
        EI = Nothing
        DispErr()
    End Sub
    ''' <summary>
    ''' Files built by GFile can always be viewed. For an imported run, viewing is allowed only when
    ''' RC is below FPS_COMPRESS and the importer reports no split file.
    ''' </summary>
    Private ReadOnly Property ViewBtnEnabled As Boolean
        Get
            If ExtImporter Is Nothing Then
                Return True
            Else
                Return RC < Constants.FPS_COMPRESS And Not ExtImporter.HasSplitFile(False)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Compares the imported file's reference with the selected payroll's references, joined as
    ''' AccOff/offRef and upper-cased on both sides so case is ignored. A mismatch only warns: the
    ''' user may continue, and No is the default button. With no imported reference or no selection,
    ''' the result is True.
    ''' </summary>
    Private Function ValidPAYERef() As Boolean
        Dim OK As Boolean = True
        If ExtImporter.Loaded_XML_EmpRefTaxOff <> "" AndAlso lstPayroll.SelectedIndex >= 0 Then 'See if the payroll reference matches
            Dim PRID As Integer = GetItemData(lstPayroll, lstPayroll.SelectedIndex)
            Dim offRef As String = ""
            Dim AccOff As String = ""
            ExtImporter.LoadPRData(PRID, "", "", offRef, AccOff,
                                   "", "", "", "", "",
                                   "", "", "", "", "", "", "",
                                   "", "", "", "")
            ' For example, AccOff "x1" and offRef "y2" give prref "X1/Y2". The other LoadPRData
            ' arguments are empty placeholders.
            Dim prref As String = UCase(AccOff & "/" & offRef)
            If UCase(ExtImporter.Loaded_XML_EmpRefTaxOff) <> prref Then
                If MsgBox("The PAYE reference of the selected payroll '" & prref & "' does not match the PAYE reference in the imported XML file '" & UCase(ExtImporter.Loaded_XML_EmpRefTaxOff) & "'.  Are you sure that you wish to continue?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Generate File") = MsgBoxResult.No Then OK = False
            End If
        End If
        Return OK
    End Function
    ''' <summary>
    ''' This route runs when ExtImporter was supplied. It repeats the GFile checks and adds the
    ''' reference match, the empty-return rule, ValidQnD, payroll validation and late-reason checks.
    ''' Only then does it delete earlier files and generate. Any exception is reported through
    ''' DispErr.
    ''' </summary>
    Private Sub ExtGFile()
        Try

            If Not ValidateFolder("FPS", Me.Text) Then Exit Sub

            'Validate Entries
            If lstPayroll.SelectedIndex < 0 Then
                MsgBox("Please select a payroll", MsgBoxStyle.Exclamation, "   Missing Value")
                lstPayroll.Focus()
                Exit Sub
            End If

            If Not ValidPAYERef() Then Exit Sub

            If chkSC.Checked = True Then ' If scheme ceased value
                If Not IsDate(ceasedDate.Text) Then
                    MsgBox("Please enter a date ceased", MsgBoxStyle.Exclamation, "   Invalid Value")
                    ceasedDate.Focus()
                    Exit Sub
                End If
            End If


            If chkSC.Checked = True Then ' If scheme ceased value
                If CDate(ceasedDate.Text) > Now.Date Then
                    MsgBox("The [Date Scheme Ceased] must be today or earlier.", MsgBoxStyle.Exclamation, "   Invalid Value")
                    ceasedDate.Focus()
                    Exit Sub
                End If
            End If

            If Not ValidFinalSub Then
                MsgBox("The Final Submission flag cannot be set if the submission is made after the 19th of April.", MsgBoxStyle.Exclamation, "   Invalid Value")
                Exit Sub
            End If

            If Not ValidCeasedInTaxYear Then
                MsgBox("The [Date Scheme Ceased] must be within the selected tax year.", MsgBoxStyle.Exclamation, "   Invalid Value")
                ceasedDate.Focus()
                Exit Sub
            End If
            ' With no imported records, a file is built only for a final-for-year or scheme-ceased
            ' submission.
            If ExtImporter.RC = 0 And Not chkFFY.Checked And Not chkSC.Checked Then
                MsgBox("There are no records to be submitted.  A blank return can only be submitted if it is a final submission.", MsgBoxStyle.Exclamation, "   Full Payment Submission")
                Exit Sub
            End If

            If Not ValidQnD() Then Exit Sub

            If Not ValidSenderDetails(GetItemData(lstPayroll, lstPayroll.SelectedIndex)) Then Exit Sub
            If Not PayrollValidation.ValidatePayroll(DataCon, GetItemData(lstPayroll, lstPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") Then Exit Sub
            If Not ExtImporter.ValidLateReasons(SetMissingLateReason) Then Exit Sub
            ' Old files are deleted only after every check has passed. A refused attempt therefore
            ' keeps the earlier files on disk and their names in XMLFile.
            DeleteFile(FPSFolder, XMLFile)

            lblGenPB.Text = "Generating File"
            ' The form grows to uncover the progress bar and label. DoEvents repaints the form
            ' before the long generation starts.
            Me.Height = GenPB.Top + GenPB.Height + 48
            Application.DoEvents()
            ExtImporter.GenLbl = lblGenPB
            ExtImporter.GenPB = GenPB
            ExtImporter.PB = Prog

            ExtImporter.SetRTY(optRTY)
            ExtImporter.BecauseSchemeCeased = (chkSC.CheckState > 0)
            ExtImporter.ForYear = (chkFFY.CheckState > 0)
            ExtImporter.CeasedDate = ceasedDate.Text
            ' Questions and declarations are included only when final-for-year or scheme ceased is
            ' ticked.
            ExtImporter.QuestionsAndDeclarations = (chkSC.CheckState > 0 Or chkFFY.CheckState > 0)


            ' Unlike GFile, this route also tells the importer that each declaration answer was
            ' not set. The values that follow are then all False.
            ExtImporter.NotSetFreeOfTaxPaymentsMadeToEmployee = True
            ExtImporter.NotSetExpensesVouchersOrBenefitsFromOthers = True
            ExtImporter.NotSetPersonEmployeedOutsideUKWorkedFor30DaysOrMore = True
            ExtImporter.NotSetPayToSomeoneElse = True
            ExtImporter.NotSetP11DFormsDue = True
            ExtImporter.NotSetServiceCompany = True

            ExtImporter.FreeOfTaxPaymentsMadeToEmployee = False
            ExtImporter.ExpensesVouchersOrBenefitsFromOthers = False
            ExtImporter.PersonEmployeedOutsideUKWorkedFor30DaysOrMore = False
            ExtImporter.PayToSomeoneElse = False
            ExtImporter.P11DFormsDue = False
            ExtImporter.ServiceCompany = False

            ' RC is seeded from the importer's count before the call, which also receives XMLConts
            ' and SubRC.
            RC = ExtImporter.RC
            With ExtImporter
                Dim ExImFN() As String = .GenerateFileForSinglePR(GetItemData(lstPayroll, lstPayroll.SelectedIndex), RC, XMLConts, SubRC)
                If Not ExImFN Is Nothing Then
                    GenIRMark = ExtImporter.GenIRMark
                    GenClass = ExtImporter.GenClass
                    GenMinDt = ExtImporter.GenMinDt
                    GenMaxDt = ExtImporter.GenMaxDt
                    GenOffRef = ExtImporter.GenOffRef
                    GenOffNo = ExtImporter.GenOffNo
                    Stats = ExtImporter.Stats
                    RecCount = ExtImporter.RecCount
                    ' Only this route assigns HasSplitFile. SubFileBtn_Click uses it to choose
                    ' between the multi-file and the single-file submit route.
                    HasSplitFile = ExtImporter.HasSplitFile(False)
                    SenderID = GetItemData(lstPayroll, lstPayroll.SelectedIndex)
                    XMLFile = ExImFN
                    ViewFileBtn.Enabled = ViewBtnEnabled
                    SubFileBtn.Enabled = True
                    MsgBox("The FPS File was successfully generated and is now ready to submit.", MsgBoxStyle.Information, "Generate File")
                End If
            End With
        Catch ex As Exception
            DispErr()
        End Try
    End Sub
    ''' <summary>
    ''' The ceased-date box can be used only while the scheme-ceased box is ticked.
    ''' </summary>
    Private Sub EnabOpts()
        EnabTB(ceasedDate, chkSC.Checked)
    End Sub
    ''' <summary>
    ''' Nothing happens until a file exists, and the method continues only when
    ''' Properties.PerformTest accepts the office numbers, references and record counts. It may
    ''' compress and regenerate first, then checks earlier submissions for this sender, validates IR
    ''' marks and submits. With a split file, the files whose marks pass are still sent when others
    ''' fail. In that case the form stays open.
    ''' </summary>
    Private Sub SubFileBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles SubFileBtn.Click
        Dim proceed As Boolean = True

        If Not XMLFile Is Nothing Then
            If Properties.PerformTest(AppDataPath, Me.GenOffNo, Me.GenOffRef, Me.RecCount) Then
                Dim i As Integer

                ' Compression is tried only for a split file or a count under FPS_COMPRESS.
                ' AndAlso skips CompressFiles otherwise. After regeneration, GenIRMark is
                ' refreshed from the importer, so the mark check below compares against the
                ' regenerated files.
                If (ExtImporter.HasSplitFile(False) Or RC < FPS_COMPRESS) AndAlso CompressFiles(FPSFolder, XMLFile) Then
                    lblGenPB.Text = "Compressing File"
                    Me.Height = GenPB.Top + GenPB.Height + 48
                    GenPB.Value = 0
                    Try
                        ExtImporter.ReGenerateFileForSinglePR(GetItemData(lstPayroll, lstPayroll.SelectedIndex), RC, SubRC, XMLFile)

                        GenIRMark = ExtImporter.GenIRMark
                    Catch ex As Exception
                        ' A failed regeneration shows its message and sets proceed to False, so
                        ' nothing is submitted. The form is shrunk back in either case.
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Occurred")
                        proceed = False
                    End Try
                    Me.Height = GFileBtn.Height + GFileBtn.Top + 48
                    lblGenPB.Text = ""
                End If

                If proceed = True Then
                    If HasSplitFile Then
                        Dim ValidArr() As Boolean = Nothing
                        Dim ValidCount As Integer = 0
                        CheckPrevSubmitted(Me.DataCon, Me.LoadPRData, Me.MoveReceipt2, Me.NextFileName, Me.UpdStats, Me.ClearSubOnError, Me.ClearSub,
                                           APP_REF, AppDataPath, SubServer, SERVSTAT, AppRef, Converters.CDecL(SenderID))
                        ' On a True result every file is submitted and the form closes. Otherwise
                        ' ValidArr and ValidCount, as filled by this call, choose which files are
                        ' still sent.
                        If ValidateIRMarks1("FPS", ValidateIRMark, FPSFolder, XMLFile, GenIRMark, ValidArr, ValidCount) Then
                            SubmitXML(XMLConts, XMLFile, RC, Converters.CDecL(SenderID))
                            Me.Close()
                            Exit Sub
                        Else
                            If ValidCount > 0 AndAlso Not (ValidArr Is Nothing) Then
                                Dim RedXML() As String = Nothing
                                Dim RedFN() As String = Nothing
                                Dim RedCount As Long = 0
                                Dim redSubRC As Integer = 0
                                ' Builds parallel arrays holding only the passing files' names and
                                ' contents, and sums their SubRC counts. For example, ValidArr
                                ' True, False, True gives RedFN with files 0 and 2, and redSubRC =
                                ' SubRC(0)+SubRC(2). ValidArr is passed on so SubmitXML can trim
                                ' the metadata arrays to match.
                                For i = 0 To UBound(ValidArr)
                                    If ValidArr(i) Then
                                        ReDim Preserve RedFN(RedCount)
                                        RedFN(RedCount) = XMLFile(i)
                                        ReDim Preserve RedXML(RedCount)
                                        RedXML(RedCount) = XMLConts(i)
                                        RedCount = RedCount + 1
                                        redSubRC += SubRC(i)
                                    End If
                                Next
                                If RedCount > 0 Then
                                    SubmitXML(RedXML, RedFN, redSubRC, Converters.CDecL(SenderID), ValidArr)
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        CheckPrevSubmitted(Me.DataCon, Me.LoadPRData, Me.MoveReceipt2, Me.NextFileName, Me.UpdStats, Me.ClearSubOnError, Me.ClearSub,
                                           APP_REF, AppDataPath, SubServer, SERVSTAT, AppRef, Converters.CDecL(SenderID))
                        ' There is a single file, so only the first name and first IR mark are
                        ' checked.
                        If ValidateIRMarks1("FPS", ValidateIRMark, FPSFolder, XMLFile(0), GenIRMark(0)) Then
                            SubmitXML(XMLConts, XMLFile, RC, Converters.CDecL(SenderID))
                            Me.Close()
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends the files FN. When only some of the generated files go (Keep flags them), each
    ''' file's IR mark, class, dates, office and statistics are taken from the flagged entries.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer, ByVal prID As Long, Optional ByVal Keep() As Boolean = Nothing)
        ' A new submitter is created for each call. It is given the folder, paths, sender and the
        ' two callbacks that mark records as submitted or cleared.
        Dim co As New VELROLIXSubmitter.cSubmit
        Dim RepDescrip As String
        Dim OrigRec() As String = Nothing
        ' The description shows the count passed in, which is redSubRC for a partial send.
        RepDescrip = "Report Type: Full Payment Submission" & vbCrLf &
                    "No Records: " & RC

        co.ComsFldr = Properties.XMLComsFldr("FPS")
        co.AppPath = AppDataPath
        co.RegPath = APP_REF
        co.DOCDESC = "FPS"
        co.SubTyp = SubTyp
        co.IsVista = IsVista
        co.Sender = SenderID
        co.SetSubmitted = New VELROLIXSubmitter.Misc.SetSubmitted(AddressOf SetSubmitted)
        co.ClearSubmitted = New VELROLIXSubmitter.Misc.ClearSubmitted(AddressOf ClearSubmitted)
        ' One correlation ID slot is sized for each file being sent.
        ReDim co.CorrID(UBound(FN))

        co.GenClass = GenClass
        co.GenIRMark = GenIRMark
        co.GenMaxDt = GenMaxDt
        co.GenMinDt = GenMinDt
        co.GenOffNo = GenOffNo
        co.GenOffRef = GenOffRef
        co.Stats = Stats
        If Keep IsNot Nothing Then KeepFlagged(Keep, co.GenClass, co.GenIRMark, co.GenMinDt, co.GenMaxDt, co.GenOffNo, co.GenOffRef, co.Stats)
        ' OrigRec goes in as Nothing and is read afterwards. RecFiles is tested below for any true
        ' entry and for all true entries.
        Dim RecFiles() As Boolean = co.HMRCSubmitXMLString(Me.SubmitStatistics, Me.MoveReceipt, Properties.SubServer,
                                                               xml, FPSFolder, FN, RepDescrip, "FPS", OrigRec)
        ' At least one file produced a receipt. The submission then counts as made and RecFile
        ' takes the receipt list. The importer's input files are deleted only when every file
        ' produced one, so failed files can be sent again.
        If Array.Exists(RecFiles, AddressOf IsTrue) Then 'Keep a copy of submitted FPS file
            ' With SetSub on, the first OrigRec entry becomes a path in FPSFolder named "Rec "
            ' plus the first file name. A backslash is added only when the folder lacks one, so
            ' "D:\Out" and "a.xml" give "D:\Out\Rec a.xml".
            If SetSub Then
                OrigRec(0) = FPSFolder & IIf(Strings.Right(FPSFolder, 1) <> "\", "\", "") & "Rec " & FN(0)
            End If
            If Array.TrueForAll(RecFiles, AddressOf IsTrue) Then ExtImporter.DeleteImportFiles()
            Submitted = True
            RecFile = OrigRec
        End If
    End Sub
    ''' <summary>
    ''' Each file name is joined directly onto FPSFolder with no separator added, and all the files
    ''' open in one viewer call.
    ''' </summary>
    Private Sub ViewFileBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ViewFileBtn.Click
        Dim FnArr() As String = Nothing
        If Not XMLFile Is Nothing Then
            Dim i As Integer
            ReDim FnArr(UBound(XMLFile))
            For i = 0 To UBound(XMLFile)
                FnArr(i) = FPSFolder & XMLFile(i)
            Next
            VELROLIXXmlViewer.HSDXMLViewer.ShowXML(FnArr)
        End If
    End Sub
    ''' <summary>
    ''' Each typed character goes through fNbrD as its character code and is replaced by the code
    ''' that fNbrD returns.
    ''' </summary>
    Private Sub ceasedDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ceasedDate.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        e.KeyChar = Chr(fNbrD(KeyAscii))
    End Sub
    ''' <summary>
    ''' When focus leaves the box, a readable date is rewritten as dd/MM/yyyy and any other text is
    ''' cleared. Later IsDate checks therefore see either a normalised date or empty text.
    ''' </summary>
    Private Sub ceasedDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ceasedDate.Validated
        If ceasedDate.Text <> "" Then
            If IsDate(ceasedDate.Text) Then
                ceasedDate.Text = Format(CDate(ceasedDate.Text), "dd/MM/yyyy")
            Else
                ceasedDate.Text = ""
            End If
        End If
    End Sub
    Private Sub chkFFY_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkFFY.CheckedChanged
        EnabOpts()
        DisableBtns()
    End Sub
    Private Sub chkSC_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkSC.CheckedChanged
        EnabOpts()
        ' Clearing the date also fires TextChanged, which disables the buttons once more.
        If Not chkSC.Checked Then ceasedDate.Text = ""
        DisableBtns()
    End Sub
    Private Function IsNotSet(ByVal CB As ComboBox) As Boolean
        Return (CB.Text = "")
    End Function
    Private Function CBBool(ByVal CB As ComboBox) As Boolean
        Return String.Equals(CB.Text, "yes", StringComparison.OrdinalIgnoreCase)
    End Function
    Private Function ValidQnD(Optional Verbose As Boolean = True) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Sets a control from a stored string according to its type. A text box takes the string as it
    ''' is. A combo box gets no selection for empty text, index 1 when SToB reads the string as
    ''' true, and index 0 otherwise. A check box takes the SToB result. Other control types are left
    ''' unchanged.
    ''' </summary>
    Private Sub SetControl(ByRef C As Control, ByVal V As String)
        If TypeOf C Is TextBox Then
            C.Text = V
        ElseIf TypeOf C Is ComboBox Then
            Dim CB As ComboBox = C
            If V = "" Then
                CB.SelectedIndex = -1
            Else
                If Converters.SToB(V) Then
                    CB.SelectedIndex = 1
                Else
                    CB.SelectedIndex = 0
                End If
            End If
        ElseIf TypeOf C Is CheckBox Then
            CType(C, CheckBox).Checked = Converters.SToB(V)
        End If
    End Sub
    Public Function GetECON(ByVal ID As Long) As String
        Return ""
    End Function
    ''' <summary>
    ''' Submitter callbacks that pass the record ID to the importer only when SetSub is on. The
    ''' correlation ID is ignored.
    ''' </summary>
    Private Sub SetSubmitted(ByVal CorrID As String, ByVal ID As String)
        If SetSub Then ExtImporter.SetSubmitted(ID)
    End Sub
    Private Sub ClearSubmitted(ByVal CorrID As String, ByVal ID As String)
        If SetSub Then ExtImporter.ClearSubmitted(ID)
    End Sub
    Private Sub chkIncCeased_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIncCeased.CheckedChanged
        PopLV()
    End Sub
    ''' <summary>
    ''' Refills the payroll list and leaves out ceased payrolls unless the include box is ticked.
    ''' Any earlier selection is not restored here; callers reselect with SetLstOnID.
    ''' </summary>
    Private Sub PopLV()
        Dim ExclCeased As Boolean = True
        If chkIncCeased.Checked Then
            ExclCeased = False
        End If
        DataCon.PopulatePRLst(lstPayroll, "", "", ExclCeased)
    End Sub
    ''' <summary>
    ''' Opens the search dialog with the current include-ceased choice. On OK, the form adopts the
    ''' dialog's choice and reloads the list, so the found payroll is present before it is selected
    ''' by ID.
    ''' </summary>
    Private Sub FindBtn_Click(sender As Object, e As EventArgs) Handles FindBtn.Click
        Dim SP As New SelectPayroll
        SP.InitForm(chkIncCeased.Checked, DataCon)
        SP.ShowDialog()
        If SP.IsOK Then
            chkIncCeased.Checked = SP.IncCeased
            PopLV()
            SetLstOnID(lstPayroll, SP.prID)
        End If
    End Sub
    Private Sub lstPayroll_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstPayroll.SelectedIndexChanged
        DisableBtns()
    End Sub
    ''' <summary>
    ''' Called on every change to the payroll, flags or ceased date, so a file built from old inputs
    ''' cannot be viewed or sent. Only a new successful generation enables them again.
    ''' </summary>
    Private Sub DisableBtns()
        SubFileBtn.Enabled = False
        ViewFileBtn.Enabled = False
    End Sub
    Private Sub ceasedDate_TextChanged(sender As Object, e As EventArgs) Handles ceasedDate.TextChanged
        DisableBtns()
    End Sub

    Private ReadOnly Property optRTY() As Integer
        Get
            Return TaxYear
        End Get
    End Property
    ''' <summary>
    ''' Returns the calendar year in which the tax year ends. The two fixed options give 2026 and
    ''' 2025. Otherwise the first four characters of the optTY item are read as a year and 1 is
    ''' added, so an item starting "2022" gives 2023. With nothing selected the result is 2026.
    ''' </summary>
    Public Property TaxYear() As Long
        Get
            If opt2526.Checked Then
                Return 2026
            ElseIf opt2425.Checked Then
                Return 2025
            Else
                If optTY.SelectedIndex > -1 Then
                    Return Val(Mid(optTY.SelectedItem, 1, 4)) + 1
                Else
                    Return 2026
                End If
            End If
        End Get
        Set(value As Long)
            ' A value of 2026 or more selects the newest fixed option, and 2025 selects the other
            ' one. Any older value ticks optHTY and selects the optTY item whose computed year
            ' matches. If no item matches, item 0 is selected.
            If value >= 2026 Then
                optTY.SelectedIndex = -1
                optHTY.Checked = False
                opt2526.Checked = True
                opt2425.Checked = False
            ElseIf value = 2025 Then
                optTY.SelectedIndex = -1
                optHTY.Checked = False
                opt2526.Checked = False
                opt2425.Checked = True
            Else
                Dim selIdx As Integer = 0
                For i As Integer = 0 To optTY.Items.Count - 1
                    Dim optionItem As Long = Val(Mid(optTY.Items(i), 1, 4)) + 1
                    If value = optionItem Then
                        selIdx = i
                        Exit For
                    End If
                Next
                optHTY.Checked = True
                optTY.SelectedIndex = selIdx
                opt2526.Checked = False
                opt2425.Checked = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' The caller sets these delegates and settings; the form only invokes and reads them.
    ''' </summary>
    Public ValidateFolder As ValidateFolder

    Public DataCon As DataConnection
    Public ValidSenderDetails As ValidSenderDetails
    Public MoveFPS As MoveFPS
    Public SubmitStatistics As SubmitStatistics
    Public MoveReceipt As MoveReceipt
    Public NextFileName As VELROLIXSubmitter.NextFileName
    Public LoadPRData As LoadPRData
    ''' <summary>
    ''' The value -1 leaves the payroll choice to the user, as FPS_Load shows.
    ''' </summary>
    Public AutosetPR As Integer = -1
    Public SetSub As Boolean
    Public ReqPwd As Boolean
    Public ReqSndrID As Boolean
    Public SetMissingLateReason As Boolean
    Public ValidateIRMark As Boolean = False
    ''' <summary>
    ''' Only ExtGFile sets this, from ExtImporter.HasSplitFile(False).
    ''' </summary>
    Private HasSplitFile As Boolean = False
    Public MoveReceipt2 As VELROLIXSubmitter.MoveReceipt
    Public UpdStats As UpdateSubmitStatistics
    Public ClearSubOnError As Boolean
    Public ClearSub As VELROLIXSubmitter.ClearSubmitted
    Public SubServer As String
    Public SERVSTAT As String
    Public AppRef As String

End Class
