' Lets the user pick a payroll and check employees, generates NINO Verification Request XML files
' through cNVRImport, and then lets them be viewed or submitted. Control runs from GFileBtn_Click
' into ExtGFile2013, which validates the inputs, copies the form's settings into the importer with
' SetImporter, and stores the returned file names and per-file metadata in the Gen* fields.
' SubFileBtn_Click later hands those same fields to SubmitXML. The files named in XMLFile are
' passed to DeleteFile both before a new generation and when the form closes. The public
' collaborator fields such as DataCon and ValidateFolder are used without null checks, so they
' must be set before the form loads.
Imports VELROLIXSubmitter.Misc
Imports VELROLIXXmlViewer.HSDXMLViewer
Imports VELROLIXBase.Errhandling
Imports AlveNia
Imports VELROLIXDataClasses
Imports Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class NVREmp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' File names relative to NVRFolder, or Nothing until a generation returns files; viewing
    ''' prefixes NVRFolder to each name.
    ''' </summary>
    Private XMLFile As String()
    ''' <summary>
    ''' Never assigned directly here; it is passed to GenerateFile and later passed as the xml
    ''' argument of the submit call.
    ''' </summary>
    Private XMLConts As String()
    ''' <summary>
    ''' The Gen* arrays, Stats and RecCount are copied from the importer after a successful
    ''' generation and passed unchanged to the test and submit steps.
    ''' </summary>
    Private GenIRMark As String()
    Private GenClass As String()
    Private GenMinDt As String()
    Private GenMaxDt As String()
    Private GenOffRef As String()
    Private GenOffNo As String()
    Public Stats As SubmitterStats()
    Private RecCount As Long()
    ''' <summary>
    ''' Holds the payroll ID, converted implicitly from Long when it is assigned after generation.
    ''' </summary>
    Private SenderID As String
    ''' <summary>
    ''' Record count reported by the importer, shown as "No Records" in the submission text.
    ''' </summary>
    Private RC As Integer
    ''' <summary>
    ''' RecFile and Submitted are results that a caller can read after the form closes; only
    ''' SubmitXML sets them.
    ''' </summary>
    Public RecFile As String() = Nothing
    Public Submitted As Boolean = False
    Public ValidateFolder As ValidateFolder
    Public DataCon As DataConnection
    Public ValidSenderDetails As ValidSenderDetails
    Public MoveNVR As MoveNVR
    Public SubmitStatistics As SubmitStatistics
    Public MoveReceipt As MoveReceipt
    Public NextFileName As NextFileName
    Public LoadPRData As LoadPRData
    Public ReqPwd As Boolean
    Public ReqSndrID As Boolean
    ''' <summary>
    ''' Applied on load; a value of 0 or less leaves the combo unchanged because the
    ''' SelectedPayrollID setter ignores it.
    ''' </summary>
    Public AutoSelPRID As Long
