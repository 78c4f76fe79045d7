' Lets the user pick a payroll, generate Expenses and Benefits XML files for it through the
' external importer, view them and submit them. On load the payroll list is filled and may be
' preselected, either from AutosetPR or from the employer reference the importer has loaded.
' Generating deletes any earlier files, calls ExtImporter.GenerateFile and copies the importer's
' per-file arrays into form fields. Submitting reads those same fields and sends either every file
' or only the ones whose marks validate. Changing the payroll turns off view and submit, and
' closing the form deletes the generated files.
Imports Microsoft.VisualBasic.Compatibility.VB6

Public Class EXB

    ''' <summary>
    ''' Each of these properties reads and writes the matching member of Properties directly, so
    ''' this form keeps no value of its own.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            Return Properties.AppDataPath
        End Get
        Set(ByVal Value As String)
            Properties.AppDataPath = Value
        End Set
    End Property

    Public Property APP_REF() As String
        Get
            Return Properties.APP_REF
        End Get
        Set(ByVal Value As String)
            Properties.APP_REF = Value
        End Set
    End Property

    Public Property IsVista() As Boolean
        Get
            Return Properties.IsVista
        End Get
        Set(ByVal Value As Boolean)
            Properties.IsVista = Value
        End Set
    End Property

    Public Property SubTyp() As String
        Get
            Return Properties.SubTyp
        End Get
        Set(ByVal Value As String)
            Properties.SubTyp = Value
        End Set
    End Property

    ''' <summary>
    ''' The public name EXBFldr maps onto Properties.EXBFolder. ViewFileBtn_Click treats it as the
    ''' folder that holds the generated files.
    ''' </summary>
    Public Property EXBFldr() As String
        Get
            Return Properties.EXBFolder
        End Get
        Set(ByVal Value As String)
            Properties.EXBFolder = Value
        End Set
    End Property

    Public Property PRODNM() As String
        Get
            Return Properties.PRODNM
        End Get
        Set(ByVal Value As String)
            Properties.PRODNM = Value
        End Set
    End Property

    Public Property PRODVER() As String
        Get
            Return Properties.PRODVER
        End Get
        Set(ByVal Value As String)
            Properties.PRODVER = Value
        End Set
    End Property

    Public Property SetYearFlag() As Boolean
        Get
            Return Properties.SetYearFlag
        End Get
        Set(ByVal Value As Boolean)
            Properties.SetYearFlag = Value
        End Set
    End Property

    Public Property CurrentTaxYearStartDate() As Date
        Get
            Return Properties.CurrentTaxYearStartDate
        End Get
        Set(ByVal Value As Date)
            Properties.CurrentTaxYearStartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' XMLFile holds the generated file names relative to EXBFldr. XMLConts is handed to
    ''' GenerateFile and later sent as the XML text, with the same index order as XMLFile.
    ''' </summary>
    Dim XMLFile(), XMLConts() As String
    ''' <summary>
    ''' SubRC gets one slot per generated file. For a partial submission the slots of the chosen
    ''' files are summed into the record count.
    ''' </summary>
    Dim SubRC() As Integer
    Dim SenderID As String
    Dim RC As Integer
    Dim xmlPerEnd As String
    Public ExtImporter As cBENSImport
    Public RecFile() As String
    Public Submitted As Boolean = False

    ''' <summary>
    ''' These arrays are copied from ExtImporter after a successful generation and handed unchanged
    ''' to cSubmit in SubmitXML.
    ''' </summary>
    Dim GenIRMark() As String
    Dim GenClass() As String
    Dim GenMinDt() As String
    Dim GenMaxDt() As String
    Dim GenOffRef() As String
    Dim GenOffNo() As String
    Dim Stats() As VELROLIXSubmitter.SubmitterStats
    Dim RecCount() As Long

    Public ValidateFolder As ValidateFolder
    Public DataCon As AlveNia.DataConnection
    Public ValidSenderDetails As ValidSenderDetails
    Public MoveEXB As MoveEXB
    Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As VELROLIXSubmitter.NextFileName
    Public LoadPRData As LoadPRData

    ''' <summary>
    ''' A value of -1 means no preset payroll. Any other value is selected on load and locks the
    ''' payroll controls.
    ''' </summary>
    Public AutosetPR As Integer = -1

    Public SetSub As Boolean
    Public ReqPwd As Boolean
    Public ReqSndrID As Boolean
    Public ValidateIRMark As Boolean = False
    Public MoveReceipt2 As VELROLIXSubmitter.MoveReceipt
    Public UpdStats As VELROLIXSubmitter.Misc.UpdateSubmitStatistics
    Public ClearSubOnError As Boolean
    Public ClearSub As VELROLIXSubmitter.ClearSubmitted
    Public SubServer As String
    Public SERVSTAT As String
    Public AppRef As String


    Public Sub InitVars()
    End Sub

    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        Close()
    End Sub

    ''' <summary>
    ''' Toggles only the Generate and Cancel buttons. GFileBtn_Click turns them off for the whole
    ''' generation.
    ''' </summary>
    Private Sub EnableBtns(ByVal fg As Boolean)
        GFileBtn.Enabled = fg
        CancelBtn.Enabled = fg
    End Sub

    ''' <summary>
    ''' Removes the generated files from EXBFldr whenever the form closes, whether or not they were
    ''' submitted.
    ''' </summary>
    Private Sub EXB_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        DeleteSubmissions.DeleteFile(EXBFldr, XMLFile)
    End Sub

    Private Sub EXB_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        PopLV()
        ' With a preset payroll, the list, the ceased filter and Find are all disabled so the
        ' selection cannot be changed.
        If AutosetPR > -1 Then
            Misc.SetLstOnID(lstPayroll, AutosetPR)
            lstPayroll.Enabled = False
            chkIncCeased.Enabled = False
            FindBtn.Enabled = False
        Else
            lstPayroll.Enabled = True
            chkIncCeased.Enabled = True
            FindBtn.Enabled = True
            If Not ExtImporter Is Nothing Then
                Dim EREF As String = ExtImporter.Loaded_XML_EmpRefTaxOff
                If EREF <> "" Then
                    ' Maps each employer reference to a payroll id string. Val turns that id into
                    ' the number SetLstOnID expects and gives 0 for text that is not numeric.
                    Dim href As Dictionary(Of String, String) = DataCon.PopulatePRList()
                    If href.ContainsKey(EREF) Then
                        Dim prid As String = href(EREF)
                        Dim vtmp As Double = Val(prid)
                        Misc.SetLstOnID(lstPayroll, vtmp)
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub GFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GFileBtn.Click
        ' The current cursor is kept so it can be restored after the wait cursor.
        Dim tCur As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        ' Close is disabled too, so the form cannot close mid-generation.
        EnableBtns(False)
        ExtGFile()

        ' Shrinks the form back to end 48 pixels below GFileBtn, which hides the progress area
        ' that ExtGFile reveals.
        Height = GFileBtn.Height + GFileBtn.Top + 48

        lblGenPB.Text = ""
        ' Lets the cleared label repaint before the buttons are enabled again.
        Application.DoEvents()
        EnableBtns(True)
        Cursor = tCur
    End Sub


    Private ReadOnly Property ViewBtnEnabled() As Boolean
        Get
            ViewBtnEnabled = True
        End Get
    End Property

    ''' <summary>
    ''' Appends "-04-05" to the year saved by SetYear, giving a yyyy-MM-dd string for the fifth of
    ''' April of that year. It is empty-based until SetYear has been called.
    ''' </summary>
    Private ReadOnly Property RelatedTaxYEar() As String
        Get
            RelatedTaxYEar = xmlPerEnd & "-04-05"
        End Get
    End Property

    ''' <summary>
    ''' Stores the year for RelatedTaxYEar and shows the tax-year range in txtTY. For a year N the
    ''' text box shows N-1 and N joined by a hyphen.
    ''' </summary>
    Public Sub SetYear(ByVal t As String)
        Dim yr As Integer
        Dim yr2 As Integer
        Dim ty As String
        xmlPerEnd = t
        yr = VELROLIXDataClasses.GlobalProcs.CIntS(t)
        yr2 = yr - 1
        ty = CStr(yr2) & "-" & CStr(yr)
        txtTY.Text = ty

    End Sub


    ''' <summary>
    ''' Checks run in order: a payroll must be selected, the sender details must pass, and the
    ''' payroll validation must pass. Only then are the old files deleted and new ones generated.
    ''' </summary>
    Private Sub ExtGFile()
        Dim errmsg As String
        Dim MD As Microsoft.VisualBasic.MsgBoxResult
        Dim GenFiles() As String
        Try

            If lstPayroll.SelectedIndex < 0 Then
                errmsg = "Please select a payroll"
                MD = MsgBox(errmsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "   Missing Value")
                lstPayroll.Focus()
                Exit Sub
            End If


            ' ValidSenderDetails is called with the selected payroll id. A False result stops
            ' generation without a message from this method.
            If ValidSenderDetails(GetItemData(lstPayroll, lstPayroll.SelectedIndex)) = False Then
                Exit Sub
            End If

            If PayrollValidation.ValidatePayroll(DataCon, GetItemData(lstPayroll, lstPayroll.SelectedIndex), ReqSndrID, ReqPwd, "") = False Then
                Exit Sub
            End If

            ' Earlier files are deleted before generating, so files from a previous run do not
            ' stay in EXBFldr.
            DeleteSubmissions.DeleteFile(EXBFldr, XMLFile)

            lblGenPB.Text = "Generating File"
            ' Grows the form to 39 pixels below the progress bar so the progress is visible during
            ' generation.
            Height = GenPB.Top + GenPB.Height + 39
            Application.DoEvents()

            ' The importer needs the progress bar and the related tax year before GenerateFile.
            ' The record count is read back from the importer and passed into the same call.
            ExtImporter.PB = Prog
            ExtImporter.SetRTY(RelatedTaxYEar)
            RC = CInt(ExtImporter.RC)
            GenFiles = ExtImporter.GenerateFile(GetItemData(lstPayroll, lstPayroll.SelectedIndex), RC, XMLConts)

            ' A Nothing result clears XMLFile and turns off view and submit, so no earlier result
            ' can be submitted.
            If GenFiles Is Nothing Then
                XMLFile = Nothing
                DisableBtns()
                Exit Sub
            Else
                GenIRMark = ExtImporter.GenIRMark
                GenClass = ExtImporter.GenClass
                GenMinDt = ExtImporter.GenMinDt
                GenMaxDt = ExtImporter.GenMaxDt
                GenOffRef = ExtImporter.GenOffRef
                GenOffNo = ExtImporter.GenOffNo
                Stats = ExtImporter.Stats
                RecCount = ExtImporter.RecCount

                ' SenderID keeps the payroll id as text. It is later converted with CDecL for
                ' submission and assigned to cSubmit.Sender.
                SenderID = CStr(GetItemData(lstPayroll, lstPayroll.SelectedIndex))
                XMLFile = GenFiles
                ReDim SubRC(UBound(GenFiles))
                ViewFileBtn.Enabled = ViewBtnEnabled
                SubFileBtn.Enabled = True
                MsgBox("The Expenses and Benefits file was successfully generated and is now ready to submit.", MsgBoxStyle.Information, "Generate File")
            End If

        Catch ex As Exception
            ' Any exception is reported through DispErr. GFileBtn_Click then restores the buttons
            ' and cursor as usual.
            VELROLIXBase.Errhandling.DispErr()
        End Try

    End Sub
    Private Sub SubFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SubFileBtn.Click

        Dim ValidIRMark As Boolean = True
        ' Because And does not short-circuit, PerformTest runs even when XMLFile is Nothing.
        If Not XMLFile Is Nothing And Properties.PerformTest(AppDataPath, GenOffNo, GenOffRef, RecCount) Then

            If ValidIRMark = True Then

                Dim IRMarksValid() As Boolean = Nothing
                Dim invCount As Integer = 0

                ' The check for earlier submissions runs before the marks are validated.
                ReqResponses.CheckPrevSubmitted(DataCon, LoadPRData, MoveReceipt2, NextFileName, UpdStats, ClearSubOnError, ClearSub, APP_REF, AppDataPath, SubServer, SERVSTAT, AppRef, CDecL(SenderID))

                ' If every file validates, all files are sent with the total RC and the form
                ' closes.
                If ValidateIRMarks1("EXB", ValidateIRMark, EXBFldr, XMLFile, GenIRMark, IRMarksValid, invCount) = True Then
                    SubmitXML(XMLConts, XMLFile, RC, CDecL(SenderID))
                    Me.Close()
                Else

                    ' If only some marks are valid, only those files are sent. For IRMarksValid
                    ' {True, False, True} the arrays hold entries 0 and 2, RC_ is
                    ' SubRC(0)+SubRC(2), and the form stays open.
                    If invCount > 0 AndAlso IRMarksValid IsNot Nothing Then

                        'These errors are all due to a mismatch between the files and the Gen IRmarks

                        Dim FNameArr() As String = Nothing
                        Dim ContentArr() As String = Nothing
                        Dim L As Long = 0
                        Dim RC_ As Integer = 0
                        For i As Integer = 0 To UBound(IRMarksValid)
                            If IRMarksValid(i) = True Then
                                ReDim Preserve FNameArr(L)
                                FNameArr(L) = XMLFile(i)
                                ReDim Preserve ContentArr(L)
                                ContentArr(L) = XMLConts(i)
                                L += 1
                                RC_ += SubRC(i)
                            End If
                        Next
                        If L > 0 Then
                            SubmitXML(ContentArr, FNameArr, RC_, CDecL(SenderID))
                        End If

                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Configures a cSubmit with paths, sender, callbacks and the generation arrays, then submits
    ''' and gets back one Boolean per file. The record count shown in rsp comes from the importer's
    ''' two counters, not from the RC argument.
    ''' </summary>
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer, ByVal prID As Long)

        Dim UpdateSub As New VELROLIXSubmitter.cSubmit
        Dim rsp As String
        Dim Cor() As String = Nothing
        rsp = "Report Type: Expenses and Benefits Submissions" & vbNewLine &
            "No Records: " & CStr(ExtImporter.P11DRecCount + ExtImporter.P46CarRecordCount)
        UpdateSub.ComsFldr = Properties.XMLComsFldr("EXB")
        UpdateSub.AppPath = AppDataPath
        UpdateSub.RegPath = APP_REF
        UpdateSub.DOCDESC = "EXB"
        UpdateSub.SubTyp = SubTyp
        UpdateSub.IsVista = IsVista
        UpdateSub.Sender = SenderID 'EmpRef
        ' Both callbacks have empty bodies here, so the submitter's calls to them have no effect
        ' on this form.
        UpdateSub.SetSubmitted = AddressOf SetSubmitted
        UpdateSub.ClearSubmitted = AddressOf ClearSubmitted
        ' CorrID is sized to one entry per file being sent.
        ReDim UpdateSub.CorrID(UBound(FN))
        UpdateSub.GenClass = GenClass
        UpdateSub.GenIRMark = GenIRMark
        UpdateSub.GenMaxDt = GenMaxDt
        UpdateSub.GenMinDt = GenMinDt
        UpdateSub.GenOffNo = GenOffNo
        UpdateSub.GenOffRef = GenOffRef
        UpdateSub.Stats = Stats
        Dim subCheck() As Boolean = UpdateSub.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, Properties.SubServer,
                                    xml, EXBFldr, FN, rsp, "EXB", Cor, False)
        ' Submission counts as done if at least one file's result is True, tested with IsTrue.
        If Array.Exists(subCheck, AddressOf IsTrue) Then
            If SetSub Then
                ' When SetSub is set, the first Cor entry is replaced with the receipt path: "Rec
                ' " plus the first file name inside EXBFldr, with a backslash added only when
                ' needed.
                Cor(0) = EXBFldr & IIf(Microsoft.VisualBasic.Right(EXBFldr, 1) <> "\", "\", "") & "Rec " & FN(0)
            End If

            Submitted = True
        End If
        ' RecFile is assigned even when nothing was submitted, so callers must also check
        ' Submitted.
        RecFile = Cor

    End Sub
    Private Sub ViewFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewFileBtn.Click

        Dim FullNames() As String = Nothing
        If Not XMLFile Is Nothing Then
            ReDim FullNames(UBound(XMLFile))
            For i As Integer = 0 To UBound(XMLFile)
                ' EXBFldr is joined with a backslash added only when it does not already end
                ' with "\".
                FullNames(i) = EXBFldr & IIf(Microsoft.VisualBasic.Right(EXBFldr, 1) <> "\", "\", "") & XMLFile(i)
            Next
            VELROLIXXmlViewer.HSDXMLViewer.ShowXML(FullNames, False)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only for an empty combo text.
    ''' </summary>
    Private Function IsNotSet(ByVal CB As ComboBox) As Boolean
        IsNotSet = (CB.Text = "")
    End Function

    ''' <summary>
    ''' A combo is set to index 1 for a true value, 0 for false and -1 for an empty string. A
    ''' checkbox is set from the same SToB conversion.
    ''' </summary>
    Private Sub SetControl(ByRef C As Control, ByVal V As String)
        If TypeOf C Is TextBox Then
            C.Text = V
        ElseIf TypeOf C Is ComboBox Then
            Dim CB As ComboBox = CType(C, ComboBox)
            If V = "" Then
                CB.SelectedIndex = -1
            ElseIf SToB(V) Then
                CB.SelectedIndex = 1
            Else
                CB.SelectedIndex = 0
            End If
        ElseIf TypeOf C Is CheckBox Then
            CType(C, CheckBox).Checked = SToB(V)

        End If
    End Sub


    Private Sub SetSubmitted(ByVal CorrID As String, ByVal ID As String)

    End Sub


    Private Sub ClearSubmitted(ByVal CorrID As String, ByVal ID As String)

    End Sub

    Private Sub chkIncCeased_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncCeased.CheckedChanged
        PopLV()
    End Sub


    ''' <summary>
    ''' A checked ceased box passes IncLive as False to PopulatePRLst.
    ''' </summary>
    Private Sub PopLV()
        Dim IncLive As Boolean = True
        If chkIncCeased.Checked Then
            IncLive = False
        End If
        DataCon.PopulatePRLst(lstPayroll, "", "", IncLive)
    End Sub

    Private Sub FindBtn_Click(sender As Object, e As EventArgs) Handles FindBtn.Click
        Dim sp As New SelectPayroll
        sp.InitForm(chkIncCeased.Checked, DataCon)
        sp.ShowDialog()
        ' Setting the checkbox may already reload the list through CheckedChanged. The explicit
        ' PopLV makes sure the list is reloaded before the chosen id is selected.
        If sp.IsOK Then
            chkIncCeased.Checked = sp.IncCeased
            PopLV()
            SetLstOnID(lstPayroll, sp.prID)
        End If
    End Sub


    ''' <summary>
    ''' Any new selection turns off view and submit until a file is generated for that payroll.
    ''' </summary>
    Private Sub lstPayroll_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstPayroll.SelectedIndexChanged
        DisableBtns()
    End Sub

    Private Sub DisableBtns()
        SubFileBtn.Enabled = False
        ViewFileBtn.Enabled = False
    End Sub


    ''' <summary>
    ''' This handler has no Handles clause in this class.
    ''' </summary>
    Private Sub ceasedDate_TextChanged(sender As Object, e As EventArgs)
        DisableBtns()
    End Sub
End Class
