' A Windows Forms main window that connects menu items and buttons to the program's workflows:
' opening an XML document into a shared reference collection, submitting it with progress shown on
' the form, viewing a receipt, editing payrolls under a file lock, changing settings, backing up,
' restoring and browsing submission history. Most handlers create a dialog, copy paths, settings
' and callbacks into it from the shared Properties, Licensing and My.Application objects, then
' show it modally. The Refs collection is shared state: ExistEnBDoc loads a document into it, and
' SubmitBENS and ViewBENSRec then act on whatever it holds. When settings change the payrolls
' file, or a restore asks for an upgrade, the data connection is closed, given the payrolls file
' path, upgraded and reopened, in that order.
Option Explicit On
Imports System.IO

Friend Class mainMenu
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any exception from preparing the viewer is shown in a message box and not passed on, so
    ''' callers carry on either way.
    ''' </summary>
    Public Sub InitRefs()
        Try
            VELROLIXXmlViewer.HSDXMLViewer.InitViewer()
            My.Application.DoEvents()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Occurred")
        End Try
    End Sub

    ''' <summary>
    ''' True only while mainMenu_Load is running setOpt.
    ''' </summary>
    Dim fgLoading As Boolean

    ''' <summary>
    ''' Created with the form and reused by the open, submit and receipt actions, so a submission
    ''' uses the document most recently opened.
    ''' </summary>
    Private Refs As New RefsCol
    ''' <summary>
    ''' Built on the first ImportPayrolls call and kept for later calls.
    ''' </summary>
    Private PRRefs As VELROLIXPayrollImport.RefsCol
    Public opt1718 As Boolean
    Private IsValidating As Boolean = False

    ''' <summary>
    ''' Gives 2018 when opt1718 is set and the default 0 otherwise; because setOpt sets opt1718
    ''' during load, it is 2018 from then on unless a caller clears the public field.
    ''' </summary>
    Public ReadOnly Property UseTaxYrEnd As Integer
        Get
            If opt1718 Then UseTaxYrEnd = 2018
        End Get
    End Property
    Private Sub mainMenu_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load
        Me.Text = Licensing.AppName & "   By Valvatec Software"
        fgLoading = True
        ' Pumps pending messages so the new title is painted before setOpt runs.
        System.Windows.Forms.Application.DoEvents()
        Call setOpt()
        fgLoading = False
    End Sub

    Private Sub setOpt()
        Me.opt1718 = True
    End Sub

    Public Sub mnuExit_Click(eventSender As Object, eventArgs As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub
    Public Sub mnuPRDets_Click(eventSender As Object, eventArgs As EventArgs) Handles mnuPRDets.Click, PayrollBtn.Click
        ' The payroll lock is held until the modal dialog closes, so the lock covers the
        ' whole editing session.
        If Locking.LockPRFile("PAYROLL") Then
            ' The Finally releases the lock on every path: straight away when admin access is
            ' refused, after the dialog closes, or when any step throws.
            Try
            If My.Application.AdvSetting.AllowAdminAccess() Then
                ' The date controls are hidden after PrepForm and ShowPayrollV2 and before
                ' ShowDialog, so they are hidden when the dialog opens whatever those calls set.
                Dim Fm As New VELROLIXPayrollUser.Payrolls
                Fm.DataCon = My.Application.DataCon
                Fm.AppDataPath = Properties.AppDataPath
                Fm.TestMode = RTI.TestMode
                Fm.RE_ECON = Properties.RE_ECON
                Fm.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
                Fm.AdvSetting = My.Application.AdvSetting
                Fm.PrepForm()
                Fm.ShowPayrollV2()
                Fm.defDate.Visible = False
                Fm.lbldefDate.Visible = False
                Fm.lblcurrTaxYearEndDate.Visible = False
                Fm.currTaxYearEndDate.Visible = False
                Fm.ShowDialog()
            End If
            Finally
                Locking.UnlockPRFile("PAYROLL")
            End Try
        End If
    End Sub

    Public Sub mnuSet_Click(eventSender As Object, eventArgs As EventArgs) Handles mnuSet.Click, SettingsBtn.Click
        ' These paths are captured before the dialog so that changes made inside it can be
        ' detected afterwards.
        Dim ps As String = Properties.PayrollsFile
        Dim ds As String = Properties.DOCSFolder
        Dim FM As New AllaTix.frmSetup
        FM.RefreshExpDate = AddressOf Licensing.RefreshExpDateFromServer
        FM.AdvSetting = My.Application.AdvSetting
        FM.AppRef = Licensing.AppRef
        FM.AppDataPath = Properties.AppDataPath
        FM.opt2425.Visible = False
        FM.opt2526.Visible = False
        FM.ShowDialog()
        ' The connection is closed before its path changes and reopened only after
        ' UpgradeDB(False) has run with the new path in place.
        If ps <> Properties.PayrollsFile Then
            My.Application.DataCon.Close()
            My.Application.DataCon.Path = Properties.PayrollsFile
            My.Application.UpgradeDB(False)
            My.Application.DataCon.Open()
        End If
        If ds <> Properties.DOCSFolder Then
        End If
    End Sub

    Private Sub ExsDocBtn_Click(sender As System.Object, e As System.EventArgs) Handles ExsDocBtn.Click
        ' Whether the open succeeds, is cancelled or throws, the lines after the Try reset the
        ' cursor and re-enable the controls and both action buttons.
        Try
            ExistEnBDoc()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
        End Try
        EnableControls(True)
        Me.Cursor = Cursors.Default
        SubmitBtn.Enabled = True
        PrtReceiptBtn.Enabled = True
    End Sub

    Private Sub SubmitBtn_Click(sender As System.Object, e As System.EventArgs) Handles SubmitBtn.Click
        SubmitBENS()
    End Sub

    Private Sub PrtReceiptBtn_Click(sender As System.Object, e As System.EventArgs) Handles PrtReceiptBtn.Click
        ViewBENSRec()
    End Sub

    ''' <summary>
    ''' Groups rows by PAYEREF in first-seen order, returning the PRID of the first row for each
    ''' PAYEREF and filling NoRC with row counts at matching indexes; the dictionary maps each
    ''' PAYEREF to its slot. Example: PAYEREFs A, B, A give the PRIDs of rows 0 and 1 and NoRC = {2,
    ''' 1}. When R is Nothing, both the result and NoRC are Nothing.
    ''' </summary>
    Private Function getPRID(ByVal R() As ElriLor.cFPSImport.FPSRow, ByRef NoRC() As Long) As String()
        Dim PRIDs As New Dictionary(Of String, Long)
        Dim RetPRIDs() As String = Nothing
        Dim PRIDCounter As Long = 0
        Dim i As Integer
        NoRC = Nothing
        If R IsNot Nothing Then
            For i = 0 To UBound(R)
                If Not PRIDs.ContainsKey(R(i).PAYEREF) Then
                    PRIDs.Add(R(i).PAYEREF, PRIDCounter)
                    ReDim Preserve RetPRIDs(PRIDCounter)
                    RetPRIDs(PRIDCounter) = R(i).PRID
                    ReDim Preserve NoRC(PRIDCounter)
                    NoRC(PRIDCounter) = 1
                    PRIDCounter = PRIDCounter + 1
                Else
                    NoRC(PRIDs(R(i).PAYEREF)) += 1
                End If
            Next
        End If
        getPRID = RetPRIDs
    End Function

    ''' <summary>
    ''' Switches every menu entry and button listed here together, so one call locks or unlocks the
    ''' form's commands.
    ''' </summary>
    Private Sub EnableControls(ByVal fg As Boolean)
        mnuExit.Enabled = fg
        mnuFile.Enabled = fg
        mnuPRDets.Enabled = fg
        mnuPR.Enabled = fg
        mnuSet.Enabled = fg
        MainMenu1.Enabled = fg
        PrtReceiptBtn.Enabled = fg
        SubmitBtn.Enabled = fg
        ExsDocBtn.Enabled = fg
        BackupToolStripMenuItem.Enabled = fg
        HelpToolStripMenuItem.Enabled = fg
        HMRWebsiteRTIGuidanceToolStripMenuItem.Enabled = fg
        ContactUsToolStripMenuItem.Enabled = fg
        ToolStripSeparator1.Enabled = fg
        AboutToolStripMenuItem.Enabled = fg
        SubHistBtn.Enabled = fg
        SettingsBtn.Enabled = fg
        PayrollBtn.Enabled = fg
    End Sub

    Private Sub ExistEnBDoc()
        ' The tax year end and type are set on Refs before the file dialog opens, so they are set
        ' even when the user cancels.
        Refs.UseTaxYearEnd = UseTaxYrEnd
        Refs.Typ = "BENS"
        EnBCDGOpen.AddExtension = True
        EnBCDGOpen.CheckFileExists = True
        EnBCDGOpen.Multiselect = False
        EnBCDGOpen.DefaultExt = My.Application.DefExt
        Dim FPSFileName As String
        Dim initDir As String = Properties.FPSDefLoc
        If initDir <> "" Then EnBCDGOpen.InitialDirectory = initDir
        EnBCDGOpen.Filter = My.Application.FilterText
        EnBCDGOpen.FilterIndex = My.Application.FilterIndex
        If EnBCDGOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FPSFileName = EnBCDGOpen.FileName
            Me.Cursor = Cursors.WaitCursor
            ' Only names ending in .xml, in any case, are passed to OpenXMLDoc; any other chosen
            ' file is ignored.
            If EnBCDGOpen.FileName.EndsWith(".xml", System.StringComparison.OrdinalIgnoreCase) Then
                Refs.OpenXMLDoc(FPSFileName)
            End If
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub SubmitBENS()
        ' Submission runs only when Licensing.CheckTest returns True; afterwards the status label
        ' is cleared and the progress bar reset for the next run.
        If Licensing.CheckTest Then
            Refs.SubmitData(ProgressBar1, Label1, Me, False)
            Label1.Text = ""
            ProgressBar1.Value = ProgressBar1.Minimum
        End If
    End Sub

    Private Sub ViewBENSRec()
        Refs.ViewRec(False)
    End Sub

    Private Sub BackupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BackupToolStripMenuItem.Click
        Dim BU As New HSDRTIBackUp.cBackUp
        BU.AppDataPath = Properties.AppDataPath
        BU.UserSettings = Properties.UserSettingsFile
        BU.AppName = My.Application.Info.ProductName
        ' The backup target is shown before the backup is made, with Cancel as the default button;
        ' after success the path actually used, Location, is reported.
        If MsgBox("This will create a copy of the payrolls data and submission files in [" & BU.NextLocation & "].", MsgBoxStyle.Information + MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, "   Create Backup") = MsgBoxResult.Ok Then
            If BU.BackUpProcess Then
                MsgBox("Backup [" & BU.Location & "] has successfully been created", MsgBoxStyle.Exclamation, "   Create Backup")
            Else
                MsgBox("Failed to create Backup.", MsgBoxStyle.Exclamation, "   Create Backup")
            End If
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Call New aboutVELROLIX().ShowDialog()
    End Sub

    Private Sub HMRWebsiteRTIGuidanceToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles HMRWebsiteRTIGuidanceToolStripMenuItem.Click
        Process.Start(Links.RTIGuide)
    End Sub

    Private Sub ContactUsToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ContactUsToolStripMenuItem.Click
        Process.Start(Links.ContactUs)
    End Sub

    Private Sub SubmissionHistoryToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SubHistBtn.Click
        ' The history dialog gets these methods as delegates, so it can load payroll data, move
        ' receipts, name files and update status through them while it is open.
        Dim Fm As New VELROLIXSubmitter.SubHist
        Fm.APP_REF = Licensing.APP_REF
        Fm.AppRef = Licensing.AppRef
        Fm.AppDataPath = Properties.AppDataPath
        Fm.SubServer = Properties.SubServer
        Fm.SERVSTAT = Properties.SERVSTAT
        Fm.PopulatePRCB = AddressOf My.Application.DataCon.PopulatePRCB
        Fm.LoadPRDataForDPS = AddressOf PayrollsData.LoadPRDataForDPS
        Fm.MoveReceipt = AddressOf MoveXSL.MoveReceipt
        Fm.NextFileName = AddressOf Properties.NextFileName
        Fm.UpdStats = AddressOf SubStats.UpdateStatus
        Fm.ShowDialog()
    End Sub

    Private Function ImportPayrolls() As Boolean
        If PRRefs Is Nothing Then
            PRRefs = New VELROLIXPayrollImport.RefsCol(Properties.AppSettingsPath, Properties.UserSettingsFile, My.Application.AdvSetting, Properties.PAYROLLFolder, My.Application.DataCon, Properties.xmlPath, "RTISUB")
        End If
        Dim IM As New VELROLIXPayrollImport.PRDataMenu
        IM.Refs = PRRefs
        ' RefreshList is cleared before the dialog opens, so the function returns True only if the
        ' dialog sets it.
        IM.RefreshList = False
        IM.ShowDialog()
        ImportPayrolls = IM.RefreshList
    End Function

    Private Sub RestoreFromBackupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RestoreFromBackupToolStripMenuItem.Click
        Dim RF As New RTIRestore.cRestore(My.Application.Info.ProductName)
        Dim DoUpgrade As Boolean = False
        ' DoUpgrade is read only after Restore reports success; unless Restore changes it, no
        ' upgrade runs.
        If RF.Restore(DoUpgrade, Properties.BackUpFolder) Then
            If DoUpgrade Then
                ' Same close, repoint, upgrade and reopen order as after a settings change, but
                ' UpgradeDB is passed True here.
                My.Application.DataCon.Close()
                My.Application.DataCon.Path = Properties.PayrollsFile
                My.Application.UpgradeDB(True)
                My.Application.DataCon.Open()
            End If
        End If
    End Sub
End Class
