' Drives a form that generates and submits EPS files for a batch of payrolls. On load, each row of
' ExtImporter.Rows becomes an item in the master list lvAll, keyed by its row index, and
' lvFiltered shows either all of them or only the checked ones, with check state copied back to
' lvAll. Generating asks ExtImporter to build one file per checked payroll and writes the file
' name, XML, IR mark and other results into fixed sub-item columns of both lists. Submitting reads
' those columns back as parallel arrays, checks IR marks, sends them through cSubmit and writes
' receipt names into column 5. One Canceller and one progress bar, whose Tag counts the current
' file, are shared by both paths.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VELROLIXBase

Partial Public Class MEPS
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Cancelling here stops work already in progress, because the same Canceller is handed to
    ''' ExtImporter and to the IR mark check, and the generate and submit loops poll it.
    ''' </summary>
    Public CancelProcess As New Canceller
    ''' <summary>
    ''' Gap between the bottom of the Cancel button and the bottom of the form, measured once on
    ''' load, so ShowHideProgressBar can keep the same margin whichever control is lowest.
    ''' </summary>
    Dim offSet As Integer
    Dim XMLFile() As String ' xml file name to send
    Dim XMLConts() As String 'xml file contents to send
    Dim SubRC() As Integer
    Dim SenderID As String
    ''' <summary>
    ''' Record count taken from ExtImporter before generation and from the number of rows gathered
    ''' before submission; it also appears in the receipt summary text.
    ''' </summary>
    Dim RC As Integer

    ''' <summary>
    ''' Must be assigned before the form loads, because MEPS_Load reads its Rows to build the
    ''' payroll list and ExtGFile uses it to generate files.
    ''' </summary>
    Public ExtImporter As cEPSBulkImport

    Public RecFile() As String ' xml file name to receipt file
    Public Submitted As Boolean = False 'true = All EPS files submitted
	Public ValidateFolder As ValidateFolder
    Public DataCon As AlveNia.DataConnection
    Public ValidSenderDetails As ValidSenderDetails
	Public MoveEPS As MoveEPS
	Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
    Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
    Public NextFileName As NextFileName
    Public LoadPRData As LoadPRData
    Public AutosetPR As Integer = -1
    Public SetSub As Boolean
    Dim ShowSelected As Boolean
    Public ReqPwd As Boolean
    Public ReqSndrID As Boolean
    Public ValidateIRMark As Boolean = False
    Public SetEAClaimed As Boolean = False
    ''' <summary>
    ''' This property and the ones after it hold no value of their own: each reads and writes the
    ''' matching member of Properties, so whatever the caller sets is what folder paths and
    ''' SubmitXML read later.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            AppDataPath = Properties.AppDataPath
        End Get
        Set(Value As String)
            Properties.AppDataPath = Value
        End Set
    End Property
    Public Property APP_REF() As String
        Get
            APP_REF = Properties.APP_REF
        End Get
        Set(Value As String)
            Properties.APP_REF = Value
        End Set
    End Property
    Public Property IsVista() As Boolean
        Get
            IsVista = Properties.IsVista
        End Get
        Set(Value As Boolean)
            Properties.IsVista = Value
        End Set
    End Property
    Public Property SubTyp() As String
        Get
            SubTyp = Properties.SubTyp
        End Get
        Set(Value As String)
            Properties.SubTyp = Value
        End Set
    End Property
    Public Property EPSFolder() As String
        Get
            EPSFolder = Properties.EPSFolder
        End Get
        Set(Value As String)
            Properties.EPSFolder = Value
        End Set
    End Property
    Public Property PRODNM() As String
        Get
            PRODNM = Properties.PRODNM
        End Get
        Set(Value As String)
            Properties.PRODNM = Value
        End Set
    End Property
    Public Property PRODVER() As String
        Get
            PRODVER = Properties.PRODVER
        End Get
        Set(Value As String)
            Properties.PRODVER = Value
        End Set
    End Property
    Public Property SetYearFlag() As Boolean
        Get
            SetYearFlag = Properties.SetYearFlag
        End Get
        Set(Value As Boolean)
            Properties.SetYearFlag = Value
        End Set
    End Property

    Public Property CurrentTaxYearStartDate As Date
        Get
            CurrentTaxYearStartDate = Properties.CurrentTaxYearStartDate
        End Get
        Set(Value As Date)
            Properties.CurrentTaxYearStartDate = Value
        End Set
    End Property

    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        CancelProcess.Cancel()
        Close()
    End Sub

    Private Sub MEPS_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Submitted is recomputed here from the receipt column of every row in lvAll, replacing
        ' any value SubmitXML set earlier; an empty list counts as all submitted.
        Submitted = HasAllRecFile()
        ' Column 3 holds the generated file name of each row, relative to EPSFolder.
        DeleteSubmissions.DeleteFileFromLV(EPSFolder, lvAll, 3)
    End Sub

    Private Sub MEPS_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Taken before any resize, while the form is at its designed height.
        offSet = Height - CancelBtn.Top - CancelBtn.Height

        lvAll.Items.Clear()
        Dim lvItms As New List(Of ListViewItem)
        If Not ExtImporter.Rows Is Nothing Then
            ' Each item's Name and Tag are the row index j; Name is what lets lvAll.Items(key) and
            ' lvFiltered.Items(key) find the row later by that index as a string.
            For j = 0 To UBound(ExtImporter.Rows)
                Dim lvItm As New ListViewItem
                lvItm.Name = j
                lvItm.Tag = j
                lvItm.Text = ExtImporter.Rows(j).PayeRef
                ' Column 1 shows the payroll name and carries the payroll id in its Tag, which
                ' GetSelectedPayrollsID, the submit data and the claimed flag read back.
                lvItm.SubItems.Add(ExtImporter.Rows(j).PRName).Tag = ExtImporter.Rows(j).PRID
                ' Column 2 is the per-row record count that GetSelectedPayrollsRC sums with Val;
                ' every row starts at 1.
                lvItm.SubItems.Add(1)
                ' Columns 3 to 12 start empty; generation fills 3, 4 and 6 to 11, submission fills
                ' 5 with the receipt name, and column 11's Tag later carries the stats object.
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItm.SubItems.Add("")
                lvItms.Add(lvItm)
            Next
        End If
        lvAll.Items.AddRange(lvItms.ToArray)

        ' Builds lvFiltered, which is the only list the user checks and the source of every
        ' selection below.
        FilterList()
    End Sub

    Private Sub ShowHideProgressBar(ByVal fg As Boolean)
        lblProg.Visible = fg
        ProgressBar1.Visible = fg
        If fg Then
            ' For example, with an offSet of 12, the form ends 12 pixels below the progress bar
            ' when it is shown and 12 pixels below Cancel when it is hidden.
            Height = ProgressBar1.Top + ProgressBar1.Height + offSet
        Else
            Height = CancelBtn.Top + CancelBtn.Height + offSet
        End If
    End Sub

    Private Sub GFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GFileBtn.Click
        Dim savecursor As Cursor
        savecursor = Cursor
        GFileBtn.Enabled = False
        ShowHideProgressBar(True)
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        If lvFiltered.CheckedItems.Count > 0 Then
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ProgressBar1.Value = 0
            'number of files * 2
            ProgressBar1.Maximum = (lvFiltered.CheckedItems.Count * 2)
        End If
        ' Repaints before the long synchronous generation, so the wait cursor and resized form
        ' appear first.
        Refresh()
        ExtGFile()
        GFileBtn.Enabled = True
        ShowHideProgressBar(False)
        Cursor = savecursor
    End Sub

    Private Sub ExtGFile()
        ' Any error, including the Cancelled exception thrown below, jumps to ERROR_TITLE, which
        ' shows the error only when the user did not cancel.
        On Error GoTo ERROR_TITLE
        Dim F() As String
        If Not ValidateFolder("EPS", Me.Text) Then Exit Sub
        If (lvFiltered.CheckedItems.Count = 0) Then
            MsgBox("Please select at least one of the payrolls", MsgBoxStyle.Exclamation, "   Missing Value")
            Exit Sub
        End If
        ' Sets the progress maximum to twice the checked count, the same as GFileBtn_Click, and
        ' resets the counter that replaces <CNTR> in the label.
        InitPBSubmit("Preparing to generate <CNTR> of " & lvFiltered.CheckedItems.Count & " files", (lvFiltered.CheckedItems.Count * 2))
        ExtImporter.PB = Prog
        ExtImporter.Canceller = CancelProcess
        ' Every NotSet flag is switched on and every matching value switched off before each run,
        ' so no answer from an earlier run carries over into the generated files.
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
        RC = ExtImporter.RC
        ' Returns the row indexes of the checked payrolls, advances the bar once per row and
        ' deletes any file generated earlier for those rows, so stale files are not left behind.
        F = GetSelectedPayrolls(True, True)
        If CancelProcess.IsCancelled Then
            ' Thrown rather than returned so the error handler below runs and stays silent because
            ' the Canceller is set.
            Throw New System.Exception("Cancelled")
        End If
        ExtImporter.CallFileProg = New [Delegate].IncFileProg(AddressOf IncPBSubmit)
        ' Resets only the <CNTR> counter to 0; the bar value carries on from the first phase, so
        ' with 3 files it stands at 3 of 6 while the label reads "Generating 0 of 3 files".
        ClearMsg("Generating <CNTR> of " & lvFiltered.CheckedItems.Count & " files")
        ' Returns the generated file names in the same order as F, and fills XMLConts and the Gen
        ' arrays on ExtImporter; Nothing means nothing was generated, and the form is left as it
        ' was.
        Dim n = ExtImporter.GenerateFile(F, RC, XMLConts)
        If n Is Nothing Then Exit Sub
        ' Writes each result into the row keyed by F(i) in both lists, so the view and submit
        ' buttons read the same data later.
        SetFilesToPayroll(F, n, XMLConts, ExtImporter.GenClass, ExtImporter.GenIRMark, ExtImporter.GenMinDt, ExtImporter.GenMaxDt, ExtImporter.GenOffRef, ExtImporter.GenOffNo, ExtImporter.Stats)
        XMLFile = n
        ViewFileBtn.Enabled = True
        SubFileBtn.Enabled = True
        ProgressBar1.Value = ProgressBar1.Maximum

        ' UBound above 0 means two or more payrolls were generated, so the plural message is
        ' shown.
        If UBound(F) > 0 Then
            MsgBox("The EPS files were successfully generated and are now ready to view or submit.", MsgBoxStyle.Information, "Generate File")
        Else
            MsgBox("The EPS file was successfully generated and is now ready to view or submit.", MsgBoxStyle.Information, "Generate File")
        End If
        Exit Sub
