<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class mainMenu
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public EnBCDGOpen As System.Windows.Forms.OpenFileDialog
    Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPRDets As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPR As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSet As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mainMenu))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.EnBCDGOpen = New System.Windows.Forms.OpenFileDialog()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreFromBackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPRDets = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSet = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HMRWebsiteRTIGuidanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContactUsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FPSGrp = New System.Windows.Forms.GroupBox()
        Me.PrtReceiptBtn = New System.Windows.Forms.Button()
        Me.SubmitBtn = New System.Windows.Forms.Button()
        Me.ExsDocBtn = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CSGrp = New System.Windows.Forms.GroupBox()
        Me.SubHistBtn = New System.Windows.Forms.Button()
        Me.SettingsBtn = New System.Windows.Forms.Button()
        Me.PayrollBtn = New System.Windows.Forms.Button()
        Me.NESTAECDGOpen = New System.Windows.Forms.OpenFileDialog()
        Me.MainMenu1.SuspendLayout()
        Me.FPSGrp.SuspendLayout()
        Me.CSGrp.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuPR, Me.mnuSet, Me.BackupToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(499, 24)
        Me.MainMenu1.TabIndex = 0
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RestoreFromBackupToolStripMenuItem, Me.mnuExit})
        Me.mnuFile.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'RestoreFromBackupToolStripMenuItem
        '
        Me.RestoreFromBackupToolStripMenuItem.Name = "RestoreFromBackupToolStripMenuItem"
        Me.RestoreFromBackupToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.RestoreFromBackupToolStripMenuItem.Text = "&Restore from backup"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(184, 22)
        Me.mnuExit.Text = "E&xit"
        '
        'mnuPR
        '
        Me.mnuPR.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPRDets})
        Me.mnuPR.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuPR.Name = "mnuPR"
        Me.mnuPR.Size = New System.Drawing.Size(60, 20)
        Me.mnuPR.Text = "&Payrolls"
        '
        'mnuPRDets
        '
        Me.mnuPRDets.Name = "mnuPRDets"
        Me.mnuPRDets.Size = New System.Drawing.Size(148, 22)
        Me.mnuPRDets.Text = "Payroll &Details"
        '
        'mnuSet
        '
        Me.mnuSet.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.mnuSet.Name = "mnuSet"
        Me.mnuSet.Size = New System.Drawing.Size(61, 20)
        Me.mnuSet.Text = "&Settings"
        '
        'BackupToolStripMenuItem
        '
        Me.BackupToolStripMenuItem.Name = "BackupToolStripMenuItem"
        Me.BackupToolStripMenuItem.Size = New System.Drawing.Size(58, 20)
        Me.BackupToolStripMenuItem.Text = "&Backup"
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
        'FPSGrp
        '
        Me.FPSGrp.Controls.Add(Me.PrtReceiptBtn)
        Me.FPSGrp.Controls.Add(Me.SubmitBtn)
        Me.FPSGrp.Controls.Add(Me.ExsDocBtn)
        Me.FPSGrp.Location = New System.Drawing.Point(27, 47)
        Me.FPSGrp.Name = "FPSGrp"
        Me.FPSGrp.Size = New System.Drawing.Size(214, 201)
        Me.FPSGrp.TabIndex = 1
        Me.FPSGrp.TabStop = False
        Me.FPSGrp.Text = " Expenses and Benefits "
        '
        'PrtReceiptBtn
        '
        Me.PrtReceiptBtn.Location = New System.Drawing.Point(48, 135)
        Me.PrtReceiptBtn.Name = "PrtReceiptBtn"
        Me.PrtReceiptBtn.Size = New System.Drawing.Size(115, 42)
        Me.PrtReceiptBtn.TabIndex = 5
        Me.PrtReceiptBtn.Text = "View Receipt"
        Me.PrtReceiptBtn.UseVisualStyleBackColor = True
        '
        'SubmitBtn
        '
        Me.SubmitBtn.Location = New System.Drawing.Point(48, 83)
        Me.SubmitBtn.Name = "SubmitBtn"
        Me.SubmitBtn.Size = New System.Drawing.Size(115, 42)
        Me.SubmitBtn.TabIndex = 4
        Me.SubmitBtn.Text = "Submit Data"
        Me.SubmitBtn.UseVisualStyleBackColor = True
        '
        'ExsDocBtn
        '
        Me.ExsDocBtn.Location = New System.Drawing.Point(48, 31)
        Me.ExsDocBtn.Name = "ExsDocBtn"
        Me.ExsDocBtn.Size = New System.Drawing.Size(115, 42)
        Me.ExsDocBtn.TabIndex = 2
        Me.ExsDocBtn.Text = "Import File"
        Me.ExsDocBtn.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(27, 279)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(444, 11)
        Me.ProgressBar1.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 264)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 6
        '
        'CSGrp
        '
        Me.CSGrp.Controls.Add(Me.SubHistBtn)
        Me.CSGrp.Controls.Add(Me.SettingsBtn)
        Me.CSGrp.Controls.Add(Me.PayrollBtn)
        Me.CSGrp.Location = New System.Drawing.Point(257, 47)
        Me.CSGrp.Name = "CSGrp"
        Me.CSGrp.Size = New System.Drawing.Size(214, 201)
        Me.CSGrp.TabIndex = 4
        Me.CSGrp.TabStop = False
        Me.CSGrp.Text = "Configuration Settings"
        '
        'SubHistBtn
        '
        Me.SubHistBtn.Location = New System.Drawing.Point(48, 135)
        Me.SubHistBtn.Name = "SubHistBtn"
        Me.SubHistBtn.Size = New System.Drawing.Size(115, 42)
        Me.SubHistBtn.TabIndex = 2
        Me.SubHistBtn.Text = "Submission History"
        Me.SubHistBtn.UseVisualStyleBackColor = True
        '
        'SettingsBtn
        '
        Me.SettingsBtn.Location = New System.Drawing.Point(48, 31)
        Me.SettingsBtn.Name = "SettingsBtn"
        Me.SettingsBtn.Size = New System.Drawing.Size(115, 42)
        Me.SettingsBtn.TabIndex = 0
        Me.SettingsBtn.Text = "Settings"
        Me.SettingsBtn.UseVisualStyleBackColor = True
        '
        'PayrollBtn
        '
        Me.PayrollBtn.Location = New System.Drawing.Point(48, 83)
        Me.PayrollBtn.Name = "PayrollBtn"
        Me.PayrollBtn.Size = New System.Drawing.Size(115, 42)
        Me.PayrollBtn.TabIndex = 1
        Me.PayrollBtn.Text = "Payrolls"
        Me.PayrollBtn.UseVisualStyleBackColor = True
        '
        'mainMenu
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(499, 308)
        Me.Controls.Add(Me.FPSGrp)
        Me.Controls.Add(Me.MainMenu1)
        Me.Controls.Add(Me.Label1)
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
        Me.Text = "Expenses and Benefits Submissions   by Valvatec Software"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.FPSGrp.ResumeLayout(False)
        Me.CSGrp.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FPSGrp As System.Windows.Forms.GroupBox
    Friend WithEvents PrtReceiptBtn As System.Windows.Forms.Button
    Friend WithEvents SubmitBtn As System.Windows.Forms.Button
    Friend WithEvents ExsDocBtn As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BackupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HMRWebsiteRTIGuidanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContactUsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CSGrp As System.Windows.Forms.GroupBox
    Friend WithEvents SubHistBtn As System.Windows.Forms.Button
    Friend WithEvents SettingsBtn As System.Windows.Forms.Button
    Friend WithEvents PayrollBtn As System.Windows.Forms.Button
    Public WithEvents NESTAECDGOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents RestoreFromBackupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
