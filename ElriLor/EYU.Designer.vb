<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class EYU
	Inherits System.Windows.Forms.Form
	
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents OkBtn As System.Windows.Forms.Button
	Public WithEvents Prog As System.Windows.Forms.ProgressBar
	Public WithEvents retDate As System.Windows.Forms.TextBox
	Public WithEvents Label5 As System.Windows.Forms.Label
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EYU))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.OkBtn = New System.Windows.Forms.Button()
        Me.Prog = New System.Windows.Forms.ProgressBar()
        Me.retDate = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.SubFileBtn = New System.Windows.Forms.Button()
        Me.ViewFileBtn = New System.Windows.Forms.Button()
        Me.GFileBtn = New System.Windows.Forms.Button()
        Me.CloseBtn = New System.Windows.Forms.Button()
        Me.DataEntryBtn = New System.Windows.Forms.Button()
        Me.FindBtn = New System.Windows.Forms.Button()
        Me.chkIncCeased = New System.Windows.Forms.CheckBox()
        Me.lstPayroll = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(303, 92)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(65, 25)
        Me.CancelBtn.TabIndex = 5
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = False
        '
        'OkBtn
        '
        Me.OkBtn.BackColor = System.Drawing.SystemColors.Control
        Me.OkBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkBtn.Location = New System.Drawing.Point(223, 92)
        Me.OkBtn.Name = "OkBtn"
        Me.OkBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkBtn.Size = New System.Drawing.Size(73, 25)
        Me.OkBtn.TabIndex = 8
        Me.OkBtn.Text = "Submit"
        Me.OkBtn.UseVisualStyleBackColor = False
        '
        'Prog
        '
        Me.Prog.Location = New System.Drawing.Point(7, 124)
        Me.Prog.Name = "Prog"
        Me.Prog.Size = New System.Drawing.Size(361, 17)
        Me.Prog.TabIndex = 11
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
        Me.retDate.ReadOnly = True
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
        Me.Label5.Text = "Related Tax Year"
        '
        'SubFileBtn
        '
        Me.SubFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SubFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SubFileBtn.Enabled = False
        Me.SubFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubFileBtn.Location = New System.Drawing.Point(198, 92)
        Me.SubFileBtn.Name = "SubFileBtn"
        Me.SubFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SubFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.SubFileBtn.TabIndex = 7
        Me.SubFileBtn.Text = "Submit File"
        Me.SubFileBtn.UseVisualStyleBackColor = False
        '
        'ViewFileBtn
        '
        Me.ViewFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.ViewFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.ViewFileBtn.Enabled = False
        Me.ViewFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ViewFileBtn.Location = New System.Drawing.Point(102, 92)
        Me.ViewFileBtn.Name = "ViewFileBtn"
        Me.ViewFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ViewFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.ViewFileBtn.TabIndex = 6
        Me.ViewFileBtn.Text = "View File"
        Me.ViewFileBtn.UseVisualStyleBackColor = False
        '
        'GFileBtn
        '
        Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.GFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GFileBtn.Location = New System.Drawing.Point(6, 92)
        Me.GFileBtn.Name = "GFileBtn"
        Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.GFileBtn.TabIndex = 4
        Me.GFileBtn.Text = "Generate File"
        Me.GFileBtn.UseVisualStyleBackColor = False
        '
        'CloseBtn
        '
        Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseBtn.Location = New System.Drawing.Point(295, 92)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseBtn.Size = New System.Drawing.Size(73, 25)
        Me.CloseBtn.TabIndex = 10
        Me.CloseBtn.Text = "Close"
        Me.CloseBtn.UseVisualStyleBackColor = False
        '
        'DataEntryBtn
        '
        Me.DataEntryBtn.Location = New System.Drawing.Point(6, 92)
        Me.DataEntryBtn.Name = "DataEntryBtn"
        Me.DataEntryBtn.Size = New System.Drawing.Size(89, 25)
        Me.DataEntryBtn.TabIndex = 5
        Me.DataEntryBtn.Text = "Data Entry"
        Me.DataEntryBtn.UseVisualStyleBackColor = True
        Me.DataEntryBtn.Visible = False
        '
        'FindBtn
        '
        Me.FindBtn.Location = New System.Drawing.Point(295, 61)
        Me.FindBtn.Name = "FindBtn"
        Me.FindBtn.Size = New System.Drawing.Size(73, 25)
        Me.FindBtn.TabIndex = 15
        Me.FindBtn.Text = "Find Payroll"
        Me.FindBtn.UseVisualStyleBackColor = False
        '
        'chkIncCeased
        '
        Me.chkIncCeased.AutoSize = True
        Me.chkIncCeased.Location = New System.Drawing.Point(112, 61)
        Me.chkIncCeased.Name = "chkIncCeased"
        Me.chkIncCeased.Size = New System.Drawing.Size(147, 17)
        Me.chkIncCeased.TabIndex = 14
        Me.chkIncCeased.Text = "Include Ceased Schemes"
        Me.chkIncCeased.UseVisualStyleBackColor = True
        '
        'lstPayroll
        '
        Me.lstPayroll.BackColor = System.Drawing.SystemColors.Window
        Me.lstPayroll.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstPayroll.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstPayroll.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstPayroll.Location = New System.Drawing.Point(112, 34)
        Me.lstPayroll.Name = "lstPayroll"
        Me.lstPayroll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstPayroll.Size = New System.Drawing.Size(256, 21)
        Me.lstPayroll.TabIndex = 13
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
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Select a Payroll"
        '
        'EYU
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(380, 124)
        Me.Controls.Add(Me.FindBtn)
        Me.Controls.Add(Me.chkIncCeased)
        Me.Controls.Add(Me.lstPayroll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.SubFileBtn)
        Me.Controls.Add(Me.ViewFileBtn)
        Me.Controls.Add(Me.GFileBtn)
        Me.Controls.Add(Me.CloseBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OkBtn)
        Me.Controls.Add(Me.Prog)
        Me.Controls.Add(Me.retDate)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.DataEntryBtn)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EYU"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Earlier Year Update Submission"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents SubFileBtn As System.Windows.Forms.Button
    Public WithEvents ViewFileBtn As System.Windows.Forms.Button
    Public WithEvents GFileBtn As System.Windows.Forms.Button
    Public WithEvents CloseBtn As System.Windows.Forms.Button
    Friend WithEvents DataEntryBtn As System.Windows.Forms.Button
    Public WithEvents FindBtn As System.Windows.Forms.Button
    Public WithEvents chkIncCeased As System.Windows.Forms.CheckBox
    Public WithEvents lstPayroll As System.Windows.Forms.ComboBox
    Public WithEvents Label2 As System.Windows.Forms.Label
End Class
