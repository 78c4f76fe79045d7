' Serves as the main menu form, sending menu items and toolbar buttons to shared private routines
' for each return type: FPS, NVR, EPS, EYU, P45, P60 and NEST. On load, setOpt derives a default
' tax-year-end into optTaxYear. The setup dialog can change it, and it is pushed into
' Refs.UseTaxYearEnd before FPS actions and into EXBMenu. Each return type keeps its own
' collection field, so documents opened in one session survive closing and reopening its dialog.
' Payroll, notification and NEST-employer screens run inside a named Locking.LockPRFile lock.
' Dialogs are configured through properties and delegates bound to Properties, RTI, MoveXSL and
' PayrollsData before ShowDialog.
Option Strict Off
Option Explicit On

Imports HSDDPS
Imports ElriLor
Imports VELROLIXSubmitter
Imports VELROLIXSubmitter.Misc
Imports VELROLIXPayrollUser
Imports AlveNia
Imports VELROLIXPayrollImport
Imports AllaTix
Friend Class mainMenu
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Set True only while mainMenu_Load runs setOpt, then cleared again.
	''' </summary>
	Private fgLoading As Boolean
    ''' <summary>
    ''' FPS document collection; every FPS routine sets Typ to "FPS" and, for most, UseTaxYearEnd
    ''' before calling into it, because the same instance is reused for the life of the form.
    ''' </summary>
    Private Refs As New RefsCol
    ''' <summary>
    ''' NVR document collection, kept separately from Refs so FPS and NVR documents do not mix.
    ''' </summary>
    Private NVRRefs As New RefsCol
    Private EASRefs As New RefsCol
    ''' <summary>
    ''' Handed to EYUMenu on every opening, so earlier-year documents stay loaded between openings.
    ''' </summary>
    Private EYURefs As New RefsCol
    Private P45Refs As New RefsCol
    Private P60Refs As New RefsCol
    ''' <summary>
    ''' Not created with the form; ImportPayrolls builds it on first use and then reuses the same
    ''' instance.
    ''' </summary>
    Private PRRefs As VELROLIXPayrollImport.RefsCol
    ''' <summary>
    ''' Given to EPSMenu by ShowEPSImport each time, whether reached from the menu or from the EPS
    ''' form's ShowEPS delegate.
    ''' </summary>
    Private EPSRefs As New RefsCol
    ''' <summary>
    ''' Tax year last picked in EYUMenu, read back after the dialog closes and passed to LoadList on
    ''' the next opening; empty until the first round trip.
    ''' </summary>
    Private EYU_YR As String
    Private NESTUpdCSRefs As New RefsCol
    Private NESTEnrEmpRefs As New RefsCol
    ''' <summary>
    ''' Starts as Nothing; NESTEmployers receives it and hands back whatever it holds after its
    ''' dialog, so that form can create or replace it.
    ''' </summary>
    Private NestRefs As ValneRia.RefsCol
    '---------------------------------------------------------------------------------------
    ' Procedure : InitRefs
    ' DateTime  : 04/12/2007 09:27
    ' Purpose   : Called from mdiMain in Application.DoEvents
    '               This StartUp Delay allows the MainForm to display while the Main XMLViewer
    '               is being Initialised in the background.
    '---------------------------------------------------------------------------------------
    '
    Public Sub InitRefs()
        ' A failure while initialising the viewer is shown to the user and swallowed, so startup
        ' carries on without the viewer being ready.
        Try
            VELROLIXXmlViewer.HSDXMLViewer.InitViewer()
            ' Lets pending window messages run after the viewer initialises, keeping the form
            ' responsive.
            My.Application.DoEvents()
        Catch ex As Exception
            ' An error occurred, so just ignore it for now
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Occurred")
        End Try
    End Sub

    ''' <summary>
    ''' Receipt path from the last successful EPS submission in this session; empty means ViewEPSRec
    ''' reports that nothing has been submitted yet.
    ''' </summary>
    Public EPSRecFile As String = ""
    ''' <summary>
    ''' Round-trips through EYUMenu.DataEntryRecPth, so the last earlier-year receipt is remembered
    ''' between openings.
    ''' </summary>
    Public EYURecFile As String = ""
    ''' <summary>
    ''' Year in which the selected tax year ends, for example 2026 for 2025/2026; set by setOpt on
    ''' load and overwritten from frmSetup.TaxYear after the settings dialog.
    ''' </summary>
    Public optTaxYear As Integer
    ''' <summary>
    ''' Read-only view of optTaxYear used wherever a collection or dialog needs the tax-year-end.
    ''' </summary>
    Public ReadOnly Property UseTaxYrEnd() As Integer
        Get
            Return optTaxYear
        End Get
    End Property

    Private Sub mainMenu_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The title combines the licensed application name with a fixed suffix.
        Me.Text = Licensing.AppName & "   By " & "Valvatec Software"
        ' fgLoading brackets setOpt so that anything consulting it can tell the form is still
        ' loading.
        fgLoading = True
        ' Pumps pending messages so the form can paint before the tax year is chosen.
        Application.DoEvents()
        setOpt()
        fgLoading = False
    End Sub

    ''' <summary>
    ''' Picks the default tax-year-end from today's date. The branches run from newest to oldest, so
    ''' the first cut-off that today has passed decides the year. For example, a day just after the
    ''' cut-off in the 2024 literal but before the one in the 2025 literal fails the first test,
    ''' passes the second, and gives 2025. Any day before the oldest cut-off falls to 2019, and
    ''' every day past the newest one keeps giving 2026.
    ''' </summary>
    Private Sub setOpt()
        If Now.Date > #4/5/2025# Then
            ' Use 2025/2026
            optTaxYear = 2026
        ElseIf Now.Date > #4/5/2024# Then
            ' Use 2024/2025
            optTaxYear = 2025
        ElseIf Now.Date > #4/5/2023# Then
            ' Use 2023/2024
            optTaxYear = 2024
        ElseIf Now.Date > #4/5/2022# Then
            ' Use 2022/2023
            optTaxYear = 2023
        ElseIf Now.Date > #4/5/2021# Then
            ' Use 2021/2022
            optTaxYear = 2022
        ElseIf Now.Date > #4/5/2020# Then
            ' Use 2020/2021
            optTaxYear = 2021
        ElseIf Now.Date > #4/5/2019# Then
            ' Use 2019/2020
            optTaxYear = 2020
        Else
            ' Use 2018/2019
            optTaxYear = 2019
        End If
    End Sub

    ''' <summary>
    ''' Maps optTaxYear to a four-character string. Years 2021 to 2026 come back as themselves, 2020
    ''' gives "1920" and 2019 gives "1819". Any other value, such as 2027, matches no case and falls
    ''' through to the empty string.
    ''' </summary>
    Public Function GetEPSYear() As String
        ' Reuturn the 2 alternate year endings depending on Option Tax Year
        Select Case optTaxYear
            Case 2026
                Return "2026"
            Case 2025
                Return "2025"
            Case 2024
                Return "2024"
            Case 2023
                Return "2023"
            Case 2022
                Return "2022"
            Case 2021
                Return "2021"
            Case 2020
                Return "1920"
            Case 2019
                Return "1819"
        End Select
        Return ""
    End Function
    '
    'UPGRADE_WARNING: Event mnuExit.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="3EE01A6C-6C48-4751-9A90-C7A9E745A19A"'
    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : mnuPRDets_Click
    ' DateTime  : 04/12/2007 09:28
    ' Purpose   :
    '---------------------------------------------------------------------------------------
    '
    'UPGRADE_WARNING: Event mnuPRDets.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="3EE01A6C-6C48-4751-9A90-C7A9E745A19A"'
    Public Sub mnuPRDets_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPR.Click, PayrollBtn.Click
        ' The lock is taken before the admin check, so a user without admin access still takes and
        ' then releases the lock but sees nothing; if the lock cannot be taken, nothing happens at
        ' all.
        If Locking.LockPRFile("PAYROLL") Then
            If My.Application.AdvSetting.AllowAdminAccess Then
                Dim payrollForm As Payrolls
                payrollForm = New Payrolls
                ' Connection, paths, mode and settings are assigned first. PrepForm and
                ' ShowPayrollV2 run next, and only afterwards are the default-date and
                ' tax-year-end controls hidden, so those hides override whatever the two calls
                ' set.
                With payrollForm
                    .ShowCeased = True
                    .DataCon = My.Application.DataCon
                    .AppDataPath = Properties.AppDataPath
                    .TestMode = RTI.TestMode
                    .RE_ECON = Properties.RE_ECON
                    .CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
                    .AdvSetting = My.Application.AdvSetting
                    .PrepForm()
                    .ShowPayrollV2()
                    .defDate.Visible = False
                    .lbldefDate.Visible = False
                    .lblcurrTaxYearEndDate.Visible = False
                    .currTaxYearEndDate.Visible = False
                    .ImportPRBtn.Visible = True
                    ' Gives the payroll form a callback into ImportPayrolls in this form; the
                    ' Boolean it returns comes from PRDataMenu.RefreshList.
                    .ImpPayroll = New VELROLIXPayrollUser.Delegates.ImportPayrolls(AddressOf ImportPayrolls)

                    .ShowDialog()

                End With
            End If
            ' Runs whether or not admin access was allowed, so every successful LockPRFile call
            ' here is matched by an unlock once the dialog has closed.
            Locking.UnlockPRFile("PAYROLL")
        End If
    End Sub

    Public Sub mnuEPSImport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEPSImport.Click
        ShowEPSImport()
    End Sub

    ''' <summary>
    ''' Passes the same EPSRefs instance on every opening so EPS documents persist; EPSDataSubmit
    ''' also hands this method to the EPS form as its ShowEPS delegate.
    ''' </summary>
    Private Sub ShowEPSImport()
        EPSMenu.Refs = EPSRefs
        EPSMenu.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each menu item in this group and its matching toolbar button call the same private routine,
    ''' so behaviour changes belong in the routine, not in the handlers.
    ''' </summary>
    Private Sub mnuFPSNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFPSNew.Click
        NewFPSDoc()
    End Sub

    Private Sub mnuFPSExst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFPSExst.Click
        ExistFPSDoc()
    End Sub

    Private Sub mnuFPSValid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFPSValid.Click
        ValidFPS()
    End Sub

    Private Sub mnuFPSSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFPSSubmit.Click
        SubmitFPS()
    End Sub

    Private Sub mnuFPSViewRec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFPSViewRec.Click
        ViewFPSRec()
    End Sub

    Private Sub mnuEPSData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEPSData.Click
        EPSDataSubmit()
    End Sub

    Private Sub mnuEPSViewRec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEPSViewRec.Click
        ViewEPSRec()
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : mnuNot_Click
    ' DateTime  : 11/12/2007 09:29
    ' Purpose   :
    '---------------------------------------------------------------------------------------
    '
    'UPGRADE_WARNING: Event mnuNot.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="3EE01A6C-6C48-4751-9A90-C7A9E745A19A"'
    Public Sub mnuNot_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNotRet.Click
        ' Retrieval runs under the "DPS" lock, which mnuNotExp_Click also takes. The unlock sits
        ' after the Try, so the lock is released even when ShowDPS throws.
        If Locking.LockPRFile("DPS") Then
            Try
                ShowDPS()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Retrieve Notifications")
            End Try
            Locking.UnlockPRFile("DPS")
        End If
    End Sub

    ''' <summary>
    ''' The dialog opens only when Licensing.CheckTest returns True. It receives the notification
    ''' folders, vendor details and settings files from Properties, plus delegates for naming,
    ''' validating and moving files and for loading payroll data. This retrieve variant also sets
    ''' the PGL1 and PGL2 folders, which ShowDPSExp does not.
    ''' </summary>
    Private Sub ShowDPS()
        If Licensing.CheckTest() Then
            Dim DPSD9 As New frmDPS
            DPSD9._DataCon = My.Application.DataCon
            DPSD9.TestMode = RTI.TestMode
            DPSD9.RTINOTFolder = Properties.RTINOTFolder
            DPSD9.P9NOTFolder = Properties.P9NOTFolder
            DPSD9.P6NOTFolder = Properties.P6NOTFolder
            DPSD9.SL1NOTFolder = Properties.SL1NOTFolder
            DPSD9.SL2NOTFolder = Properties.SL2NOTFolder
            DPSD9.PGL1NOTFolder = Properties.PGL1NOTFolder
            DPSD9.PGL2NOTFolder = Properties.PGL2NOTFolder
            DPSD9.ARNOTFolder = Properties.ARNOTFolder
            DPSD9.NOTNOTFolder = Properties.NOTNOTFolder
            DPSD9.SERVSTAT = Properties.SERVSTAT
            DPSD9.VENDORID = Properties.VENDORID
            DPSD9.DPSNextFileName = New HSDDPS.DPSNextFileName(AddressOf Properties.NextFileName)
            DPSD9.ValidateFolder = New HSDDPS.ValidateFolder(AddressOf RTI.ValidateFolder)
            ' Gives the dialog a reference back to this form.
            DPSD9.MenuForm = Me
            DPSD9.MoveDPS = New HSDDPS.MoveDPS(AddressOf MoveXSL.MoveDPS)
            DPSD9.LoadPRDataForDPS = New HSDDPS.LoadPRDataForDPS(AddressOf PayrollsData.LoadPRDataForDPS)
            DPSD9.SettingsFile = Properties.UserSettingsFile
            DPSD9.AppSettingsFile = Properties.SettingsFile
            DPSD9.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Export counterpart of ShowDPS. It uses the NextFileNameA and MoveDPSA delegate types, passes
    ''' a default path and the CSV date format, and skips the PGL folders.
    ''' </summary>
    Private Sub ShowDPSExp()
        If Licensing.CheckTest() Then
            Dim DPSD9 As New HSDDPS.frmDPSExp()
            DPSD9.SettingsFile = Properties.UserSettingsFile
            DPSD9.AppSettingsFile = Properties.SettingsFile
            DPSD9.DataCon = My.Application.DataCon
            DPSD9.TestMode = RTI.TestMode
            DPSD9.RTINOTFolder = Properties.RTINOTFolder
            DPSD9.P9NOTFolder = Properties.P9NOTFolder
            DPSD9.P6NOTFolder = Properties.P6NOTFolder
            DPSD9.SL1NOTFolder = Properties.SL1NOTFolder
            DPSD9.SL2NOTFolder = Properties.SL2NOTFolder
            DPSD9.ARNOTFolder = Properties.ARNOTFolder
            DPSD9.NOTNOTFolder = Properties.NOTNOTFolder
            DPSD9.SERVSTAT = Properties.SERVSTAT
            DPSD9.VENDORID = Properties.VENDORID
            DPSD9.DPSNextFileName = New HSDDPS.DPSNextFileNameA(AddressOf Properties.NextFileNameA)
            DPSD9.ValidateFolder = New HSDDPS.ValidateFolder(AddressOf RTI.ValidateFolder)
            DPSD9.MenuForm = Me
            DPSD9.MoveDPS = New HSDDPS.MoveDPSA(AddressOf MoveXSL.MoveDPS)
            DPSD9.DefPath = Properties.NOTDefLoc
            DPSD9.LoadPRDataForDPS = New HSDDPS.LoadPRDataForDPS(AddressOf PayrollsData.LoadPRDataForDPS)
            DPSD9.CSVDateFormat = My.Application.AdvSetting.DateFormat

            DPSD9.ShowDialog()
            ' A default location is written back only when none is saved yet, so the first folder
            ' chosen becomes the remembered one and later choices do not replace it.
            If Properties.NOTDefLoc = "" Then Properties.NOTDefLoc = DPSD9.DefPath

        End If
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : mnuSet_Click
    ' DateTime  : 06/12/2007 14:09
    ' Purpose   : Set Preference Form Lanaunching
    '---------------------------------------------------------------------------------------
    '


    'UPGRADE_WARNING: Event mnuSet.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="3EE01A6C-6C48-4751-9A90-C7A9E745A19A"'
    Public Sub mnuSet_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSet.Click, SettingsBtn.Click
        ' Opens the settings dialog for admin users and applies two results afterwards: the chosen
        ' tax year and any change to the payrolls file path.
        Dim frm As frmSetup
        Dim ptr As String
        If My.Application.AdvSetting.AllowAdminAccess Then
            ' Records the payrolls file path before the dialog, so a change made inside it can be
            ' detected afterwards.
            ptr = Properties.PayrollsFile
            frm = New frmSetup
            With frm
                .AFImp = My.Application.FldrImp
                .RefreshExpDate = New AllaTix.frmSetup.RefreshExpiryDate(AddressOf Licensing.RefreshExpDateFromServer) ' RefreshExpDateFromServer
                .AdvSetting = My.Application.AdvSetting
                .AppRef = Licensing.AppRef
                .AppDataPath = Properties.AppDataPath
                ' Sends the current year in and reads it back at the end, so a choice made in
                ' setup changes the year used by later FPS, EPS-form and expenses actions.
                .TaxYear = optTaxYear
                .opt2526.Enabled = True
                .opt2425.Enabled = True
                .optHTY.Enabled = True

                .ShowDialog()
            End With
            ' optTaxYear is copied back even if the user closes the dialog without changing
            ' anything, in which case it is unchanged.
            optTaxYear = frm.TaxYear
            ' When the path changed, the connection is closed before Path is reassigned, the
            ' database upgrade runs against the new file with False, and only then is the
            ' connection reopened.
            If ptr <> Properties.PayrollsFile Then
                My.Application.DataCon.Close()
                My.Application.DataCon.Path = Properties.PayrollsFile
                My.Application.UpgradeDB(False)
                My.Application.DataCon.Open()
            End If

        End If
    End Sub
    Private Sub FPSNewDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPSNewDocBtn.Click
        NewFPSDoc()
    End Sub

    Private Sub FPSExsDocBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPSExsDocBtn.Click
        Try
            ' The automatic generate-and-submit path is taken only when the licence type is "PRO"
            ' and AutoProcess is on; everyone else gets the plain open-document path.
            If Licensing.AppTypeRef = "PRO" And My.Application.AdvSetting.AutoProcess Then
                AutoExistFPSDoc()
            Else
                ExistFPSDoc()
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
        End Try
        ' Runs after either path and after any exception, because AutoExistFPSDoc disables the
        ' controls while it works and an error would otherwise leave the form unusable.
        EnableControls(True)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        FPSValidateBtn.Enabled = True
        FPSSubmitBtn.Enabled = True
        FPSPrtReceiptBtn.Enabled = True

    End Sub

    Private Sub FPSValidateBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPSValidateBtn.Click
        ValidFPS()
    End Sub

    Private Sub FPSSubmitBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPSSubmitBtn.Click
        SubmitFPS()
    End Sub

    Private Sub FPSPrtReceiptBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPSPrtReceiptBtn.Click
        ViewFPSRec()
    End Sub

    Private Sub OpenTemplateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenTemplateToolStripMenuItem.Click
        NewNVRDoc()
    End Sub

    Private Sub ImportFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportFileToolStripMenuItem.Click
        ExistNVRDoc()
    End Sub

    Private Sub ValidateDataToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValidateDataToolStripMenuItem.Click
        ValidNVR()
    End Sub

    Private Sub SubmitDataToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SubmitDataToolStripMenuItem.Click
        SubmitNVR()
    End Sub

    Private Sub ViewReceiptToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewReceiptToolStripMenuItem.Click
        ViewNVRRec()
    End Sub

    Private Sub DPSBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DPSBtn.Click
        ShowDPS()
    End Sub

    Private Sub NVROTBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NVROTBtn.Click
        NewNVRDoc()
    End Sub

    Private Sub NVRIFBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NVRIFBtn.Click
        ExistNVRDoc()
    End Sub

    Private Sub NVRVDBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NVRVDBtn.Click
        ValidNVR()
    End Sub

    Private Sub NVRSDBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NVRSDBtn.Click
        SubmitNVR()
    End Sub

    Private Sub NVRVRBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NVRVRBtn.Click
        ViewNVRRec()
    End Sub


    Private Sub EPSDEnSBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSDEnSBtn.Click
        EPSDataSubmit()
    End Sub

    Private Sub EPSPrtReceiptBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EPSPrtReceiptBtn.Click

        ViewEPSRec()
    End Sub

