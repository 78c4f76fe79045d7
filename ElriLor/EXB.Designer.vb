<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EXB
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
	Public WithEvents SubFileBtn As System.Windows.Forms.Button
    Public WithEvents ViewFileBtn As Button
	Public WithEvents GFileBtn As System.Windows.Forms.Button
    Public WithEvents CancelBtn As System.Windows.Forms.Button
    Public WithEvents Prog As ProgressBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EXB))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SubFileBtn = New System.Windows.Forms.Button
        Me.ViewFileBtn = New System.Windows.Forms.Button
        Me.GFileBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.Prog = New System.Windows.Forms.ProgressBar
        Me.lblGenPB = New System.Windows.Forms.Label
        Me.GenPB = New System.Windows.Forms.ProgressBar
        Me.chkIncCeased = New System.Windows.Forms.CheckBox
        Me.lstPayroll = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.FindBtn = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtTY = New System.Windows.Forms.TextBox
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'SubFileBtn
        '
        Me.SubFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SubFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SubFileBtn.Enabled = False
        Me.SubFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubFileBtn.Location = New System.Drawing.Point(203, 115)
        Me.SubFileBtn.Name = "SubFileBtn"
        Me.SubFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SubFileBtn.Size = New System.Drawing.Size(90, 25)
        Me.SubFileBtn.TabIndex = 8
        Me.SubFileBtn.Text = "Submit File"
        Me.SubFileBtn.UseVisualStyleBackColor = False
        '
        'ViewFileBtn
        '
        Me.ViewFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.ViewFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.ViewFileBtn.Enabled = False
        Me.ViewFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ViewFileBtn.Location = New System.Drawing.Point(105, 115)
        Me.ViewFileBtn.Name = "ViewFileBtn"
        Me.ViewFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ViewFileBtn.Size = New System.Drawing.Size(90, 25)
        Me.ViewFileBtn.TabIndex = 7
        Me.ViewFileBtn.Text = "View File"
        Me.ViewFileBtn.UseVisualStyleBackColor = False
        '
        'GFileBtn
        '
        Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.GFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GFileBtn.Location = New System.Drawing.Point(7, 115)
        Me.GFileBtn.Name = "GFileBtn"
        Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GFileBtn.Size = New System.Drawing.Size(90, 25)
        Me.GFileBtn.TabIndex = 6
        Me.GFileBtn.Text = "Generate File"
        Me.GFileBtn.UseVisualStyleBackColor = False
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(301, 115)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(90, 25)
        Me.CancelBtn.TabIndex = 9
        Me.CancelBtn.Text = "Close"
        Me.CancelBtn.UseVisualStyleBackColor = False
        '
        'Prog
        '
        Me.Prog.Location = New System.Drawing.Point(453, 270)
        Me.Prog.Name = "Prog"
        Me.Prog.Size = New System.Drawing.Size(361, 17)
        Me.Prog.TabIndex = 19
        Me.Prog.Visible = False
        '
        'lblGenPB
        '
        Me.lblGenPB.AutoSize = True
        Me.lblGenPB.Location = New System.Drawing.Point(8, 149)
        Me.lblGenPB.Name = "lblGenPB"
        Me.lblGenPB.Size = New System.Drawing.Size(39, 13)
        Me.lblGenPB.TabIndex = 9
        Me.lblGenPB.Text = "Label1"
        '
        'GenPB
        '
        Me.GenPB.Location = New System.Drawing.Point(8, 165)
        Me.GenPB.Name = "GenPB"
        Me.GenPB.Size = New System.Drawing.Size(383, 13)
        Me.GenPB.TabIndex = 10
        '
        'chkIncCeased
        '
        Me.chkIncCeased.AutoSize = True
        Me.chkIncCeased.Location = New System.Drawing.Point(107, 35)
        Me.chkIncCeased.Name = "chkIncCeased"
        Me.chkIncCeased.Size = New System.Drawing.Size(147, 17)
        Me.chkIncCeased.TabIndex = 2
        Me.chkIncCeased.Text = "Include Ceased Schemes"
        Me.chkIncCeased.UseVisualStyleBackColor = True
        '
        'lstPayroll
        '
        Me.lstPayroll.BackColor = System.Drawing.SystemColors.Window
        Me.lstPayroll.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstPayroll.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstPayroll.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstPayroll.Location = New System.Drawing.Point(107, 9)
        Me.lstPayroll.Name = "lstPayroll"
        Me.lstPayroll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstPayroll.Size = New System.Drawing.Size(284, 21)
        Me.lstPayroll.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(3, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(97, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Select a Payroll"
        '
        'FindBtn
        '
        Me.FindBtn.Location = New System.Drawing.Point(317, 35)
        Me.FindBtn.Name = "FindBtn"
        Me.FindBtn.Size = New System.Drawing.Size(73, 25)
        Me.FindBtn.TabIndex = 3
        Me.FindBtn.Text = "Find Payroll"
        Me.FindBtn.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtTY)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 58)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(384, 51)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = " Tax year to which the submission relates "
        '
        'txtTY
        '
        Me.txtTY.Location = New System.Drawing.Point(15, 19)
        Me.txtTY.Name = "txtTY"
        Me.txtTY.ReadOnly = True
        Me.txtTY.Size = New System.Drawing.Size(93, 20)
        Me.txtTY.TabIndex = 0
        Me.txtTY.TabStop = False
        '
        'EXB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(407, 149)
        Me.Controls.Add(Me.FindBtn)
        Me.Controls.Add(Me.chkIncCeased)
        Me.Controls.Add(Me.lstPayroll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GenPB)
        Me.Controls.Add(Me.lblGenPB)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.SubFileBtn)
        Me.Controls.Add(Me.ViewFileBtn)
        Me.Controls.Add(Me.GFileBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.Prog)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EXB"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Expenses and Benefits Submission"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblGenPB As System.Windows.Forms.Label
    Friend WithEvents GenPB As System.Windows.Forms.ProgressBar
    Public WithEvents lstPayroll As System.Windows.Forms.ComboBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents chkIncCeased As System.Windows.Forms.CheckBox
    Public WithEvents FindBtn As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents txtTY As TextBox
End Class
