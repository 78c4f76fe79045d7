<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MEPS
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
	Public WithEvents SubFileBtn As System.Windows.Forms.Button
	Public WithEvents ViewFileBtn As System.Windows.Forms.Button
	Public WithEvents GFileBtn As System.Windows.Forms.Button
	Public WithEvents CancelBtn As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MEPS))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SubFileBtn = New System.Windows.Forms.Button()
        Me.ViewFileBtn = New System.Windows.Forms.Button()
        Me.GFileBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.lvFiltered = New ElriLor.SortedLV()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SSBtn = New System.Windows.Forms.Button()
        Me.CSBtn = New System.Windows.Forms.Button()
        Me.SABtn = New System.Windows.Forms.Button()
        Me.lvAll = New ElriLor.SortedLV()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Prog = New System.Windows.Forms.ProgressBar()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblProg = New System.Windows.Forms.Label()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'SubFileBtn
        '
        Me.SubFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SubFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SubFileBtn.Enabled = False
        Me.SubFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubFileBtn.Location = New System.Drawing.Point(346, 225)
        Me.SubFileBtn.Name = "SubFileBtn"
        Me.SubFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SubFileBtn.Size = New System.Drawing.Size(162, 41)
        Me.SubFileBtn.TabIndex = 3
        Me.SubFileBtn.Text = "Submit EPS for selected payrolls"
        Me.SubFileBtn.UseVisualStyleBackColor = False
        '
        'ViewFileBtn
        '
        Me.ViewFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.ViewFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.ViewFileBtn.Enabled = False
        Me.ViewFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ViewFileBtn.Location = New System.Drawing.Point(180, 225)
        Me.ViewFileBtn.Name = "ViewFileBtn"
        Me.ViewFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ViewFileBtn.Size = New System.Drawing.Size(162, 41)
        Me.ViewFileBtn.TabIndex = 2
        Me.ViewFileBtn.Text = "View EPS for selected payrolls"
        Me.ViewFileBtn.UseVisualStyleBackColor = False
        '
        'GFileBtn
        '
        Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.GFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GFileBtn.Location = New System.Drawing.Point(14, 225)
        Me.GFileBtn.Name = "GFileBtn"
        Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GFileBtn.Size = New System.Drawing.Size(162, 41)
        Me.GFileBtn.TabIndex = 1
        Me.GFileBtn.Text = "Generate EPS for selected payrolls"
        Me.GFileBtn.UseVisualStyleBackColor = False
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(511, 225)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(73, 41)
        Me.CancelBtn.TabIndex = 4
        Me.CancelBtn.Text = "Close"
        Me.CancelBtn.UseVisualStyleBackColor = False
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.lvFiltered)
        Me.GroupBox4.Controls.Add(Me.SSBtn)
        Me.GroupBox4.Controls.Add(Me.CSBtn)
        Me.GroupBox4.Controls.Add(Me.SABtn)
        Me.GroupBox4.Controls.Add(Me.lvAll)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 7)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(572, 212)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = " Payrolls "
        '
        'lvFiltered
        '
        Me.lvFiltered.CheckBoxes = True
        Me.lvFiltered.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader5})
        Me.lvFiltered.DataRangeCol = -1
        Me.lvFiltered.GridLines = True
        Me.lvFiltered.Location = New System.Drawing.Point(15, 19)
        Me.lvFiltered.Name = "lvFiltered"
        Me.lvFiltered.Size = New System.Drawing.Size(444, 187)
        Me.lvFiltered.TabIndex = 0
        Me.lvFiltered.UseCompatibleStateImageBehavior = False
        Me.lvFiltered.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "PAYE Ref"
        Me.ColumnHeader4.Width = 109
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Payroll Name"
        Me.ColumnHeader5.Width = 296
        '
        'SSBtn
        '
        Me.SSBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.SSBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SSBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SSBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SSBtn.Location = New System.Drawing.Point(469, 81)
        Me.SSBtn.Name = "SSBtn"
        Me.SSBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SSBtn.Size = New System.Drawing.Size(89, 25)
        Me.SSBtn.TabIndex = 3
        Me.SSBtn.Text = "Show Selected"
        Me.SSBtn.UseVisualStyleBackColor = False
        '
        'CSBtn
        '
        Me.CSBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.CSBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CSBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CSBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CSBtn.Location = New System.Drawing.Point(469, 50)
        Me.CSBtn.Name = "CSBtn"
        Me.CSBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CSBtn.Size = New System.Drawing.Size(89, 25)
        Me.CSBtn.TabIndex = 2
        Me.CSBtn.Text = "Clear Selection"
        Me.CSBtn.UseVisualStyleBackColor = False
        '
        'SABtn
        '
        Me.SABtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.SABtn.BackColor = System.Drawing.SystemColors.Control
        Me.SABtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SABtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SABtn.Location = New System.Drawing.Point(469, 19)
        Me.SABtn.Name = "SABtn"
        Me.SABtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SABtn.Size = New System.Drawing.Size(89, 25)
        Me.SABtn.TabIndex = 1
        Me.SABtn.Text = "Select All"
        Me.SABtn.UseVisualStyleBackColor = False
        '
        'lvAll
        '
        Me.lvAll.CheckBoxes = True
        Me.lvAll.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvAll.DataRangeCol = -1
        Me.lvAll.GridLines = True
        Me.lvAll.Location = New System.Drawing.Point(504, 163)
        Me.lvAll.Name = "lvAll"
        Me.lvAll.Size = New System.Drawing.Size(54, 43)
        Me.lvAll.TabIndex = 4
        Me.lvAll.UseCompatibleStateImageBehavior = False
        Me.lvAll.View = System.Windows.Forms.View.Details
        Me.lvAll.Visible = False
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "PAYE Ref"
        Me.ColumnHeader1.Width = 109
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Payroll Name"
        Me.ColumnHeader2.Width = 296
        '
        'Prog
        '
        Me.Prog.Location = New System.Drawing.Point(695, 232)
        Me.Prog.Name = "Prog"
        Me.Prog.Size = New System.Drawing.Size(361, 17)
        Me.Prog.TabIndex = 22
        Me.Prog.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(14, 298)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(570, 11)
        Me.ProgressBar1.TabIndex = 23
        '
        'lblProg
        '
        Me.lblProg.AutoSize = True
        Me.lblProg.Location = New System.Drawing.Point(12, 282)
        Me.lblProg.Name = "lblProg"
        Me.lblProg.Size = New System.Drawing.Size(0, 13)
        Me.lblProg.TabIndex = 24
        '
        'MEPS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(597, 274)
        Me.Controls.Add(Me.lblProg)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Prog)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.SubFileBtn)
        Me.Controls.Add(Me.ViewFileBtn)
        Me.Controls.Add(Me.GFileBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MEPS"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Employer Payment Summary"
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lvAll As ElriLor.SortedLV
    Public WithEvents Prog As System.Windows.Forms.ProgressBar
    Public WithEvents SSBtn As System.Windows.Forms.Button
    Public WithEvents CSBtn As System.Windows.Forms.Button
    Public WithEvents SABtn As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvFiltered As ElriLor.SortedLV
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProg As System.Windows.Forms.Label
#End Region
End Class