#Region "FPS"
    ''' <summary>
    ''' Checks that the FPS folder is valid before anything else and stops silently if it is not.
    ''' Only then are the tax-year-end and type set on the shared collection and a new document
    ''' created under a wait cursor.
    ''' </summary>
    Private Sub NewFPSDoc()
        Dim typ As String = "FPS"
        If Not RTI.ValidateFolder(typ, "New Document") Then
            Exit Sub
        End If
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Refs.UseTaxYearEnd = UseTaxYrEnd
        Refs.Typ = "FPS"
        Refs.NewDoc()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ' Create a Simple template
    Private Sub NewSimpleFPSDoc()
        Dim typ As String = "FPS"
        If Not RTI.ValidateFolder(typ, "New Document") Then
            Exit Sub
        End If
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Refs.UseTaxYearEnd = UseTaxYrEnd
        Refs.Typ = "FPS"
        ' Same steps as NewFPSDoc, except that the collection builds its simple template.
        Refs.NewSimpleDoc()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Automatic FPS path: the user picks a file, which is opened by extension and validated with
    ''' progress shown. Output files are then generated per PAYE reference or for the single
    ''' payroll, the size limit is checked, and the files are submitted. The document is marked
    ''' Submitted with its receipt only when the importer reports success.
    ''' </summary>
    Private Sub AutoExistFPSDoc()
        Dim PRID As String
        Dim FilePth As String
        Dim docRef As RefsCol.Ref

        Refs.UseTaxYearEnd = UseTaxYrEnd
        Refs.Typ = "FPS"

        FPSCDGOpen.AddExtension = True
        FPSCDGOpen.CheckFileExists = True
        FPSCDGOpen.Multiselect = False
        FPSCDGOpen.DefaultExt = My.Application.DefExt

        Dim DefLoc As String
        DefLoc = Properties.FPSDefLoc

        If DefLoc <> "" Then
            FPSCDGOpen.InitialDirectory = DefLoc
        End If
        ' Always uses the full filter set (True), since this path is only reached for the "PRO"
        ' licence type.
        FPSCDGOpen.Filter = My.Application.FilterText(True)
        FPSCDGOpen.FilterIndex = My.Application.FilterIndex(True)

        Dim result As Windows.Forms.DialogResult
        result = FPSCDGOpen.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            FilePth = FPSCDGOpen.FileName
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Extension checks ignore case, so "PAY.XML" opens as XML and "pay.Csv" as CSV; any
            ' other extension goes to OpenDoc.
            If FPSCDGOpen.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                docRef = Refs.OpenXMLDoc(FilePth)
            ElseIf FPSCDGOpen.FileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                docRef = Refs.OpenCSVDoc(FilePth)
            Else
                docRef = Refs.OpenDoc(FilePth)
            End If
            ' Disables every control for the whole generate-and-submit run, so no second action
            ' can start while the progress bar is being driven.
            EnableControls(False)
            Refs.UseTaxYearEnd = UseTaxYrEnd
            ' When opening failed and no document came back, everything below is skipped and only
            ' the cleanup at the end runs.
            If Not docRef Is Nothing Then
                If Refs.Validate(ProgressBar1, Label1, docRef) Then

                    ' These arrays start as Nothing and are handed to the generator and then to
                    ' AutoSub, so both calls see the same file-name and row-count data.
                    Dim PrCol() As String = Nothing
                    Dim PrID_FileNames() As String = Nothing   ' This is an array that holds the new file names to be used by the multiple
                    ' Payroll funtionality
                    ' This allows the import functions to determine if a single file is being generated.
                    Dim NoRows() As Integer = Nothing
                    ' This is use to Store the No RC for a PRID
                    Dim NoRC() As Long = Nothing

                    ' RC is taken from the importer and becomes the progress bar's maximum, so
                    ' generation progress is shown against it.
                    Dim RC As Long = docRef.FPSImporter.RC
                    docRef.FPSImporter.GenLbl = Label1
                    docRef.FPSImporter.GenPB = ProgressBar1
                    ProgressBar1.Minimum = 0
                    ProgressBar1.Value = 0
                    ProgressBar1.Maximum = RC
                    My.Application.DoEvents()
                    Dim genFiles() As String
                    ' With UsePAYERefFromSS on, rows are grouped by PAYE reference through
                    ' getPRID, and one generation run covers several payrolls using the
                    ' per-reference row counts in NoRC. Otherwise every row is generated under the
                    ' importer's single PayrollID.
                    If My.Application.AdvSetting.UsePAYERefFromSS Then
                        PrCol = getPRID(docRef.FPSImporter.Rows, NoRC)
                        genFiles = docRef.FPSImporter.GenerateFileForMulitPayroll(PrCol, RC, PrID_FileNames, NoRows, NoRC)
                    Else
                        genFiles = docRef.FPSImporter.GenerateFileForSinglePR(docRef.FPSImporter.PayrollID, RC, PrID_FileNames, NoRows)
                    End If
                    EnableControls(True)
                    If Not genFiles Is Nothing Then
                        ' The HasSplitFile(True) result is passed as the EvenPayDates argument to
                        ' the single-payroll AutoSub call below.
                        Dim EvenPayDates As Boolean = docRef.FPSImporter.HasSplitFile(True)
                        PRID = docRef.FPSImporter.PayrollID
                        Dim FILE() As String = genFiles
                        ' When any generated file is over the size limit, nothing is submitted.
                        ' UBound(genFiles) = 0 means exactly one file, which selects the
                        ' single-file wording of the message.
                        If RTI.IsFileToLarge(Properties.FPSFolder, genFiles) Then
                            ' File is to Large to Submit
                            If UBound(genFiles) = 0 Then
                                ' One File
                                MsgBox("The file to be submitted is too large.  The file can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.Exclamation, "   Submission to Goverment Gateway")
                            Else
                                ' Multiple Files
                                MsgBox("One or more of the files to be submitted is too large.  The files can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.Exclamation, "   Submission to Goverment Gateway")
                            End If
                        Else
                            If My.Application.AdvSetting.UsePAYERefFromSS Then
                                docRef.FPSImporter.AutoSub(FILE, PrID_FileNames, PrCol, NoRows, False)
                            Else
                                docRef.FPSImporter.AutoSub(FILE, PrID_FileNames, EvenPayDates, NoRows)
                            End If
                            ' The document's status and receipt are updated only after the
                            ' importer confirms submission, so a failed or cancelled submit leaves
                            ' the document as it was.
                            If docRef.FPSImporter.Submitted Then
                                docRef.Status = RefsCol.Ref.DocStatus.Submitted
                                docRef.RecFile = docRef.FPSImporter.RecFile
                            End If
                        End If
                    End If
                End If
            End If
            ' Cleanup runs after every outcome once a file was chosen: the label is cleared,
            ' progress is reset to its minimum, controls are re-enabled and the cursor is
            ' restored.
            Label1.Text = ""
            ProgressBar1.Value = ProgressBar1.Minimum
            EnableControls(True)
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If

    End Sub
    ''' <summary>
    ''' Builds the distinct payroll list keyed by PAYE reference. The dictionary maps each reference
    ''' to its slot, the first row seen for a reference supplies that slot's PRID, and NoRC counts
    ''' the rows per reference. For example, rows with references A, B, A and PRIDs 1, 2, 3 give
    ''' prids {1, 2} and NoRC {2, 1}. When R is Nothing or empty, the loop never runs and both
    ''' results come back as Nothing.
    ''' </summary>
    Private Function getPRID(ByVal R() As ElriLor.cFPSImport.FPSRow, ByRef NoRC() As Long) As String()
        'This function Creates a Distinct list of PRID's
        Dim i As Integer
        Dim PR As New Dictionary(Of String, Long)
        Dim prids() As String = Nothing
        Dim count As Long = 0
        ' Cleared first, so a caller's earlier counts never leak into the result.
        NoRC = Nothing
        If Not R Is Nothing Then
            For i = 0 To UBound(R)
                If Not PR.ContainsKey(R(i).PAYEREF) Then
                    PR.Add(R(i).PAYEREF, count)
                    ' Both arrays grow together one slot at a time, so prids(n) and NoRC(n) always
                    ' describe the same PAYE reference.
                    ReDim Preserve prids(count)
                    prids(count) = R(i).PRID
                    ReDim Preserve NoRC(count)
                    NoRC(count) = 1
                    count += 1
                Else
                    Dim idx As Long = PR.Item(R(i).PAYEREF)
                    NoRC(idx) += 1
                End If

            Next
        End If
        Return prids

    End Function

    ''' <summary>
    ''' Sets Enabled on one fixed list of menu items and buttons to fg; only the items listed here
    ''' are changed.
    ''' </summary>
    Private Sub EnableControls(ByVal fg As Boolean)
        mnuExit.Enabled = fg
        mnuFile.Enabled = fg
        mnuPR.Enabled = fg
        mnuRet.Enabled = fg
        mnuNot.Enabled = fg
        mnuSet.Enabled = fg
        MainMenu1.Enabled = fg
        DPSBtn.Enabled = fg
        FPSPrtReceiptBtn.Enabled = fg
        FPSSubmitBtn.Enabled = fg
        FPSValidateBtn.Enabled = fg
        FPSExsDocBtn.Enabled = fg
        FPSNewDocBtn.Enabled = fg
        mnuFPS.Enabled = fg
        mnuFPSNew.Enabled = fg
        mnuFPSExst.Enabled = fg
        mnuFPSValid.Enabled = fg
        mnuFPSSubmit.Enabled = fg
        mnuFPSViewRec.Enabled = fg
        EPSPrtReceiptBtn.Enabled = fg
        EPSDEnSBtn.Enabled = fg
        mnuEPS.Enabled = fg
        mnuEPSData.Enabled = fg
        mnuEPSViewRec.Enabled = fg
        NVRVRBtn.Enabled = fg
        NVRSDBtn.Enabled = fg
        NVRVDBtn.Enabled = fg
        NVRIFBtn.Enabled = fg
        NVROTBtn.Enabled = fg
        mnuNVR.Enabled = fg
        OpenTemplateToolStripMenuItem.Enabled = fg
        ImportFileToolStripMenuItem.Enabled = fg
        ValidateDataToolStripMenuItem.Enabled = fg
        SubmitDataToolStripMenuItem.Enabled = fg
        ViewReceiptToolStripMenuItem.Enabled = fg

        mnuRetEYU.Enabled = fg
        BackupToolStripMenuItem.Enabled = fg
        HelpToolStripMenuItem.Enabled = fg
        HMRWebsiteRTIGuidanceToolStripMenuItem.Enabled = fg
        ContactUsToolStripMenuItem.Enabled = fg
        ToolStripSeparator1.Enabled = fg
        AboutToolStripMenuItem.Enabled = fg
        mnuForms.Enabled = fg
        P45ToolStripMenuItem.Enabled = fg
        P60ToolStripMenuItem.Enabled = fg
        SubmissionHistoryToolStripMenuItem.Enabled = fg
        FPSNewSimpDoc.Enabled = fg
        SubHistBtn.Enabled = fg
        SettingsBtn.Enabled = fg
        PayrollBtn.Enabled = fg
        SubHistBtn2.Enabled = fg
        mnuNotRet.Enabled = fg
        mnuNotExp.Enabled = fg
        mnuEPSImport.Enabled = fg
        ReportsToolStripMenuItem.Enabled = fg
        PeriodOfInactivityToolStripMenuItem.Enabled = fg
        EmploymentAllowanceToolStripMenuItem.Enabled = fg

    End Sub

    ''' <summary>
    ''' Manual counterpart of AutoExistFPSDoc: it only opens the chosen file into Refs, and the
    ''' returned document reference is not used here.
    ''' </summary>
    Private Sub ExistFPSDoc()
        Dim FilePth As String

        Refs.UseTaxYearEnd = UseTaxYrEnd

        Refs.Typ = "FPS"

        FPSCDGOpen.AddExtension = True
        FPSCDGOpen.CheckFileExists = True
        FPSCDGOpen.Multiselect = False
        FPSCDGOpen.DefaultExt = My.Application.DefExt

        Dim DefLoc As String
        DefLoc = Properties.FPSDefLoc

        If DefLoc <> "" Then
            FPSCDGOpen.InitialDirectory = DefLoc
        End If
        ' "PRO" licences get the full filter list and the application's preferred index; all other
        ' licences get the reduced list with the first filter selected.
        If Licensing.AppTypeRef = "PRO" Then
            FPSCDGOpen.Filter = My.Application.FilterText(True)
            FPSCDGOpen.FilterIndex = My.Application.FilterIndex(True)
        Else
            FPSCDGOpen.Filter = My.Application.FilterText(False)
            FPSCDGOpen.FilterIndex = 1
        End If

        Dim result As Windows.Forms.DialogResult
        result = FPSCDGOpen.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            FilePth = FPSCDGOpen.FileName
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            If FPSCDGOpen.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                Refs.OpenXMLDoc(FilePth)
            ElseIf FPSCDGOpen.FileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                Refs.OpenCSVDoc(FilePth)
            Else
                Refs.OpenDoc(FilePth)
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Shared by ValidFPS and ValidNVR, so a validation request of either type while one is running
    ''' returns immediately.
    ''' </summary>
    Private IsValidating As Boolean = False

    Private Sub ValidFPS()
        If IsValidating Then Exit Sub

        IsValidating = True
        Try

        ' The tax-year-end is refreshed before validating, since optTaxYear may have changed in
        ' settings since the document was opened.
        Refs.UseTaxYearEnd = UseTaxYrEnd

        Refs.Validate(ProgressBar1, Label1)
        Label1.Text = ""
        ProgressBar1.Value = ProgressBar1.Minimum

        Finally
            ' Cleared in Finally, so an exception from Validate cannot leave both validation
            ' routines permanently blocked.
            IsValidating = False
        End Try
    End Sub

    Private Sub SubmitFPS()
        ' Submission happens only when Licensing.CheckTest returns True; this form is passed as
        ' the third argument, whereas SubmitNVR passes Nothing there.
        If Licensing.CheckTest Then
            Refs.SubmitData(ProgressBar1, Nothing, Me, True)
        End If
    End Sub

    Private Sub ViewFPSRec()
        Refs.ViewRec(False)
    End Sub
