' Drives a form that builds and submits a payroll's NVR files. The user picks a payroll and a
' return date, and ExtGFile2013 validates them, regenerates the files through ExtImporter and
' caches its per-file results in the form's fields. SubmitXML then passes those cached arrays to a
' cSubmit instance. Generation must therefore run before viewing or submitting, and changing the
' payroll selection disables both actions again. Generated files are deleted from NVRFolder
' whenever the form closes.
Option Strict Off
Option Explicit On
Imports VELROLIXBase
Imports AlveNia
Imports VELROLIXSubmitter
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports VB = Microsoft.VisualBasic
Partial Public Class NVR
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' File names relative to NVRFolder; the viewer and the deleter both resolve them against that
    ''' folder.
    ''' </summary>
    Private XMLFile() As String
    ''' <summary>
    ''' Passed only to GenerateFile and then, unchanged, to the submitter as the content to send.
    ''' </summary>
    Private XMLConts() As String
    ''' <summary>
    ''' Copied from ExtImporter after each generation that returns files, and passed unchanged to
    ''' cSubmit in SubmitXML.
    ''' </summary>
    Private GenIRMark() As String, GenClass() As String, GenMinDt() As String, GenMaxDt() As String, GenOffRef() As String, GenOffNo() As String
    Public Stats() As VELROLIXSubmitter.SubmitterStats
    Private RecCount() As Long
    ''' <summary>
    ''' SenderID is the selected payroll's item data as text, and RC is the importer's record count
    ''' used in the submission summary.
    ''' </summary>
    Private SenderID As String, RC As Integer
    Public ExtImporter As cNVRImport
    ''' <summary>
    ''' Results for the caller; they are set only when at least one file's submission reports
    ''' success.
    ''' </summary>
    Public RecFile() As String = Nothing, Submitted As Boolean = False
    Public ValidateFolder As ValidateFolder, DataCon As DataConnection, ValidSenderDetails As ValidSenderDetails, MoveNVR As MoveNVR
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics, MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt, NextFileName As NextFileName
    Public LoadPRData As LoadPRData
    Public ReqPwd As Boolean, ReqSndrID As Boolean

    ''' <summary>
    ''' These properties forward to Properties, so the form keeps no copy of the values and any
    ''' change affects every other reader of Properties.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            Return Properties.AppDataPath

        End Get
        Set(ByVal value As String)
            Properties.AppDataPath = value

        End Set
    End Property

    Public Property APP_REF() As String
        Get
            Return Properties.APP_REF

        End Get
        Set(ByVal value As String)
            Properties.APP_REF = value

        End Set
    End Property
    Public Property IsVista() As Boolean
        Get
            Return Properties.IsVista

        End Get
        Set(ByVal value As Boolean)
            Properties.IsVista = value

        End Set
    End Property

    Public Property SubTyp() As String
        Get
            Return Properties.SubTyp

        End Get
        Set(ByVal value As String)
            Properties.SubTyp = value

        End Set
    End Property
    Public Property NVRFolder() As String
        Get
            Return Properties.NVRFolder
        End Get
        Set(ByVal value As String)
            Properties.NVRFolder = value
        End Set
    End Property
    Public Property PRODNM() As String
        Get
            Return Properties.PRODNM
        End Get
        Set(ByVal value As String)
            Properties.PRODNM = value
        End Set
    End Property
    Public Property PRODVER() As String
        Get
            Return Properties.PRODVER
        End Get
        Set(ByVal value As String)
            Properties.PRODVER = value
        End Set
    End Property
    Public Property SetYearFlag() As Boolean
        Get
            Return Properties.SetYearFlag
        End Get
        Set(ByVal value As Boolean)
            Properties.SetYearFlag = value
        End Set
    End Property

    Public Property CurrentTaxYearStartDate() As Date
        Get
            Return Properties.CurrentTaxYearStartDate
        End Get
        Set(ByVal value As Date)
            Properties.CurrentTaxYearStartDate = value
        End Set
    End Property

    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Deletes the generated files on every close, including the close that SubFileBtn_Click
    ''' performs after submitting.
    ''' </summary>
    Private Sub NVR_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        DeleteSubmissions.DeleteFile(NVRFolder, XMLFile)
    End Sub
    ''' <summary>
    ''' Preselects the payroll whose key matches the importer's loaded reference. For example, a key
    ''' mapped to "45" gives Val 45 and selects the list entry with ID 45. An empty reference, or
    ''' one missing from the dictionary, leaves the selection untouched.
    ''' </summary>
    Private Sub NVR_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        retDate.Text = VB.Format(Today, "dd/MM/yyyy")
        Call PopLV()
        If Not ExtImporter Is Nothing Then
            Dim CmbOnVal As String = ExtImporter.Loaded_XML_EmpRefTaxOff
            If CmbOnVal = "" Then Return
            Dim prDic As Dictionary(Of String, String) = DataCon.PopulatePRList(Nothing)
            If prDic.ContainsKey(CmbOnVal) Then
                Dim prID As String = prDic.Item(CmbOnVal)
                Misc.SetComboOnID(lstPayroll, CLng(Val(prID)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' All validation runs before the old files are deleted, so a rejected date or payroll keeps
    ''' the previous output and its buttons.
    ''' </summary>
    Private Sub ExtGFile2013()
        On Error GoTo L0

        If Not ValidateFolder.Invoke("NVR", Me.Text) Then Exit Sub

        If Not IsDate(retDate.Text) Then
            MsgBox("Please enter a return date", MsgBoxStyle.Exclamation, "   Invalid Value")
            retDate.Focus()
            Exit Sub
        End If

        If lstPayroll.SelectedIndex < 0 Then
            MsgBox("Please select a payroll", MsgBoxStyle.Exclamation, "   Missing Value")
            lstPayroll.Focus()
            Exit Sub
        End If

        If Not ValidSenderDetails.Invoke(GetItemData(lstPayroll, lstPayroll.SelectedIndex)) Then Exit Sub
        If Not PayrollValidation.ValidatePayroll(DataCon, GetItemData(lstPayroll, lstPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") Then Exit Sub
        ExtImporter.PB = Prog
        ExtImporter.SetRTY(retDate.Text)
        ' Old output is removed and both arrays cleared before generating. A generation that
        ' returns Nothing therefore leaves no files, and XMLFile no longer matches the saved
        ' reference in GFileBtn_Click, so Submit stays disabled.
        Call DeleteSubmissions.DeleteFile(NVRFolder, XMLFile)
        XMLFile = Nothing
        RecFile = Nothing
        ExtImporter.SenderID = CStr(GetItemData(lstPayroll, lstPayroll.SelectedIndex))
        Dim File As String() = ExtImporter.GenerateFile(GetItemData(lstPayroll, lstPayroll.SelectedIndex), XMLConts)

        ' RC is read even when no file is produced.
        RC = CInt(ExtImporter.RC)

        If File Is Nothing Then Exit Sub
        GenIRMark = ExtImporter.GenIRMark
        GenClass = ExtImporter.GenClass
        GenMinDt = ExtImporter.GenMinDt
        GenMaxDt = ExtImporter.GenMaxDt
        GenOffRef = ExtImporter.GenOffRef
        GenOffNo = ExtImporter.GenOffNo
        Stats = ExtImporter.Stats
        RecCount = ExtImporter.RecCount
        SenderID = CStr(GetItemData(lstPayroll, lstPayroll.SelectedIndex))

        XMLFile = File
        ViewFileBtn.Enabled = True

        ' An oversized output stays viewable but Submit is not enabled. When UBound is 0 there is
        ' exactly one file, so the singular message is shown.
        If Misc.IsFileToLarge(Properties.EYUFolder, File) Then
            If UBound(File) = 0 Then
                MsgBox("The file to be submitted is too large.  The file can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.Exclamation, "   Submission to Goverment Gateway")
            Else
                MsgBox("One or more of the files to be submitted is too large.  The files can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.Exclamation, "   Submission to Goverment Gateway")
            End If
            Exit Sub
        End If
        SubFileBtn.Enabled = True
        MsgBox("The NVR File was successfully generated and is now ready to view or submit.", MsgBoxStyle.Information, "Generate File")

        Exit Sub
' After an error the importer reference is cleared, and GFileBtn_Click skips generation from then
' on.
L0:
        ExtImporter = Nothing
        DispErr()
    End Sub
    Private Sub GFileBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GFileBtn.Click
        Dim Saved_Cursor As System.Windows.Forms.Cursor = Me.Cursor
        GFileBtn.Enabled = False
        ' Button states are saved so a generation that stops before touching the files restores
        ' them. A successful run enables the buttons itself, and those states are kept.
        Dim Sav1 As Boolean = ViewFileBtn.Enabled
        Dim Sav2 As Boolean = SubFileBtn.Enabled
        Dim SavFile As String() = XMLFile
        ViewFileBtn.Enabled = False
        SubFileBtn.Enabled = False
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        If Not ExtImporter Is Nothing Then ExtGFile2013()

        Me.Cursor = Saved_Cursor
        GFileBtn.Enabled = True
        If Not ViewFileBtn.Enabled Then ViewFileBtn.Enabled = Sav1
        If Not SubFileBtn.Enabled AndAlso XMLFile Is SavFile Then SubFileBtn.Enabled = Sav2
    End Sub

    ''' <summary>
    ''' Full paths are built by plain concatenation, so NVRFolder must already end with its
    ''' separator. For example, "C:\Out\" plus "a.xml" gives "C:\Out\a.xml".
    ''' </summary>
    Private Sub ViewFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewFileBtn.Click
        Dim myStr() As String = Nothing
        If XMLFile Is Nothing Then Exit Sub
        ReDim myStr(UBound(XMLFile))
        For j As Integer = 0 To UBound(XMLFile)
            myStr(j) = NVRFolder & XMLFile(j)
        Next
        VELROLIXXmlViewer.HSDXMLViewer.ShowXML(myStr, False)
    End Sub
    ''' <summary>
    ''' Submits only when PerformTest returns True, then closes the form whatever the submission
    ''' result was, and that close deletes the files.
    ''' </summary>
    Private Sub SubFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SubFileBtn.Click
        If XMLFile Is Nothing Then Exit Sub
        If Properties.PerformTest(AppDataPath, GenOffNo, GenOffRef, RecCount) Then
            SubmitXML(XMLConts, XMLFile, RC)
            Close()
        End If

    End Sub
    ''' <summary>
    ''' Each parameter shadows the form field of the same name, and the local RecFile shadows
    ''' Me.RecFile. The receipt list is copied to the field only on success. One true entry is
    ''' enough to mark the run submitted: results {False, True} set Submitted to True.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer)

        Dim cSub As VELROLIXSubmitter.cSubmit = New VELROLIXSubmitter.cSubmit()
        Dim strOut As String
        Dim RecFile() As String = Nothing
        strOut = "Report Type: NINO Verification Request" & vbCrLf & "No Records: " & CStr(RC)
        cSub.ComsFldr = Properties.XMLComsFldr("NVR")
        cSub.AppPath = AppDataPath
        cSub.RegPath = APP_REF
        cSub.DOCDESC = "NVR"
        cSub.SubTyp = SubTyp
        cSub.IsVista = IsVista
        cSub.Sender = SenderID
        ' Sizes the correlation IDs to one slot per file name.
        ReDim cSub.CorrID(UBound(FN))

        cSub.GenClass = GenClass
        cSub.GenIRMark = GenIRMark
        cSub.GenMaxDt = GenMaxDt
        cSub.GenMinDt = GenMinDt
        cSub.GenOffNo = GenOffNo
        cSub.GenOffRef = GenOffRef
        cSub.Stats = Stats
        Dim RC1() As Boolean = cSub.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, Properties.SubServer, xml, NVRFolder, FN, strOut, "NVR", RecFile, False)
        If Array.Exists(RC1, AddressOf Misc.IsTrue) Then
            Submitted = True
            Me.RecFile = RecFile
        End If


    End Sub

    ''' <summary>
    ''' Misc.fNbrD returns the key code to keep, or 0 to reject it. On 0 the keystroke is marked
    ''' handled so no character is entered.
    ''' </summary>
    Private Sub retDate_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles retDate.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        KeyAscii = Misc.fNbrD(KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Rewrites any parseable text as dd/MM/yyyy, so a one-digit day gains a leading zero.
    ''' Unparseable text is cleared, so the IsDate check in ExtGFile2013 reports it as missing.
    ''' </summary>
    Private Sub retDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles retDate.Validated
        If retDate.Text <> "" Then
            If IsDate(retDate.Text) Then
                retDate.Text = VB.Format(CDate(retDate.Text), "dd/MM/yyyy")
            Else
                retDate.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on the ceased-schemes checkbox and refills the payroll list.
    ''' </summary>
    Private Sub chkIncCeased_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncCeased.CheckedChanged
        Call PopLV()
    End Sub
    ''' <summary>
    ''' A checked box passes False as the fourth argument to the list fill.
    ''' </summary>
    Private Sub PopLV()
        Dim IncCurrent As Boolean = True
        If chkIncCeased.Checked Then IncCurrent = False
        DataCon.PopulatePRLst(lstPayroll, "", "", IncCurrent, True)
    End Sub
    ''' <summary>
    ''' On OK the checkbox is synced and the list is refilled explicitly, because assigning an
    ''' unchanged Checked value raises no CheckedChanged event. The chosen ID is then selected.
    ''' </summary>
    Private Sub FindBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindBtn.Click
        Dim find As New SelectPayroll
        find.InitForm(chkIncCeased.Checked, DataCon)
        find.ShowDialog()
        If find.IsOK Then
            chkIncCeased.Checked = find.IncCeased
            Call PopLV()
            Misc.SetLstOnID(lstPayroll, find.prID)
        End If

    End Sub

    ''' <summary>
    ''' Any selection change, including the one Load makes, disables View and Submit. This prevents
    ''' files generated for one payroll from being acted on after another is chosen.
    ''' </summary>
    Private Sub lstPayroll_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstPayroll.SelectedIndexChanged
        SubFileBtn.Enabled = False
        ViewFileBtn.Enabled = False
    End Sub

End Class
