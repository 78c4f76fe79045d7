' Lets the user pick imported payrolls, generate a Full Payment Submission file for each, view the
' files and submit them. Each payroll's state is kept in list-view rows. lvAll holds one row per
' imported payroll, keyed by payroll ID. lvFiltered shows clones of either all rows or only the
' checked ones, and both lists are written together. Generation fills columns 3, 4 and 6 to 11
' plus two tags, and submission reads them back into parallel arrays, so GFileBtn must run before
' SubFileBtn. CancelProcess is shared with the importer and the validation helpers, and a cancel
' either throws or returns early.
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class MPFPS13
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' One canceller is handed to the importer in ExtGFile and to the IRMark validation in
    ''' SubFileBtn_Click, so CancelBtn stops whichever long step is running.
    ''' </summary>
    Public CancelProcess As New Canceller
    ''' <summary>
    ''' XMLConts and SubRC are filled by the importer's multi-payroll generation through ByRef
    ''' parameters. XMLFile keeps the first array that call returns.
    ''' </summary>
    Private XMLFile(), XMLConts() As String, SubRC() As Integer
    Private SenderID As String
    ''' <summary>
    ''' Total record count taken from the importer before generation. During submission it becomes
    ''' the sum of column 2 over the payrolls being sent, and it is printed in the submission
    ''' summary.
    ''' </summary>
    Private RC As Integer
    Public ExtImporter As cFPSImport
    Public RecFile() As String
    ''' <summary>
    ''' Overwritten when the form closes, so after the dialog ends it is True only if every row in
    ''' lvAll has a receipt file.
    ''' </summary>
    Public Submitted As Boolean = False
    ''' <summary>
    ''' Invoked by ExtGFile with "FPS" and the form caption. A False result ends generation before
    ''' any other check runs.
    ''' </summary>
    Public ValidateFolder As ValidateFolder
    Public DataCon As AlveNia.DataConnection
    Public ValidSenderDetails As ValidSenderDetails
    Public MoveFPS As MoveFPS
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As VELROLIXSubmitter.NextFileName
    Public LoadPRData As LoadPRData
    Public AutosetPR As Integer = -1
    Public SetSub As Boolean
    Private ShowSelected As Boolean
    Public ReqPwd As Boolean, ReqSndrID As Boolean
    Public ValidateIRMark As Boolean = False
    Public MoveReceipt2 As VELROLIXSubmitter.MoveReceipt
    Public UpdStats As VELROLIXSubmitter.Misc.UpdateSubmitStatistics
    Public ClearSubOnError, SetMissingLateReason As Boolean
    Public ClearSub As VELROLIXSubmitter.ClearSubmitted
    ''' <summary>
    ''' These three strings are passed straight through to the previous-submission check in
    ''' SubFileBtn_Click.
    ''' </summary>
    Public SubServer, SERVSTAT, AppRef As String

    ''' <summary>
    ''' This and the properties below each read and write the same-named member of Properties.
    ''' Values set here are therefore seen by any other code that uses Properties.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            AppDataPath = Properties.AppDataPath
        End Get
        Set(ByVal Value As String)
            Properties.AppDataPath = Value
        End Set
    End Property
    Public Property APP_REF() As String
        Get
            APP_REF = Properties.APP_REF
        End Get
        Set(ByVal Value As String)
            Properties.APP_REF = Value
        End Set
    End Property
    Public Property IsVista() As Boolean
        Get
            IsVista = Properties.IsVista
        End Get
        Set(ByVal Value As Boolean)
            Properties.IsVista = Value
        End Set
    End Property
    Public Property SubTyp() As String
        Get
            SubTyp = Properties.SubTyp
        End Get
        Set(ByVal Value As String)
            Properties.SubTyp = Value
        End Set
    End Property
    Public Property FPSFolder() As String
        Get
            FPSFolder = Properties.FPSFolder
        End Get
        Set(ByVal Value As String)
            Properties.FPSFolder = Value
        End Set
    End Property
    Public Property PRODNM() As String
        Get
            PRODNM = Properties.PRODNM
        End Get
        Set(ByVal Value As String)
            Properties.PRODNM = Value
        End Set
    End Property
    Public Property PRODVER() As String
        Get
            PRODVER = Properties.PRODVER
        End Get
        Set(ByVal Value As String)
            Properties.PRODVER = Value
        End Set
    End Property
    Public Property SetYearFlag() As Boolean
        Get
            SetYearFlag = Properties.SetYearFlag
        End Get
        Set(ByVal Value As Boolean)
            Properties.SetYearFlag = Value
        End Set
    End Property
    Public Property CurrentTaxYearStartDate() As Date
        Get
            CurrentTaxYearStartDate = Properties.CurrentTaxYearStartDate
        End Get
        Set(ByVal Value As Date)
            Properties.CurrentTaxYearStartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the importer's stored ceased flag, ceased date and final-for-year flag into the
    ''' form's controls. It then enables or disables the date box to match the ceased checkbox.
    ''' </summary>
    Public Sub InitVars()
        SetControl(Me.chkSC, ExtImporter.Imported_BecauseSchemeCeased)
        SetControl(Me.ceasedDate, Converters.FormatD(ExtImporter.Imported_CeasedDate))
        SetControl(Me.chkFFY, ExtImporter.Imported_ForYear)
        EnabOpts()
    End Sub
    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        ' Cancelling before closing lets a generation or validation loop that is still running
        ' stop at its next cancel check.
        CancelProcess.Cancel()
        Me.Close()
    End Sub
    Private Sub MPFPS13_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Submitted is set from the receipts column alone. A form with no rows in lvAll counts as
        ' fully submitted.
        Submitted = HasAllRecFile()
        ' Passes lvAll together with column index 3, the column that holds each payroll's
        ' generated file name.
        DeleteSubmissions.DeleteFileFromLV(Me.FPSFolder, Me.lvAll, 3)
    End Sub
    Private Sub FPS_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Collapses the form to its cancel-button height until a long operation calls InitPB.
        ShowHideProgress(False)
        Me.lvAll.Items.Clear()
        If Not ExtImporter.Dict Is Nothing Then
            Dim itms As New List(Of ListViewItem)
            For Each prIDfo As cFPSImport.PAYERefs In ExtImporter.Dict.Values
                ' Row layout used throughout the form: Text is the PAYE reference. Subitems are
                ' payroll name (1), record count (2), generated file name (3), file contents (4),
                ' receipt file (5), IRMark (6), class (7), min date (8), max date (9), office ref
                ' (10, whose Tag holds the record count) and office number (11, whose Tag holds
                ' the stats).
                Dim lvItem As New ListViewItem
                ' Name makes the row addressable by payroll ID through Items(key). Tag carries the
                ' same ID for check mirroring and numeric parsing.
                lvItem.Name = prIDfo.prID
                lvItem.Tag = prIDfo.prID
                lvItem.Text = prIDfo.PAYERef
                lvItem.SubItems.Add(prIDfo.PayrollName)
                lvItem.SubItems.Add(CStr(prIDfo.Count))
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                lvItem.SubItems.Add("")
                Me.lvAll.Items.Add(lvItem)
            Next
            Me.lvAll.Items.AddRange(itms.ToArray)
        End If
        ' Builds lvFiltered from the rows just loaded. With ShowSelected off this is every row.
        FilterList()

        EnabOpts()
    End Sub
    Private Sub GFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GFileBtn.Click
        ' The button stays disabled and a wait cursor is shown while generation runs, so a second
        ' click cannot start another run over the same files.
        GFileBtn.Enabled = False
        Dim C As System.Windows.Forms.Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        ExtGFile()
        Me.Cursor = C
        GFileBtn.Enabled = True
    End Sub
    ''' <summary>
    ''' True unless the ceased box is checked with a valid date outside the chosen tax year. For
    ''' TaxYear 2026, ty is 2025 and the allowed range is 6 April 2025 to 5 April 2026, so a ceased
    ''' date of 10 April 2026 fails.
    ''' </summary>
    Private ReadOnly Property ValidCeasedInTaxYear() As Boolean
        Get
            Dim res As Boolean = True
            If Me.chkSC.Checked AndAlso IsDate(Me.ceasedDate.Text) Then
                Dim C As Date = Me.ceasedDate.Text, ty As Integer = Me.optRTY - 1
                Dim d As New Date(ty, 4, 6), e As New Date(ty + 1, 4, 5)
                If C < d Or C > e Then res = False
            End If
            ValidCeasedInTaxYear = res
        End Get
    End Property
    ''' <summary>
    ''' The selected tax year as an Integer, identified by its ending year.
    ''' </summary>
    Private ReadOnly Property optRTY() As Integer
        Get
            Return CInt(Me.TaxYear)
        End Get
    End Property
    Private Sub ExtGFile()
        ' Every runtime error in this method jumps to L1, including the "Cancelled" exceptions
        ' thrown by the helper loops. L1 hides the progress bar and reports the error only when
        ' the user did not cancel.
        On Error GoTo L1

        ' The checks below run in order and stop at the first failure. Each failing check shows
        ' its message and jumps to L0 before anything is generated or deleted.
        If Not ValidateFolder("FPS", Me.Text) Then GoTo L0
        If Me.lvFiltered.CheckedItems.Count = 0 Then MsgBox("Please select at least one of the payrolls", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Missing Value") : GoTo L0
        If Me.chkSC.Checked AndAlso Not IsDate(Me.ceasedDate.Text) Then MsgBox("Please enter a date ceased", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Invalid Value") : Me.ceasedDate.Focus() : GoTo L0

        'Check that date ceased is today or before
        If Me.chkSC.Checked Then If CDate(Me.ceasedDate.Text) > Now.Date Then _
                    MsgBox("The [Date Scheme Ceased] must be today or earlier.", _
                            MsgBoxStyle.Exclamation, "   Invalid Value") : Me.ceasedDate.Focus() : GoTo L0

        If Not ValidFinalSub Then
            MsgBox("The Final Submission flag cannot be set if the submission is made after the 19th of April.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Invalid Value") : GoTo L0
        End If

        If Not ValidCeasedInTaxYear Then MsgBox("The [Date Scheme Ceased] must be within the selected tax year.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Invalid Value") : Me.ceasedDate.Focus() : GoTo L0
        ' An importer record count of zero is accepted only when the submission is flagged final
        ' for the year or scheme ceased. Otherwise there is nothing to send.
        If ExtImporter.RC = 0 And Not Me.chkFFY.Checked And Not Me.chkSC.Checked Then MsgBox("There are no records to be submitted.  A blank return can only be submitted if it is a final submission.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Full Payment Submission") : GoTo L0

        ' Sizes the bar to one step per checked payroll. The importer advances it through the
        ' IncPB delegate set below.
        InitPB("Generating <CNTR> of " & Me.lvFiltered.CheckedItems.Count & " files", Me.lvFiltered.CheckedItems.Count)

        ExtImporter.Canceller = CancelProcess
        ExtImporter.PB = Me.Prog
        ExtImporter.SetRTY(optRTY)
        ExtImporter.BecauseSchemeCeased = CBool(Me.chkSC.CheckState)
        ExtImporter.ForYear = CBool(Me.chkFFY.CheckState)
        ExtImporter.CeasedDate = Me.ceasedDate.Text
        ' The declarations section is requested whenever either final flag is set.
        ExtImporter.QuestionsAndDeclarations = CBool(Me.chkSC.CheckState) Or CBool(Me.chkFFY.CheckState)

        ' Every optional declaration is marked as not set and given the value False, so none of
        ' these answers comes from the form.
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

        ' Kept so the generator can update the count ByRef and the submitter can report it later.
        RC = ExtImporter.RC

        ExtImporter.CallFileProg = New [Delegate].IncFileProg(AddressOf IncPB)
        ' First pass reads payroll IDs and record counts without touching any files. A failed
        ' late-reason check therefore leaves earlier generated files in place.
        Dim NoRC() As Long = Nothing
        ' NoRC receives each payroll's record count.
        Dim PRIDS() As String = GetSelectedPayrolls(False, NoRC)

        ' SetMissingLateReason is passed through to the importer's late-reason check. A False
        ' result ends the run.
        If Not Me.ExtImporter.ValidLateReasons(SetMissingLateReason, PRIDS) Then GoTo L0
        ' Passing True deletes each selected payroll's previous generated file before
        ' regenerating.
        PRIDS = GetSelectedPayrolls(True, NoRC)

        If CancelProcess.IsCancelled Then Throw New System.Exception("Cancelled")
        ' Generates one file per payroll ID. It returns a per-payroll array that is stored in
        ' column 3, fills XMLConts (stored in column 4) and reports details through the importer's
        ' Gen* arrays, Stats and RecCount. A Nothing result ends the run silently.
        Dim XML() As String = ExtImporter.GenerateFileForMulitPayroll(PRIDS, RC, XMLConts, SubRC, NoRC)

        If XML Is Nothing Then GoTo L0

        ' XML and XMLConts fill the parameters named F and X, so the generator's returned array
        ' lands in column 3 and XMLConts in column 4 of both lists.
        SetFilesToPayroll(PRIDS, XML, XMLConts, ExtImporter.GenIRMark, ExtImporter.GenClass, ExtImporter.GenMinDt, ExtImporter.GenMaxDt, ExtImporter.GenOffRef, ExtImporter.GenOffNo, ExtImporter.Stats, ExtImporter.RecCount)
        XMLFile = XML
        ViewFileBtn.Enabled = True
        SubFileBtn.Enabled = True
        ' Locks the final-submission options after generation so they cannot be changed before the
        ' files are submitted.
        EnabCeasedOpts(False)

        ' UBound above zero means at least two payrolls, so the message is plural.
        If UBound(PRIDS) > 0 Then
            MsgBox("The FPS Files were successfully generated and are now ready to view or submit.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Generate File")
        Else
            MsgBox("The FPS File was successfully generated and is now ready to view or submit.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Generate File")
        End If

' Normal exit. The progress area is hidden on every return path.
L0:
        ShowHideProgress(False)
        Exit Sub
L1:
        ShowHideProgress(False)
        If Not CancelProcess.IsCancelled Then VELROLIXBase.Errhandling.DispErr()
    End Sub
    Private Sub EnabOpts()
        ' The ceased-date box is usable only while the ceased checkbox is both checked and
        ' enabled, so locking the options also locks the date.
        Misc.EnabTB(Me.ceasedDate, Me.chkSC.Checked And Me.chkSC.Enabled)
    End Sub
    Private Sub SubFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SubFileBtn.Click
        If Me.lvFiltered.CheckedItems.Count = 0 Then MsgBox("Please select at least one of the payrolls", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Missing Value") : Exit Sub

        ' The bar gets two steps per checked payroll: one pass for duplicate and IRMark checking
        ' and one for gathering data. ClearMsg later resets only the text counter, so the bar
        ' carries on from where the first pass stopped.
        InitPB("Checking for duplicate submissions <CNTR> of " & Me.lvFiltered.CheckedItems.Count & " files", Me.lvFiltered.CheckedItems.Count * 2)
        ' Continues only if every checked row has a generated file and none already has a receipt
        ' file on disk. The first failing row stops the check with a message.
        If IsGeneratedAndSubmitted Then
            If CancelProcess.IsCancelled Then Exit Sub
            Dim SubRV() As Misc.lvSubRVTyp = Nothing
            Dim P(), X(), F(), RFile(), GenIRMark(), GenClass(), GenMinDt(), GenMaxDt(), GenOffRef(), GenOffNo() As String, NoOfRecosToSub As Integer = 0
            Dim prids() As Long = Nothing, Stats() As VELROLIXSubmitter.SubmitterStats = Nothing, RecCount() As Long = Nothing

            If Misc._CompressFilesForLV(Me.FPSFolder, Me.lvFiltered) Then
                ' The previous-submission check gets the distinct numeric payroll IDs of the
                ' checked rows.
                ReqResponses.CheckPrevSubmitted(Me.DataCon, LoadPRData, MoveReceipt2, NextFileName, UpdStats, ClearSubOnError, ClearSub, APP_REF, AppDataPath, SubServer, SERVSTAT, AppRef, PRIDSforCheck())

                ' A True result sends every checked payroll. On False, SubRV flags each payroll
                ' individually, and NoOfRecosToSub counts those that can still be sent.
                If Misc.ValidateIRMarks1("FPS", ValidateIRMark, Me.FPSFolder, Me.lvFiltered, SubRV, NoOfRecosToSub, AddressOf IncPB, CancelProcess) Then
                    If CancelProcess.IsCancelled Then ShowHideProgress(False) : Exit Sub
                    ClearMsg("Preparing to submit <CNTR> of " & Me.lvFiltered.CheckedItems.Count & " files")
                    GetSelectedPayrollsData(P, X, F, GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, RC, prids, Stats, RecCount)
                    ShowHideProgress(False)
                    If CancelProcess.IsCancelled Then Exit Sub
                    ' GenOffNo is passed as both the second and third argument. Submission goes
                    ' ahead only when this returns True.
                    If Properties.PerformTest(AppDataPath, GenOffNo, GenOffNo, RecCount) Then
                        ' The form is hidden while the submitter runs. ResetButtons shows it again
                        ' and records the receipt files.
                        Me.Visible = False
                        SubmitXML(X, F, RC, RFile, P, GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, prids, Stats)
                        ResetButtons(P, RFile)
                    End If
                ElseIf NoOfRecosToSub > 0 Then
                    If CancelProcess.IsCancelled Then ShowHideProgress(False) : Exit Sub

                    ClearMsg("Preparing to submit <CNTR> of " & NoOfRecosToSub & " files")
                    ' Only rows whose SubRV entry is flagged are copied, so the arrays can be
                    ' shorter than the checked list.
                    GetPRDataFromlvSubRVTypArray(SubRV, P, X, F, GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, RC, NoOfRecosToSub, prids, Stats, RecCount)
                    ShowHideProgress(False)
                    If CancelProcess.IsCancelled Then Exit Sub
                    If Properties.PerformTest(AppDataPath, GenOffNo, GenOffNo, RecCount) Then
                        Me.Visible = False
                        SubmitXML(X, F, RC, RFile, P, GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, prids, Stats)
                        ResetButtons(P, RFile)
                    End If
                End If
            End If
        End If
        ShowHideProgress(False)
    End Sub
    ''' <summary>
    ''' Submission is refused when a final flag is set, or the ceased box is checked with a valid
    ''' date, and today is after 19 April of the tax year's ending year. For TaxYear 2026 the last
    ''' allowed day is 19 April 2026.
    ''' </summary>
    Private ReadOnly Property ValidFinalSub() As Boolean
        Get
            Dim res As Boolean = True
            If Me.chkFFY.Checked Or (Me.chkSC.Checked AndAlso IsDate(Me.ceasedDate.Text)) Then
                Dim d As New Date(optRTY, 4, 19)
                If Now.Date > d Then res = False
            End If
            ValidFinalSub = res
        End Get
    End Property
    ''' <summary>
    ''' Runs after each submission. It disables view and submit, re-enables the final options and
    ''' clears them along with every check, shows the form and writes the receipts.
    ''' </summary>
    Private Sub ResetButtons(ByVal P() As String, ByVal RF() As String)
        ViewFileBtn.Enabled = False
        SubFileBtn.Enabled = False
        EnabCeasedOpts(True)
        Me.Visible = True
        SetRFilesToPayroll(P, RF)
    End Sub
    ''' <summary>
    ''' Copies each checked row into the same index of parallel arrays and sums column 2 into RC. It
    ''' returns the number of payrolls copied. The stats and record counts come from the Tags stored
    ''' by SetFilesToPayroll.
    ''' </summary>
    Private Function GetSelectedPayrollsData(ByRef P() As String, ByRef X() As String, ByRef F() As String, ByRef GenIRMark() As String, ByRef GenClass() As String, ByRef GenMinDt() As String, ByRef GenMaxDt() As String, ByRef GenOffRef() As String, ByRef GenOffNo() As String, ByRef RC As Long, ByRef PRIDS() As Long, ByRef Stats() As VELROLIXSubmitter.SubmitterStats, ByRef RecCount() As Long) As Long
        Dim NoOfPRs As Integer = Me.lvFiltered.CheckedItems.Count
        RC = 0

        If NoOfPRs > 0 Then
            ReDim P(NoOfPRs - 1)
            ReDim X(NoOfPRs - 1)
            ReDim F(NoOfPRs - 1)

            ReDim GenIRMark(NoOfPRs - 1)
            ReDim GenClass(NoOfPRs - 1)
            ReDim GenMinDt(NoOfPRs - 1)
            ReDim GenMaxDt(NoOfPRs - 1)
            ReDim GenOffRef(NoOfPRs - 1)
            ReDim GenOffNo(NoOfPRs - 1)

            ReDim PRIDS(NoOfPRs - 1)
            ReDim Stats(NoOfPRs - 1)

            ReDim RecCount(NoOfPRs - 1)
            For i As Integer = 0 To NoOfPRs - 1
                ' IncPB counts each payroll for the progress text, and Pump yields to the UI on
                ' every fiftieth row.
                IncPB() : P(i) = Me.lvFiltered.CheckedItems(i).Tag

                X(i) = Me.lvFiltered.CheckedItems(i).SubItems(4).Text
                F(i) = Me.lvFiltered.CheckedItems(i).SubItems(3).Text

                GenIRMark(i) = Me.lvFiltered.CheckedItems(i).SubItems(6).Text
                GenClass(i) = Me.lvFiltered.CheckedItems(i).SubItems(7).Text
                GenMinDt(i) = Me.lvFiltered.CheckedItems(i).SubItems(8).Text
                GenMaxDt(i) = Me.lvFiltered.CheckedItems(i).SubItems(9).Text
                GenOffRef(i) = Me.lvFiltered.CheckedItems(i).SubItems(10).Text
                GenOffNo(i) = Me.lvFiltered.CheckedItems(i).SubItems(11).Text

                ' Val turns the tag into a number. A non-numeric tag yields 0.
                PRIDS(i) = Val(Me.lvFiltered.CheckedItems(i).Tag)
                RC += Val(Me.lvFiltered.CheckedItems(i).SubItems(2).Text)

                Stats(i) = CType(Me.lvFiltered.CheckedItems(i).SubItems(11).Tag, VELROLIXSubmitter.SubmitterStats)
                RecCount(i) = CLng(Me.lvFiltered.CheckedItems(i).SubItems(10).Tag)
                Pump(i)
            Next
        End If
        GetSelectedPayrollsData = NoOfPRs

    End Function
    ''' <summary>
    ''' Same copy as GetSelectedPayrollsData, but only for SubRV entries whose RV flag is set. With
    ''' RV flags True, False, True the arrays hold two entries, taken from SubRV(0) and SubRV(2). If
    ''' no flag is set, or SubRV is Nothing, the arrays are left as they were passed and 0 is
    ''' returned.
    ''' </summary>
    Private Function GetPRDataFromlvSubRVTypArray(ByVal SubRV() As Misc.lvSubRVTyp, ByRef P() As String, ByRef X() As String, ByRef F() As String, ByRef GenIRMark() As String, ByRef GenClass() As String, ByRef GenMinDt() As String, ByRef GenMaxDt() As String, ByRef GenOffRef() As String, ByRef GenOffNo() As String, ByRef RC As Long, ByVal NoOfRecosToSub As Long, ByRef PRIDS() As Long, ByRef Stats() As VELROLIXSubmitter.SubmitterStats, ByRef RecCount() As Long) As Long
        Dim NoOfPRs As Integer = 0
        RC = 0
        If Not SubRV Is Nothing Then
            For i As Integer = 0 To VB.UBound(SubRV)
                If SubRV(i).RV Then
                    IncPB()
                    ' Grows all twelve arrays together so a single index keeps them aligned.
                    ReDim Preserve P(NoOfPRs), X(NoOfPRs), F(NoOfPRs), GenIRMark(NoOfPRs), GenClass(NoOfPRs), GenMinDt(NoOfPRs), GenMaxDt(NoOfPRs), GenOffRef(NoOfPRs), GenOffNo(NoOfPRs), PRIDS(NoOfPRs), Stats(NoOfPRs), RecCount(NoOfPRs)
                    P(NoOfPRs) = SubRV(i).itm.Tag
                    X(NoOfPRs) = SubRV(i).itm.SubItems(4).Text
                    F(NoOfPRs) = SubRV(i).itm.SubItems(3).Text

                    GenIRMark(NoOfPRs) = SubRV(i).itm.SubItems(6).Text
                    GenClass(NoOfPRs) = SubRV(i).itm.SubItems(7).Text
                    GenMinDt(NoOfPRs) = SubRV(i).itm.SubItems(8).Text
                    GenMaxDt(NoOfPRs) = SubRV(i).itm.SubItems(9).Text
                    GenOffRef(NoOfPRs) = SubRV(i).itm.SubItems(10).Text
                    GenOffNo(NoOfPRs) = SubRV(i).itm.SubItems(11).Text

                    PRIDS(NoOfPRs) = Val(SubRV(i).itm.Tag)
                    RC += Val(SubRV(i).itm.SubItems(2).Text)

                    Stats(NoOfPRs) = CType(SubRV(i).itm.SubItems(11).Tag, VELROLIXSubmitter.SubmitterStats)
                    RecCount(NoOfPRs) = CLng(SubRV(i).itm.SubItems(10).Tag)

                    NoOfPRs += 1
                Else
                    ' A skipped payroll still moves the bar but not the counter in the message.
                    IncPB(False)
                End If
                Pump(i)
            Next
        End If
        GetPRDataFromlvSubRVTypArray = NoOfPRs

    End Function
    ''' <summary>
    ''' Builds a submitter with the folder, app paths, sender IDs and per-payroll generation
    ''' details, then sends every file in one call. The submitter reports back through SetSubmitted
    ''' and ClearSubmitted. Receipt file names come back in RF, and St holds one result per file.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer, ByRef RF() As String, ByVal S() As String, ByVal GenIRMark() As String, ByVal GenClass() As String, ByVal GenMinDt() As String, ByVal GenMaxDt() As String, ByVal GenOffRef() As String, ByVal GenOffNo() As String, ByVal prids() As Long, ByVal Stats() As VELROLIXSubmitter.SubmitterStats)
        Dim St() As Boolean
        Dim Subm As New VELROLIXSubmitter.cSubmit
        RF = Nothing

        ' Plain-text summary handed to the submitter along with the files.
        Dim DocSum As String = "Report Type: Full Payment Submission" & vbCrLf & "No Records: " & RC
        Subm.ComsFldr = Properties.XMLComsFldr("FPS")
        Subm.AppPath = AppDataPath
        Subm.RegPath = APP_REF
        Subm.DOCDESC = "FPS"
        Subm.SubTyp = SubTyp
        Subm.IsVista = IsVista
        Subm.Senders = S
        Subm.SetSubmittedPR = AddressOf SetSubmitted
        Subm.ClearSubmittedPR = AddressOf ClearSubmitted
        ' One correlation ID slot per file name.
        ReDim Subm.CorrID(UBound(FN))

        Subm.GenClass = GenClass
        Subm.GenIRMark = GenIRMark
        Subm.GenMaxDt = GenMaxDt
        Subm.GenMinDt = GenMinDt
        Subm.GenOffNo = GenOffNo
        Subm.GenOffRef = GenOffRef
        Subm.Stats = Stats

        St = Subm.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, Properties.SubServer, xml, Me.FPSFolder, FN, DocSum, "FPS", RF, False)
        If IsAllTrue(St) Then Submitted = True

        ' RecFile is replaced by the receipts from this run as soon as any file succeeds.
        If Array.Exists(St, AddressOf Misc.IsTrue) Then Me.RecFile = RF
    End Sub
    Private Function IsAllTrue(ByVal SF() As Boolean) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Collects the full path and a "PAYE ref: payroll name" header for each checked row. The
    ''' viewer opens only if no checked row was ungenerated or at or above the FPS_COMPRESS count.
    ''' Otherwise one message lists every problem row and nothing is shown.
    ''' </summary>
    Private Sub ViewFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewFileBtn.Click
        Dim X() As String = Nothing, XCnt As Integer = 0, Ok As Boolean = True
        Dim Hdr() As String = Nothing
        Dim Msg As New System.Text.StringBuilder
        For Pos As Integer = 0 To Me.lvFiltered.CheckedItems.Count - 1
            If Me.lvFiltered.CheckedItems(Pos).SubItems(3).Text = "" Then
                Msg.AppendLine("The FPS has not been generated for PAYE Ref " & Me.lvFiltered.CheckedItems(Pos).Text)
                Ok = False
            ElseIf Converters.CDecL(Me.lvFiltered.CheckedItems(Pos).SubItems(2).Text) >= Constants.FPS_COMPRESS Then
                Msg.AppendLine("The FPS for PAYE Ref " & Me.lvFiltered.CheckedItems(Pos).Text & " cannot be viewed because the size of the file is too large.")
                Ok = False
            Else
                ReDim Preserve X(XCnt)
                Dim Fldr As String = Me.FPSFolder
                ' Ensures a separator before the file name, so "C:\Out" and "C:\Out\" give the
                ' same path.
                If Not Fldr.EndsWith("\") Then Fldr &= "\"
                X(XCnt) = Fldr & Me.lvFiltered.CheckedItems(Pos).SubItems(3).Text
                Dim Xml As String = X(XCnt)
                ' For a compressed file the uncompressed sibling is shown when it exists.
                ' "A_comp.xml" loses its last nine characters and becomes "A.xml". If that file is
                ' missing, the compressed path is kept.
                If Xml.ToUpper.EndsWith("_COMP.XML") Then
                    Xml = Mid(Xml, 1, Xml.Length - 9) & ".xml"
                    If Not My.Computer.FileSystem.FileExists(Xml) Then Xml = X(XCnt)
                End If
                X(XCnt) = Xml

                ReDim Preserve Hdr(XCnt)
                Hdr(XCnt) = Me.lvFiltered.CheckedItems(Pos).Text & ": " & Me.lvFiltered.CheckedItems(Pos).SubItems(1).Text

                XCnt += 1
            End If
        Next
        If Not Ok Then MsgBox(Msg.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "   View FPS")

        If Ok And XCnt > 0 Then VELROLIXXmlViewer.HSDXMLViewer.ShowXML(X, Hdr, False)
    End Sub
    Private Sub ceasedDate_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ceasedDate.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Every typed character is replaced by whatever Misc.fNbrD returns for its code before it
        ' reaches the box.
        e.KeyChar = Chr(Misc.fNbrD(KeyAscii))
    End Sub
    Private Sub ceasedDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ceasedDate.Validated
        ' A blank date is left blank. Text that does not parse is cleared. Anything that parses is
        ' rewritten as day/month/year, so "5 Apr 2025" becomes "05/04/2025".
        If Me.ceasedDate.Text = "" Then Exit Sub

        If Not IsDate(Me.ceasedDate.Text) Then
            Me.ceasedDate.Text = "" : Exit Sub
        End If
        Me.ceasedDate.Text = Format(CDate(Me.ceasedDate.Text), "dd/MM/yyyy")
    End Sub
    Private Sub chkFFY_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFFY.CheckedChanged
        EnabOpts()
    End Sub
    Private Sub chkSC_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSC.CheckedChanged
        EnabOpts()
        ' Unchecking the ceased box clears the date, so a stale date cannot pass the date checks
        ' during generation.
        If Not Me.chkSC.Checked Then Me.ceasedDate.Text = ""
    End Sub

    ''' <summary>
    ''' True only for the text "yes" in any letter case.
    ''' </summary>
    Private Function CBBool(ByVal CB As ComboBox) As Boolean
        CBBool = String.Equals(CB.Text, "yes", StringComparison.OrdinalIgnoreCase)
    End Function
    Private Function IsNotSet(ByVal CB As ComboBox) As Boolean
        IsNotSet = CB.Text = ""
    End Function
    ''' <summary>
    ''' Text boxes take V as is. Combo boxes get index -1 for an empty V, 1 for true and 0 for
    ''' false, as decided by Converters.SToB. Check boxes are checked when SToB returns true. Any
    ''' other control is left unchanged.
    ''' </summary>
    Private Sub SetControl(ByRef C As Control, ByVal V As String)
        If TypeOf C Is TextBox Then C.Text = V : Exit Sub

        If TypeOf C Is ComboBox Then
            With CType(C, ComboBox)
                If V = "" Then
                    .SelectedIndex = -1
                ElseIf Converters.SToB(V) Then
                    .SelectedIndex = 1
                Else
                    .SelectedIndex = 0
                End If
            End With
            Exit Sub
        End If

        If TypeOf C Is CheckBox Then
            CType(C, CheckBox).Checked = Converters.SToB(V)
        End If
    End Sub
    Public Function GetECON(ByVal ID As Long) As String
        Return ""
    End Function
    Private Sub SABtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SABtn.Click
        For i As Integer = 0 To Me.lvFiltered.Items.Count - 1
            ' Each change raises lvFiltered_ItemChecked, which copies the check to the matching
            ' lvAll row.
            Me.lvFiltered.Items(i).Checked = True
        Next
    End Sub
    Private Sub CSBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CSBtn.Click
        For i As Integer = 0 To Me.lvFiltered.Items.Count - 1
            Me.lvFiltered.Items(i).Checked = False

        Next
    End Sub
    Private Sub SSBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SSBtn.Click
        ' The caption shows what the next click will do, so it is set from the state before the
        ' toggle.
        If ShowSelected Then Me.SSBtn.Text = "Show Selected" Else Me.SSBtn.Text = "Show All"
        ShowSelected = Not ShowSelected
        FilterList()
    End Sub
    ''' <summary>
    ''' Rebuilds lvFiltered from lvAll, with all rows or only the checked ones. Clones lose their
    ''' Name, so it is copied back to keep keyed lookups by payroll ID working in both lists.
    ''' </summary>
    Private Sub FilterList()
        Me.lvFiltered.Items.Clear()
        Dim itms As New List(Of ListViewItem)
        For i As Integer = 0 To Me.lvAll.Items.Count - 1
            If (Me.lvAll.Items(i).Checked Or Not ShowSelected) Then
                Dim itm As ListViewItem = Me.lvAll.Items(i).Clone
                itm.Name = Me.lvAll.Items(i).Name
                itms.Add(itm)
            End If
        Next
        Me.lvFiltered.Items.AddRange(itms.ToArray)
    End Sub

    Private Sub lvFiltered_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvFiltered.ItemChecked
        ' Mirrors the check onto the lvAll row whose key matches this row's payroll ID tag.
        ' FilterList relies on this when showing only selected rows.
        Me.lvAll.Items.Item(e.Item.Tag).Checked = e.Item.Checked
    End Sub

    Private Sub lvFiltered_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFiltered.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Returns the checked payroll IDs and fills NoRC with their column 2 counts, both in checked
    ''' order. With DelExtFil True it also deletes each row's existing generated file in FPSFolder.
    ''' It returns Nothing when nothing is checked, and a cancel throws partway through the loop.
    ''' </summary>
    Private Function GetSelectedPayrolls(ByVal DelExtFil As Boolean, ByRef NoRC() As Long) As String()
        GetSelectedPayrolls = Nothing
        Dim res() As String = Nothing
        Dim NoOfPRs As Integer = Me.lvFiltered.CheckedItems.Count
        Dim fn As String = Me.FPSFolder
        If Not fn.EndsWith("\") Then fn &= "\"
        If NoOfPRs > 0 Then
            ReDim res(NoOfPRs - 1)
            ReDim NoRC(NoOfPRs - 1)
            For i As Integer = 0 To NoOfPRs - 1
                res(i) = Me.lvFiltered.CheckedItems(i).Tag

                NoRC(i) = Converters.CDecL(Me.lvFiltered.CheckedItems(i).SubItems(2).Text)

                If DelExtFil Then
                    Dim ExtFile As String = fn & Me.lvFiltered.CheckedItems(i).SubItems(3).Text
                    If My.Computer.FileSystem.FileExists(ExtFile) Then My.Computer.FileSystem.DeleteFile(ExtFile)
                End If

                If CancelProcess.IsCancelled Then Throw New System.Exception("Cancelled")
            Next
        End If
        GetSelectedPayrolls = res
    End Function
    ''' <summary>
    ''' Sums column 2 over the checked rows. Blank or non-numeric text counts as 0.
    ''' </summary>
    Private Function GetSelectedPayrollsRC() As Long
        Dim res As Long = 0
        Dim NoOfPRs As Integer = Me.lvFiltered.CheckedItems.Count
        If NoOfPRs > 0 Then
            For i As Integer = 0 To NoOfPRs - 1
                res += Val(Me.lvFiltered.CheckedItems(i).SubItems(2).Text)
            Next
        End If
        GetSelectedPayrollsRC = res
    End Function
    ''' <summary>
    ''' Same sum, limited to entries flagged RV. A Nothing array gives 0.
    ''' </summary>
    Private Function GetSelectedPayrollsRC(ByVal SubRC() As Misc.lvSubRVTyp) As Long
        Dim res As Long = 0
        Dim NoOfPRs As Integer = 0
        If Not SubRC Is Nothing Then NoOfPRs = UBound(SubRC) + 1
        If NoOfPRs > 0 Then
            For i As Integer = 0 To NoOfPRs - 1
                If SubRC(i).RV Then
                    res += Val(SubRC(i).itm.SubItems(2).Text)
                End If
            Next
        End If
        GetSelectedPayrollsRC = res
    End Function
    Private Function GetSelectedPayrollsF() As String()
        GetSelectedPayrollsF = Nothing
        Dim res() As String = Nothing
        Dim NoOfPRs As Integer = Me.lvFiltered.CheckedItems.Count
        If NoOfPRs > 0 Then
            ReDim res(NoOfPRs - 1)
            For i As Integer = 0 To NoOfPRs - 1
                res(i) = Me.lvFiltered.CheckedItems(i).SubItems(3).Text
            Next
        End If
        GetSelectedPayrollsF = res
    End Function
    Private Function GetSelectedPayrollsX() As String()
        GetSelectedPayrollsX = Nothing
        Dim res() As String = Nothing
        Dim NoOfPRs As Integer = Me.lvFiltered.CheckedItems.Count
        If NoOfPRs > 0 Then
            ReDim res(NoOfPRs - 1)
            For i As Integer = 0 To NoOfPRs - 1
                res(i) = Me.lvFiltered.CheckedItems(i).SubItems(4).Text
            Next
        End If
        GetSelectedPayrollsX = res
    End Function
    ''' <summary>
    ''' For each payroll ID, writes the generation results into the same columns of both the lvAll
    ''' row and the lvFiltered row, found by key. The Tags on columns 10 and 11 keep the record
    ''' count and stats objects for GetSelectedPayrollsData. All arrays must be indexed like P.
    ''' </summary>
    Private Sub SetFilesToPayroll(ByVal P() As String, ByVal F() As String, ByVal X() As String, ByVal GenIRMark() As String, ByVal GenClass() As String, ByVal GenMinDt() As String, ByVal GenMaxDt() As String, ByVal GenOffRef() As String, ByVal GenOffNo() As String, ByVal fStats() As VELROLIXSubmitter.SubmitterStats, ByVal RecCount() As Long)
        For i As Integer = 0 To UBound(P)
            Dim itmA As ListViewItem = Me.lvAll.Items(P(i))
            Dim itmF As ListViewItem = Me.lvFiltered.Items(P(i))
            itmA.SubItems(3).Text = F(i)
            itmF.SubItems(3).Text = F(i)
            itmA.SubItems(4).Text = X(i)
            itmF.SubItems(4).Text = X(i)

            itmA.SubItems(6).Text = GenIRMark(i)
            itmF.SubItems(6).Text = GenIRMark(i)

            itmA.SubItems(7).Text = GenClass(i)
            itmF.SubItems(7).Text = GenClass(i)

            itmA.SubItems(8).Text = GenMinDt(i)
            itmF.SubItems(8).Text = GenMinDt(i)

            itmA.SubItems(9).Text = GenMaxDt(i)
            itmF.SubItems(9).Text = GenMaxDt(i)

            itmA.SubItems(10).Text = GenOffRef(i)
            itmF.SubItems(10).Text = GenOffRef(i)

            itmA.SubItems(11).Text = GenOffNo(i)
            itmF.SubItems(11).Text = GenOffNo(i)

            itmA.SubItems(11).Tag = fStats(i)
            itmF.SubItems(11).Tag = fStats(i)

            itmA.SubItems(10).Tag = RecCount(i)
            itmF.SubItems(10).Tag = RecCount(i)
            ' A cancel throws here and ExtGFile's error handler catches it. Rows already written
            ' keep their new values.
            If CancelProcess.IsCancelled Then Throw New System.Exception("Cancelled")
        Next
    End Sub
    ''' <summary>
    ''' Stores each payroll's receipt file in column 5 of both lists, then rebuilds RecFile from
    ''' every row. F must have at least as many entries as P.
    ''' </summary>
    Private Sub SetRFilesToPayroll(ByVal P() As String, ByVal F() As String)
        For i As Integer = 0 To UBound(P)
            Dim itmA As ListViewItem = Me.lvAll.Items(P(i))
            Dim itmF As ListViewItem = Me.lvFiltered.Items(P(i))
            itmA.SubItems(5).Text = F(i)
            itmF.SubItems(5).Text = F(i)
        Next
        SetRecFile()
    End Sub
    ''' <summary>
    ''' RecFile lists the non-empty receipts in lvAll row order and stays Nothing when there are
    ''' none.
    ''' </summary>
    Private Sub SetRecFile()
        RecFile = Nothing
        Dim i As Integer = 0
        For j As Integer = 0 To Me.lvAll.Items.Count - 1
            If Me.lvAll.Items(j).SubItems(5).Text <> "" Then
                ReDim Preserve RecFile(i)
                RecFile(i) = Me.lvAll.Items(j).SubItems(5).Text
                i += 1
            End If
        Next
    End Sub
    Private Function HasAllRecFile() As Boolean
        Dim res As Boolean = True
        For i As Integer = 0 To Me.lvAll.Items.Count - 1
            If Me.lvAll.Items(i).SubItems(5).Text = "" Then res = False : Exit For
        Next
        HasAllRecFile = res
    End Function
    ''' <summary>
    ''' Despite its name, this returns True when every checked row has a generated file and no row's
    ''' receipt file exists on disk. An empty receipt cell, or a receipt path that is gone, does not
    ''' block submission. A cancel returns False.
    ''' </summary>
    Private ReadOnly Property IsGeneratedAndSubmitted()
        Get
            Dim res As Boolean = True
            For pos As Integer = 0 To Me.lvFiltered.CheckedItems.Count - 1
                If CancelProcess.IsCancelled Then res = False : Exit For
                If Me.lvFiltered.CheckedItems(pos).SubItems(3).Text = "" Then MsgBox("The FPS has not been generated for PAYE Ref " & Me.lvFiltered.CheckedItems(pos).Text, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "   Submit FPS") : res = False : Exit For
                If Me.lvFiltered.CheckedItems(pos).SubItems(5).Text <> "" Then If My.Computer.FileSystem.FileExists(Me.lvFiltered.CheckedItems(pos).SubItems(5).Text) Then MsgBox("The FPS for " & Me.lvFiltered.CheckedItems(pos).Text & " has already been submitted.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "   Submit FPS") : res = False : Exit For
                If CancelProcess.IsCancelled Then res = False : Exit For
            Next
            IsGeneratedAndSubmitted = res
        End Get
    End Property
    Private Sub SetSubmitted(ByVal CorrID As String, ByVal ID As String, ByVal PAYERef As String)
        ' Submitter callbacks that are forwarded to the importer only when SetSub is on.
        If Me.SetSub Then ExtImporter.SetSubmitted(ID)
    End Sub
    Private Sub ClearSubmitted(ByVal CorrID As String, ByVal ID As String, ByVal PAYERef As String)
        If Me.SetSub Then ExtImporter.ClearSubmitted(ID)
    End Sub
    Private Sub Pump(ByVal i As Long)
        ' Yields to the message loop every fiftieth iteration (50, 100 and so on, never at 0), so
        ' long loops keep the UI responsive without pumping on every row.
        If i > 0 And (i Mod 50) = 0 Then Application.DoEvents()
    End Sub

    Private Sub ShowHideProgress(ByVal fg As Boolean)
        If fg Then
            Me.Label1.Visible = True
            Me.ProgressBar1.Visible = True
            ' Shrinks or grows the form to 41 pixels below the progress bar or the cancel button,
            ' so the progress area is hidden by sizing as well as by visibility.
            Me.Height = Me.ProgressBar1.Top + Me.ProgressBar1.Height + 41
        Else
            Me.Label1.Visible = False
            Me.ProgressBar1.Visible = False
            Me.Height = Me.CancelBtn.Top + Me.CancelBtn.Height + 41
        End If
        Application.DoEvents()
    End Sub
    Private Sub InitPB(ByVal msg As String, ByVal Max As Long)
        ' With nothing checked the progress area stays hidden and the label and counter keep their
        ' old values.
        If Me.lvFiltered.CheckedItems.Count = 0 Then ShowHideProgress(False) : Exit Sub

        ' The label's Tag holds the message template, and the bar's Tag holds the counter that
        ' replaces <CNTR>.
        Me.Label1.Tag = msg
        Me.ProgressBar1.Minimum = 0
        Me.ProgressBar1.Value = 0

        Me.ProgressBar1.Tag = 0

        Me.ProgressBar1.Maximum = Max
        SetMsg()
        ShowHideProgress(True)
    End Sub
    Private Sub SetMsg()
        ' With the template "Generating <CNTR> of 3 files" and counter 2, the label reads
        ' "Generating 2 of 3 files".
        Me.Label1.Text = Replace(CStr(Me.Label1.Tag), "<CNTR>", CStr(Me.ProgressBar1.Tag))
    End Sub
    Private Sub IncPB(Optional ByVal IncTag As Boolean = True)
        ' The counter in the text can keep rising after the bar reaches Maximum. The bar's value
        ' is capped there.
        If IncTag Then Me.ProgressBar1.Tag += 1
        If Me.ProgressBar1.Value < Me.ProgressBar1.Maximum Then
            Me.ProgressBar1.Value += 1
            Application.DoEvents()
        End If
        SetMsg()
    End Sub
    ''' <summary>
    ''' Swaps the message template and restarts its counter at 0 without resetting the bar position.
    ''' </summary>
    Private Sub ClearMsg(ByVal msg As String)
        Me.Label1.Tag = msg
        Me.ProgressBar1.Tag = 0
        SetMsg()
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Export.exportToExcel(Me.lvFiltered)
    End Sub

    ''' <summary>
    ''' False locks both final-submission options, which also disables the date box through
    ''' EnabOpts. True unlocks them and clears the options, the date and every check in lvFiltered,
    ''' and each uncheck is mirrored to lvAll.
    ''' </summary>
    Private Sub EnabCeasedOpts(ByVal fg As Boolean)
        Me.chkFFY.Enabled = fg
        Me.chkSC.Enabled = fg
        If fg Then
            Me.chkFFY.Checked = False : Me.chkSC.Checked = False : Me.ceasedDate.Text = ""
            For i As Integer = 0 To Me.lvFiltered.Items.Count - 1 : Me.lvFiltered.Items(i).Checked = False : Next
        End If
        EnabOpts()
    End Sub

    ''' <summary>
    ''' Distinct numeric payroll IDs of the checked rows. Tags that do not parse as Long are
    ''' skipped.
    ''' </summary>
    Private Function PRIDSforCheck() As Long()
        Dim res As New List(Of Long)
        For Each itm As ListViewItem In Me.lvFiltered.CheckedItems
            Dim prid As Long = 0
            If Long.TryParse(itm.Tag, prid) AndAlso Not res.Contains(prid) Then res.Add(prid)
        Next
        PRIDSforCheck = res.ToArray
    End Function
    ''' <summary>
    ''' Identified by the ending year. The two radio buttons give 2025 and 2026. An optTY entry
    ''' starting "2023" gives 2024. With nothing selected the result is 2026.
    ''' </summary>
    Public Property TaxYear() As Long
        Get
            If Me.opt2425.Checked = True Then
                Return 2025
            ElseIf Me.opt2526.Checked = True Then
                Return 2026
            ElseIf Me.optTY.SelectedIndex > -1 Then
                Return Val(VB.Mid(Me.optTY.SelectedItem, 1, 4)) + 1
            Else
                Return 2026
            End If
        End Get
        Set(ByVal Value As Long)
            ' Any value of 2026 or later selects the 2026 radio button. Earlier years other than
            ' 2025 select the matching optTY entry, or its last entry when no match is found. An
            ' empty optTY ends with SelectedIndex -1.
            If Value >= 2026 Then
                Me.optTY.SelectedIndex = -1
                Me.optHTY.Checked = False
                Me.opt2425.Checked = False
                Me.opt2526.Checked = True
            ElseIf Value = 2025 Then
                Me.optTY.SelectedIndex = -1
                Me.optHTY.Checked = False
                Me.opt2425.Checked = True
                Me.opt2526.Checked = False
            Else
                Dim DefSel As Integer = Me.optTY.Items.Count - 1
                For i As Integer = 0 To Me.optTY.Items.Count - 1
                    Dim YrVal As Long = Val(VB.Mid(Me.optTY.Items(i), 1, 4)) + 1
                    If Value = YrVal Then
                        DefSel = i
                        Exit For
                    End If
                Next
                Me.optHTY.Checked = True
                Me.optTY.SelectedIndex = DefSel
                Me.opt2425.Checked = False
                Me.opt2526.Checked = False
            End If
        End Set
    End Property
End Class
