<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class NVR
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
	Public WithEvents CancelBtn As System.Windows.Forms.Button
	Public WithEvents Prog As System.Windows.Forms.ProgressBar
	Public WithEvents retDate As System.Windows.Forms.TextBox
	Public WithEvents Label5 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NVR))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CancelBtn = New System.Windows.Forms.Button
		Me.Prog = New System.Windows.Forms.ProgressBar
		Me.retDate = New System.Windows.Forms.TextBox
		Me.Label5 = New System.Windows.Forms.Label
		Me.SubFileBtn = New System.Windows.Forms.Button
		Me.ViewFileBtn = New System.Windows.Forms.Button
		Me.GFileBtn = New System.Windows.Forms.Button
		Me.FindBtn = New System.Windows.Forms.Button
		Me.chkIncCeased = New System.Windows.Forms.CheckBox
		Me.lstPayroll = New System.Windows.Forms.ComboBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'CancelBtn
		'
		Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
		Me.CancelBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CancelBtn.Location = New System.Drawing.Point(303, 93)
		Me.CancelBtn.Name = "CancelBtn"
		Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CancelBtn.Size = New System.Drawing.Size(65, 25)
		Me.CancelBtn.TabIndex = 5
		Me.CancelBtn.Text = "Cancel"
		Me.CancelBtn.UseVisualStyleBackColor = False
		'
		'Prog
		'
		Me.Prog.Location = New System.Drawing.Point(7, 125)
		Me.Prog.Name = "Prog"
		Me.Prog.Size = New System.Drawing.Size(361, 17)
		Me.Prog.TabIndex = 6
		Me.Prog.Visible = False
		'
		'retDate
		'
		Me.retDate.AcceptsReturn = True
		Me.retDate.BackColor = System.Drawing.SystemColors.Window
		Me.retDate.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.retDate.ForeColor = System.Drawing.SystemColors.WindowText
		Me.retDate.Location = New System.Drawing.Point(112, 8)
		Me.retDate.MaxLength = 0
		Me.retDate.Name = "retDate"
		Me.retDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.retDate.Size = New System.Drawing.Size(89, 20)
		Me.retDate.TabIndex = 1
		'
		'Label5
		'
		Me.Label5.BackColor = System.Drawing.SystemColors.Control
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label5.Location = New System.Drawing.Point(8, 9)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(97, 17)
		Me.Label5.TabIndex = 0
		Me.Label5.Text = "Return Date"
		'
		'SubFileBtn
		'
		Me.SubFileBtn.BackColor = System.Drawing.SystemColors.Control
		Me.SubFileBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.SubFileBtn.Enabled = False
		Me.SubFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.SubFileBtn.Location = New System.Drawing.Point(208, 94)
		Me.SubFileBtn.Name = "SubFileBtn"
		Me.SubFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.SubFileBtn.Size = New System.Drawing.Size(89, 25)
		Me.SubFileBtn.TabIndex = 17
		Me.SubFileBtn.Text = "Submit File"
		Me.SubFileBtn.UseVisualStyleBackColor = False
		'
		'ViewFileBtn
		'
		Me.ViewFileBtn.BackColor = System.Drawing.SystemColors.Control
		Me.ViewFileBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.ViewFileBtn.Enabled = False
		Me.ViewFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ViewFileBtn.Location = New System.Drawing.Point(112, 94)
		Me.ViewFileBtn.Name = "ViewFileBtn"
		Me.ViewFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ViewFileBtn.Size = New System.Drawing.Size(89, 25)
		Me.ViewFileBtn.TabIndex = 16
		Me.ViewFileBtn.Text = "View File"
		Me.ViewFileBtn.UseVisualStyleBackColor = False
		'
		'GFileBtn
		'
		Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
		Me.GFileBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.GFileBtn.Location = New System.Drawing.Point(16, 94)
		Me.GFileBtn.Name = "GFileBtn"
		Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.GFileBtn.Size = New System.Drawing.Size(89, 25)
		Me.GFileBtn.TabIndex = 15
		Me.GFileBtn.Text = "Generate File"
		Me.GFileBtn.UseVisualStyleBackColor = False
		'
		'FindBtn
		'
		Me.FindBtn.Location = New System.Drawing.Point(296, 61)
		Me.FindBtn.Name = "FindBtn"
		Me.FindBtn.Size = New System.Drawing.Size(73, 25)
		Me.FindBtn.TabIndex = 21
		Me.FindBtn.Text = "Find Payroll"
		Me.FindBtn.UseVisualStyleBackColor = False
		'
		'chkIncCeased
		'
		Me.chkIncCeased.AutoSize = True
		Me.chkIncCeased.Location = New System.Drawing.Point(113, 61)
		Me.chkIncCeased.Name = "chkIncCeased"
		Me.chkIncCeased.Size = New System.Drawing.Size(147, 17)
		Me.chkIncCeased.TabIndex = 20
		Me.chkIncCeased.Text = "Include Ceased Schemes"
		Me.chkIncCeased.UseVisualStyleBackColor = True
		'
		'lstPayroll
		'
		Me.lstPayroll.BackColor = System.Drawing.SystemColors.Window
		Me.lstPayroll.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstPayroll.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.lstPayroll.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstPayroll.Location = New System.Drawing.Point(113, 34)
		Me.lstPayroll.Name = "lstPayroll"
		Me.lstPayroll.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstPayroll.Size = New System.Drawing.Size(256, 21)
		Me.lstPayroll.TabIndex = 19
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(8, 37)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(97, 17)
		Me.Label2.TabIndex = 18
		Me.Label2.Text = "Select a Payroll"
		'
		'NVR
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(381, 125)
		Me.Controls.Add(Me.FindBtn)
		Me.Controls.Add(Me.chkIncCeased)
		Me.Controls.Add(Me.lstPayroll)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.SubFileBtn)
		Me.Controls.Add(Me.ViewFileBtn)
		Me.Controls.Add(Me.GFileBtn)
		Me.Controls.Add(Me.CancelBtn)
		Me.Controls.Add(Me.Prog)
		Me.Controls.Add(Me.retDate)
		Me.Controls.Add(Me.Label5)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "NVR"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "   NI Number Verification Request"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents SubFileBtn As System.Windows.Forms.Button
	Public WithEvents ViewFileBtn As System.Windows.Forms.Button
	Public WithEvents GFileBtn As System.Windows.Forms.Button
	Public WithEvents FindBtn As System.Windows.Forms.Button
	Public WithEvents chkIncCeased As System.Windows.Forms.CheckBox
	Public WithEvents lstPayroll As System.Windows.Forms.ComboBox
	Public WithEvents Label2 As System.Windows.Forms.Label
#End Region 
End Class
