<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class WizLeave
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizLeave))
    Me.CancelBtn = New System.Windows.Forms.Button()
    Me.NextBtn = New System.Windows.Forms.Button()
    Me.BackBtn = New System.Windows.Forms.Button()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.empName = New System.Windows.Forms.TextBox()
    Me.workNo = New System.Windows.Forms.TextBox()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.lblTCP1 = New System.Windows.Forms.Label()
    Me.lblTCP2 = New System.Windows.Forms.Label()
    Me.lblTCP3 = New System.Windows.Forms.Label()
    Me.cboTyp1 = New System.Windows.Forms.ComboBox()
    Me.cboTyp2 = New System.Windows.Forms.ComboBox()
    Me.cboTyp3 = New System.Windows.Forms.ComboBox()
    Me.LeavingDate = New System.Windows.Forms.TextBox()
    Me.TCP1 = New System.Windows.Forms.TextBox()
    Me.TCP2 = New System.Windows.Forms.TextBox()
    Me.TCP3 = New System.Windows.Forms.TextBox()
    Me.SkipBtn = New System.Windows.Forms.Button()
    Me.chkFPAR = New System.Windows.Forms.CheckBox()
    Me.chkPDB = New System.Windows.Forms.CheckBox()
    Me.FDNonTaxable = New System.Windows.Forms.TextBox()
    Me.FDTaxable = New System.Windows.Forms.TextBox()
    Me.lblFDNonTaxable = New System.Windows.Forms.Label()
    Me.lblFDTaxable = New System.Windows.Forms.Label()
    Me.chkSIHLS = New System.Windows.Forms.CheckBox()
    Me.GroupBox2.SuspendLayout()
    Me.SuspendLayout()
    '
    'CancelBtn
    '
    Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.CancelBtn.Location = New System.Drawing.Point(12, 431)
    Me.CancelBtn.Name = "CancelBtn"
    Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
    Me.CancelBtn.TabIndex = 23
    Me.CancelBtn.Text = "Cancel"
    Me.CancelBtn.UseVisualStyleBackColor = True
    '
    'NextBtn
    '
    Me.NextBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.NextBtn.Location = New System.Drawing.Point(554, 431)
    Me.NextBtn.Name = "NextBtn"
    Me.NextBtn.Size = New System.Drawing.Size(75, 23)
    Me.NextBtn.TabIndex = 26
    Me.NextBtn.Text = "Next >"
    Me.NextBtn.UseVisualStyleBackColor = True
    '
    'BackBtn
    '
    Me.BackBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.BackBtn.Location = New System.Drawing.Point(473, 431)
    Me.BackBtn.Name = "BackBtn"
    Me.BackBtn.Size = New System.Drawing.Size(75, 23)
    Me.BackBtn.TabIndex = 25
    Me.BackBtn.Text = "< Back"
    Me.BackBtn.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(9, 15)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(53, 13)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Employee"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(441, 15)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(78, 13)
    Me.Label2.TabIndex = 2
    Me.Label2.Text = "Works Number"
    '
    'empName
    '
    Me.empName.Location = New System.Drawing.Point(68, 12)
    Me.empName.Name = "empName"
    Me.empName.ReadOnly = True
    Me.empName.Size = New System.Drawing.Size(348, 20)
    Me.empName.TabIndex = 1
    Me.empName.TabStop = False
    '
    'workNo
    '
    Me.workNo.Location = New System.Drawing.Point(538, 12)
    Me.workNo.Name = "workNo"
    Me.workNo.ReadOnly = True
    Me.workNo.Size = New System.Drawing.Size(91, 20)
    Me.workNo.TabIndex = 3
    Me.workNo.TabStop = False
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.Label5)
    Me.GroupBox2.Location = New System.Drawing.Point(12, 38)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(612, 74)
    Me.GroupBox2.TabIndex = 4
    Me.GroupBox2.TabStop = False
    '
    'Label5
    '
    Me.Label5.Location = New System.Drawing.Point(6, 16)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(611, 53)
    Me.Label5.TabIndex = 0
    Me.Label5.Text = "Please enter the adjustment amount for any figures that need to be updated." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Please only enter values" &
    " for the fields that require an adjustment and leave the other fields blank."
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(9, 129)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(71, 13)
    Me.Label3.TabIndex = 5
    Me.Label3.Text = "Leaving Date"
    '
    'lblTCP1
    '
    Me.lblTCP1.AutoSize = True
    Me.lblTCP1.Location = New System.Drawing.Point(9, 162)
    Me.lblTCP1.Name = "lblTCP1"
    Me.lblTCP1.Size = New System.Drawing.Size(143, 13)
    Me.lblTCP1.TabIndex = 7
    Me.lblTCP1.Text = "Trivial Commutation Payment"
    '
    'lblTCP2
    '
    Me.lblTCP2.AutoSize = True
    Me.lblTCP2.Location = New System.Drawing.Point(9, 195)
    Me.lblTCP2.Name = "lblTCP2"
    Me.lblTCP2.Size = New System.Drawing.Size(143, 13)
    Me.lblTCP2.TabIndex = 10
    Me.lblTCP2.Text = "Trivial Commutation Payment"
    '
    'lblTCP3
    '
    Me.lblTCP3.AutoSize = True
    Me.lblTCP3.Location = New System.Drawing.Point(9, 228)
    Me.lblTCP3.Name = "lblTCP3"
    Me.lblTCP3.Size = New System.Drawing.Size(143, 13)
    Me.lblTCP3.TabIndex = 13
    Me.lblTCP3.Text = "Trivial Commutation Payment"
    '
    'cboTyp1
    '
    Me.cboTyp1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboTyp1.FormattingEnabled = True
    Me.cboTyp1.Location = New System.Drawing.Point(294, 159)
    Me.cboTyp1.Name = "cboTyp1"
    Me.cboTyp1.Size = New System.Drawing.Size(335, 21)
    Me.cboTyp1.TabIndex = 9
    '
    'cboTyp2
    '
    Me.cboTyp2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboTyp2.FormattingEnabled = True
    Me.cboTyp2.Location = New System.Drawing.Point(294, 192)
    Me.cboTyp2.Name = "cboTyp2"
    Me.cboTyp2.Size = New System.Drawing.Size(336, 21)
    Me.cboTyp2.TabIndex = 12
    '
    'cboTyp3
    '
    Me.cboTyp3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboTyp3.FormattingEnabled = True
    Me.cboTyp3.Location = New System.Drawing.Point(295, 225)
    Me.cboTyp3.Name = "cboTyp3"
    Me.cboTyp3.Size = New System.Drawing.Size(334, 21)
    Me.cboTyp3.TabIndex = 15
    '
    'LeavingDate
    '
    Me.LeavingDate.Location = New System.Drawing.Point(188, 126)
    Me.LeavingDate.Name = "LeavingDate"
    Me.LeavingDate.Size = New System.Drawing.Size(100, 20)
    Me.LeavingDate.TabIndex = 6
    '
    'TCP1
    '
    Me.TCP1.Location = New System.Drawing.Point(188, 159)
    Me.TCP1.Name = "TCP1"
    Me.TCP1.Size = New System.Drawing.Size(100, 20)
    Me.TCP1.TabIndex = 8
    Me.TCP1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'TCP2
    '
    Me.TCP2.Location = New System.Drawing.Point(188, 192)
    Me.TCP2.Name = "TCP2"
    Me.TCP2.Size = New System.Drawing.Size(100, 20)
    Me.TCP2.TabIndex = 11
    Me.TCP2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'TCP3
    '
    Me.TCP3.Location = New System.Drawing.Point(188, 225)
    Me.TCP3.Name = "TCP3"
    Me.TCP3.Size = New System.Drawing.Size(100, 20)
    Me.TCP3.TabIndex = 14
    Me.TCP3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'SkipBtn
    '
    Me.SkipBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.SkipBtn.Location = New System.Drawing.Point(392, 431)
    Me.SkipBtn.Name = "SkipBtn"
    Me.SkipBtn.Size = New System.Drawing.Size(75, 23)
    Me.SkipBtn.TabIndex = 24
    Me.SkipBtn.Text = "Skip"
    Me.SkipBtn.UseVisualStyleBackColor = True
    '
    'chkFPAR
    '
    Me.chkFPAR.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.chkFPAR.Location = New System.Drawing.Point(10, 261)
    Me.chkFPAR.Name = "chkFPAR"
    Me.chkFPAR.Size = New System.Drawing.Size(194, 17)
    Me.chkFPAR.TabIndex = 16
    Me.chkFPAR.Text = "Flexibly Accessing Pension Rights"
    Me.chkFPAR.UseVisualStyleBackColor = True
    '
    'chkPDB
    '
    Me.chkPDB.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.chkPDB.Location = New System.Drawing.Point(10, 294)
    Me.chkPDB.Name = "chkPDB"
    Me.chkPDB.Size = New System.Drawing.Size(194, 17)
    Me.chkPDB.TabIndex = 17
    Me.chkPDB.Text = "Pension Death Benefit"
    Me.chkPDB.UseVisualStyleBackColor = True
    '
    'FDNonTaxable
    '
    Me.FDNonTaxable.Location = New System.Drawing.Point(188, 397)
    Me.FDNonTaxable.Name = "FDNonTaxable"
    Me.FDNonTaxable.Size = New System.Drawing.Size(100, 20)
    Me.FDNonTaxable.TabIndex = 22
    Me.FDNonTaxable.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'FDTaxable
    '
    Me.FDTaxable.Location = New System.Drawing.Point(188, 355)
    Me.FDTaxable.Name = "FDTaxable"
    Me.FDTaxable.Size = New System.Drawing.Size(100, 20)
    Me.FDTaxable.TabIndex = 20
    Me.FDTaxable.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'lblFDNonTaxable
    '
    Me.lblFDNonTaxable.AutoSize = True
    Me.lblFDNonTaxable.Location = New System.Drawing.Point(9, 391)
    Me.lblFDNonTaxable.Name = "lblFDNonTaxable"
    Me.lblFDNonTaxable.Size = New System.Drawing.Size(159, 26)
    Me.lblFDNonTaxable.TabIndex = 21
    Me.lblFDNonTaxable.Text = "Flexible Drawdown Non-taxable " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Payment"
    '
    'lblFDTaxable
    '
    Me.lblFDTaxable.AutoSize = True
    Me.lblFDTaxable.Location = New System.Drawing.Point(9, 358)
    Me.lblFDTaxable.Name = "lblFDTaxable"
    Me.lblFDTaxable.Size = New System.Drawing.Size(173, 13)
    Me.lblFDTaxable.TabIndex = 19
    Me.lblFDTaxable.Text = "Flexible Drawdon Taxable Payment"
    '
    'chkSIHLS
    '
    Me.chkSIHLS.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.chkSIHLS.Location = New System.Drawing.Point(10, 326)
    Me.chkSIHLS.Name = "chkSIHLS"
    Me.chkSIHLS.Size = New System.Drawing.Size(194, 17)
    Me.chkSIHLS.TabIndex = 18
    Me.chkSIHLS.Text = "Serious Ill Health Lump Sum"
    Me.chkSIHLS.UseVisualStyleBackColor = True
    '
    'WizLeave
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(641, 466)
    Me.Controls.Add(Me.chkSIHLS)
    Me.Controls.Add(Me.FDNonTaxable)
    Me.Controls.Add(Me.FDTaxable)
    Me.Controls.Add(Me.lblFDNonTaxable)
    Me.Controls.Add(Me.lblFDTaxable)
    Me.Controls.Add(Me.chkPDB)
    Me.Controls.Add(Me.chkFPAR)
    Me.Controls.Add(Me.SkipBtn)
    Me.Controls.Add(Me.TCP3)
    Me.Controls.Add(Me.TCP2)
    Me.Controls.Add(Me.TCP1)
    Me.Controls.Add(Me.LeavingDate)
    Me.Controls.Add(Me.cboTyp3)
    Me.Controls.Add(Me.cboTyp2)
    Me.Controls.Add(Me.cboTyp1)
    Me.Controls.Add(Me.lblTCP3)
    Me.Controls.Add(Me.lblTCP2)
    Me.Controls.Add(Me.lblTCP1)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.GroupBox2)
    Me.Controls.Add(Me.workNo)
    Me.Controls.Add(Me.empName)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.BackBtn)
    Me.Controls.Add(Me.NextBtn)
    Me.Controls.Add(Me.CancelBtn)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "WizLeave"
    Me.ShowInTaskbar = False
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "   Earlier Year Update: Pension and Leaving Details"
    Me.GroupBox2.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents CancelBtn As System.Windows.Forms.Button
  Friend WithEvents NextBtn As System.Windows.Forms.Button
  Friend WithEvents BackBtn As System.Windows.Forms.Button
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents empName As System.Windows.Forms.TextBox
  Friend WithEvents workNo As System.Windows.Forms.TextBox
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents lblTCP1 As System.Windows.Forms.Label
  Friend WithEvents lblTCP2 As System.Windows.Forms.Label
  Friend WithEvents lblTCP3 As System.Windows.Forms.Label
  Friend WithEvents cboTyp1 As System.Windows.Forms.ComboBox
  Friend WithEvents cboTyp2 As System.Windows.Forms.ComboBox
  Friend WithEvents cboTyp3 As System.Windows.Forms.ComboBox
  Friend WithEvents LeavingDate As System.Windows.Forms.TextBox
  Friend WithEvents TCP1 As System.Windows.Forms.TextBox
  Friend WithEvents TCP2 As System.Windows.Forms.TextBox
  Friend WithEvents TCP3 As System.Windows.Forms.TextBox
  Friend WithEvents SkipBtn As System.Windows.Forms.Button
  Friend WithEvents chkFPAR As System.Windows.Forms.CheckBox
  Friend WithEvents chkPDB As System.Windows.Forms.CheckBox
  Friend WithEvents FDNonTaxable As System.Windows.Forms.TextBox
  Friend WithEvents FDTaxable As System.Windows.Forms.TextBox
  Friend WithEvents lblFDNonTaxable As System.Windows.Forms.Label
  Friend WithEvents lblFDTaxable As System.Windows.Forms.Label
  Friend WithEvents chkSIHLS As System.Windows.Forms.CheckBox
End Class
