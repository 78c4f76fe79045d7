<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizStat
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizStat))
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.NextBtn = New System.Windows.Forms.Button()
        Me.BackBtn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.empName = New System.Windows.Forms.TextBox()
        Me.workNo = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PSMP = New System.Windows.Forms.TextBox()
        Me.POSPP = New System.Windows.Forms.TextBox()
        Me.PSAP = New System.Windows.Forms.TextBox()
        Me.PASPP = New System.Windows.Forms.TextBox()
        Me.CASPP = New System.Windows.Forms.TextBox()
        Me.CSAP = New System.Windows.Forms.TextBox()
        Me.COSPP = New System.Windows.Forms.TextBox()
        Me.CSMP = New System.Windows.Forms.TextBox()
        Me.AASPP = New System.Windows.Forms.TextBox()
        Me.ASAP = New System.Windows.Forms.TextBox()
        Me.AOSPP = New System.Windows.Forms.TextBox()
        Me.ASMP = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblOSPP = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblASPP = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.SkipBtn = New System.Windows.Forms.Button()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.Location = New System.Drawing.Point(12, 386)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 24
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'NextBtn
        '
        Me.NextBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextBtn.Location = New System.Drawing.Point(542, 386)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.Size = New System.Drawing.Size(75, 23)
        Me.NextBtn.TabIndex = 27
        Me.NextBtn.Text = "Next >"
        Me.NextBtn.UseVisualStyleBackColor = True
        '
        'BackBtn
        '
        Me.BackBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackBtn.Location = New System.Drawing.Point(461, 386)
        Me.BackBtn.Name = "BackBtn"
        Me.BackBtn.Size = New System.Drawing.Size(75, 23)
        Me.BackBtn.TabIndex = 26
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
        Me.workNo.Location = New System.Drawing.Point(525, 12)
        Me.workNo.Name = "workNo"
        Me.workNo.ReadOnly = True
        Me.workNo.Size = New System.Drawing.Size(91, 20)
        Me.workNo.TabIndex = 3
        Me.workNo.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(218, 38)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(398, 134)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(380, 115)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = resources.GetString("Label5.Text")
        '
        'PSMP
        '
        Me.PSMP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.PSMP.Location = New System.Drawing.Point(218, 200)
        Me.PSMP.Name = "PSMP"
        Me.PSMP.Size = New System.Drawing.Size(100, 20)
        Me.PSMP.TabIndex = 9
        Me.PSMP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'POSPP
        '
        Me.POSPP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.POSPP.Location = New System.Drawing.Point(218, 234)
        Me.POSPP.Name = "POSPP"
        Me.POSPP.Size = New System.Drawing.Size(100, 20)
        Me.POSPP.TabIndex = 13
        Me.POSPP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PSAP
        '
        Me.PSAP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.PSAP.Location = New System.Drawing.Point(218, 268)
        Me.PSAP.Name = "PSAP"
        Me.PSAP.Size = New System.Drawing.Size(100, 20)
        Me.PSAP.TabIndex = 17
        Me.PSAP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PASPP
        '
        Me.PASPP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.PASPP.Location = New System.Drawing.Point(218, 302)
        Me.PASPP.Name = "PASPP"
        Me.PASPP.Size = New System.Drawing.Size(100, 20)
        Me.PASPP.TabIndex = 21
        Me.PASPP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CASPP
        '
        Me.CASPP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.CASPP.Location = New System.Drawing.Point(367, 302)
        Me.CASPP.Name = "CASPP"
        Me.CASPP.Size = New System.Drawing.Size(100, 20)
        Me.CASPP.TabIndex = 22
        Me.CASPP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CSAP
        '
        Me.CSAP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.CSAP.Location = New System.Drawing.Point(367, 268)
        Me.CSAP.Name = "CSAP"
        Me.CSAP.Size = New System.Drawing.Size(100, 20)
        Me.CSAP.TabIndex = 18
        Me.CSAP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'COSPP
        '
        Me.COSPP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.COSPP.Location = New System.Drawing.Point(367, 234)
        Me.COSPP.Name = "COSPP"
        Me.COSPP.Size = New System.Drawing.Size(100, 20)
        Me.COSPP.TabIndex = 14
        Me.COSPP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CSMP
        '
        Me.CSMP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.CSMP.Location = New System.Drawing.Point(367, 200)
        Me.CSMP.Name = "CSMP"
        Me.CSMP.Size = New System.Drawing.Size(100, 20)
        Me.CSMP.TabIndex = 10
        Me.CSMP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'AASPP
        '
        Me.AASPP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.AASPP.Location = New System.Drawing.Point(516, 302)
        Me.AASPP.Name = "AASPP"
        Me.AASPP.Size = New System.Drawing.Size(100, 20)
        Me.AASPP.TabIndex = 23
        Me.AASPP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ASAP
        '
        Me.ASAP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ASAP.Location = New System.Drawing.Point(516, 268)
        Me.ASAP.Name = "ASAP"
        Me.ASAP.Size = New System.Drawing.Size(100, 20)
        Me.ASAP.TabIndex = 19
        Me.ASAP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'AOSPP
        '
        Me.AOSPP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.AOSPP.Location = New System.Drawing.Point(516, 234)
        Me.AOSPP.Name = "AOSPP"
        Me.AOSPP.Size = New System.Drawing.Size(100, 20)
        Me.AOSPP.TabIndex = 15
        Me.AOSPP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ASMP
        '
        Me.ASMP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ASMP.Location = New System.Drawing.Point(516, 200)
        Me.ASMP.Name = "ASMP"
        Me.ASMP.Size = New System.Drawing.Size(100, 20)
        Me.ASMP.TabIndex = 11
        Me.ASMP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 203)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(148, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Statutory Maternity Pay (SMP)"
        '
        'lblOSPP
        '
        Me.lblOSPP.AutoSize = True
        Me.lblOSPP.Location = New System.Drawing.Point(9, 237)
        Me.lblOSPP.Name = "lblOSPP"
        Me.lblOSPP.Size = New System.Drawing.Size(194, 13)
        Me.lblOSPP.TabIndex = 12
        Me.lblOSPP.Text = "Ordinary Statutory Paternity Pay (OSPP)"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 271)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(145, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Statutory Adoption Pay (SAP)"
        '
        'lblASPP
        '
        Me.lblASPP.AutoSize = True
        Me.lblASPP.Location = New System.Drawing.Point(9, 305)
        Me.lblASPP.Name = "lblASPP"
        Me.lblASPP.Size = New System.Drawing.Size(200, 13)
        Me.lblASPP.TabIndex = 20
        Me.lblASPP.Text = "Additional Statutory Paternity Pay (ASPP)"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(174, 184)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(144, 13)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Previously Submitted Amount"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(387, 184)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(80, 13)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "Correct Amount"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(557, 184)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(59, 13)
        Me.Label14.TabIndex = 7
        Me.Label14.Text = "Adjustment"
        '
        'SkipBtn
        '
        Me.SkipBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SkipBtn.Location = New System.Drawing.Point(380, 386)
        Me.SkipBtn.Name = "SkipBtn"
        Me.SkipBtn.Size = New System.Drawing.Size(75, 23)
        Me.SkipBtn.TabIndex = 25
        Me.SkipBtn.Text = "Skip"
        Me.SkipBtn.UseVisualStyleBackColor = True
        '
        'WizStat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(629, 421)
        Me.Controls.Add(Me.SkipBtn)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.lblASPP)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblOSPP)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.AASPP)
        Me.Controls.Add(Me.ASAP)
        Me.Controls.Add(Me.AOSPP)
        Me.Controls.Add(Me.ASMP)
        Me.Controls.Add(Me.CASPP)
        Me.Controls.Add(Me.CSAP)
        Me.Controls.Add(Me.COSPP)
        Me.Controls.Add(Me.CSMP)
        Me.Controls.Add(Me.PASPP)
        Me.Controls.Add(Me.PSAP)
        Me.Controls.Add(Me.POSPP)
        Me.Controls.Add(Me.PSMP)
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
        Me.Name = "WizStat"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Earlier Year Update: Statutory Payments"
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
    Friend WithEvents PSMP As System.Windows.Forms.TextBox
    Friend WithEvents POSPP As System.Windows.Forms.TextBox
    Friend WithEvents PSAP As System.Windows.Forms.TextBox
    Friend WithEvents PASPP As System.Windows.Forms.TextBox
    Friend WithEvents CASPP As System.Windows.Forms.TextBox
    Friend WithEvents CSAP As System.Windows.Forms.TextBox
    Friend WithEvents COSPP As System.Windows.Forms.TextBox
    Friend WithEvents CSMP As System.Windows.Forms.TextBox
    Friend WithEvents AASPP As System.Windows.Forms.TextBox
    Friend WithEvents ASAP As System.Windows.Forms.TextBox
    Friend WithEvents AOSPP As System.Windows.Forms.TextBox
    Friend WithEvents ASMP As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblOSPP As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblASPP As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents SkipBtn As System.Windows.Forms.Button
End Class