ERROR_TITLE:
        If Not CancelProcess.IsCancelled Then Errhandling.DispErr()
    End Sub

    Private Sub SubFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SubFileBtn.Click
        Dim savecursor As Cursor
        savecursor = Cursor
        Cursor = Cursors.WaitCursor
        SubFileBtn.Enabled = False
        ' The counter is set up before the empty check so the duplicate and IR mark checks below
        ' can advance it.
        InitPBSubmit("Checking for duplicate submissions <CNTR> of " & lvFiltered.CheckedItems.Count & " files", (lvFiltered.CheckedItems.Count * 2))
        If (lvFiltered.CheckedItems.Count = 0) Then
            Me.Cursor = savecursor
            MsgBox("Please select at least one of the payrolls", MsgBoxStyle.Exclamation, "   Missing Value")
            SubFileBtn.Enabled = True
        ElseIf IsGeneratedAndSubmitted Then
            Dim P2() As String = Nothing
            Dim RF() As String = Nothing
            Dim xml() As String = Nothing
            Dim FN() As String = Nothing
            Dim P() As String = Nothing
            Dim GenIRMark() As String = Nothing
            Dim GenClass() As String = Nothing
            Dim GenMinDt() As String = Nothing
            Dim GenMaxDt() As String = Nothing
            Dim GenOffRef() As String = Nothing
            Dim GenOffNo() As String = Nothing
            Dim Stats() As VELROLIXSubmitter.SubmitterStats = Nothing
            Dim SubmitRV() As Boolean = Nothing
            Dim SubRV() As Misc.lvSubRVTyp = Nothing
            Dim SubRVCount As Integer = 0
            ' Checks the IR mark of each checked file; SubRV gets one entry per file with its
            ' result in RV and its list item, and SubRVCount counts how many passed.
            Dim AllIRMarksOK As Boolean = Misc.ValidateIRMarks1("EPS", ValidateIRMark, EPSFolder, lvFiltered, SubRV, SubRVCount, New [Delegate].IncFileProg(AddressOf IncPBSubmit), CancelProcess)
            If AllIRMarksOK Then
                ClearMsg("Preparing to submit <CNTR> of " & lvFiltered.CheckedItems.Count & " files")
                ' All marks passed, so every checked row is gathered into parallel arrays in the
                ' order of lvFiltered.CheckedItems.
                RC = GetSelectedPayrollsData(P2, P, xml, FN, GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, Stats)
                ' On cancel, control jumps to Abort_Submit, past the lines that hide the progress
                ' bar and restore the cursor.
                If CancelProcess.IsCancelled Then GoTo Abort_Submit
                'Sends XML to HMRC Server
                If Properties.PerformTest(AppDataPath, GenOffNo, GenOffNo, Nothing) Then
                    SubmitXML(xml, FN, RC, RF, P, GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, SubmitRV, Stats)
                    'Reset Buttons
                    ResetButtons(P2, RF, SubmitRV)
                Else
                    SubFileBtn.Enabled = True
                End If
            ElseIf SubRVCount > 0 Then
                ClearMsg("Preparing to submit <CNTR> of " & lvFiltered.CheckedItems.Count & " files")
                ' Some marks failed but some passed, so this overload gathers only the SubRV
                ' entries whose RV is True and submits just those.
                RC = GetSelectedPayrollsData(SubRV, P2, P, xml, FN, GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, Stats)
                If CancelProcess.IsCancelled Then GoTo Abort_Submit
                'Sends XML to HMRC Server
                If Properties.PerformTest(AppDataPath, GenOffNo, GenOffNo, Nothing) Then
                    SubmitXML(xml, FN, RC, RF, P, GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, SubmitRV, Stats)
                    'Reset Buttons
                    ResetButtons(P2, RF, SubmitRV)
                Else
                    SubFileBtn.Enabled = True
                End If
            Else
                ' No file passed the IR mark check, so nothing is sent.
                SubFileBtn.Enabled = True
            End If
        Else
            SubFileBtn.Enabled = True
        End If
        ShowHideProgressBar(False)
        Cursor = savecursor