#Region "Default Options (INI File)"
    ''' <summary>
    ''' These properties read and write straight through to Properties, so the values that
    ''' SetImporter copies are the shared ones.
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
    Public Property NVRFolder As String
        Get
            Return Properties.NVRFolder
        End Get
        Set(value As String)
            Properties.NVRFolder = value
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
#End Region
    ''' <summary>
    ''' Returns the item data of the selected payroll, or 0 when nothing is selected. Setting a
    ''' value of 0 or less does nothing.
    ''' </summary>
    Private Property SelectedPayrollID As Long
        Get
            Dim xx As Long = 0

            If Me.cboPayroll.SelectedIndex >= 0 Then
                xx = GetItemData(Me.cboPayroll, Me.cboPayroll.SelectedIndex)
            End If

            Return xx
        End Get
        Set(value As Long)
            If value > 0 Then
                SetLstOnID(Me.cboPayroll, value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' IDs of the checked employees in checked order. With none checked, ReDim to -1 yields an
    ''' empty array rather than Nothing.
    ''' </summary>
    Private ReadOnly Property SelectedEmpID As Long()
        Get
            Dim xx As Long() = Nothing
            Dim li As LstItem
            ReDim xx(Me.lstEmployees.CheckedItems.Count - 1)
            For i As Integer = 0 To Me.lstEmployees.CheckedItems.Count - 1
                li = CType(Me.lstEmployees.CheckedItems(i), LstItem)
                xx(i) = li.ID
            Next i
            Return xx
        End Get
    End Property

    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Runs after a submission too, because SubFileBtn_Click closes the form.
    ''' </summary>
    Private Sub NVREmp_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        DeleteFile(NVRFolder, XMLFile)
    End Sub
    Private Sub NVREmp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Default return date in the same format that retDate_Validated enforces.
        Me.retDate.Text = Format(Today, "dd/MM/yyyy")
        Me.DataCon.PopulatePRCB(Me.cboPayroll, True)
        ' Must follow PopulatePRCB so that the setter can find the ID in the filled list.
        Me.SelectedPayrollID = Me.AutoSelPRID
    End Sub
    ''' <summary>
    ''' Rebuilds the employee list from the payroll, the two text box filters and the leavers flag.
    ''' </summary>
    Private Sub ListEmp()
        Dim PayrollID As Long = Me.SelectedPayrollID
        Me.DataCon.PopulatePREmpList(lstEmployees, PayrollID, Me.TextBox1.Text, Me.TextBox2.Text, Me.chkIncLeft.Checked)
    End Sub

    ''' <summary>
    ''' Any runtime error jumps to DispErr, leaving state as it was at the failure point, for
    ''' example with XMLFile already cleared.
    ''' </summary>
    Private Sub ExtGFile2013()
        On Error GoTo L0
        Dim XMLFiles As String()
        Dim Importer As cNVRImport
        Dim PayrollID As Long

        ' The checks run in order, and the first one that fails stops generation before any file
        ' is touched.
        If Not Me.ValidateFolder.Invoke("NVR", Me.Text) Then Exit Sub

        If Not IsDate(Me.retDate.Text) Then
            MsgBox("Please enter a return date", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "   Invalid Value")
            Me.retDate.Focus()
            Exit Sub
        ElseIf Me.cboPayroll.SelectedIndex < 0 Then
            MsgBox("Please select a payroll", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "   Missing Value")
            Me.cboPayroll.Focus()
            Exit Sub
        ElseIf Me.lstEmployees.CheckedItems.Count = 0 Then
            MsgBox("Please select at least 1 employee", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "   Missing Value")
            Exit Sub
        ElseIf Not Me.ValidSenderDetails.Invoke(GetItemData(Me.cboPayroll, Me.cboPayroll.SelectedIndex)) Then
            Exit Sub
        ElseIf Not ValidatePayroll(DataCon, GetItemData(Me.cboPayroll, Me.cboPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") Then
            Exit Sub
        End If

        ' Earlier output is deleted before regenerating, and Me.XMLFile no longer names it.
        DeleteFile(Me.NVRFolder, Me.XMLFile)
        Me.XMLFile = Nothing

        ' The importer receives the collaborators and options before it loads the selected rows.
        Importer = New cNVRImport
        Me.SetImporter(Importer)
        Importer.LoadRows(DataCon, Me.SelectedPayrollID, Me.SelectedEmpID)
        Importer.PB = Me.Prog
        Importer.SetRTY(Me.retDate.Text)
        RecFile = Nothing
        Importer.SenderID = Me.SelectedPayrollID
        PayrollID = Me.SelectedPayrollID
        ' The PayrollID value after the call is reselected in the combo; a value of 0 or less
        ' leaves the selection as it was.
        XMLFiles = Importer.GenerateFile(PayrollID, XMLConts)
        Me.SelectedPayrollID = PayrollID
        ' RC is taken even when no files are produced.
        Me.RC = Importer.RC

        ' With no files, the method returns without a message, so XMLFile stays Nothing and
        ' generation leaves View and Submit disabled.
        If XMLFiles Is Nothing Then Exit Sub

        Me.GenIRMark = Importer.GenIRMark
        Me.GenClass = Importer.GenClass
        Me.GenMinDt = Importer.GenMinDt
        Me.GenMaxDt = Importer.GenMaxDt
        Me.GenOffRef = Importer.GenOffRef
        Me.GenOffNo = Importer.GenOffNo
        Me.SenderID = Me.SelectedPayrollID
        Me.Stats = Importer.Stats
        Me.RecCount = Importer.RecCount
        ' Assigned after all the metadata, so XMLFile names files only once their metadata is in
        ' place.
        Me.XMLFile = XMLFiles
        Me.ViewFileBtn.Enabled = True
        Me.SubFileBtn.Enabled = True
        MsgBox("The NVR File was successfully generated and is now ready to view or submit.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Generate File")
        Exit Sub
L0:
        DispErr()
    End Sub
    ''' <summary>
    ''' Copies collaborators and option values so the importer works with the same folder and
    ''' settings as the form.
    ''' </summary>
    Private Sub SetImporter(ByVal obj As cNVRImport)
        obj.MoveNVR = Me.MoveNVR
        obj.SubmitStatistics = Me.SubmitStatistics
        obj.MoveReceipt = MoveReceipt
        obj.NextFileName = Me.NextFileName
        obj.LoadPRData = Me.LoadPRData
        obj.AppDataPath = Me.AppDataPath
        obj.APP_REF = Me.APP_REF
        obj.IsVista = Me.IsVista
        obj.SubTyp = Me.SubTyp
        obj.NVRFolder = Me.NVRFolder
        obj.PRODNM = Me.PRODNM
        obj.PRODVER = Me.PRODVER
        obj.SetYearFlag = Me.SetYearFlag
        obj.CurrentTaxYearStartDate = Me.CurrentTaxYearStartDate
    End Sub
    Private Sub GFileBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GFileBtn.Click
        Dim Curs As Cursor = Me.Cursor
        Dim SavView As Boolean
        Dim SavSub As Boolean

        ' View and Submit are disabled during generation. Afterwards, any button that generation
        ' did not enable gets its earlier state back, Submit only while Me.XMLFile still names the
        ' same files.
        Me.GFileBtn.Enabled = False
        SavView = Me.ViewFileBtn.Enabled
        SavSub = Me.SubFileBtn.Enabled
        Dim SavFile As String() = Me.XMLFile
        Me.ViewFileBtn.Enabled = False
        Me.SubFileBtn.Enabled = False

        Me.Cursor = Cursors.WaitCursor

        ExtGFile2013()

        Me.GFileBtn.Enabled = True
        Me.Cursor = Curs

        If Me.ViewFileBtn.Enabled = False Then Me.ViewFileBtn.Enabled = SavView
        ' For example, if validation fails before XMLFile is cleared, the references still match
        ' and Submit regains its earlier state; after clearing, it stays disabled.
        If Me.SubFileBtn.Enabled = False AndAlso Me.XMLFile Is SavFile Then Me.SubFileBtn.Enabled = SavSub
    End Sub

    Private Sub ViewFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewFileBtn.Click
        Dim FP As String()

        If Not Me.XMLFile Is Nothing Then
            ' FP has one slot per file. No separator is added, so a name "a.xml" becomes NVRFolder
            ' followed directly by "a.xml".
            ReDim FP(UBound(Me.XMLFile))
            For i As Integer = 0 To UBound(Me.XMLFile)
                FP(i) = Me.NVRFolder & Me.XMLFile(i)
            Next i

            ShowXML(FP, False)
        End If

    End Sub
    Private Sub SubFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SubFileBtn.Click

        If Not Me.XMLFile Is Nothing Then

            ' If PerformTest returns False, the form stays open and nothing is submitted.
            If Properties.PerformTest(Me.AppDataPath, Me.GenOffNo, Me.GenOffRef, Me.RecCount) Then
                SubmitXML(Me.XMLConts, Me.XMLFile, Me.RC)
            Else
                Exit Sub
            End If

        Else
            Exit Sub
        End If

        ' Reached after any submission attempt, whether or not a file succeeded.
        Me.Close()

    End Sub
    ''' <summary>
    ''' Configures a new submitter from the form's fields and the generated metadata, then submits
    ''' every file in FN.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer)
        Dim Submitter As New VELROLIXSubmitter.cSubmit
        Dim RepTyp As String
        Dim RecFiles As String() = Nothing

        ' With RC = 12, the second line reads "No Records: 12".
        RepTyp = "Report Type: NINO Verification Request" & vbNewLine & _
                "No Records: " & RC

        Submitter.ComsFldr = Properties.XMLComsFldr("NVR")
        Submitter.AppPath = Me.AppDataPath
        Submitter.RegPath = Me.APP_REF
        Submitter.DOCDESC = "NVR"
        Submitter.SubTyp = Me.SubTyp
        Submitter.IsVista = Me.IsVista
        Submitter.Sender = Me.SenderID
        ' One correlation slot per file; three files give UBound 2, so three slots.
        ReDim Submitter.CorrID(UBound(FN))
        Submitter.GenClass = Me.GenClass
        Submitter.GenIRMark = Me.GenIRMark
        Submitter.GenMaxDt = Me.GenMaxDt
        Submitter.GenMinDt = Me.GenMinDt
        Submitter.GenOffNo = Me.GenOffNo
        Submitter.GenOffRef = Me.GenOffRef
        Submitter.Stats = Me.Stats
        ' swRes holds one result per file, and RecFiles is filled by the call.
        Dim swRes = Submitter.HMRCSubmitXMLString(Me.SubmitStatistics, Me.MoveReceipt, Properties.SubServer, xml, Me.NVRFolder, FN, RepTyp, "NVR", RecFiles, False)
        ' A single successful file is enough to mark the form Submitted and to hand RecFiles to
        ' RecFile.
        If Array.Exists(swRes, AddressOf IsTrue) Then
            Me.Submitted = True
            Me.RecFile = RecFiles
        End If
    End Sub

    Private Sub retDate_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles retDate.KeyPress
        ' fNbrD filters the key; when it returns 0, Handled discards the keystroke.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = fNbrD(KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Any text IsDate accepts is rewritten as dd/MM/yyyy, invalid text is cleared, and empty text
    ''' is left alone.
    ''' </summary>
    Private Sub retDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles retDate.Validated
        If Not Me.retDate.Text = "" Then
            If IsDate(Me.retDate.Text) Then
                Me.retDate.Text = Format(CDate(Me.retDate.Text), "dd/MM/yyyy")
            Else
                Me.retDate.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles four events, so changing the payroll, either filter or the leavers flag rebuilds the
    ''' employee list.
    ''' </summary>
    Private Sub cboPayroll_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPayroll.SelectedIndexChanged, TextBox1.TextChanged, TextBox2.TextChanged, chkIncLeft.CheckedChanged
        Me.ListEmp()
    End Sub

End Class
