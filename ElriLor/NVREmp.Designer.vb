<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NVREmp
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
    Public WithEvents cboPayroll As System.Windows.Forms.ComboBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NVREmp))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.Prog = New System.Windows.Forms.ProgressBar()
        Me.retDate = New System.Windows.Forms.TextBox()
        Me.cboPayroll = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.SubFileBtn = New System.Windows.Forms.Button()
        Me.ViewFileBtn = New System.Windows.Forms.Button()
        Me.GFileBtn = New System.Windows.Forms.Button()
        Me.lstEmployees = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.chkIncLeft = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(303, 325)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(65, 25)
        Me.CancelBtn.TabIndex = 9
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = False
        '
        'Prog
        '
        Me.Prog.Location = New System.Drawing.Point(8, 356)
        Me.Prog.Name = "Prog"
        Me.Prog.Size = New System.Drawing.Size(361, 17)
        Me.Prog.TabIndex = 10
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
        'cboPayroll
        '
        Me.cboPayroll.BackColor = System.Drawing.SystemColors.Window
        Me.cboPayroll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboPayroll.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPayroll.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboPayroll.Location = New System.Drawing.Point(112, 32)
        Me.cboPayroll.Name = "cboPayroll"
        Me.cboPayroll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboPayroll.Size = New System.Drawing.Size(257, 21)
        Me.cboPayroll.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(14, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Payroll"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(14, 11)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(65, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Return Date"
        '
        'SubFileBtn
        '
        Me.SubFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SubFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SubFileBtn.Enabled = False
        Me.SubFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubFileBtn.Location = New System.Drawing.Point(209, 325)
        Me.SubFileBtn.Name = "SubFileBtn"
        Me.SubFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SubFileBtn.Size = New System.Drawing.Size(89, 25)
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
        Me.ViewFileBtn.Location = New System.Drawing.Point(113, 325)
        Me.ViewFileBtn.Name = "ViewFileBtn"
        Me.ViewFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ViewFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.ViewFileBtn.TabIndex = 7
        Me.ViewFileBtn.Text = "View File"
        Me.ViewFileBtn.UseVisualStyleBackColor = False
        '
        'GFileBtn
        '
        Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.GFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GFileBtn.Location = New System.Drawing.Point(17, 325)
        Me.GFileBtn.Name = "GFileBtn"
        Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.GFileBtn.TabIndex = 6
        Me.GFileBtn.Text = "Generate File"
        Me.GFileBtn.UseVisualStyleBackColor = False
        '
        'lstEmployees
        '
        Me.lstEmployees.CheckOnClick = True
        Me.lstEmployees.FormattingEnabled = True
        Me.lstEmployees.Location = New System.Drawing.Point(112, 134)
        Me.lstEmployees.Name = "lstEmployees"
        Me.lstEmployees.Size = New System.Drawing.Size(256, 184)
        Me.lstEmployees.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(14, 134)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Employee(s)"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 88)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Find Work No"
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.Location = New System.Drawing.Point(112, 85)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(109, 20)
        Me.TextBox2.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Find Employee"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(112, 59)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(256, 20)
        Me.TextBox1.TabIndex = 12
        '
        'chkIncLeft
        '
        Me.chkIncLeft.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkIncLeft.Location = New System.Drawing.Point(14, 104)
        Me.chkIncLeft.Name = "chkIncLeft"
        Me.chkIncLeft.Size = New System.Drawing.Size(207, 24)
        Me.chkIncLeft.TabIndex = 15
        Me.chkIncLeft.Text = "Include Employees that have left"
        Me.chkIncLeft.UseVisualStyleBackColor = True
        '
        'NVREmp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(381, 361)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.chkIncLeft)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstEmployees)
        Me.Controls.Add(Me.SubFileBtn)
        Me.Controls.Add(Me.ViewFileBtn)
        Me.Controls.Add(Me.GFileBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.Prog)
        Me.Controls.Add(Me.retDate)
        Me.Controls.Add(Me.cboPayroll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label5)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NVREmp"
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
    Friend WithEvents lstEmployees As System.Windows.Forms.CheckedListBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents chkIncLeft As System.Windows.Forms.CheckBox
#End Region
End Class