Abort_Submit:
    End Sub

    Private Sub ResetButtons(ByVal P2() As String, ByVal RF() As String, ByVal SF() As Boolean)
        ViewFileBtn.Enabled = False
        SubFileBtn.Enabled = False
        ' Makes sure the form is shown again before the lists are updated.
        Visible = True

        ShowHideProgressBar(False)
        'Refresh 
        SetRFilesToPayroll(P2, RF, SF)
    End Sub
    Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer, ByRef RF() As String, ByVal S() As String, _
                          ByVal GenIRMark() As String, ByVal GenClass() As String, ByVal GenMinDt() As String, ByVal GenMaxDt() As String, _
                          ByVal GenOffRef() As String, ByVal GenOffNo() As String, ByRef SF() As Boolean, ByVal Stats() As VELROLIXSubmitter.SubmitterStats)
        Dim cSubmit As New VELROLIXSubmitter.cSubmit
        ' Cleared so that RF holds only the receipt names returned by this submission.
        RF = Nothing
        ' Summary text handed to the submitter with the files; RC is the number of rows gathered
        ' for this submission.
        Dim strRecSum As String = "Report Type: Employer Payment Summary" & vbCrLf & "No Records: " & RC
        cSubmit.ComsFldr = Properties.XMLComsFldr("EPS")
        cSubmit.AppPath = AppDataPath
        cSubmit.RegPath = APP_REF
        cSubmit.DOCDESC = "EPS"
        cSubmit.SubTyp = SubTyp
        cSubmit.IsVista = IsVista
        cSubmit.Senders = S
        ' One correlation slot per file to be sent, sized from the last index of FN.
        ReDim cSubmit.CorrID(UBound(FN))
        cSubmit.GenClass = GenClass
        cSubmit.GenIRMark = GenIRMark
        cSubmit.GenMaxDt = GenMaxDt
        cSubmit.GenMinDt = GenMinDt
        cSubmit.GenOffNo = GenOffNo
        cSubmit.GenOffRef = GenOffRef
        cSubmit.Stats = Stats
        ' Returns one success flag per file and fills RF with the receipt names; all arrays passed
        ' in are parallel and share the index order of FN.
        SF = cSubmit.HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, Properties.SubServer, xml, EPSFolder, FN, strRecSum, "EPS", RF, False)
        ' Submitted is set only when every file succeeded; a partial success leaves it as it was.
        If IsAllTrue(SF) Then Submitted = True
        ' Receipt names are published as soon as any file succeeded, so RecFile can include
        ' entries for files that failed.
        If Array.Exists(SF, AddressOf Misc.IsTrue) Then RecFile = RF
    End Sub
    Private Function IsAllTrue(ByVal SF() As Boolean) As Boolean
        ' A Nothing array counts as not all true, so a submitter that returned no flags never sets
        ' Submitted.
        Return SF IsNot Nothing AndAlso Array.TrueForAll(SF, AddressOf Misc.IsTrue)
    End Function

    Private Sub ViewFileBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewFileBtn.Click

        Dim sXML() As String
        Dim sCount As Integer
        Dim eXML() As String
        Dim bXML As Boolean
        Dim iLst As Integer
        Dim payeRefs() As String
        'Validate Files exist
        bXML = True
        sCount = 0
        For iLst = 0 To lvFiltered.CheckedItems.Count - 1
            ' Column 3 is empty until the row has been generated.
            If lvFiltered.CheckedItems(iLst).SubItems(3).Text = "" Then
                ' hasn't been generated
                MsgBox("The EPS has not been generated for PAYE Ref " & lvFiltered.CheckedItems(iLst).Text, MsgBoxStyle.Information, "   View EPS")
                ' Viewing is blocked for the whole selection, but the loop keeps going so each
                ' missing row gets its own message.
                bXML = False
            Else
                ReDim Preserve sXML(sCount)
                ' Full path of the generated file, with exactly one backslash between folder and
                ' name.
                sXML(sCount) = EPSFolder & If(EPSFolder.EndsWith("\"), "", "\") & lvFiltered.CheckedItems(iLst).SubItems(3).Text

                ReDim Preserve eXML(sCount)
                ' Label shown for each file in the viewer, as "PAYE ref: payroll name".
                eXML(sCount) = lvFiltered.CheckedItems(iLst).Text & ": " & lvFiltered.CheckedItems(iLst).SubItems(1).Text

                ReDim Preserve payeRefs(sCount)
                payeRefs(sCount) = lvFiltered.CheckedItems(iLst).Text
                sCount = sCount + 1
            End If
        Next

        ' Sorting only matters with two or more files; sCount - 1 is the last index passed to
        ' OrderArray.
        If (bXML And sCount > 1) Then
            'Order Array
            OrderArray(payeRefs, sXML, eXML, sCount - 1)
        End If

        'Read File
        If (bXML And sCount > 0) Then
            VELROLIXXmlViewer.HSDXMLViewer.ShowXML(sXML, eXML, False)
        End If
    End Sub
    ''' <summary>
    ''' Bubble sort of K in place, keeping t and r in step so each path and label stays with its
    ''' key. U is the last index, and passes repeat until one makes no swap. Keys compare without
    ''' regard to case, so ["b", "A"] becomes ["A", "b"] with the same pair swapped in t and r.
    ''' </summary>
    Private Sub OrderArray(ByRef K() As String, ByRef t() As String, ByRef r() As String, ByVal U As Integer)
        Dim buf As String
        Dim bSwap As Boolean
        Dim n As Integer
        buf = ""
        Do
            bSwap = False
            For n = 0 To U - 1
                If StrComp(K(n), K(n + 1), CompareMethod.Text) > 0 Then
                    buf = K(n)
                    K(n) = K(n + 1)
                    K(n + 1) = buf

                    buf = t(n)
                    t(n) = t(n + 1)
                    t(n + 1) = buf

                    buf = r(n)
                    r(n) = r(n + 1)
                    r(n + 1) = buf

                    bSwap = True
                End If
                ' Lets the form repaint during long sorts; Pump acts only every 50th index.
                Pump(n)
            Next
        Loop While bSwap
    End Sub
    Private Sub ceasedDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' The key's character code is passed through Misc.fNbrD, and the code it returns is
        ' written back as the typed character.
        KeyAscii = Misc.fNbrD(KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Function CBBool(ByVal CB As System.Windows.Forms.ComboBox) As Boolean
        ' Only "yes" in any letter case counts as True; any other text, including empty, is False.
        Return String.Equals(CB.Text, "yes", StringComparison.OrdinalIgnoreCase)
    End Function
    Private Function IsNotSet(ByVal CB As System.Windows.Forms.ComboBox) As Boolean
        Return CB.Text = ""
    End Function
    Private Function ValidQnD(Optional ByVal Verbose As Boolean = True) As Boolean
        ValidQnD = True
    End Function

    Private Sub SetControl(ByRef C As System.Windows.Forms.Control, ByVal V As String)
        If TypeOf C Is System.Windows.Forms.TextBox Then
            C.Text = V
        ElseIf TypeOf C Is System.Windows.Forms.ComboBox Then
            Dim CB As System.Windows.Forms.ComboBox = C

            ' Combo boxes are read as no/yes pairs: empty selects nothing, a value SToB reads as
            ' true selects index 1, and anything else selects index 0. The list must therefore
            ' hold the false choice first.
            If V = "" Then
                CB.SelectedIndex = -1
            ElseIf Converters.SToB(V) Then
                CB.SelectedIndex = 1
            Else
                CB.SelectedIndex = 0
            End If
        ElseIf TypeOf C Is System.Windows.Forms.CheckBox Then
            CType(C, System.Windows.Forms.CheckBox).Checked = Converters.SToB(V)
        End If
    End Sub

    Function GetECON(ByVal ID As Long) As String
        GetECON = ""
    End Function

    Private Sub SABtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SABtn.Click
        'Select All
        For i As Integer = 0 To lvFiltered.Items.Count - 1
            lvFiltered.Items(i).Checked = True
            Pump(i)
        Next
    End Sub

    Private Sub CSBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CSBtn.Click
        'Clear Selection
        For i As Integer = 0 To lvFiltered.Items.Count - 1
            lvFiltered.Items(i).Checked = False
            Pump(i)
        Next
    End Sub

    Private Sub SSBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SSBtn.Click
        If ShowSelected Then
            ' The caption names the mode the next click switches to, not the current one.
            SSBtn.Text = "Show Selected"
        Else
            SSBtn.Text = "Show All"
        End If
        ' Flipped before FilterList so the list is rebuilt in the new mode.
        ShowSelected = Not ShowSelected
        FilterList()
    End Sub

    Private Sub FilterList()
        lvFiltered.Items.Clear()
        Dim lvItms As New List(Of ListViewItem)
        For iLst As Integer = 0 To lvAll.Items.Count - 1
            ' A row is copied when it is checked or when all rows are shown; check state is always
            ' read from lvAll, the copy that keeps it.
            If (lvAll.Items(iLst).Checked Or (Not ShowSelected)) Then
                Dim itm As ListViewItem = lvAll.Items(iLst).Clone
                ' The Name key is copied so lvFiltered.Items(key) finds the same row by payroll
                ' index as lvAll does.
                itm.Name = lvAll.Items(iLst).Name
                ' The sub-items' Tags (payroll id, stats) are copied too: Clone may leave them out.
                For iSub As Integer = 0 To itm.SubItems.Count - 1
                    itm.SubItems(iSub).Tag = lvAll.Items(iLst).SubItems(iSub).Tag
                Next
                lvItms.Add(itm)
            End If
            ' The list is cleared first and all copies are added in one AddRange, so lvFiltered
            ' never holds a row twice.
            Pump(iLst)
        Next
        lvFiltered.Items.AddRange(lvItms.ToArray)
    End Sub

    Private Sub lvFiltered_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvFiltered.ItemChecked
        ' The item's Tag is its row index, which also serves as its Name key in lvAll, so this
        ' copies the check back to the master row. That is how a selection survives FilterList
        ' rebuilding lvFiltered.
        lvAll.Items(CStr(e.Item.Tag)).Checked = e.Item.Checked
    End Sub
    Private Sub lvFiltered_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lvFiltered.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Returns the Tag of each checked row, which is its index into ExtImporter.Rows, or Nothing
    ''' when no row is checked. Inc advances the progress bar once per row. DelExtFil deletes the
    ''' file named in column 3, if present.
    ''' </summary>
    Private Function GetSelectedPayrolls(Inc As Boolean, DelExtFil As Boolean) As String()
        Dim P() As String
        Dim Cnt As Integer
        Cnt = lvFiltered.CheckedItems.Count
        Dim F = EPSFolder
        If Not F.EndsWith("\") Then
            F = F & "\"
        End If
        If Cnt > 0 Then
            ' multi-records, get selection as array
            ReDim P(Cnt - 1)
            ' run through all records
            For i As Integer = 0 To Cnt - 1
                P(i) = lvFiltered.CheckedItems(i).Tag
                If Inc Then IncPBSubmit()
                If DelExtFil Then
                    ' When column 3 is empty, this is just the folder path; FileExists returns
                    ' False for a folder, so nothing is deleted.
                    Dim FileName = F & lvFiltered.CheckedItems(i).SubItems(3).Text
                    If My.Computer.FileSystem.FileExists(FileName) Then
                        My.Computer.FileSystem.DeleteFile(FileName)
                    End If
                End If
            Next
        End If
        GetSelectedPayrolls = P
    End Function
    Private Function GetSelectedPayrollsID() As String()
        Dim P() As String
        Dim Cnt As Integer
        Cnt = lvFiltered.CheckedItems.Count
        If Cnt > 0 Then
            ' multi-records, get selection as array
            ReDim P(Cnt - 1)
            ' run through all records
            For i As Integer = 0 To Cnt - 1
                ' Column 1's Tag holds the payroll id set on load.
                P(i) = lvFiltered.CheckedItems(i).SubItems(1).Tag
                Pump(i)
            Next
        End If
        GetSelectedPayrollsID = P
    End Function

    Private Function GetSelectedPayrollsRC() As Long
        Dim RC As Long
        Dim Cnt As Integer
        RC = 0
        Cnt = lvFiltered.CheckedItems.Count
        If Cnt > 0 Then
            For i As Integer = 0 To Cnt - 1
                ' Val turns text that is not a number into 0, so such a row adds nothing; with
                ' every row still at its initial 1, the sum equals the checked count.
                RC = RC + Val(lvFiltered.CheckedItems(i).SubItems(2).Text)
                Pump(i)
            Next
        End If
        GetSelectedPayrollsRC = RC
    End Function

    Private Function GetSelectedPayrollsData(ByRef P2() As String, ByRef P() As String, ByRef X() As String, ByRef F() As String, _
                                             ByRef GenIRMark() As String, ByRef GenClass() As String, ByRef GenMinDt() As String, _
                                             ByRef GenMaxDt() As String, ByRef GenOffRef() As String, ByRef GenOffNo() As String, ByRef Stats() As VELROLIXSubmitter.SubmitterStats) As Long
        Dim Cnt As Integer
        Cnt = lvFiltered.CheckedItems.Count
        ' Every output array is sized to the checked count and filled at the same index, so the
        ' arrays stay parallel for SubmitXML.
        If Cnt > 0 Then
            ReDim P2(Cnt - 1)
            ReDim P(Cnt - 1)
            ReDim X(Cnt - 1)
            ReDim F(Cnt - 1)
            ReDim GenIRMark(Cnt - 1)
            ReDim GenClass(Cnt - 1)
            ReDim GenMinDt(Cnt - 1)
            ReDim GenMaxDt(Cnt - 1)
            ReDim GenOffRef(Cnt - 1)
            ReDim GenOffNo(Cnt - 1)
            ReDim Stats(Cnt - 1)
            For i As Integer = 0 To Cnt - 1
                ' After a cancel the remaining slots stay Nothing, yet the full count is still
                ' returned; callers check the Canceller before using the arrays.
                If CancelProcess.IsCancelled Then Exit For
                IncPBSubmit()
                P2(i) = lvFiltered.CheckedItems(i).Tag
                'parent payroll id
                P(i) = lvFiltered.CheckedItems(i).SubItems(1).Tag
                X(i) = lvFiltered.CheckedItems(i).SubItems(4).Text
                F(i) = lvFiltered.CheckedItems(i).SubItems(3).Text
                GenIRMark(i) = lvFiltered.CheckedItems(i).SubItems(6).Text
                GenClass(i) = lvFiltered.CheckedItems(i).SubItems(7).Text
                GenMinDt(i) = lvFiltered.CheckedItems(i).SubItems(8).Text
                GenMaxDt(i) = lvFiltered.CheckedItems(i).SubItems(9).Text
                GenOffRef(i) = lvFiltered.CheckedItems(i).SubItems(10).Text
                GenOffNo(i) = lvFiltered.CheckedItems(i).SubItems(11).Text
                ' The stats object generation stored in column 11's Tag.
                Stats(i) = lvFiltered.CheckedItems(i).SubItems(11).Tag
                Pump(i)
            Next
        End If
        GetSelectedPayrollsData = Cnt
    End Function

    ''' <summary>
    ''' Builds the same parallel arrays, but only from the SubRV entries whose IR mark passed,
    ''' growing them one slot at a time. Returns how many were kept; with no passing entries the
    ''' arrays stay as the caller passed them.
    ''' </summary>
    Private Function GetSelectedPayrollsData(ByVal SubRV() As Misc.lvSubRVTyp, ByRef P2() As String, ByRef P() As String, ByRef X() As String, ByRef F() As String, _
                                             ByRef GenIRMark() As String, ByRef GenClass() As String, ByRef GenMinDt() As String, _
                                             ByRef GenMaxDt() As String, ByRef GenOffRef() As String, ByRef GenOffNo() As String, ByRef Stats() As VELROLIXSubmitter.SubmitterStats) As Long
        Dim Cnt As Integer
        Cnt = 0
        If Not SubRV Is Nothing Then
            For i As Integer = 0 To UBound(SubRV)
                If CancelProcess.IsCancelled Then Exit For
                If SubRV(i).RV Then
                    IncPBSubmit()
                    ReDim Preserve P2(Cnt)
                    ReDim Preserve P(Cnt)
                    ReDim Preserve X(Cnt)
                    ReDim Preserve F(Cnt)
                    ReDim Preserve GenIRMark(Cnt)
                    ReDim Preserve GenClass(Cnt)
                    ReDim Preserve GenMinDt(Cnt)
                    ReDim Preserve GenMaxDt(Cnt)
                    ReDim Preserve GenOffRef(Cnt)
                    ReDim Preserve GenOffNo(Cnt)
                    ReDim Preserve Stats(Cnt)

                    P2(Cnt) = SubRV(i).itm.Tag
                    'parent payroll id
                    P(Cnt) = SubRV(i).itm.SubItems(1).Tag
                    X(Cnt) = SubRV(i).itm.SubItems(4).Text
                    F(Cnt) = SubRV(i).itm.SubItems(3).Text
                    GenIRMark(Cnt) = SubRV(i).itm.SubItems(6).Text
                    GenClass(Cnt) = SubRV(i).itm.SubItems(7).Text
                    GenMinDt(Cnt) = SubRV(i).itm.SubItems(8).Text
                    GenMaxDt(Cnt) = SubRV(i).itm.SubItems(9).Text
                    GenOffRef(Cnt) = SubRV(i).itm.SubItems(10).Text
                    GenOffNo(Cnt) = SubRV(i).itm.SubItems(11).Text
                    Stats(Cnt) = lvFiltered.CheckedItems(i).SubItems(11).Tag
                    Cnt = Cnt + 1
                Else
                    ' A skipped entry still moves the bar, so it reaches the end, but the <CNTR>
                    ' count of files being prepared does not go up.
                    IncPBSubmit(False)
                End If
                Pump(i)
            Next
        End If
        GetSelectedPayrollsData = Cnt
    End Function
    Private Function GetSelectedPayrollsF() As String()
        Dim P() As String
        Dim Cnt As Integer
        Cnt = lvFiltered.CheckedItems.Count
        If Cnt > 0 Then
            ' multi-records, get selection as array
            ReDim P(Cnt - 1)
            ' run through all records
            For i As Integer = 0 To Cnt - 1
                ' Column 3 holds the generated file name.
                P(i) = lvFiltered.CheckedItems(i).SubItems(3).Text
                Pump(i)
            Next
        End If
        GetSelectedPayrollsF = P
    End Function
    Private Function GetSelectedPayrollsX() As String()
        Dim P() As String
        Dim Cnt As Integer
        Cnt = lvFiltered.CheckedItems.Count
        If Cnt > 0 Then
            ' multi-records, get selection as array
            ReDim P(Cnt - 1)
            ' run through all records
            For i As Integer = 0 To Cnt - 1
                ' Column 4 holds the generated XML content.
                P(i) = lvFiltered.CheckedItems(i).SubItems(4).Text
                Pump(i)
            Next
        End If
        GetSelectedPayrollsX = P
    End Function
    Private Sub SetFilesToPayroll(ByVal P() As String, ByVal F() As String, ByVal X() As String, ByVal Cls() As String, ByVal IRMark() As String, ByVal MinDt() As String, _
                                  ByVal MaxDt() As String, ByVal OffRef() As String, ByVal OffNo() As String, Stats() As VELROLIXSubmitter.SubmitterStats)
        ' P holds row index keys, and F, X and the Gen arrays are parallel to it. Each key must be
        ' present in lvFiltered, which holds because P was built from its checked rows.
        For i As Integer = 0 To UBound(P)
            Dim Itm As ListViewItem = lvAll.Items(P(i))
            Dim fItm As ListViewItem = lvFiltered.Items(P(i))
            ' Each value is written to both lists, because lvFiltered holds copies made by
            ' FilterList rather than the lvAll items themselves.
            Itm.SubItems(3).Text = F(i)
            fItm.SubItems(3).Text = F(i)
            Itm.SubItems(4).Text = X(i)
            fItm.SubItems(4).Text = X(i)
            Itm.SubItems(6).Text = IRMark(i)
            fItm.SubItems(6).Text = IRMark(i)
            Itm.SubItems(7).Text = Cls(i)
            fItm.SubItems(7).Text = Cls(i)
            Itm.SubItems(8).Text = MinDt(i)
            fItm.SubItems(8).Text = MinDt(i)
            Itm.SubItems(9).Text = MaxDt(i)
            fItm.SubItems(9).Text = MaxDt(i)
            Itm.SubItems(10).Text = OffRef(i)
            fItm.SubItems(10).Text = OffRef(i)
            Itm.SubItems(11).Text = OffNo(i)
            fItm.SubItems(11).Text = OffNo(i)

            ' Stats go into a Tag rather than Text, so the object survives for
            ' GetSelectedPayrollsData to pass to the submitter.
            Itm.SubItems(11).Tag = Stats(i)
            fItm.SubItems(11).Tag = Stats(i)
            Pump(i)
        Next
    End Sub
    Private Sub SetRFilesToPayroll(ByVal P() As String, ByVal F() As String, ByVal SF() As Boolean)
        ' One connection is opened for the whole loop and reused for each claimed update.
        Dim cnnDB As AlveNia.DataConnection.ConnectionObj = DataCon.Opencon
        For i As Integer = 0 To UBound(P)
            ' A receipt name goes into column 5 for each submitted row. The payroll is marked as
            ' claimed only when the form was asked to (SetEAClaimed) and that row's submission
            ' succeeded. P, F and SF must be the same length.
            Dim Itm As ListViewItem = lvAll.Items(P(i))
            Dim fItm As ListViewItem = lvFiltered.Items(P(i))
            Itm.SubItems(5).Text = F(i)
            fItm.SubItems(5).Text = F(i)
            Pump(i)
            ' The payroll id is stored in column 1's Tag and converted with Converters.CDecL
            ' before the update.
            If SF(i) AndAlso SetEAClaimed Then DataCon.SetEAClaimed(Converters.CDecL(CStr(Itm.SubItems(1).Tag)), cnnDB)
        Next
        ' Rebuilt from every row in lvAll, so RecFile also lists receipts from earlier
        ' submissions.
        SetRecFile()
    End Sub
    Private Sub SetRecFile()
        Dim iLst As Integer
        Dim Cnt As Integer
        ' Left as Nothing when no row has a receipt name in column 5.
        RecFile = Nothing
        Cnt = 0
        For iLst = 0 To lvAll.Items.Count - 1
            If lvAll.Items(iLst).SubItems(5).Text <> "" Then
                ReDim Preserve RecFile(Cnt)
                RecFile(Cnt) = lvAll.Items(iLst).SubItems(5).Text
                Cnt += 1
            End If
            Pump(iLst)
        Next
    End Sub
    Private Function HasAllRecFile() As Boolean
        Dim iLst As Integer

        ' Starts True, so an empty list counts as fully submitted; the first row without a receipt
        ' name makes it False.
        HasAllRecFile = True

        For iLst = 0 To lvAll.Items.Count - 1
            If lvAll.Items(iLst).SubItems(5).Text = "" Then
                HasAllRecFile = False
                Exit For
            End If
            Pump(iLst)
        Next
    End Function
    Private ReadOnly Property IsGeneratedAndSubmitted()
        Get
            Dim iLst As Integer
            Dim bXML As Boolean

            bXML = True
            ' Stops at the first checked row that fails and shows one message for it, so the user
            ' sees at most one reason per click.
            For iLst = 0 To lvFiltered.CheckedItems.Count - 1
                If CancelProcess.IsCancelled Then
                    bXML = False
                    Exit For
                ElseIf lvFiltered.CheckedItems(iLst).SubItems(3).Text = "" Then
                    ' hasn't been generated
                    MsgBox("The EPS has not been generated for PAYE Ref " & lvFiltered.CheckedItems(iLst).Text, MsgBoxStyle.Information, "   Submit EPS")
                    bXML = False
                    Exit For
                ElseIf lvFiltered.CheckedItems(iLst).SubItems(5).Text <> "" AndAlso My.Computer.FileSystem.FileExists(lvFiltered.CheckedItems(iLst).SubItems(5).Text) Then
                    'Test to see if receipt files exists, if it does then assume it's been submitted
                    MsgBox("The EPS for " & lvFiltered.CheckedItems(iLst).Text & " has already been submitted.", MsgBoxStyle.Information, "   Submit EPS")
                    bXML = False
                    Exit For
                ElseIf CancelProcess.IsCancelled Then
                    bXML = False
                    Exit For
                End If
            Next
            IsGeneratedAndSubmitted = bXML
        End Get
    End Property

    Private Sub GroupBox4_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox4.Enter

    End Sub
    Private Sub Pump(ByVal i As Long)
        ' Yields to the message loop on every 50th index, starting at 50; index 0 never pumps.
        If i > 0 And ((i Mod 50) = 0) Then
            Application.DoEvents()
        End If
    End Sub
    Private Sub ClearMsg(ByVal msg As String)
        ' The label's Tag keeps the message template, and the bar's Tag keeps the counter put in
        ' place of <CNTR>.
        lblProg.Tag = msg
        ' Only the counter is reset; the bar value is left as it is so progress keeps moving
        ' across phases.
        ProgressBar1.Tag = 0
        SetMsgSubmit()
    End Sub
    Private Sub SetMsgSubmit()
        ' For example, the template "Generating <CNTR> of 3 files" with counter 2 shows
        ' "Generating 2 of 3 files".
        lblProg.Text = Replace(CStr(lblProg.Tag), "<CNTR>", CStr(ProgressBar1.Tag))
    End Sub
    Private Sub IncPBSubmit(Optional ByVal IncTag As Boolean = True)
        If IncTag Then
            ' The bar's Tag holds an Object, and Option Strict Off lets it be added to
            ' numerically.
            ProgressBar1.Tag = ProgressBar1.Tag + 1
        End If
        ' The bar stops at Maximum instead of throwing, so callbacks beyond the planned count are
        ' harmless, though the counter still rises.
        If ProgressBar1.Value < ProgressBar1.Maximum Then
            ProgressBar1.Value = ProgressBar1.Value + 1
            Application.DoEvents()
        End If
        SetMsgSubmit()
    End Sub
    Private Sub InitPBSubmit(ByVal msg As String, ByVal Max As Long)
        ' Shows the bar and grows the form before setting the values, so the first message is
        ' visible at once.
        ShowHideProgressBar(True)
        lblProg.Tag = msg
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = 0
        ProgressBar1.Tag = 0
        ProgressBar1.Maximum = Max
        SetMsgSubmit()
    End Sub
End Class
