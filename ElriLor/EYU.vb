' Runs an earlier year update for one payroll, choosing between two flows by tax year. In the
' older flow, OK validates the input and hands everything to the external importer in one step. In
' the generate flow, Generate builds the files and keeps their names and per-file metadata in
' fields. View then reads those files, and Submit passes them and their metadata to the submitter.
' Generation must come before View or Submit. Changing the payroll disables both again, and
' closing the form deletes the generated files.
Imports ElriLor.Misc
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Public Partial Class EYU
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Tax year end that picks the flow. The setter changes control visibility immediately, and
    ''' EYU_Load later reads the value for the period label, so it must be set before the form
    ''' loads.
    ''' </summary>
    Private m_UseTaxYearEnd As Integer
    Public Property UseTaxYearEnd() As Integer
        Get
            Return m_UseTaxYearEnd
        End Get
        Set(value As Integer)
            m_UseTaxYearEnd = value
            ' For example, 2013 shows only OK and Cancel, while 2014 or later shows Generate,
            ' View, Submit and Close instead.
            Dim UseGenerateFlow As Boolean = value >= 2014
            OkBtn.Visible = Not UseGenerateFlow
            CancelBtn.Visible = Not UseGenerateFlow
            GFileBtn.Visible = UseGenerateFlow
            ViewFileBtn.Visible = UseGenerateFlow
            SubFileBtn.Visible = UseGenerateFlow
            CloseBtn.Visible = UseGenerateFlow
        End Set
    End Property
    ''' <summary>
    ''' These properties hold no state of their own and read and write the shared Properties object
    ''' directly. EYUFolder is joined to file names by plain concatenation, so it must already end
    ''' with a path separator.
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
    Public Property EYUFolder As String
        Get
            Return Properties.EYUFolder

        End Get
        Set(value As String)
            Properties.EYUFolder = value

        End Set
    End Property
    ''' <summary>
    ''' XMLFile holds the generated file names relative to EYUFolder, and XMLConts holds their
    ''' contents. The Gen arrays are copied from the importer after each successful generation and
    ''' passed unchanged to the submitter.
    ''' </summary>
    Private XMLFile As String()
    Private XMLConts As String()
    Private GenIRMark As String()
    Private GenClass As String()
    Private GenMinDt As String()
    Private GenMaxDt As String()
    Private GenOffRef As String()
    Private GenOffNo As String()
    ''' <summary>
    ''' Statistics and record counts come from the same generation as XMLFile, so they describe the
    ''' files that Submit will send.
    ''' </summary>
    Public Stats As VELROLIXSubmitter.SubmitterStats()
    Private RecCount As Long()
    Private SenderID As String
    ''' <summary>
    ''' A value of -1 means no automatic selection. Any value of 0 or more selects that payroll ID
    ''' on load, and DisablePR can then lock the selection controls.
    ''' </summary>
    Public AutoSelPR As Long = -1
    Public DisablePR As Boolean = False
    Private RC As Integer
    Public ExtImporter As cEYUImport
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
    ''' After a submission, RecFile receives the returned file names and Submitted records whether
    ''' anything was sent.
    ''' </summary>
    Public RecFile As String() = Nothing
    Public Submitted As Boolean = False
    Public ValidateFolder As ValidateFolder
    Public DataCon As AlveNia.DataConnection
    Public ValidSenderDetails As ValidSenderDetails
    Public MoveEYU As MoveEYU
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As NextFileName
    Public LoadPRData As LoadPRData
    ''' <summary>
    ''' When ProcWizard is set and ProcessWizard is assigned, a successful generation swaps the
    ''' Generate button for Data Entry, and ClearWizard runs after a successful submission.
    ''' </summary>
    Public ProcWizard As Boolean = False
    Public ProcessWizard As EYUWizard.ProcWizard = Nothing
    Public ClearWizard As EYUWizard.ClearWizard = Nothing
    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub
    Private Sub EYU_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    End Sub
    ''' <summary>
    ''' Files from the last generation are deleted when the form closes, so they do not outlive it.
    ''' </summary>
    Private Sub EYU_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Call DeleteSubmissions.DeleteFile(EYUFolder, XMLFile)
    End Sub
    Private Sub EYU_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
        ' Converts the year end into a two-year label, for example 2016 gives "15-16". Every year
        ' from 2020 on shows "19-20", and years below 2013 match no case, so the text is left as
        ' it was.
        Select Case UseTaxYearEnd
            Case 2013
                retDate.Text = "12-13"
            Case 2014
                retDate.Text = "13-14"
            Case 2015
                retDate.Text = "14-15"
            Case 2016
                retDate.Text = "15-16"
            Case 2017
                retDate.Text = "16-17"
            Case 2018
                retDate.Text = "17-18"
            Case 2019
                retDate.Text = "18-19"
            Case Is >= 2020
                retDate.Text = "19-20"
        End Select
        ' The list is filled before any selection is made, so that SetComboOnID has items to match
        ' against.
        Call PopLV()
        lstPayroll.Enabled = True
        chkIncCeased.Enabled = True
        FindBtn.Enabled = True
        ' An automatic selection takes precedence, and the early exit skips the importer lookup
        ' below.
        If AutoSelPR >= 0 Then
            Call SetComboOnID(lstPayroll, AutoSelPR)
            lstPayroll.Enabled = Not DisablePR
            chkIncCeased.Enabled = Not DisablePR
            FindBtn.Enabled = Not DisablePR
            Exit Sub
        End If
        ' The importer's loaded employer reference is looked up among the payrolls. The matching
        ' value is turned into an ID with Val, and the combo box is set to that ID.
        If ExtImporter IsNot Nothing Then
            Dim s As String = ExtImporter.Loaded_XML_EmpRefTaxOff
            If s <> "" Then
                Dim Lst As Dictionary(Of String, String) = DataCon.PopulatePRList(Nothing)
                If Lst.ContainsKey(s) Then
                    Dim Obj As String = Lst.Item(s)
                    Call SetComboOnID(lstPayroll, CLng(Val(Obj)))
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Older flow: the wait cursor is shown while validation and submission run, and the saved
    ''' cursor is put back afterwards.
    ''' </summary>
    Private Sub OkBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkBtn.Click
        Dim SaveCursor As System.Windows.Forms.Cursor
        SaveCursor = Cursor
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        If ExtImporter IsNot Nothing Then
            Call ExtGFile()
        End If
        Cursor = SaveCursor
    End Sub
    Public ValidateIRMark As Boolean = True
    ' Used for external E-Filing extensibility.
    Public ReqPwd As Boolean
    Public ReqSndrID As Boolean

    ''' <summary>
    ''' Single-step submission for years before 2014. It validates the period label, the payroll
    ''' selection, the ECON, the sender details and the payroll, then lets the importer submit. Any
    ''' runtime error jumps to the shared error display.
    ''' </summary>
    Private Sub ExtGFile()
        On Error GoTo Local_Error

        Dim s As String = "EYU"
        If ValidateFolder.Invoke(s, Text) Then
            ' The pattern is anchored only at the start, so text such as "12-13x" passes. Because
            ' OrElse short-circuits, CInt only runs on text whose first two characters are digits.
            ' For example, "11-12" is rejected because 11 < 12, while "12-13" passes.
            If Not System.Text.RegularExpressions.Regex.IsMatch(retDate.Text, "^[0-9]{2}-[0-9]{2}") _
                OrElse CInt(Mid(retDate.Text, 1, 2)) < 12 Then
                MsgBox("The earlier year update must not be for a tax year prior to 2012-13",
                       MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Invalid Value")
                retDate.Focus()
                Exit Sub
            End If
            ' A payroll must be selected, because every later step reads its item data as the ID.
            If lstPayroll.SelectedIndex < 0 Then
                MsgBox("Please select a payroll", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Missing Value")
                lstPayroll.Focus()
                Exit Sub
            End If

            '''' Validate ECON ??? 
            If Not ExtImporter.ValidateECON(GetEcon(VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex))) Then
                MsgBox(
                    "The ECON must be supplied if any of the NI letters are D, E, L, N or O. Please enter this on the [Payroll Details] screen.",
                    MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Earlier Year Update")
                Exit Sub
            End If

            ' E-Filing extensibility.
            If ValidSenderDetails.Invoke(VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex)) = False OrElse Not PayrollValidation.ValidatePayroll(DataCon, VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") Then Exit Sub
            ' From here on, every check has passed. The importer receives the progress control and
            ' the period label, and the selected payroll's ID is used as the sender.
            ExtImporter.PB = Prog

            ExtImporter.SetPerEnd(retDate.Text)
            ExtImporter.SenderID = VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex)

            ' A failed submission leaves the form open. Otherwise Submitted becomes true only when
            ' RecFile is not Nothing after the call, and the form then closes.
            If Not ExtImporter.SubmitData(VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex), RecFile) Then
                Exit Sub
            End If
            Submitted = RecFile IsNot Nothing
            Call Me.Close()

            Exit Sub
        End If
        Exit Sub