#End Region

#Region "NVR"
    ''' <summary>
    ''' Unlike NewFPSDoc, this does not set a tax-year-end on the NVR collection.
    ''' </summary>
    Private Sub NewNVRDoc()
        Dim typ As String = "NVR"
        If Not RTI.ValidateFolder(typ, "New Document") Then
            Exit Sub
        End If
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        NVRRefs.Typ = "NVR"
        NVRRefs.NewDoc()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub ExistNVRDoc()
        Dim FilePth As String

        NVRRefs.Typ = "NVR"

        NVRCDGOpen.AddExtension = True
        NVRCDGOpen.CheckFileExists = True
        NVRCDGOpen.Multiselect = False
        NVRCDGOpen.DefaultExt = My.Application.DefExt
        ' Always uses the reduced filter list (False); only the selected index depends on the
        ' licence type.
        NVRCDGOpen.Filter = My.Application.FilterText(False)
        Dim DefLoc As String
        DefLoc = Properties.NVRDefLoc

        If DefLoc <> "" Then
            NVRCDGOpen.InitialDirectory = DefLoc
        End If

        If Licensing.AppTypeRef = "PRO" Then
            NVRCDGOpen.FilterIndex = My.Application.FilterIndex(False)
        Else
            NVRCDGOpen.FilterIndex = 1
        End If

        Dim result As Windows.Forms.DialogResult = NVRCDGOpen.ShowDialog()

        If result = Windows.Forms.DialogResult.OK Then
            FilePth = NVRCDGOpen.FileName
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' There is no CSV branch here: any file not ending in .xml, whatever its case, goes to
            ' OpenDoc.
            If NVRCDGOpen.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                NVRRefs.OpenXMLDoc(FilePth)
            Else
                NVRRefs.OpenDoc(FilePth)
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub ValidNVR()
        If IsValidating Then Exit Sub
        IsValidating = True
        Try

        ' Runs under the same IsValidating guard as ValidFPS but leaves UseTaxYearEnd untouched.
        NVRRefs.Validate(ProgressBar1, Label1)
        Label1.Text = ""
        ProgressBar1.Value = ProgressBar1.Minimum

        Finally
            IsValidating = False
        End Try
    End Sub

    Private Sub SubmitNVR()
        If Licensing.CheckTest Then
            NVRRefs.SubmitData(ProgressBar1, Nothing, Nothing, True)
        End If
    End Sub

    Private Sub ViewNVRRec()
        NVRRefs.ViewRec(False)
    End Sub
#End Region

#Region "EPS"

    ''' <summary>
    ''' Copies sender requirements, folders, product details and file delegates onto an EPS form
    ''' before it is shown. PRID defaults to -1 and is narrowed with CInt, so a value outside the
    ''' Integer range would throw an OverflowException.
    ''' </summary>
    Public Sub SetEPSFormDetails(ByVal frm As EPS, Optional ByVal PRID As Long = -1)
        frm.ReqPwd = My.Application.AdvSetting.ReqSenderPassword
        frm.ReqSndrID = My.Application.AdvSetting.ReqSenderID
        frm.ValidateFolder = New ElriLor.ValidateFolder(AddressOf RTI.ValidateFolder)
        frm.DataCon = My.Application.DataCon
        frm.ValidSenderDetails = New ElriLor.ValidSenderDetails(AddressOf RTI.ValidSenderDetails)
        frm.DefPath = Properties.EPSDefLoc
        frm.AutoLoadData = False
        frm.AutosetPR = CInt(PRID)
        frm.AppRef = Licensing.AppRef

        frm.AppDataPath = Properties.AppDataPath
        frm.APP_REF = Licensing.APP_REF
        frm.IsVista = Properties.IsVista
        frm.SubTyp = Properties.SubTyp
        frm.EPSFolder = Properties.EPSFolder
        frm.PRODNM = Properties.PRODNM
        frm.PRODVER = Properties.PRODVER
        frm.SetYearFlag = False
        frm.CurrentTaxYearStartDate = RTI.CurrentTaxYearStartDate
        frm.MoveEPS = New ElriLor.MoveEPS(AddressOf MoveXSL.MoveEPS)
        frm.SubmitStatistics = New VELROLIXSubmitter.Misc.SubmitStatistics(AddressOf SubStats.SubmitStatistics)
        frm.MoveReceipt = New VELROLIXSubmitter.Misc.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        frm.NextFileName = New ElriLor.NextFileName(AddressOf Properties.NextFileName)
        frm.LoadPRData = New ElriLor.LoadPRData(AddressOf PayrollsData.LoadPRData)
    End Sub

    ''' <summary>
    ''' The EPS form opens only when both the licence test and AllowSubmissionWithOutSenderDetails
    ''' pass; otherwise the call does nothing.
    ''' </summary>
    Public Sub EPSDataSubmit(Optional ByVal PRID As Long = -1)
        If Licensing.CheckTest Then
            If My.Application.AdvSetting.AllowSubmissionWithOutSenderDetails Then
                Dim EPSD As New EPS
                EPSD.ShowEPS = New ElriLor.ShowEPSImport(AddressOf ShowEPSImport)
                EPSD.ValidateIRMark = True
                SetEPSFormDetails(EPSD, -1)
                ' The previous receipt is cleared before the dialog, so after a cancelled or
                ' failed attempt, View Receipt reports that nothing has been submitted.
                EPSRecFile = ""

                EPSD.ShowDialog()
                ' A receipt path is kept only when the form reports a successful submission.
                If EPSD.Submitted Then EPSRecFile = EPSD.RecFile
            End If
        End If
    End Sub

    Private Sub ViewEPSRec()
        ' An empty path means no EPS was submitted successfully in this session.
        If EPSRecFile = "" Then
            MsgBox("Return has not been submitted yet.", MsgBoxStyle.Information, "View Receipt")
            Exit Sub
        End If
        VELROLIXXmlViewer.HSDXMLViewer.ShowXML(EPSRecFile, False)
    End Sub
