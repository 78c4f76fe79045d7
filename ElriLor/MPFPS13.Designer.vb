<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MPFPS13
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
    Public WithEvents ViewFileBtn As System.Windows.Forms.Button
    Public WithEvents GFileBtn As System.Windows.Forms.Button
    Public WithEvents CancelBtn As System.Windows.Forms.Button
    Public WithEvents ceasedDate As System.Windows.Forms.TextBox
    Public WithEvents chkFFY As System.Windows.Forms.CheckBox
    Public WithEvents chkSC As System.Windows.Forms.CheckBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lvAll As SortedLV
    Public WithEvents Prog As System.Windows.Forms.ProgressBar
    Public WithEvents SSBtn As System.Windows.Forms.Button
    Public WithEvents CSBtn As System.Windows.Forms.Button
    Public WithEvents SABtn As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvFiltered As SortedLV
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents optTY As System.Windows.Forms.ComboBox
    Public WithEvents optHTY As System.Windows.Forms.RadioButton
    Friend WithEvents opt2526 As System.Windows.Forms.RadioButton
    Public WithEvents opt2425 As System.Windows.Forms.RadioButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MPFPS13))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SubFileBtn = New System.Windows.Forms.Button()
        Me.ViewFileBtn = New System.Windows.Forms.Button()
        Me.GFileBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.ceasedDate = New System.Windows.Forms.TextBox()
        Me.chkFFY = New System.Windows.Forms.CheckBox()
        Me.chkSC = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.opt2425 = New System.Windows.Forms.RadioButton()
        Me.opt2526 = New System.Windows.Forms.RadioButton()
        Me.optTY = New System.Windows.Forms.ComboBox()
        Me.optHTY = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lvFiltered = New SortedLV()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SSBtn = New System.Windows.Forms.Button()
        Me.CSBtn = New System.Windows.Forms.Button()
        Me.SABtn = New System.Windows.Forms.Button()
        Me.lvAll = New SortedLV()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Prog = New System.Windows.Forms.ProgressBar()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'SubFileBtn
        '
        Me.SubFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SubFileBtn.Enabled = False
        Me.SubFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubFileBtn.Location = New System.Drawing.Point(410, 331)
        Me.SubFileBtn.Name = "SubFileBtn"
        Me.SubFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SubFileBtn.Size = New System.Drawing.Size(188, 25)
        Me.SubFileBtn.TabIndex = 5
        Me.SubFileBtn.Text = "Submit FPS(s) for selected payrolls"
        Me.SubFileBtn.UseVisualStyleBackColor = False
        '
        'ViewFileBtn
        '
        Me.ViewFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.ViewFileBtn.Enabled = False
        Me.ViewFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ViewFileBtn.Location = New System.Drawing.Point(216, 331)
        Me.ViewFileBtn.Name = "ViewFileBtn"
        Me.ViewFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ViewFileBtn.Size = New System.Drawing.Size(188, 25)
        Me.ViewFileBtn.TabIndex = 4
        Me.ViewFileBtn.Text = "View FPS(s) for selected payrolls"
        Me.ViewFileBtn.UseVisualStyleBackColor = False
        '
        'GFileBtn
        '
        Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GFileBtn.Location = New System.Drawing.Point(11, 331)
        Me.GFileBtn.Name = "GFileBtn"
        Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GFileBtn.Size = New System.Drawing.Size(199, 25)
        Me.GFileBtn.TabIndex = 3
        Me.GFileBtn.Text = "Generate FPS(s) for selected payrolls"
        Me.GFileBtn.UseVisualStyleBackColor = False
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(604, 331)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(73, 25)
        Me.CancelBtn.TabIndex = 6
        Me.CancelBtn.Text = "Close"
        Me.CancelBtn.UseVisualStyleBackColor = False
        '
        'ceasedDate
        '
        Me.ceasedDate.AcceptsReturn = True
        Me.ceasedDate.BackColor = System.Drawing.SystemColors.Window
        Me.ceasedDate.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ceasedDate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ceasedDate.Location = New System.Drawing.Point(465, 16)
        Me.ceasedDate.MaxLength = 0
        Me.ceasedDate.Name = "ceasedDate"
        Me.ceasedDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ceasedDate.Size = New System.Drawing.Size(89, 20)
        Me.ceasedDate.TabIndex = 2
        '
        'chkFFY
        '
        Me.chkFFY.BackColor = System.Drawing.SystemColors.Control
        Me.chkFFY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkFFY.Location = New System.Drawing.Point(388, 20)
        Me.chkFFY.Name = "chkFFY"
        Me.chkFFY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkFFY.Size = New System.Drawing.Size(238, 17)
        Me.chkFFY.TabIndex = 4
        Me.chkFFY.Text = "This is the final submission for the tax year."
        Me.chkFFY.UseVisualStyleBackColor = False
        '
        'chkSC
        '
        Me.chkSC.AutoSize = True
        Me.chkSC.BackColor = System.Drawing.SystemColors.Control
        Me.chkSC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSC.Location = New System.Drawing.Point(6, 16)
        Me.chkSC.Name = "chkSC"
        Me.chkSC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSC.Size = New System.Drawing.Size(313, 17)
        Me.chkSC.TabIndex = 0
        Me.chkSC.Text = "This is the final submission because the scheme has ceased."
        Me.chkSC.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(385, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(69, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Date Ceased"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.opt2425)
        Me.GroupBox2.Controls.Add(Me.opt2526)
        Me.GroupBox2.Controls.Add(Me.optTY)
        Me.GroupBox2.Controls.Add(Me.optHTY)
        Me.GroupBox2.Controls.Add(Me.chkFFY)
        Me.GroupBox2.Location = New System.Drawing.Point(11, 225)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(666, 48)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = " Tax year to which the submission relates "
        '
        'opt2425
        '
        Me.opt2425.AutoSize = True
        Me.opt2425.Enabled = False
        Me.opt2425.Location = New System.Drawing.Point(214, 20)
        Me.opt2425.Name = "opt2425"
        Me.opt2425.Size = New System.Drawing.Size(64, 17)
        Me.opt2425.TabIndex = 12
        Me.opt2425.TabStop = True
        Me.opt2425.Text = "2024-25"
        Me.opt2425.UseVisualStyleBackColor = True
        '
        'opt2526
        '
        Me.opt2526.AutoSize = True
        Me.opt2526.Enabled = False
        Me.opt2526.Location = New System.Drawing.Point(284, 19)
        Me.opt2526.Name = "opt2526"
        Me.opt2526.Size = New System.Drawing.Size(64, 17)
        Me.opt2526.TabIndex = 11
        Me.opt2526.TabStop = True
        Me.opt2526.Text = "2025-26"
        Me.opt2526.UseVisualStyleBackColor = True
        '
        'optTY
        '
        Me.optTY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.optTY.Enabled = False
        Me.optTY.FormattingEnabled = True
        Me.optTY.Items.AddRange(New Object() {"2023-24", "2022-23", "2021-22", "2020-21", "2019-20", "2018-19"})
        Me.optTY.Location = New System.Drawing.Point(128, 19)
        Me.optTY.Name = "optTY"
        Me.optTY.Size = New System.Drawing.Size(65, 21)
        Me.optTY.TabIndex = 9
        '
        'optHTY
        '
        Me.optHTY.AutoSize = True
        Me.optHTY.Enabled = False
        Me.optHTY.Location = New System.Drawing.Point(16, 20)
        Me.optHTY.Name = "optHTY"
        Me.optHTY.Size = New System.Drawing.Size(106, 17)
        Me.optHTY.TabIndex = 8
        Me.optHTY.TabStop = True
        Me.optHTY.Text = "Historic Tax Year"
        Me.optHTY.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkSC)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.ceasedDate)
        Me.GroupBox3.Location = New System.Drawing.Point(11, 279)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(666, 46)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Scheme has ceased "
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Button1)
        Me.GroupBox4.Controls.Add(Me.lvFiltered)
        Me.GroupBox4.Controls.Add(Me.SSBtn)
        Me.GroupBox4.Controls.Add(Me.CSBtn)
        Me.GroupBox4.Controls.Add(Me.SABtn)
        Me.GroupBox4.Controls.Add(Me.lvAll)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 7)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(666, 212)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = " Payrolls "
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button1.Location = New System.Drawing.Point(560, 112)
        Me.Button1.Name = "Button1"
        Me.Button1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Button1.Size = New System.Drawing.Size(89, 25)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Export to Excel"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'lvFiltered
        '
        Me.lvFiltered.CheckBoxes = True
        Me.lvFiltered.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.lvFiltered.DataRangeCol = -1
        Me.lvFiltered.GridLines = True
        Me.lvFiltered.HideSelection = False
        Me.lvFiltered.Location = New System.Drawing.Point(15, 19)
        Me.lvFiltered.Name = "lvFiltered"
        Me.lvFiltered.Size = New System.Drawing.Size(539, 187)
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
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Number of records"
        Me.ColumnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader6.Width = 112
        '
        'SSBtn
        '
        Me.SSBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SSBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SSBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SSBtn.Location = New System.Drawing.Point(560, 81)
        Me.SSBtn.Name = "SSBtn"
        Me.SSBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SSBtn.Size = New System.Drawing.Size(89, 25)
        Me.SSBtn.TabIndex = 3
        Me.SSBtn.Text = "Show Selected"
        Me.SSBtn.UseVisualStyleBackColor = False
        '
        'CSBtn
        '
        Me.CSBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CSBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CSBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CSBtn.Location = New System.Drawing.Point(560, 50)
        Me.CSBtn.Name = "CSBtn"
        Me.CSBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CSBtn.Size = New System.Drawing.Size(89, 25)
        Me.CSBtn.TabIndex = 2
        Me.CSBtn.Text = "Clear Selection"
        Me.CSBtn.UseVisualStyleBackColor = False
        '
        'SABtn
        '
        Me.SABtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SABtn.BackColor = System.Drawing.SystemColors.Control
        Me.SABtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SABtn.Location = New System.Drawing.Point(560, 19)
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
        Me.lvAll.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvAll.DataRangeCol = -1
        Me.lvAll.GridLines = True
        Me.lvAll.HideSelection = False
        Me.lvAll.Location = New System.Drawing.Point(560, 181)
        Me.lvAll.Name = "lvAll"
        Me.lvAll.Size = New System.Drawing.Size(54, 25)
        Me.lvAll.TabIndex = 5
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
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Number of records"
        Me.ColumnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader3.Width = 112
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
        Me.ProgressBar1.Location = New System.Drawing.Point(11, 384)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(666, 11)
        Me.ProgressBar1.TabIndex = 8
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 368)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Label1"
        '
        'MPFPS13
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(689, 404)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Prog)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.SubFileBtn)
        Me.Controls.Add(Me.ViewFileBtn)
        Me.Controls.Add(Me.GFileBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MPFPS13"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Full Payment Submission"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
