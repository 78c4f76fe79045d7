<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FPSAuto
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(Disposing As Boolean)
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
    Public WithEvents GFileBtn As System.Windows.Forms.Button
    Public WithEvents CancelBtn As System.Windows.Forms.Button
    Public WithEvents Prog As System.Windows.Forms.ProgressBar
    Public WithEvents ceasedDate As System.Windows.Forms.TextBox
    Public WithEvents chkFFY As System.Windows.Forms.CheckBox
    Public WithEvents chkSC As System.Windows.Forms.CheckBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FPSAuto))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GFileBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.Prog = New System.Windows.Forms.ProgressBar()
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
        Me.lstPayroll = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkIncCeased = New System.Windows.Forms.CheckBox()
        Me.FindBtn = New System.Windows.Forms.Button()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GFileBtn
        '
        Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.GFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GFileBtn.Location = New System.Drawing.Point(9, 212)
        Me.GFileBtn.Name = "GFileBtn"
        Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.GFileBtn.TabIndex = 6
        Me.GFileBtn.Text = "Submit Return"
        Me.GFileBtn.UseVisualStyleBackColor = False
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(322, 212)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(73, 25)
        Me.CancelBtn.TabIndex = 7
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
        'ceasedDate
        '
        Me.ceasedDate.AcceptsReturn = True
        Me.ceasedDate.BackColor = System.Drawing.SystemColors.Window
        Me.ceasedDate.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ceasedDate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ceasedDate.Location = New System.Drawing.Point(142, 36)
        Me.ceasedDate.MaxLength = 0
        Me.ceasedDate.Name = "ceasedDate"
        Me.ceasedDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ceasedDate.Size = New System.Drawing.Size(89, 20)
        Me.ceasedDate.TabIndex = 2
        '
        'chkFFY
        '
        Me.chkFFY.BackColor = System.Drawing.SystemColors.Control
        Me.chkFFY.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkFFY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkFFY.Location = New System.Drawing.Point(6, 42)
        Me.chkFFY.Name = "chkFFY"
        Me.chkFFY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkFFY.Size = New System.Drawing.Size(238, 17)
        Me.chkFFY.TabIndex = 4
        Me.chkFFY.Text = "This is the final submission for the tax year."
        Me.chkFFY.UseVisualStyleBackColor = False
        '
        'chkSC
        '
        Me.chkSC.BackColor = System.Drawing.SystemColors.Control
        Me.chkSC.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSC.Location = New System.Drawing.Point(6, 16)
        Me.chkSC.Name = "chkSC"
        Me.chkSC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSC.Size = New System.Drawing.Size(349, 20)
        Me.chkSC.TabIndex = 0
        Me.chkSC.Text = "This is the final submission because the scheme has ceased."
        Me.chkSC.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(62, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(74, 20)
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
        Me.GroupBox2.Location = New System.Drawing.Point(10, 70)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(385, 68)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = " Tax year to which the submission relates "
        '
        'opt2425
        '
        Me.opt2425.AutoSize = True
        Me.opt2425.Enabled = False
        Me.opt2425.Location = New System.Drawing.Point(200, 19)
        Me.opt2425.Name = "opt2425"
        Me.opt2425.Size = New System.Drawing.Size(64, 17)
        Me.opt2425.TabIndex = 6
        Me.opt2425.TabStop = True
        Me.opt2425.Text = "2024-25"
        Me.opt2425.UseVisualStyleBackColor = True
        '
        'opt2526
        '
        Me.opt2526.AutoSize = True
        Me.opt2526.Enabled = False
        Me.opt2526.Location = New System.Drawing.Point(270, 19)
        Me.opt2526.Name = "opt2526"
        Me.opt2526.Size = New System.Drawing.Size(64, 17)
        Me.opt2526.TabIndex = 3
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
        Me.optTY.Location = New System.Drawing.Point(118, 18)
        Me.optTY.Name = "optTY"
        Me.optTY.Size = New System.Drawing.Size(65, 21)
        Me.optTY.TabIndex = 1
        '
        'optHTY
        '
        Me.optHTY.AutoSize = True
        Me.optHTY.Enabled = False
        Me.optHTY.Location = New System.Drawing.Point(6, 19)
        Me.optHTY.Name = "optHTY"
        Me.optHTY.Size = New System.Drawing.Size(106, 17)
        Me.optHTY.TabIndex = 0
        Me.optHTY.TabStop = True
        Me.optHTY.Text = "Historic Tax Year"
        Me.optHTY.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkSC)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.ceasedDate)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 144)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(385, 62)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Scheme has ceased "
        '
        'lstPayroll
        '
        Me.lstPayroll.BackColor = System.Drawing.SystemColors.Window
        Me.lstPayroll.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstPayroll.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstPayroll.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstPayroll.Location = New System.Drawing.Point(111, 12)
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
        Me.Label2.Location = New System.Drawing.Point(7, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(97, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Select a Payroll"
        '
        'chkIncCeased
        '
        Me.chkIncCeased.AutoSize = True
        Me.chkIncCeased.Location = New System.Drawing.Point(111, 44)
        Me.chkIncCeased.Name = "chkIncCeased"
        Me.chkIncCeased.Size = New System.Drawing.Size(147, 17)
        Me.chkIncCeased.TabIndex = 2
        Me.chkIncCeased.Text = "Include Ceased Schemes"
        Me.chkIncCeased.UseVisualStyleBackColor = True
        '
        'FindBtn
        '
        Me.FindBtn.Location = New System.Drawing.Point(322, 39)
        Me.FindBtn.Name = "FindBtn"
        Me.FindBtn.Size = New System.Drawing.Size(73, 25)
        Me.FindBtn.TabIndex = 3
        Me.FindBtn.Text = "Find Payroll"
        Me.FindBtn.UseVisualStyleBackColor = False
        '
        'FPSAuto
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(410, 246)
        Me.Controls.Add(Me.FindBtn)
        Me.Controls.Add(Me.chkIncCeased)
        Me.Controls.Add(Me.lstPayroll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GFileBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.Prog)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FPSAuto"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Full Payment Submission"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Public WithEvents lstPayroll As ComboBox
    Public WithEvents Label2 As Label
    Friend WithEvents chkIncCeased As CheckBox
    Public WithEvents FindBtn As Button
    Friend WithEvents optTY As ComboBox
    Public WithEvents optHTY As RadioButton
    Public WithEvents opt2526 As RadioButton
    Public WithEvents opt2425 As RadioButton
#End Region
End Class
