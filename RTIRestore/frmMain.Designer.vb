<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
    Me.gbRestroeFrom = New System.Windows.Forms.GroupBox()
    Me.BrowseBtn = New System.Windows.Forms.Button()
    Me.RestoreLoc = New System.Windows.Forms.TextBox()
    Me.RestoreBtn = New System.Windows.Forms.Button()
    Me.CloseBtn = New System.Windows.Forms.Button()
    Me.Progress = New System.Windows.Forms.ProgressBar()
    Me.lblProgress = New System.Windows.Forms.Label()
    Me.chkSettings = New System.Windows.Forms.CheckBox()
    Me.chkDatabase = New System.Windows.Forms.CheckBox()
    Me.chkSubFiles = New System.Windows.Forms.CheckBox()
    Me.gbRestroeFrom.SuspendLayout()
    Me.SuspendLayout()
    '
    'gbRestroeFrom
    '
    Me.gbRestroeFrom.Controls.Add(Me.BrowseBtn)
    Me.gbRestroeFrom.Controls.Add(Me.RestoreLoc)
    Me.gbRestroeFrom.Location = New System.Drawing.Point(10, 12)
    Me.gbRestroeFrom.Name = "gbRestroeFrom"
    Me.gbRestroeFrom.Size = New System.Drawing.Size(600, 49)
    Me.gbRestroeFrom.TabIndex = 0
    Me.gbRestroeFrom.TabStop = False
    Me.gbRestroeFrom.Text = " Restore From Location "
    '
    'BrowseBtn
    '
    Me.BrowseBtn.Location = New System.Drawing.Point(542, 19)
    Me.BrowseBtn.Name = "BrowseBtn"
    Me.BrowseBtn.Size = New System.Drawing.Size(51, 20)
    Me.BrowseBtn.TabIndex = 1
    Me.BrowseBtn.Text = "Browse"
    Me.BrowseBtn.UseVisualStyleBackColor = True
    '
    'RestoreLoc
    '
    Me.RestoreLoc.Location = New System.Drawing.Point(6, 19)
    Me.RestoreLoc.Name = "RestoreLoc"
    Me.RestoreLoc.Size = New System.Drawing.Size(530, 20)
    Me.RestoreLoc.TabIndex = 0
    '
    'RestoreBtn
    '
    Me.RestoreBtn.Location = New System.Drawing.Point(456, 135)
    Me.RestoreBtn.Name = "RestoreBtn"
    Me.RestoreBtn.Size = New System.Drawing.Size(75, 23)
    Me.RestoreBtn.TabIndex = 4
    Me.RestoreBtn.Text = "Restore"
    Me.RestoreBtn.UseVisualStyleBackColor = True
    '
    'CloseBtn
    '
    Me.CloseBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.CloseBtn.Location = New System.Drawing.Point(537, 135)
    Me.CloseBtn.Name = "CloseBtn"
    Me.CloseBtn.Size = New System.Drawing.Size(75, 23)
    Me.CloseBtn.TabIndex = 5
    Me.CloseBtn.Text = "Close"
    Me.CloseBtn.UseVisualStyleBackColor = True
    '
    'Progress
    '
    Me.Progress.Location = New System.Drawing.Point(12, 185)
    Me.Progress.Name = "Progress"
    Me.Progress.Size = New System.Drawing.Size(600, 13)
    Me.Progress.TabIndex = 7
    '
    'lblProgress
    '
    Me.lblProgress.Location = New System.Drawing.Point(9, 135)
    Me.lblProgress.Name = "lblProgress"
    Me.lblProgress.Size = New System.Drawing.Size(441, 47)
    Me.lblProgress.TabIndex = 6
    Me.lblProgress.Text = "Label1"
    '
    'chkSettings
    '
    Me.chkSettings.AutoSize = True
    Me.chkSettings.Location = New System.Drawing.Point(10, 67)
    Me.chkSettings.Name = "chkSettings"
    Me.chkSettings.Size = New System.Drawing.Size(104, 17)
    Me.chkSettings.TabIndex = 1
    Me.chkSettings.Text = "Restore Settings"
    Me.chkSettings.UseVisualStyleBackColor = True
    '
    'chkDatabase
    '
    Me.chkDatabase.AutoSize = True
    Me.chkDatabase.Location = New System.Drawing.Point(10, 90)
    Me.chkDatabase.Name = "chkDatabase"
    Me.chkDatabase.Size = New System.Drawing.Size(112, 17)
    Me.chkDatabase.TabIndex = 2
    Me.chkDatabase.Text = "Restore Database"
    Me.chkDatabase.UseVisualStyleBackColor = True
    '
    'chkSubFiles
    '
    Me.chkSubFiles.AutoSize = True
    Me.chkSubFiles.Location = New System.Drawing.Point(10, 113)
    Me.chkSubFiles.Name = "chkSubFiles"
    Me.chkSubFiles.Size = New System.Drawing.Size(143, 17)
    Me.chkSubFiles.TabIndex = 3
    Me.chkSubFiles.Text = "Restore Submission Files"
    Me.chkSubFiles.UseVisualStyleBackColor = True
    '
    'frmMain
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.CloseBtn
    Me.ClientSize = New System.Drawing.Size(622, 207)
    Me.Controls.Add(Me.chkSubFiles)
    Me.Controls.Add(Me.chkDatabase)
    Me.Controls.Add(Me.chkSettings)
    Me.Controls.Add(Me.lblProgress)
    Me.Controls.Add(Me.Progress)
    Me.Controls.Add(Me.CloseBtn)
    Me.Controls.Add(Me.RestoreBtn)
    Me.Controls.Add(Me.gbRestroeFrom)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmMain"
    Me.Text = "   RTI Restore"
    Me.gbRestroeFrom.ResumeLayout(False)
    Me.gbRestroeFrom.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents gbRestroeFrom As GroupBox
  Friend WithEvents BrowseBtn As Button
  Friend WithEvents RestoreLoc As TextBox
  Friend WithEvents RestoreBtn As Button
  Friend WithEvents CloseBtn As Button
  Friend WithEvents Progress As ProgressBar
  Friend WithEvents lblProgress As Label
  Friend WithEvents chkSettings As CheckBox
  Friend WithEvents chkDatabase As CheckBox
  Friend WithEvents chkSubFiles As CheckBox
End Class