Local_Error:

        Call VELROLIXBase.Errhandling.DispErr()
    End Sub
    ''' <summary>
    ''' Generation step of the newer flow. It runs the same checks as ExtGFile, then produces the
    ''' files and stores their metadata so that View and Submit can use them.
    ''' </summary>
    Sub ExtSFile()
        Dim File As String() = Nothing
        Dim s As String = "EYU"
        If ValidateFolder.Invoke(s, Text) Then

            If Not System.Text.RegularExpressions.Regex.IsMatch(retDate.Text, "^[0-9]{2}-[0-9]{2}") _
                OrElse CInt(Mid(retDate.Text, 1, 2)) < 12 Then
                MsgBox("The earlier year update must not be for a tax year prior to 2012-13",
                       MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Invalid Value")
                retDate.Focus()
                Exit Sub
            End If
            If lstPayroll.SelectedIndex < 0 Then
                MsgBox("Please select a payroll", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Missing Value")
                lstPayroll.Focus()
                Exit Sub
            End If
            '''' Validate ECON ??? 
            If Not ExtImporter.ValidateECON(GetEcon(VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex))) Then
                MsgBox(ExtImporter.ECONMessaged, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation,
                       "   Earlier Year Update")
                Exit Sub
            End If

            ' E-Filing extensibility.
            If Not ValidSenderDetails.Invoke(VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex)) Then Exit Sub
            If Not PayrollValidation.ValidatePayroll(DataCon, VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") Then Exit Sub

            ExtImporter.PB = Prog
            ' Files from the previous generation are deleted before new ones are made, and
            ' XMLFile no longer names them.
            Call DeleteSubmissions.DeleteFile(EYUFolder, XMLFile)
            XMLFile = Nothing

            ExtImporter.SetPerEnd(retDate.Text)
            ExtImporter.SenderID = VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex)
            ' The record count is read from the importer and passed to GenerateFile. The same
            ' value is used later by SubmitXML for the "No Records" line of the description.
            RC = CInt(ExtImporter.RC)
            File = ExtImporter.GenerateFile(VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex), RC, XMLConts)
            ' Nothing means generation produced no files. XMLFile was already cleared above, so
            ' GFileBtn_Click will not re-enable Submit for the deleted files.
            If File IsNot Nothing Then
                ' These arrays stay aligned with File by index, which is why Submit checks
                ' GenIRMark(0) against XMLFile(0).
                GenIRMark = ExtImporter.GenIRMark
                GenClass = ExtImporter.GenClass
                GenMinDt = ExtImporter.GenMinDt
                GenMaxDt = ExtImporter.GenMaxDt
                GenOffRef = ExtImporter.GenOffRef
                GenOffNo = ExtImporter.GenOffNo
                Stats = ExtImporter.Stats
                RecCount = ExtImporter.RecCount
                SenderID = VB6.GetItemData(lstPayroll, lstPayroll.SelectedIndex)
                XMLFile = File

                ' View is enabled even when a file is too large to submit. Submit is enabled only
                ' past the size check below.
                ViewFileBtn.Enabled = True

                If IsFileToLarge(EYUFolder, File) Then
                    ' UBound 0 means there is exactly one file, which picks the singular wording
                    ' of the message.
                    If UBound(File) = 0 Then
                        MsgBox("The file to be submitted is too large.  The file can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Submission to Goverment Gateway")
                    Else
                        MsgBox("One or more of the files to be submitted is too large.  The files can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Submission to Goverment Gateway")
                    End If
                    Exit Sub
                End If
                ' In wizard mode, Data Entry replaces Generate, so the next step is more data
                ' entry rather than another generation.
                If ProcWizard AndAlso ProcessWizard IsNot Nothing Then
                    GFileBtn.Visible = False
                    DataEntryBtn.Visible = True
                Else
                    GFileBtn.Visible = True
                    DataEntryBtn.Visible = False
                End If
                SubFileBtn.Enabled = True
                MsgBox("The EYU File was successfully generated and is now ready to view or submit.",
                       MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Generate File")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each typed character goes through fNbrD, and the character code it returns replaces the key
    ''' that was pressed.
    ''' </summary>
    Private Sub retDate_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles retDate.KeyPress
        Dim KeyAscii As Short = VB.Asc(e.KeyChar)
        KeyAscii = fNbrD(KeyAscii)
        e.KeyChar = VB.Chr(KeyAscii)
    End Sub
    Private Sub retDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles retDate.Validated
    End Sub
	Private Function GetEcon(i As long) As String
	    Return ""
	End Function
    Private Sub GFileBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GFileBtn.Click
        Dim SaveCursor As System.Windows.Forms.Cursor
        SaveCursor = Cursor
        ' Generate, View and Submit are disabled while generation runs, so that none of them can
        ' act on files that are being replaced.
        GFileBtn.Enabled = False
        Dim Oldvfb As Boolean = ViewFileBtn.Enabled
        Dim Oldsfb As Boolean = SubFileBtn.Enabled
        ' The array reference is kept so that the Is test below can tell whether XMLFile still
        ' points to the same array, not merely to equal contents.
        Dim OldFile As String() = XMLFile
        ViewFileBtn.Enabled = False
        SubFileBtn.Enabled = False
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        If ExtImporter IsNot Nothing Then
            Call ExtSFile()
        End If
        Cursor = SaveCursor
        GFileBtn.Enabled = True
        ' Only states that generation did not set are restored, Submit only while XMLFile still
        ' names the same files. A regeneration that stopped before deleting the files leaves View
        ' and Submit as they were before the click, and a successful one keeps its own settings.
        If ViewFileBtn.Enabled = False Then
            ViewFileBtn.Enabled = Oldvfb
        End If
        If SubFileBtn.Enabled = False AndAlso XMLFile Is OldFile Then
            SubFileBtn.Enabled = Oldsfb
        End If
    End Sub
    ''' <summary>
    ''' Builds full paths by prefixing each name with EYUFolder and opens all of them in a single
    ''' viewer call. With no generated files, it does nothing.
    ''' </summary>
    Private Sub ViewFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewFileBtn.Click
        Dim Paths As String() = Nothing
        If XMLFile Is Nothing Then Exit Sub
        ReDim Paths(UBound(XMLFile))
        For index As Integer = 0 To UBound(XMLFile)
            Paths(index) = EYUFolder & XMLFile(index)
        Next
        VELROLIXXmlViewer.HSDXMLViewer.ShowXML(Paths, False)
    End Sub
    ''' <summary>
    ''' Before sending, the test settings are checked and the IRMark of the first file is validated.
    ''' The form then closes after SubmitXML, whether or not the submission succeeded.
    ''' </summary>
    Private Sub SubFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SubFileBtn.Click

        If XMLFile Is Nothing Then Exit Sub
        If Not Properties.PerformTest(AppDataPath, GenOffNo, GenOffRef, RecCount) Then Exit Sub

        ' Check IRMark.  
        If Not ValidateIRMarks1("EYU", ValidateIRMark, EYUFolder, XMLFile(0), GenIRMark(0)) Then Exit Sub

        Call SubmitXML(XMLConts, XMLFile, RC)
        Call Me.Close()
    End Sub
    ''' <summary>
    ''' Copies the generation metadata onto a new submitter and sends every file in one call. CorrID
    ''' gets one slot per file, because UBound(FN) = 2 for three files and New String(2) {} has
    ''' three elements.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml As String(), ByRef FN As String(), ByRef RC As Integer)
        Dim Submit As VELROLIXSubmitter.cSubmit
        Dim formdesc1 As String
        Dim ReturnFiles As String() = Nothing
        Dim URI As String

        Submit = New VELROLIXSubmitter.cSubmit
        formdesc1 = "Report Type: Earlier Year Update" & vbCrLf & "No Records: " & RC
        Submit.ComsFldr = Properties.XMLComsFldr("EYU")
        Submit.AppPath = AppDataPath
        Submit.RegPath = APP_REF
        Submit.DOCDESC = "EYU"
        Submit.SubTyp = SubTyp
        Submit.IsVista = IsVista
        Submit.Sender = SenderID
        Submit.CorrID = New String(UBound(FN)) {}
        Submit.GenClass = GenClass
        Submit.GenIRMark = GenIRMark
        Submit.GenMaxDt = GenMaxDt
        Submit.GenMinDt = GenMinDt
        Submit.GenOffNo = GenOffNo
        Submit.GenOffRef = GenOffRef
        Submit.Stats = Stats


        URI = Properties.SubServer

        Dim Results() As Boolean = Submit.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, URI, xml, EYUFolder, FN,
                formdesc1, "EYU", ReturnFiles, False)

        ' A single successful file is enough to mark the submission as done and to take the
        ' returned file names, even if other files failed.
        If Array.Exists(Results, AddressOf IsTrue) Then
            If ProcWizard AndAlso ClearWizard IsNot Nothing Then Call ClearWizard()
            Submitted = True
            RecFile = ReturnFiles
        End If
    End Sub
    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Call Me.Close()
    End Sub
    Private Sub DataEntryBtn_Click(sender As Object, e As EventArgs) Handles DataEntryBtn.Click
        If Not ProcWizard OrElse ProcessWizard Is Nothing Then Exit Sub
        If ProcessWizard() Then
            ViewFileBtn.Enabled = False
            GFileBtn.Visible = True
            DataEntryBtn.Visible = False
            SubFileBtn.Enabled = False
        End If
    End Sub
    Private Sub chkIncCeased_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncCeased.CheckedChanged
        Call PopLV()
    End Sub
    ''' <summary>
    ''' The checkbox is inverted into an exclusion flag, so unchecked hides ceased payrolls.
    ''' </summary>
    Private Sub PopLV()
        Dim ExclCeased As Boolean = True
        If chkIncCeased.Checked Then ExclCeased = False
        Call DataCon.PopulatePRLst(lstPayroll, "", "", ExclCeased, True)
    End Sub
    ''' <summary>
    ''' Opens the search dialog. On OK, the checkbox is synced and the list is rebuilt before the
    ''' chosen ID is selected.
    ''' </summary>
    Private Sub FindBtn_Click(sender As Object, e As EventArgs) Handles FindBtn.Click
        Dim SelPayroll As SelectPayroll

        SelPayroll = New SelectPayroll
        Call SelPayroll.InitForm(chkIncCeased.Checked, DataCon)
        SelPayroll.ShowDialog()
        If SelPayroll.IsOK Then
            chkIncCeased.Checked = SelPayroll.IncCeased
            ' Setting Checked only raises CheckedChanged when the value actually changes, so this
            ' call makes sure the list is rebuilt even when it stays the same.
            Call PopLV()
            Call SetLstOnID(lstPayroll, SelPayroll.prID)
        End If
    End Sub

    ''' <summary>
    ''' Files generated for the previous payroll can no longer be viewed or submitted, and the
    ''' importer's ECON state is reset for the new selection.
    ''' </summary>
    Private Sub lstPayroll_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstPayroll.SelectedIndexChanged
        ' Clear Import Cache following a change of Payroll
        SubFileBtn.Enabled = False
        ViewFileBtn.Enabled = False
        If ExtImporter IsNot Nothing
            ExtImporter.ClearECON()
        End If
    End Sub
End Class