#End Region

    ' Earlier Year Update Menu
    Private Sub mnuRetEYU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRetEYU.Click
        ' The last tax year and receipt path go in before the dialog and are read back after it,
        ' so the user's choices carry over to the next opening.
        EYUMenu.LoadList(EYU_YR)
        EYUMenu.Refs = EYURefs
        EYUMenu.DataEntryRecPth = EYURecFile

        EYUMenu.ShowDialog()
        EYURecFile = EYUMenu.DataEntryRecPth
        EYU_YR = EYUMenu.TaxYr
    End Sub

    Private Sub BackupToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackupToolStripMenuItem.Click
        Dim backup As HSDRTIBackUp.cBackUp
        backup = New HSDRTIBackUp.cBackUp()
        backup.AppDataPath = Properties.AppDataPath
        backup.UserSettings = Properties.UserSettingsFile
        backup.AppName = My.Application.Info.ProductName

        ' DefaultButton2 makes Cancel the default button, so pressing Enter does not start a
        ' backup; the target location is shown before the copy and the actual one after it.
        If MsgBox("This will create a copy of the payrolls data and submission files in [" & backup.NextLocation & "].", MsgBoxStyle.Information Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "   Create Backup") = MsgBoxResult.Ok Then
            'UPGRADE_WARNING: Couldn't resolve default property of object Backup. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If backup.BackUpProcess() Then
                ' 02Aug2010 Version 3.6
                ' Ensure that the user is notified where the Backup has been created
                MsgBox("Backup [" & backup.Location & "] has successfully been created", MsgBoxStyle.Exclamation, "   Create Backup")
            Else
                MsgBox("Failed to create Backup.", MsgBoxStyle.Exclamation, "   Create Backup")
            End If
        End If

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Call New aboutVELROLIX().ShowDialog()
    End Sub

    Private Sub HMRWebsiteRTIGuidanceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HMRWebsiteRTIGuidanceToolStripMenuItem.Click
        Process.Start(Links.RTIGuide)
    End Sub

    Private Sub ContactUsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContactUsToolStripMenuItem.Click
        Process.Start(Links.ContactUs)
    End Sub



    Private Sub P45ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P45ToolStripMenuItem.Click
        P45Menu.Refs = P45Refs
        P45Menu.ShowDialog()
    End Sub

    Private Sub P60ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P60ToolStripMenuItem.Click
        P60Menu.Refs = P60Refs
        P60Menu.ShowDialog()
    End Sub

    Private Sub SubmissionHistoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SubmissionHistoryToolStripMenuItem.Click, SubHistBtn.Click, SubHistBtn2.Click
        ' Reached from one menu item and two buttons; the history form receives the licence, paths
        ' and server details, plus delegates for payroll lists, receipt moves, file naming and
        ' status updates.
        Dim history As New SubHist
        history.APP_REF = Licensing.APP_REF
        history.AppRef = Licensing.AppRef
        history.AppDataPath = Properties.AppDataPath
        history.SubServer = Properties.SubServer
        history.SERVSTAT = Properties.SERVSTAT
        history.PopulatePRCB = New VELROLIXSubmitter.PopulatePRCB(AddressOf My.Application.DataCon.PopulatePRCB)
        history.LoadPRDataForDPS = New VELROLIXSubmitter.LoadPRDataForDPS(AddressOf PayrollsData.LoadPRDataForDPS)
        history.MoveReceipt = New VELROLIXSubmitter.MoveReceipt(AddressOf MoveXSL.MoveReceipt)
        history.NextFileName = New VELROLIXSubmitter.NextFileName(AddressOf Properties.NextFileName)
        history.UpdStats = New VELROLIXSubmitter.Misc.UpdateSubmitStatistics(AddressOf SubStats.UpdateStatus)
        history.ShowDialog()

    End Sub


    Private Sub FPSNewSimpDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FPSNewSimpDoc.Click
        NewSimpleFPSDoc()
    End Sub
    ''' <summary>
    ''' Returns whether the import dialog asked for the payroll list to be refreshed. RefreshList is
    ''' reset to False before showing, so only the dialog itself can report True.
    ''' </summary>
    Private Function ImportPayrolls() As Boolean
        ' Built on first use from settings paths, the payroll folder and the open connection, then
        ' reused on later calls.
        If PRRefs Is Nothing Then PRRefs = New VELROLIXPayrollImport.RefsCol(Properties.AppSettingsPath, Properties.UserSettingsFile, My.Application.AdvSetting, Properties.PAYROLLFolder, My.Application.DataCon, Properties.xmlPath, "RTISUB")
        Dim frm As New PRDataMenu
        frm.Refs = PRRefs
        frm.RefreshList = False

        frm.ShowDialog()
        Return frm.RefreshList

    End Function

    Private Sub mnuNotExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNotExp.Click
        ' Export takes the same "DPS" lock as retrieval, releasing it after the Try so an error in
        ' ShowDPSExp still frees it.
        If Locking.LockPRFile("DPS") Then
            Try
                ShowDPSExp()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Export Notifications")
            End Try
            Locking.UnlockPRFile("DPS")
        End If
    End Sub

    Private Sub PeriodOfInactivityToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PeriodOfInactivityToolStripMenuItem.Click
        Dim rptPOI As New reportPOI
        rptPOI.ShowDialog()
    End Sub

    Private Sub EmploymentAllowanceToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EmploymentAllowanceToolStripMenuItem.Click
        Dim rptea As New reportEA
        rptea.ShowDialog()
    End Sub

    Private Sub NESTToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NESTToolStripMenuItem.Click
        NESTAEMenu.RefsEnrEmp = NESTEnrEmpRefs
        NESTAEMenu.RefsUpdConts = NESTUpdCSRefs
        NESTAEMenu.ShowDialog()
    End Sub

    Private Sub NESTEmployersToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NESTEmployersToolStripMenuItem.Click
        ' As with the payroll screen, the lock is taken before the admin check and released
        ' afterwards either way.
        If Locking.LockPRFile("NESTEMPLOYERS") Then
            If My.Application.AdvSetting.AllowAdminAccess Then
                Dim NEmp As New TorneTia.NESTEmployers
                NEmp.GetSubmitDetails = New TorneTia.NESTEmployers.dlgGetSubmitDetails(AddressOf NESTMods.GetSubmitDetails)
                NEmp.DataCon = My.Application.DataCon
                ' PrepForm runs after the submit-details delegate and connection are set but
                ' before the NEST collection, paths and settings are assigned.
                NEmp.PrepForm()
                NEmp.NestRefs = NestRefs
                NEmp.AppSettingsPath = Properties.AppSettingsPath
                NEmp.UserSettingsFile = Properties.UserSettingsFile
                NEmp.AdvSettings = My.Application.AdvSetting
                NEmp.xmlPath = Properties.xmlPath
                NEmp.nestFolder = Properties.NESTAEFolder
                NEmp.ShowDialog()
                ' Takes back whatever collection the form holds, so one created or replaced inside
                ' the dialog is kept for the next opening.
                NestRefs = NEmp.NestRefs
            End If
            Locking.UnlockPRFile("NESTEMPLOYERS")
        End If
    End Sub

    Private Sub ContributionSchedulesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ContributionSchedulesToolStripMenuItem.Click
        Dim rptApr As New reportNstApprove
        rptApr.ShowDialog(Me)
    End Sub


    Private Sub RestoreFromBackupToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreFromBackupToolStripMenuItem.Click
        Dim restore As New RTIRestore.cRestore(My.Application.Info.ProductName)
        Dim resp As Boolean = False
        ' The connection is reopened only when Restore succeeds and resp is True afterwards. The
        ' steps match the settings path change, except that the upgrade runs with True.
        If restore.Restore(resp, Properties.BackUpFolder) Then
            If resp Then
                My.Application.DataCon.Close()
                My.Application.DataCon.Path = Properties.PayrollsFile
                My.Application.UpgradeDB(True)
                My.Application.DataCon.Open()
            End If
        End If
    End Sub

    Private Sub mnuPR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPR.Click

    End Sub

    Private Sub RevokeLicenseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RevokeLicenseToolStripMenuItem.Click
        Dim revoke As New HSDRevoke.RevokeAppClass()
        ' The form closes only after the licence has been revoked successfully.
        If revoke.RevokeLicense() Then
            Me.Close()
        End If
    End Sub

    Private Sub AutoFolderImportToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AutoFolderImportToolStripMenuItem.Click
        My.Application.FldrImp.ShowSettings()
    End Sub

    Private Sub ImportExportFileOptionsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ImportExportFileOptionsToolStripMenuItem.Click
        ' InitSettings builds and configures a frmSetup without showing it before the file options
        ' dialog opens.
        InitSettings()
        Dim fileSet As New AllaTix.IEFileSet
        fileSet.AdvSetting = My.Application.AdvSetting
        fileSet.ShowDialog(Me)
    End Sub

    Private Sub ProxyServerSerttingToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ProxyServerSerttingToolStripMenuItem.Click
        VELROLIXProxySet.Settings.Showsettings(Properties.UserSettingsFile)
    End Sub

    Private Sub AdvancedSettingsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AdvancedSettingsToolStripMenuItem.Click
        My.Application.AdvSetting.DisplaySettingsScreen()
    End Sub

    Private Sub PrintingOptionsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PrintingOptionsToolStripMenuItem.Click
        InitSettings()
        Dim printSetup As New AllaTix.PrintingSetup
        ' Hides one group and one checkbox, then recomputes the layout so the form shrinks around
        ' what remains.
        printSetup.gbPSP.Visible = False
        printSetup.chkPP60ASD.Visible = False
        printSetup.gbPSP.Height = 82
        ' The close button sits 6 pixels below the group, and the form is 42 pixels taller than
        ' the button's bottom edge. For example, a group at Top 12 with the new Height of 82 puts
        ' the button at 100, and a 23-pixel button then makes the form 165 high.
        printSetup.CloseBtn.Top = printSetup.gbPSP.Top + printSetup.gbPSP.Height + 6
        printSetup.Height = printSetup.CloseBtn.Top + printSetup.CloseBtn.Height + 42 ' 08 Aug 2013 Added + 42
        printSetup.ShowDialog(Me)
    End Sub
    ''' <summary>
    ''' Sets the folder importer, expiry refresh delegate, settings, application reference and data
    ''' path on a new frmSetup, which is never shown.
    ''' </summary>
    Private Sub InitSettings()
        Dim frm As New frmSetup

        frm.AFImp = My.Application.FldrImp
        frm.RefreshExpDate = New AllaTix.frmSetup.RefreshExpiryDate(AddressOf Licensing.RefreshExpDateFromServer) ' RefreshExpDateFromServer
        frm.AdvSetting = My.Application.AdvSetting
        frm.AppRef = Licensing.AppRef
        frm.AppDataPath = Properties.AppDataPath

    End Sub

    Private Sub ExpensesAndBenefitsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExpensesAndBenefitsToolStripMenuItem.Click
        ' Gives the expenses and benefits screen the same tax-year-end as the FPS routines.
        EXBMenu.UseTaxYrEnd = UseTaxYrEnd
        EXBMenu.ShowDialog()
    End Sub
End Class
