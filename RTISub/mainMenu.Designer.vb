<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mainMenu
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuPR As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuRet As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuNot As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuSet As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public FPSCDGOpen As System.Windows.Forms.OpenFileDialog
	Public EYUCDGOpen As System.Windows.Forms.OpenFileDialog
	Public EPSCDGOpen As System.Windows.Forms.OpenFileDialog
	Public NVRCDGOpen As System.Windows.Forms.OpenFileDialog
	Public P45CDGOpen As System.Windows.Forms.OpenFileDialog
	Friend WithEvents notGrp As System.Windows.Forms.GroupBox
	Public P60CDGOpen As System.Windows.Forms.OpenFileDialog
	Friend WithEvents DPSBtn As System.Windows.Forms.Button
	Friend WithEvents FPSGrp As System.Windows.Forms.GroupBox
	Friend WithEvents FPSPrtReceiptBtn As System.Windows.Forms.Button
	Friend WithEvents FPSSubmitBtn As System.Windows.Forms.Button
	Friend WithEvents FPSValidateBtn As System.Windows.Forms.Button
	Friend WithEvents FPSExsDocBtn As System.Windows.Forms.Button
	Friend WithEvents FPSNewDocBtn As System.Windows.Forms.Button
	Friend WithEvents mnuFPS As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuFPSNew As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuFPSExst As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuFPSValid As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuFPSSubmit As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuFPSViewRec As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
	Friend WithEvents N As System.Windows.Forms.GroupBox
	Friend WithEvents EPSPrtReceiptBtn As System.Windows.Forms.Button
	Friend WithEvents EPSDEnSBtn As System.Windows.Forms.Button
	Friend WithEvents mnuEPS As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuEPSData As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuEPSViewRec As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents NVRGrp As System.Windows.Forms.GroupBox
	Friend WithEvents NVRVRBtn As System.Windows.Forms.Button
	Friend WithEvents NVRSDBtn As System.Windows.Forms.Button
	Friend WithEvents NVRVDBtn As System.Windows.Forms.Button
	Friend WithEvents NVRIFBtn As System.Windows.Forms.Button
	Friend WithEvents NVROTBtn As System.Windows.Forms.Button
	Friend WithEvents mnuNVR As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents OpenTemplateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ImportFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ValidateDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents SubmitDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ViewReceiptToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents mnuRetEYU As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents BackupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents HMRWebsiteRTIGuidanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ContactUsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuForms As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents P45ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents P60ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents SubmissionHistoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents FPSNewSimpDoc As System.Windows.Forms.Button
	Friend WithEvents CSGrp As System.Windows.Forms.GroupBox
	Friend WithEvents SubHistBtn As System.Windows.Forms.Button
	Friend WithEvents SettingsBtn As System.Windows.Forms.Button
	Friend WithEvents PayrollBtn As System.Windows.Forms.Button
	Friend WithEvents SubHistBtn2 As System.Windows.Forms.Button
	Friend WithEvents mnuNotRet As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuNotExp As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuEPSImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PeriodOfInactivityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EmploymentAllowanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutoEnrolementToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NESTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents NESTAECDGOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents NESTEmployersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContributionSchedulesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RestoreFromBackupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RevokeLicenseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutoFolderImportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportExportFileOptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProxyServerSerttingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdvancedSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintingOptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpensesAndBenefitsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents EnBCDGOpen As System.Windows.Forms.OpenFileDialog

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mainMenu))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.FPSCDGOpen = New System.Windows.Forms.OpenFileDialog()
		Me.EYUCDGOpen = New System.Windows.Forms.OpenFileDialog()
		Me.EPSCDGOpen = New System.Windows.Forms.OpenFileDialog()
		Me.NVRCDGOpen = New System.Windows.Forms.OpenFileDialog()
		Me.P45CDGOpen = New System.Windows.Forms.OpenFileDialog()
		Me.P60CDGOpen = New System.Windows.Forms.OpenFileDialog()
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuRet = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFPS = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFPSNew = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFPSExst = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFPSValid = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFPSSubmit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFPSViewRec = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuEPS = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuEPSData = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuEPSImport = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuEPSViewRec = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuNVR = New System.Windows.Forms.ToolStripMenuItem()
		Me.OpenTemplateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ImportFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ValidateDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.SubmitDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ViewReceiptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuRetEYU = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExpensesAndBenefitsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.SubmissionHistoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuNot = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuNotRet = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuNotExp = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuForms = New System.Windows.Forms.ToolStripMenuItem()
		Me.P45ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.P60ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.AutoEnrolementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.NESTEmployersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.NESTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ContributionSchedulesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PeriodOfInactivityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.EmploymentAllowanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.SetupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPR = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.ImportExportFileOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.AdvancedSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PrintingOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.AutoFolderImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ProxyServerSerttingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.BackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.RestoreFromBackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.RevokeLicenseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.HMRWebsiteRTIGuidanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ContactUsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.notGrp = New System.Windows.Forms.GroupBox()
		Me.SubHistBtn2 = New System.Windows.Forms.Button()
		Me.DPSBtn = New System.Windows.Forms.Button()
		Me.FPSGrp = New System.Windows.Forms.GroupBox()
		Me.FPSPrtReceiptBtn = New System.Windows.Forms.Button()
		Me.FPSSubmitBtn = New System.Windows.Forms.Button()
		Me.FPSValidateBtn = New System.Windows.Forms.Button()
		Me.FPSExsDocBtn = New System.Windows.Forms.Button()
		Me.FPSNewDocBtn = New System.Windows.Forms.Button()
		Me.FPSNewSimpDoc = New System.Windows.Forms.Button()
		Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
		Me.N = New System.Windows.Forms.GroupBox()
		Me.EPSPrtReceiptBtn = New System.Windows.Forms.Button()
		Me.EPSDEnSBtn = New System.Windows.Forms.Button()
		Me.NVRGrp = New System.Windows.Forms.GroupBox()
		Me.NVRVRBtn = New System.Windows.Forms.Button()
		Me.NVRSDBtn = New System.Windows.Forms.Button()
		Me.NVRVDBtn = New System.Windows.Forms.Button()
		Me.NVRIFBtn = New System.Windows.Forms.Button()
		Me.NVROTBtn = New System.Windows.Forms.Button()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.CSGrp = New System.Windows.Forms.GroupBox()
		Me.SubHistBtn = New System.Windows.Forms.Button()
		Me.SettingsBtn = New System.Windows.Forms.Button()
		Me.PayrollBtn = New System.Windows.Forms.Button()
		Me.NESTAECDGOpen = New System.Windows.Forms.OpenFileDialog()
		Me.EnBCDGOpen = New System.Windows.Forms.OpenFileDialog()
		Me.MainMenu1.SuspendLayout()
		Me.notGrp.SuspendLayout()
		Me.FPSGrp.SuspendLayout()
		Me.N.SuspendLayout()
		Me.NVRGrp.SuspendLayout()
		Me.CSGrp.SuspendLayout()
		Me.SuspendLayout()
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuRet, Me.mnuNot, Me.mnuForms, Me.AutoEnrolementToolStripMenuItem, Me.ReportsToolStripMenuItem, Me.SetupToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(749, 24)
		Me.MainMenu1.TabIndex = 0
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExit})
		Me.mnuFile.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Size = New System.Drawing.Size(37, 20)
		Me.mnuFile.Text = "&File"
		'
		'mnuExit
		'
		Me.mnuExit.Name = "mnuExit"
		Me.mnuExit.Size = New System.Drawing.Size(92, 22)
		Me.mnuExit.Text = "E&xit"
		'
		'mnuRet
		'
		Me.mnuRet.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFPS, Me.mnuEPS, Me.mnuNVR, Me.mnuRetEYU, Me.ExpensesAndBenefitsToolStripMenuItem, Me.SubmissionHistoryToolStripMenuItem})
		Me.mnuRet.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.mnuRet.Name = "mnuRet"
		Me.mnuRet.Size = New System.Drawing.Size(105, 20)
		Me.mnuRet.Text = "&RTI Submissions"
		'
		'mnuFPS
		'
		Me.mnuFPS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFPSNew, Me.mnuFPSExst, Me.mnuFPSValid, Me.mnuFPSSubmit, Me.mnuFPSViewRec})
		Me.mnuFPS.Name = "mnuFPS"
		Me.mnuFPS.Size = New System.Drawing.Size(228, 22)
		Me.mnuFPS.Text = "&Full Payment Submission"
		'
		'mnuFPSNew
		'
		Me.mnuFPSNew.Name = "mnuFPSNew"
		Me.mnuFPSNew.Size = New System.Drawing.Size(163, 22)
		Me.mnuFPSNew.Text = "&Open Template"
		'
		'mnuFPSExst
		'
		Me.mnuFPSExst.Name = "mnuFPSExst"
		Me.mnuFPSExst.Size = New System.Drawing.Size(163, 22)
		Me.mnuFPSExst.Text = "&Import Template"
		'
		'mnuFPSValid
		'
		Me.mnuFPSValid.Name = "mnuFPSValid"
		Me.mnuFPSValid.Size = New System.Drawing.Size(163, 22)
		Me.mnuFPSValid.Text = "&Validate Data"
		'
		'mnuFPSSubmit
		'
		Me.mnuFPSSubmit.Name = "mnuFPSSubmit"
		Me.mnuFPSSubmit.Size = New System.Drawing.Size(163, 22)
		Me.mnuFPSSubmit.Text = "&Submit Data"
		'
		'mnuFPSViewRec
		'
		Me.mnuFPSViewRec.Name = "mnuFPSViewRec"
		Me.mnuFPSViewRec.Size = New System.Drawing.Size(163, 22)
		Me.mnuFPSViewRec.Text = "&View Receipt"
		'
		'mnuEPS
		'
		Me.mnuEPS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEPSData, Me.mnuEPSImport, Me.mnuEPSViewRec})
		Me.mnuEPS.Name = "mnuEPS"
		Me.mnuEPS.Size = New System.Drawing.Size(228, 22)
		Me.mnuEPS.Text = "Employer &Payment Summary"
		'
		'mnuEPSData
		'
		Me.mnuEPSData.Name = "mnuEPSData"
		Me.mnuEPSData.Size = New System.Drawing.Size(205, 22)
		Me.mnuEPSData.Text = "&Data Entry && Submission"
		'
		'mnuEPSImport
		'
		Me.mnuEPSImport.Name = "mnuEPSImport"
		Me.mnuEPSImport.Size = New System.Drawing.Size(205, 22)
		Me.mnuEPSImport.Text = "Data &Import"
		'
		'mnuEPSViewRec
		'
		Me.mnuEPSViewRec.Name = "mnuEPSViewRec"
		Me.mnuEPSViewRec.Size = New System.Drawing.Size(205, 22)
		Me.mnuEPSViewRec.Text = "&View Receipt"
		'
		'mnuNVR
		'
		Me.mnuNVR.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenTemplateToolStripMenuItem, Me.ImportFileToolStripMenuItem, Me.ValidateDataToolStripMenuItem, Me.SubmitDataToolStripMenuItem, Me.ViewReceiptToolStripMenuItem})
		Me.mnuNVR.Name = "mnuNVR"
		Me.mnuNVR.Size = New System.Drawing.Size(228, 22)
		Me.mnuNVR.Text = "&NINO Verification Request"
		'
		'OpenTemplateToolStripMenuItem
		'
		Me.OpenTemplateToolStripMenuItem.Name = "OpenTemplateToolStripMenuItem"
		Me.OpenTemplateToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
		Me.OpenTemplateToolStripMenuItem.Text = "Open Template"
		'
		'ImportFileToolStripMenuItem
		'
		Me.ImportFileToolStripMenuItem.Name = "ImportFileToolStripMenuItem"
		Me.ImportFileToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
		Me.ImportFileToolStripMenuItem.Text = "Import File"
		'
		'ValidateDataToolStripMenuItem
		'
		Me.ValidateDataToolStripMenuItem.Name = "ValidateDataToolStripMenuItem"
		Me.ValidateDataToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
		Me.ValidateDataToolStripMenuItem.Text = "Validate Data"
		'
		'SubmitDataToolStripMenuItem
		'
		Me.SubmitDataToolStripMenuItem.Name = "SubmitDataToolStripMenuItem"
		Me.SubmitDataToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
		Me.SubmitDataToolStripMenuItem.Text = "Submit Data"
		'
		'ViewReceiptToolStripMenuItem
		'
		Me.ViewReceiptToolStripMenuItem.Name = "ViewReceiptToolStripMenuItem"
		Me.ViewReceiptToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
		Me.ViewReceiptToolStripMenuItem.Text = "View Receipt"
		'
		'mnuRetEYU
		'
		Me.mnuRetEYU.Name = "mnuRetEYU"
		Me.mnuRetEYU.Size = New System.Drawing.Size(228, 22)
		Me.mnuRetEYU.Text = "Earlier &Year Update"
		'
		'ExpensesAndBenefitsToolStripMenuItem
		'
		Me.ExpensesAndBenefitsToolStripMenuItem.Name = "ExpensesAndBenefitsToolStripMenuItem"
		Me.ExpensesAndBenefitsToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
		Me.ExpensesAndBenefitsToolStripMenuItem.Text = "Expenses and &Benefits"
		'
		'SubmissionHistoryToolStripMenuItem
		'
		Me.SubmissionHistoryToolStripMenuItem.Name = "SubmissionHistoryToolStripMenuItem"
		Me.SubmissionHistoryToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
		Me.SubmissionHistoryToolStripMenuItem.Text = "Submission &History"
		'
		'mnuNot
		'
		Me.mnuNot.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNotRet, Me.mnuNotExp})
		Me.mnuNot.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.mnuNot.Name = "mnuNot"
		Me.mnuNot.Size = New System.Drawing.Size(87, 20)
		Me.mnuNot.Text = "&Notifications"
		'
		'mnuNotRet
		'
		Me.mnuNotRet.Name = "mnuNotRet"
		Me.mnuNotRet.Size = New System.Drawing.Size(170, 22)
		Me.mnuNotRet.Text = "Retrieve Messages"
		'
		'mnuNotExp
		'
		Me.mnuNotExp.Name = "mnuNotExp"
		Me.mnuNotExp.Size = New System.Drawing.Size(170, 22)
		Me.mnuNotExp.Text = "Export Messages"
		'
		'mnuForms
		'
		Me.mnuForms.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.P45ToolStripMenuItem, Me.P60ToolStripMenuItem})
		Me.mnuForms.Name = "mnuForms"
		Me.mnuForms.Size = New System.Drawing.Size(52, 20)
		Me.mnuForms.Text = "&Forms"
		'
		'P45ToolStripMenuItem
		'
		Me.P45ToolStripMenuItem.Name = "P45ToolStripMenuItem"
		Me.P45ToolStripMenuItem.Size = New System.Drawing.Size(93, 22)
		Me.P45ToolStripMenuItem.Text = "P&45"
		'
		'P60ToolStripMenuItem
		'
		Me.P60ToolStripMenuItem.Name = "P60ToolStripMenuItem"
		Me.P60ToolStripMenuItem.Size = New System.Drawing.Size(93, 22)
		Me.P60ToolStripMenuItem.Text = "P&60"
		'
		'AutoEnrolementToolStripMenuItem
		'
		Me.AutoEnrolementToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NESTEmployersToolStripMenuItem, Me.NESTToolStripMenuItem, Me.ContributionSchedulesToolStripMenuItem})
		Me.AutoEnrolementToolStripMenuItem.Name = "AutoEnrolementToolStripMenuItem"
		Me.AutoEnrolementToolStripMenuItem.Size = New System.Drawing.Size(47, 20)
		Me.AutoEnrolementToolStripMenuItem.Text = "N&EST"
		'
		'NESTEmployersToolStripMenuItem
		'
		Me.NESTEmployersToolStripMenuItem.Name = "NESTEmployersToolStripMenuItem"
		Me.NESTEmployersToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
		Me.NESTEmployersToolStripMenuItem.Text = "NEST &Employers"
		'
		'NESTToolStripMenuItem
		'
		Me.NESTToolStripMenuItem.Name = "NESTToolStripMenuItem"
		Me.NESTToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
		Me.NESTToolStripMenuItem.Text = "&NEST Submissions"
		'
		'ContributionSchedulesToolStripMenuItem
		'
		Me.ContributionSchedulesToolStripMenuItem.Name = "ContributionSchedulesToolStripMenuItem"
		Me.ContributionSchedulesToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
		Me.ContributionSchedulesToolStripMenuItem.Text = "&Contribution Schedules"
		'
		'ReportsToolStripMenuItem
		'
		Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PeriodOfInactivityToolStripMenuItem, Me.EmploymentAllowanceToolStripMenuItem})
		Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
		Me.ReportsToolStripMenuItem.Size = New System.Drawing.Size(59, 20)
		Me.ReportsToolStripMenuItem.Text = "R&eports"
		'
		'PeriodOfInactivityToolStripMenuItem
		'
		Me.PeriodOfInactivityToolStripMenuItem.Name = "PeriodOfInactivityToolStripMenuItem"
		Me.PeriodOfInactivityToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
		Me.PeriodOfInactivityToolStripMenuItem.Text = "&Period of Inactivity"
		'
		'EmploymentAllowanceToolStripMenuItem
		'
		Me.EmploymentAllowanceToolStripMenuItem.Name = "EmploymentAllowanceToolStripMenuItem"
		Me.EmploymentAllowanceToolStripMenuItem.Size = New System.Drawing.Size(250, 22)
		Me.EmploymentAllowanceToolStripMenuItem.Text = "&Annual NICs Employment Allowance"
		'
		'SetupToolStripMenuItem
		'
		Me.SetupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPR, Me.mnuSet, Me.ImportExportFileOptionsToolStripMenuItem, Me.AdvancedSettingsToolStripMenuItem, Me.PrintingOptionsToolStripMenuItem, Me.AutoFolderImportToolStripMenuItem, Me.ProxyServerSerttingToolStripMenuItem})
		Me.SetupToolStripMenuItem.Name = "SetupToolStripMenuItem"
		Me.SetupToolStripMenuItem.Size = New System.Drawing.Size(49, 20)
		Me.SetupToolStripMenuItem.Text = "&Setup"
		'
		'mnuPR
		'
		Me.mnuPR.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.mnuPR.Name = "mnuPR"
		Me.mnuPR.Size = New System.Drawing.Size(214, 22)
		Me.mnuPR.Text = "&Payrolls"
		'
		'mnuSet
		'
		Me.mnuSet.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.mnuSet.Name = "mnuSet"
		Me.mnuSet.Size = New System.Drawing.Size(214, 22)
		Me.mnuSet.Text = "&Settings"
		'
		'ImportExportFileOptionsToolStripMenuItem
		'
		Me.ImportExportFileOptionsToolStripMenuItem.Name = "ImportExportFileOptionsToolStripMenuItem"
		Me.ImportExportFileOptionsToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
		Me.ImportExportFileOptionsToolStripMenuItem.Text = "&Import\Export File Options"
		'
		'AdvancedSettingsToolStripMenuItem
		'
		Me.AdvancedSettingsToolStripMenuItem.Name = "AdvancedSettingsToolStripMenuItem"
		Me.AdvancedSettingsToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
		Me.AdvancedSettingsToolStripMenuItem.Text = "&Advanced Settings"
		'
		'PrintingOptionsToolStripMenuItem
		'
		Me.PrintingOptionsToolStripMenuItem.Name = "PrintingOptionsToolStripMenuItem"
		Me.PrintingOptionsToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
		Me.PrintingOptionsToolStripMenuItem.Text = "Printing &Options"
		'
		'AutoFolderImportToolStripMenuItem
		'
		Me.AutoFolderImportToolStripMenuItem.Name = "AutoFolderImportToolStripMenuItem"
		Me.AutoFolderImportToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
		Me.AutoFolderImportToolStripMenuItem.Text = "Auto &Folder Import"
		'
		'ProxyServerSerttingToolStripMenuItem
		'
		Me.ProxyServerSerttingToolStripMenuItem.Name = "ProxyServerSerttingToolStripMenuItem"
		Me.ProxyServerSerttingToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
		Me.ProxyServerSerttingToolStripMenuItem.Text = "P&roxy Server Settings"
		'
		'ToolsToolStripMenuItem
		'
		Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BackupToolStripMenuItem, Me.RestoreFromBackupToolStripMenuItem, Me.RevokeLicenseToolStripMenuItem})
		Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
		Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
		Me.ToolsToolStripMenuItem.Text = "&Tools"
		'
		'BackupToolStripMenuItem
		'
		Me.BackupToolStripMenuItem.Name = "BackupToolStripMenuItem"
		Me.BackupToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
		Me.BackupToolStripMenuItem.Text = "&Backup"
		'
		'RestoreFromBackupToolStripMenuItem
		'
		Me.RestoreFromBackupToolStripMenuItem.Name = "RestoreFromBackupToolStripMenuItem"
		Me.RestoreFromBackupToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
		Me.RestoreFromBackupToolStripMenuItem.Text = "&Restore from backup"
		'
		'RevokeLicenseToolStripMenuItem
		'
		Me.RevokeLicenseToolStripMenuItem.Name = "RevokeLicenseToolStripMenuItem"
		Me.RevokeLicenseToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
		Me.RevokeLicenseToolStripMenuItem.Text = "Revoke &License"
		'
		'HelpToolStripMenuItem
		'
		Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HMRWebsiteRTIGuidanceToolStripMenuItem, Me.ContactUsToolStripMenuItem, Me.ToolStripSeparator1, Me.AboutToolStripMenuItem})
		Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
		Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
		Me.HelpToolStripMenuItem.Text = "&Help"
		'
		'HMRWebsiteRTIGuidanceToolStripMenuItem
		'
		Me.HMRWebsiteRTIGuidanceToolStripMenuItem.Name = "HMRWebsiteRTIGuidanceToolStripMenuItem"
		Me.HMRWebsiteRTIGuidanceToolStripMenuItem.Size = New System.Drawing.Size(235, 22)
		Me.HMRWebsiteRTIGuidanceToolStripMenuItem.Text = "HMRC Website - RTI Guidance"
		'
		'ContactUsToolStripMenuItem
		'
		Me.ContactUsToolStripMenuItem.Name = "ContactUsToolStripMenuItem"
		Me.ContactUsToolStripMenuItem.Size = New System.Drawing.Size(235, 22)
		Me.ContactUsToolStripMenuItem.Text = "Contact Us"
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(232, 6)
		'
		'AboutToolStripMenuItem
		'
		Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
		Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(235, 22)
		Me.AboutToolStripMenuItem.Text = "&About"
		'
		'notGrp
		'
		Me.notGrp.Controls.Add(Me.SubHistBtn2)
		Me.notGrp.Controls.Add(Me.DPSBtn)
		Me.notGrp.Location = New System.Drawing.Point(265, 210)
		Me.notGrp.Name = "notGrp"
		Me.notGrp.Size = New System.Drawing.Size(214, 138)
		Me.notGrp.TabIndex = 3
		Me.notGrp.TabStop = False
		'
		'SubHistBtn2
		'
		Me.SubHistBtn2.Location = New System.Drawing.Point(49, 76)
		Me.SubHistBtn2.Name = "SubHistBtn2"
		Me.SubHistBtn2.Size = New System.Drawing.Size(115, 42)
		Me.SubHistBtn2.TabIndex = 1
		Me.SubHistBtn2.Text = "Submission History"
		Me.SubHistBtn2.UseVisualStyleBackColor = True
		'
		'DPSBtn
		'
		Me.DPSBtn.Location = New System.Drawing.Point(50, 24)
		Me.DPSBtn.Name = "DPSBtn"
		Me.DPSBtn.Size = New System.Drawing.Size(115, 42)
		Me.DPSBtn.TabIndex = 0
		Me.DPSBtn.Text = "Notifications"
		Me.DPSBtn.UseVisualStyleBackColor = True
		'
		'FPSGrp
		'
		Me.FPSGrp.Controls.Add(Me.FPSPrtReceiptBtn)
		Me.FPSGrp.Controls.Add(Me.FPSSubmitBtn)
		Me.FPSGrp.Controls.Add(Me.FPSValidateBtn)
		Me.FPSGrp.Controls.Add(Me.FPSExsDocBtn)
		Me.FPSGrp.Controls.Add(Me.FPSNewDocBtn)
		Me.FPSGrp.Controls.Add(Me.FPSNewSimpDoc)
		Me.FPSGrp.Location = New System.Drawing.Point(27, 47)
		Me.FPSGrp.Name = "FPSGrp"
		Me.FPSGrp.Size = New System.Drawing.Size(214, 301)
		Me.FPSGrp.TabIndex = 1
		Me.FPSGrp.TabStop = False
		Me.FPSGrp.Text = "Full Payment Submission"
		'
		'FPSPrtReceiptBtn
		'
		Me.FPSPrtReceiptBtn.Location = New System.Drawing.Point(48, 239)
		Me.FPSPrtReceiptBtn.Name = "FPSPrtReceiptBtn"
		Me.FPSPrtReceiptBtn.Size = New System.Drawing.Size(115, 42)
		Me.FPSPrtReceiptBtn.TabIndex = 5
		Me.FPSPrtReceiptBtn.Text = "View Receipt"
		Me.FPSPrtReceiptBtn.UseVisualStyleBackColor = True
		'
		'FPSSubmitBtn
		'
		Me.FPSSubmitBtn.Location = New System.Drawing.Point(48, 187)
		Me.FPSSubmitBtn.Name = "FPSSubmitBtn"
		Me.FPSSubmitBtn.Size = New System.Drawing.Size(115, 42)
		Me.FPSSubmitBtn.TabIndex = 4
		Me.FPSSubmitBtn.Text = "Submit Data"
		Me.FPSSubmitBtn.UseVisualStyleBackColor = True
		'
		'FPSValidateBtn
		'
		Me.FPSValidateBtn.Location = New System.Drawing.Point(48, 135)
		Me.FPSValidateBtn.Name = "FPSValidateBtn"
		Me.FPSValidateBtn.Size = New System.Drawing.Size(115, 42)
		Me.FPSValidateBtn.TabIndex = 3
		Me.FPSValidateBtn.Text = "   Validate Data"
		Me.FPSValidateBtn.UseVisualStyleBackColor = True
		'
		'FPSExsDocBtn
		'
		Me.FPSExsDocBtn.Location = New System.Drawing.Point(48, 83)
		Me.FPSExsDocBtn.Name = "FPSExsDocBtn"
		Me.FPSExsDocBtn.Size = New System.Drawing.Size(115, 42)
		Me.FPSExsDocBtn.TabIndex = 2
		Me.FPSExsDocBtn.Text = "Import File"
		Me.FPSExsDocBtn.UseVisualStyleBackColor = True
		'
		'FPSNewDocBtn
		'
		Me.FPSNewDocBtn.Location = New System.Drawing.Point(48, 31)
		Me.FPSNewDocBtn.Name = "FPSNewDocBtn"
		Me.FPSNewDocBtn.Size = New System.Drawing.Size(115, 42)
		Me.FPSNewDocBtn.TabIndex = 1
		Me.FPSNewDocBtn.Text = "Open Template"
		Me.FPSNewDocBtn.UseVisualStyleBackColor = True
		'
		'FPSNewSimpDoc
		'
		Me.FPSNewSimpDoc.Location = New System.Drawing.Point(48, 19)
		Me.FPSNewSimpDoc.Name = "FPSNewSimpDoc"
		Me.FPSNewSimpDoc.Size = New System.Drawing.Size(115, 42)
		Me.FPSNewSimpDoc.TabIndex = 0
		Me.FPSNewSimpDoc.Text = "Simple Template"
		Me.FPSNewSimpDoc.UseVisualStyleBackColor = True
		'
		'ProgressBar1
		'
		Me.ProgressBar1.Location = New System.Drawing.Point(27, 378)
		Me.ProgressBar1.Name = "ProgressBar1"
		Me.ProgressBar1.Size = New System.Drawing.Size(691, 11)
		Me.ProgressBar1.TabIndex = 7
		'
		'N
		'
		Me.N.Controls.Add(Me.EPSPrtReceiptBtn)
		Me.N.Controls.Add(Me.EPSDEnSBtn)
		Me.N.Location = New System.Drawing.Point(265, 47)
		Me.N.Name = "N"
		Me.N.Size = New System.Drawing.Size(214, 146)
		Me.N.TabIndex = 2
		Me.N.TabStop = False
		Me.N.Text = "Employer Payment Summary"
		'
		'EPSPrtReceiptBtn
		'
		Me.EPSPrtReceiptBtn.Location = New System.Drawing.Point(50, 83)
		Me.EPSPrtReceiptBtn.Name = "EPSPrtReceiptBtn"
		Me.EPSPrtReceiptBtn.Size = New System.Drawing.Size(115, 42)
		Me.EPSPrtReceiptBtn.TabIndex = 1
		Me.EPSPrtReceiptBtn.Text = "View Receipt"
		Me.EPSPrtReceiptBtn.UseVisualStyleBackColor = True
		'
		'EPSDEnSBtn
		'
		Me.EPSDEnSBtn.Location = New System.Drawing.Point(50, 31)
		Me.EPSDEnSBtn.Name = "EPSDEnSBtn"
		Me.EPSDEnSBtn.Size = New System.Drawing.Size(115, 42)
		Me.EPSDEnSBtn.TabIndex = 0
		Me.EPSDEnSBtn.Text = "Data Entry && Submission"
		Me.EPSDEnSBtn.UseVisualStyleBackColor = True
		'
		'NVRGrp
		'
		Me.NVRGrp.Controls.Add(Me.NVRVRBtn)
		Me.NVRGrp.Controls.Add(Me.NVRSDBtn)
		Me.NVRGrp.Controls.Add(Me.NVRVDBtn)
		Me.NVRGrp.Controls.Add(Me.NVRIFBtn)
		Me.NVRGrp.Controls.Add(Me.NVROTBtn)
		Me.NVRGrp.Location = New System.Drawing.Point(503, 47)
		Me.NVRGrp.Name = "NVRGrp"
		Me.NVRGrp.Size = New System.Drawing.Size(214, 301)
		Me.NVRGrp.TabIndex = 5
		Me.NVRGrp.TabStop = False
		Me.NVRGrp.Text = "NINO Verification Request"
		'
		'NVRVRBtn
		'
		Me.NVRVRBtn.Location = New System.Drawing.Point(49, 239)
		Me.NVRVRBtn.Name = "NVRVRBtn"
		Me.NVRVRBtn.Size = New System.Drawing.Size(115, 42)
		Me.NVRVRBtn.TabIndex = 4
		Me.NVRVRBtn.Text = "View Receipt"
		Me.NVRVRBtn.UseVisualStyleBackColor = True
		'
		'NVRSDBtn
		'
		Me.NVRSDBtn.Location = New System.Drawing.Point(49, 187)
		Me.NVRSDBtn.Name = "NVRSDBtn"
		Me.NVRSDBtn.Size = New System.Drawing.Size(115, 42)
		Me.NVRSDBtn.TabIndex = 3
		Me.NVRSDBtn.Text = "Submit Data"
		Me.NVRSDBtn.UseVisualStyleBackColor = True
		'
		'NVRVDBtn
		'
		Me.NVRVDBtn.Location = New System.Drawing.Point(49, 135)
		Me.NVRVDBtn.Name = "NVRVDBtn"
		Me.NVRVDBtn.Size = New System.Drawing.Size(115, 42)
		Me.NVRVDBtn.TabIndex = 2
		Me.NVRVDBtn.Text = "Validate Data"
		Me.NVRVDBtn.UseVisualStyleBackColor = True
		'
		'NVRIFBtn
		'
		Me.NVRIFBtn.Location = New System.Drawing.Point(49, 83)
		Me.NVRIFBtn.Name = "NVRIFBtn"
		Me.NVRIFBtn.Size = New System.Drawing.Size(115, 42)
		Me.NVRIFBtn.TabIndex = 1
		Me.NVRIFBtn.Text = "Import File"
		Me.NVRIFBtn.UseVisualStyleBackColor = True
		'
		'NVROTBtn
		'
		Me.NVROTBtn.Location = New System.Drawing.Point(49, 31)
		Me.NVROTBtn.Name = "NVROTBtn"
		Me.NVROTBtn.Size = New System.Drawing.Size(115, 42)
		Me.NVROTBtn.TabIndex = 0
		Me.NVROTBtn.Text = "Open Template"
		Me.NVROTBtn.UseVisualStyleBackColor = True
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(24, 362)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(0, 13)
		Me.Label1.TabIndex = 6
		'
		'CSGrp
		'
		Me.CSGrp.Controls.Add(Me.SubHistBtn)
		Me.CSGrp.Controls.Add(Me.SettingsBtn)
		Me.CSGrp.Controls.Add(Me.PayrollBtn)
		Me.CSGrp.Location = New System.Drawing.Point(265, 210)
		Me.CSGrp.Name = "CSGrp"
		Me.CSGrp.Size = New System.Drawing.Size(214, 190)
		Me.CSGrp.TabIndex = 4
		Me.CSGrp.TabStop = False
		Me.CSGrp.Text = "Configuration Settings"
		'
		'SubHistBtn
		'
		Me.SubHistBtn.Location = New System.Drawing.Point(49, 128)
		Me.SubHistBtn.Name = "SubHistBtn"
		Me.SubHistBtn.Size = New System.Drawing.Size(115, 42)
		Me.SubHistBtn.TabIndex = 2
		Me.SubHistBtn.Text = "Submission History"
		Me.SubHistBtn.UseVisualStyleBackColor = True
		'
		'SettingsBtn
		'
		Me.SettingsBtn.Location = New System.Drawing.Point(49, 24)
		Me.SettingsBtn.Name = "SettingsBtn"
		Me.SettingsBtn.Size = New System.Drawing.Size(115, 42)
		Me.SettingsBtn.TabIndex = 0
		Me.SettingsBtn.Text = "Settings"
		Me.SettingsBtn.UseVisualStyleBackColor = True
		'
		'PayrollBtn
		'
		Me.PayrollBtn.Location = New System.Drawing.Point(49, 76)
		Me.PayrollBtn.Name = "PayrollBtn"
		Me.PayrollBtn.Size = New System.Drawing.Size(115, 42)
		Me.PayrollBtn.TabIndex = 1
		Me.PayrollBtn.Text = "Payrolls"
		Me.PayrollBtn.UseVisualStyleBackColor = True
		'
		'mainMenu
		'
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(749, 410)
		Me.Controls.Add(Me.NVRGrp)
		Me.Controls.Add(Me.N)
		Me.Controls.Add(Me.FPSGrp)
		Me.Controls.Add(Me.MainMenu1)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.notGrp)
		Me.Controls.Add(Me.CSGrp)
		Me.Controls.Add(Me.ProgressBar1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(111, 150)
		Me.MainMenuStrip = Me.MainMenu1
		Me.MaximizeBox = False
		Me.Name = "mainMenu"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "RTI Pro   by Valvatec Software"
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.notGrp.ResumeLayout(False)
		Me.FPSGrp.ResumeLayout(False)
		Me.N.ResumeLayout(False)
		Me.NVRGrp.ResumeLayout(False)
		Me.CSGrp.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
