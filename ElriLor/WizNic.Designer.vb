<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizNIC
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
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizNIC))
      Me.CancelBtn = New System.Windows.Forms.Button
      Me.NextBtn = New System.Windows.Forms.Button
      Me.BackBtn = New System.Windows.Forms.Button
      Me.Label1 = New System.Windows.Forms.Label
      Me.Label2 = New System.Windows.Forms.Label
      Me.empName = New System.Windows.Forms.TextBox
      Me.workNo = New System.Windows.Forms.TextBox
      Me.GroupBox2 = New System.Windows.Forms.GroupBox
      Me.Label5 = New System.Windows.Forms.Label
      Me.GroupBox1 = New System.Windows.Forms.GroupBox
      Me.lblPTtoUEL = New System.Windows.Forms.Label
      Me.APTtoUEL = New System.Windows.Forms.TextBox
      Me.CPTtoUEL = New System.Windows.Forms.TextBox
      Me.PPTtoUEL = New System.Windows.Forms.TextBox
      Me.lblGE = New System.Windows.Forms.Label
      Me.AGE = New System.Windows.Forms.TextBox
      Me.CGE = New System.Windows.Forms.TextBox
      Me.PGE = New System.Windows.Forms.TextBox
      Me.cboNIRef = New System.Windows.Forms.ComboBox
      Me.cboNILtr = New System.Windows.Forms.ComboBox
      Me.SCON = New System.Windows.Forms.TextBox
      Me.NNILBtn = New System.Windows.Forms.Button
      Me.PNILBtn = New System.Windows.Forms.Button
      Me.Label17 = New System.Windows.Forms.Label
      Me.Label16 = New System.Windows.Forms.Label
      Me.lblSCON = New System.Windows.Forms.Label
      Me.Label4 = New System.Windows.Forms.Label
      Me.lblNote = New System.Windows.Forms.Label
      Me.Label14 = New System.Windows.Forms.Label
      Me.Label13 = New System.Windows.Forms.Label
      Me.Label12 = New System.Windows.Forms.Label
      Me.lblEmpeeNI = New System.Windows.Forms.Label
      Me.lblEmperNI = New System.Windows.Forms.Label
      Me.lblUAPtoUEL = New System.Windows.Forms.Label
      Me.lblPTtoUAP = New System.Windows.Forms.Label
      Me.lblAboveLEL = New System.Windows.Forms.Label
      Me.lbltoLEL = New System.Windows.Forms.Label
      Me.AEmpeeNI = New System.Windows.Forms.TextBox
      Me.AEmperNI = New System.Windows.Forms.TextBox
      Me.AUAPtoUEL = New System.Windows.Forms.TextBox
      Me.APTtoUAP = New System.Windows.Forms.TextBox
      Me.AAboveLEL = New System.Windows.Forms.TextBox
      Me.AtoLEL = New System.Windows.Forms.TextBox
      Me.CEmpeeNI = New System.Windows.Forms.TextBox
      Me.CEmperNI = New System.Windows.Forms.TextBox
      Me.CUAPtoUEL = New System.Windows.Forms.TextBox
      Me.CPTtoUAP = New System.Windows.Forms.TextBox
      Me.CAboveLEL = New System.Windows.Forms.TextBox
      Me.CtoLEL = New System.Windows.Forms.TextBox
      Me.PEmpeeNI = New System.Windows.Forms.TextBox
      Me.PEmperNI = New System.Windows.Forms.TextBox
      Me.PUAPtoUEL = New System.Windows.Forms.TextBox
      Me.PPTtoUAP = New System.Windows.Forms.TextBox
      Me.PAboveLEL = New System.Windows.Forms.TextBox
      Me.PtoLEL = New System.Windows.Forms.TextBox
      Me.SkipBtn = New System.Windows.Forms.Button
      Me.GroupBox2.SuspendLayout()
      Me.GroupBox1.SuspendLayout()
      Me.SuspendLayout()
      '
      'CancelBtn
      '
      Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.CancelBtn.Location = New System.Drawing.Point(12, 490)
      Me.CancelBtn.Name = "CancelBtn"
      Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
      Me.CancelBtn.TabIndex = 5
      Me.CancelBtn.Text = "Cancel"
      Me.CancelBtn.UseVisualStyleBackColor = True
      '
      'NextBtn
      '
      Me.NextBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.NextBtn.Location = New System.Drawing.Point(575, 490)
      Me.NextBtn.Name = "NextBtn"
      Me.NextBtn.Size = New System.Drawing.Size(75, 23)
      Me.NextBtn.TabIndex = 8
      Me.NextBtn.Text = "Next >"
      Me.NextBtn.UseVisualStyleBackColor = True
      '
      'BackBtn
      '
      Me.BackBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.BackBtn.Location = New System.Drawing.Point(494, 490)
      Me.BackBtn.Name = "BackBtn"
      Me.BackBtn.Size = New System.Drawing.Size(75, 23)
      Me.BackBtn.TabIndex = 7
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
      Me.workNo.Size = New System.Drawing.Size(125, 20)
      Me.workNo.TabIndex = 3
      Me.workNo.TabStop = False
      '
      'GroupBox2
      '
      Me.GroupBox2.Controls.Add(Me.Label5)
      Me.GroupBox2.Location = New System.Drawing.Point(234, 9)
      Me.GroupBox2.Name = "GroupBox2"
      Me.GroupBox2.Size = New System.Drawing.Size(398, 141)
      Me.GroupBox2.TabIndex = 3
      Me.GroupBox2.TabStop = False
      '
      'Label5
      '
      Me.Label5.Location = New System.Drawing.Point(9, 16)
      Me.Label5.Name = "Label5"
      Me.Label5.Size = New System.Drawing.Size(383, 112)
      Me.Label5.TabIndex = 0
      Me.Label5.Text = resources.GetString("Label5.Text")
      '
      'GroupBox1
      '
      Me.GroupBox1.Controls.Add(Me.lblPTtoUEL)
      Me.GroupBox1.Controls.Add(Me.APTtoUEL)
      Me.GroupBox1.Controls.Add(Me.CPTtoUEL)
      Me.GroupBox1.Controls.Add(Me.PPTtoUEL)
      Me.GroupBox1.Controls.Add(Me.lblGE)
      Me.GroupBox1.Controls.Add(Me.AGE)
      Me.GroupBox1.Controls.Add(Me.CGE)
      Me.GroupBox1.Controls.Add(Me.PGE)
      Me.GroupBox1.Controls.Add(Me.cboNIRef)
      Me.GroupBox1.Controls.Add(Me.cboNILtr)
      Me.GroupBox1.Controls.Add(Me.SCON)
      Me.GroupBox1.Controls.Add(Me.NNILBtn)
      Me.GroupBox1.Controls.Add(Me.PNILBtn)
      Me.GroupBox1.Controls.Add(Me.Label17)
      Me.GroupBox1.Controls.Add(Me.Label16)
      Me.GroupBox1.Controls.Add(Me.lblSCON)
      Me.GroupBox1.Controls.Add(Me.Label4)
      Me.GroupBox1.Controls.Add(Me.lblNote)
      Me.GroupBox1.Controls.Add(Me.Label14)
      Me.GroupBox1.Controls.Add(Me.Label13)
      Me.GroupBox1.Controls.Add(Me.Label12)
      Me.GroupBox1.Controls.Add(Me.lblEmpeeNI)
      Me.GroupBox1.Controls.Add(Me.lblEmperNI)
      Me.GroupBox1.Controls.Add(Me.lblUAPtoUEL)
      Me.GroupBox1.Controls.Add(Me.lblPTtoUAP)
      Me.GroupBox1.Controls.Add(Me.lblAboveLEL)
      Me.GroupBox1.Controls.Add(Me.lbltoLEL)
      Me.GroupBox1.Controls.Add(Me.AEmpeeNI)
      Me.GroupBox1.Controls.Add(Me.AEmperNI)
      Me.GroupBox1.Controls.Add(Me.AUAPtoUEL)
      Me.GroupBox1.Controls.Add(Me.APTtoUAP)
      Me.GroupBox1.Controls.Add(Me.AAboveLEL)
      Me.GroupBox1.Controls.Add(Me.AtoLEL)
      Me.GroupBox1.Controls.Add(Me.CEmpeeNI)
      Me.GroupBox1.Controls.Add(Me.CEmperNI)
      Me.GroupBox1.Controls.Add(Me.CUAPtoUEL)
      Me.GroupBox1.Controls.Add(Me.CPTtoUAP)
      Me.GroupBox1.Controls.Add(Me.CAboveLEL)
      Me.GroupBox1.Controls.Add(Me.CtoLEL)
      Me.GroupBox1.Controls.Add(Me.PEmpeeNI)
      Me.GroupBox1.Controls.Add(Me.PEmperNI)
      Me.GroupBox1.Controls.Add(Me.PUAPtoUEL)
      Me.GroupBox1.Controls.Add(Me.PPTtoUAP)
      Me.GroupBox1.Controls.Add(Me.PAboveLEL)
      Me.GroupBox1.Controls.Add(Me.PtoLEL)
      Me.GroupBox1.Controls.Add(Me.GroupBox2)
      Me.GroupBox1.Location = New System.Drawing.Point(12, 38)
      Me.GroupBox1.Name = "GroupBox1"
      Me.GroupBox1.Size = New System.Drawing.Size(638, 446)
      Me.GroupBox1.TabIndex = 4
      Me.GroupBox1.TabStop = False
      Me.GroupBox1.Text = "NI Letters And Values"
      '
      'lblPTtoUEL
      '
      Me.lblPTtoUEL.AutoSize = True
      Me.lblPTtoUEL.Location = New System.Drawing.Point(6, 253)
      Me.lblPTtoUEL.Name = "lblPTtoUEL"
      Me.lblPTtoUEL.Size = New System.Drawing.Size(161, 26)
      Me.lblPTtoUEL.TabIndex = 23
      Me.lblPTtoUEL.Text = "Earnings from Primary Threshold " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "        to Upper Earnings Limit"
      '
      'APTtoUEL
      '
      Me.APTtoUEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.APTtoUEL.Location = New System.Drawing.Point(532, 256)
      Me.APTtoUEL.Name = "APTtoUEL"
      Me.APTtoUEL.Size = New System.Drawing.Size(100, 20)
      Me.APTtoUEL.TabIndex = 26
      Me.APTtoUEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CPTtoUEL
      '
      Me.CPTtoUEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.CPTtoUEL.Location = New System.Drawing.Point(383, 256)
      Me.CPTtoUEL.Name = "CPTtoUEL"
      Me.CPTtoUEL.Size = New System.Drawing.Size(100, 20)
      Me.CPTtoUEL.TabIndex = 25
      Me.CPTtoUEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'PPTtoUEL
      '
      Me.PPTtoUEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.PPTtoUEL.Location = New System.Drawing.Point(234, 256)
      Me.PPTtoUEL.Name = "PPTtoUEL"
      Me.PPTtoUEL.Size = New System.Drawing.Size(100, 20)
      Me.PPTtoUEL.TabIndex = 24
      Me.PPTtoUEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'lblGE
      '
      Me.lblGE.AutoSize = True
      Me.lblGE.Location = New System.Drawing.Point(6, 172)
      Me.lblGE.Name = "lblGE"
      Me.lblGE.Size = New System.Drawing.Size(114, 13)
      Me.lblGE.TabIndex = 11
      Me.lblGE.Text = "Gross Earnings for NIC"
      '
      'AGE
      '
      Me.AGE.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.AGE.Location = New System.Drawing.Point(532, 169)
      Me.AGE.Name = "AGE"
      Me.AGE.Size = New System.Drawing.Size(100, 20)
      Me.AGE.TabIndex = 14
      Me.AGE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CGE
      '
      Me.CGE.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.CGE.Location = New System.Drawing.Point(383, 169)
      Me.CGE.Name = "CGE"
      Me.CGE.Size = New System.Drawing.Size(100, 20)
      Me.CGE.TabIndex = 13
      Me.CGE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'PGE
      '
      Me.PGE.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.PGE.Location = New System.Drawing.Point(234, 169)
      Me.PGE.Name = "PGE"
      Me.PGE.Size = New System.Drawing.Size(100, 20)
      Me.PGE.TabIndex = 12
      Me.PGE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'cboNIRef
      '
      Me.cboNIRef.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboNIRef.FormattingEnabled = True
      Me.cboNIRef.Items.AddRange(New Object() {"Yes", "No"})
      Me.cboNIRef.Location = New System.Drawing.Point(83, 407)
      Me.cboNIRef.Name = "cboNIRef"
      Me.cboNIRef.Size = New System.Drawing.Size(69, 21)
      Me.cboNIRef.TabIndex = 44
      '
      'cboNILtr
      '
      Me.cboNILtr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboNILtr.FormattingEnabled = True
      Me.cboNILtr.Location = New System.Drawing.Point(83, 54)
      Me.cboNILtr.Name = "cboNILtr"
      Me.cboNILtr.Size = New System.Drawing.Size(56, 21)
      Me.cboNILtr.TabIndex = 5
      '
      'SCON
      '
      Me.SCON.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.SCON.Location = New System.Drawing.Point(83, 90)
      Me.SCON.Name = "SCON"
      Me.SCON.Size = New System.Drawing.Size(100, 20)
      Me.SCON.TabIndex = 7
      '
      'NNILBtn
      '
      Me.NNILBtn.Location = New System.Drawing.Point(45, 20)
      Me.NNILBtn.Name = "NNILBtn"
      Me.NNILBtn.Size = New System.Drawing.Size(33, 23)
      Me.NNILBtn.TabIndex = 1
      Me.NNILBtn.Text = ">"
      Me.NNILBtn.UseVisualStyleBackColor = True
      '
      'PNILBtn
      '
      Me.PNILBtn.Location = New System.Drawing.Point(9, 20)
      Me.PNILBtn.Name = "PNILBtn"
      Me.PNILBtn.Size = New System.Drawing.Size(33, 23)
      Me.PNILBtn.TabIndex = 0
      Me.PNILBtn.Text = "<"
      Me.PNILBtn.UseVisualStyleBackColor = True
      '
      'Label17
      '
      Me.Label17.Location = New System.Drawing.Point(231, 410)
      Me.Label17.Name = "Label17"
      Me.Label17.Size = New System.Drawing.Size(401, 35)
      Me.Label17.TabIndex = 45
      Me.Label17.Text = "Indicate 'Yes' if there is an overpayment of employee's NICs and the refund has b" & _
          "een paid to the employee.  Otherwise indicate 'No'."
      '
      'Label16
      '
      Me.Label16.AutoSize = True
      Me.Label16.Location = New System.Drawing.Point(6, 410)
      Me.Label16.Name = "Label16"
      Me.Label16.Size = New System.Drawing.Size(58, 13)
      Me.Label16.TabIndex = 43
      Me.Label16.Text = "NIC refund"
      '
      'lblSCON
      '
      Me.lblSCON.AutoSize = True
      Me.lblSCON.Location = New System.Drawing.Point(6, 93)
      Me.lblSCON.Name = "lblSCON"
      Me.lblSCON.Size = New System.Drawing.Size(37, 13)
      Me.lblSCON.TabIndex = 6
      Me.lblSCON.Text = "SCON"
      '
      'Label4
      '
      Me.Label4.AutoSize = True
      Me.Label4.Location = New System.Drawing.Point(6, 57)
      Me.Label4.Name = "Label4"
      Me.Label4.Size = New System.Drawing.Size(48, 13)
      Me.Label4.TabIndex = 4
      Me.Label4.Text = "NI Letter"
      '
      'lblNote
      '
      Me.lblNote.AutoSize = True
      Me.lblNote.Location = New System.Drawing.Point(84, 25)
      Me.lblNote.Name = "lblNote"
      Me.lblNote.Size = New System.Drawing.Size(105, 13)
      Me.lblNote.TabIndex = 2
      Me.lblNote.Text = "<x> of <y> NI Letters"
      '
      'Label14
      '
      Me.Label14.AutoSize = True
      Me.Label14.Location = New System.Drawing.Point(573, 153)
      Me.Label14.Name = "Label14"
      Me.Label14.Size = New System.Drawing.Size(59, 13)
      Me.Label14.TabIndex = 10
      Me.Label14.Text = "Adjustment"
      '
      'Label13
      '
      Me.Label13.AutoSize = True
      Me.Label13.Location = New System.Drawing.Point(403, 153)
      Me.Label13.Name = "Label13"
      Me.Label13.Size = New System.Drawing.Size(80, 13)
      Me.Label13.TabIndex = 9
      Me.Label13.Text = "Correct Amount"
      '
      'Label12
      '
      Me.Label12.AutoSize = True
      Me.Label12.Location = New System.Drawing.Point(190, 153)
      Me.Label12.Name = "Label12"
      Me.Label12.Size = New System.Drawing.Size(144, 13)
      Me.Label12.TabIndex = 8
      Me.Label12.Text = "Previously Submitted Amount"
      '
      'lblEmpeeNI
      '
      Me.lblEmpeeNI.AutoSize = True
      Me.lblEmpeeNI.Location = New System.Drawing.Point(6, 376)
      Me.lblEmpeeNI.Name = "lblEmpeeNI"
      Me.lblEmpeeNI.Size = New System.Drawing.Size(195, 13)
      Me.lblEmpeeNI.TabIndex = 39
      Me.lblEmpeeNI.Text = "Employee contributions due on earnings"
      '
      'lblEmperNI
      '
      Me.lblEmperNI.AutoSize = True
      Me.lblEmperNI.Location = New System.Drawing.Point(6, 343)
      Me.lblEmperNI.Name = "lblEmperNI"
      Me.lblEmperNI.Size = New System.Drawing.Size(133, 13)
      Me.lblEmperNI.TabIndex = 35
      Me.lblEmperNI.Text = "Employers NI Contributions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
      '
      'lblUAPtoUEL
      '
      Me.lblUAPtoUEL.AutoSize = True
      Me.lblUAPtoUEL.Location = New System.Drawing.Point(6, 301)
      Me.lblUAPtoUEL.Name = "lblUAPtoUEL"
      Me.lblUAPtoUEL.Size = New System.Drawing.Size(169, 26)
      Me.lblUAPtoUEL.TabIndex = 31
      Me.lblUAPtoUEL.Text = "Earnings from Upper Accrual Point" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "        to Uppe" & _
          "r Earnings Limit"
      '
      'lblPTtoUAP
      '
      Me.lblPTtoUAP.AutoSize = True
      Me.lblPTtoUAP.Location = New System.Drawing.Point(6, 268)
      Me.lblPTtoUAP.Name = "lblPTtoUAP"
      Me.lblPTtoUAP.Size = New System.Drawing.Size(161, 26)
      Me.lblPTtoUAP.TabIndex = 27
      Me.lblPTtoUAP.Text = "Earnings from Primary Threshold " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "        to Upper Ac" & _
          "crual Point"
      '
      'lblAboveLEL
      '
      Me.lblAboveLEL.AutoSize = True
      Me.lblAboveLEL.Location = New System.Drawing.Point(6, 240)
      Me.lblAboveLEL.Name = "lblAboveLEL"
      Me.lblAboveLEL.Size = New System.Drawing.Size(217, 13)
      Me.lblAboveLEL.TabIndex = 19
      Me.lblAboveLEL.Text = "Earnings above LEL up to Primary Threshold"
      '
      'lbltoLEL
      '
      Me.lbltoLEL.AutoSize = True
      Me.lbltoLEL.Location = New System.Drawing.Point(6, 206)
      Me.lbltoLEL.Name = "lbltoLEL"
      Me.lbltoLEL.Size = New System.Drawing.Size(179, 13)
      Me.lbltoLEL.TabIndex = 15
      Me.lbltoLEL.Text = "Earnings at lower earnings limit (LEL)"
      '
      'AEmpeeNI
      '
      Me.AEmpeeNI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.AEmpeeNI.Location = New System.Drawing.Point(532, 373)
      Me.AEmpeeNI.Name = "AEmpeeNI"
      Me.AEmpeeNI.Size = New System.Drawing.Size(100, 20)
      Me.AEmpeeNI.TabIndex = 42
      Me.AEmpeeNI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'AEmperNI
      '
      Me.AEmperNI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.AEmperNI.Location = New System.Drawing.Point(532, 339)
      Me.AEmperNI.Name = "AEmperNI"
      Me.AEmperNI.Size = New System.Drawing.Size(100, 20)
      Me.AEmperNI.TabIndex = 38
      Me.AEmperNI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'AUAPtoUEL
      '
      Me.AUAPtoUEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.AUAPtoUEL.Location = New System.Drawing.Point(532, 305)
      Me.AUAPtoUEL.Name = "AUAPtoUEL"
      Me.AUAPtoUEL.Size = New System.Drawing.Size(100, 20)
      Me.AUAPtoUEL.TabIndex = 34
      Me.AUAPtoUEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'APTtoUAP
      '
      Me.APTtoUAP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.APTtoUAP.Location = New System.Drawing.Point(532, 271)
      Me.APTtoUAP.Name = "APTtoUAP"
      Me.APTtoUAP.Size = New System.Drawing.Size(100, 20)
      Me.APTtoUAP.TabIndex = 30
      Me.APTtoUAP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'AAboveLEL
      '
      Me.AAboveLEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.AAboveLEL.Location = New System.Drawing.Point(532, 237)
      Me.AAboveLEL.Name = "AAboveLEL"
      Me.AAboveLEL.Size = New System.Drawing.Size(100, 20)
      Me.AAboveLEL.TabIndex = 22
      Me.AAboveLEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'AtoLEL
      '
      Me.AtoLEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.AtoLEL.Location = New System.Drawing.Point(532, 203)
      Me.AtoLEL.Name = "AtoLEL"
      Me.AtoLEL.Size = New System.Drawing.Size(100, 20)
      Me.AtoLEL.TabIndex = 18
      Me.AtoLEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CEmpeeNI
      '
      Me.CEmpeeNI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.CEmpeeNI.Location = New System.Drawing.Point(383, 373)
      Me.CEmpeeNI.Name = "CEmpeeNI"
      Me.CEmpeeNI.Size = New System.Drawing.Size(100, 20)
      Me.CEmpeeNI.TabIndex = 41
      Me.CEmpeeNI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CEmperNI
      '
      Me.CEmperNI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.CEmperNI.Location = New System.Drawing.Point(383, 339)
      Me.CEmperNI.Name = "CEmperNI"
      Me.CEmperNI.Size = New System.Drawing.Size(100, 20)
      Me.CEmperNI.TabIndex = 37
      Me.CEmperNI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CUAPtoUEL
      '
      Me.CUAPtoUEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.CUAPtoUEL.Location = New System.Drawing.Point(383, 305)
      Me.CUAPtoUEL.Name = "CUAPtoUEL"
      Me.CUAPtoUEL.Size = New System.Drawing.Size(100, 20)
      Me.CUAPtoUEL.TabIndex = 33
      Me.CUAPtoUEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CPTtoUAP
      '
      Me.CPTtoUAP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.CPTtoUAP.Location = New System.Drawing.Point(383, 271)
      Me.CPTtoUAP.Name = "CPTtoUAP"
      Me.CPTtoUAP.Size = New System.Drawing.Size(100, 20)
      Me.CPTtoUAP.TabIndex = 29
      Me.CPTtoUAP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CAboveLEL
      '
      Me.CAboveLEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.CAboveLEL.Location = New System.Drawing.Point(383, 237)
      Me.CAboveLEL.Name = "CAboveLEL"
      Me.CAboveLEL.Size = New System.Drawing.Size(100, 20)
      Me.CAboveLEL.TabIndex = 21
      Me.CAboveLEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'CtoLEL
      '
      Me.CtoLEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.CtoLEL.Location = New System.Drawing.Point(383, 203)
      Me.CtoLEL.Name = "CtoLEL"
      Me.CtoLEL.Size = New System.Drawing.Size(100, 20)
      Me.CtoLEL.TabIndex = 17
      Me.CtoLEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'PEmpeeNI
      '
      Me.PEmpeeNI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.PEmpeeNI.Location = New System.Drawing.Point(234, 373)
      Me.PEmpeeNI.Name = "PEmpeeNI"
      Me.PEmpeeNI.Size = New System.Drawing.Size(100, 20)
      Me.PEmpeeNI.TabIndex = 40
      Me.PEmpeeNI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'PEmperNI
      '
      Me.PEmperNI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.PEmperNI.Location = New System.Drawing.Point(234, 339)
      Me.PEmperNI.Name = "PEmperNI"
      Me.PEmperNI.Size = New System.Drawing.Size(100, 20)
      Me.PEmperNI.TabIndex = 36
      Me.PEmperNI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'PUAPtoUEL
      '
      Me.PUAPtoUEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.PUAPtoUEL.Location = New System.Drawing.Point(234, 305)
      Me.PUAPtoUEL.Name = "PUAPtoUEL"
      Me.PUAPtoUEL.Size = New System.Drawing.Size(100, 20)
      Me.PUAPtoUEL.TabIndex = 32
      Me.PUAPtoUEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'PPTtoUAP
      '
      Me.PPTtoUAP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.PPTtoUAP.Location = New System.Drawing.Point(234, 271)
      Me.PPTtoUAP.Name = "PPTtoUAP"
      Me.PPTtoUAP.Size = New System.Drawing.Size(100, 20)
      Me.PPTtoUAP.TabIndex = 28
      Me.PPTtoUAP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'PAboveLEL
      '
      Me.PAboveLEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.PAboveLEL.Location = New System.Drawing.Point(234, 237)
      Me.PAboveLEL.Name = "PAboveLEL"
      Me.PAboveLEL.Size = New System.Drawing.Size(100, 20)
      Me.PAboveLEL.TabIndex = 20
      Me.PAboveLEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'PtoLEL
      '
      Me.PtoLEL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.PtoLEL.Location = New System.Drawing.Point(234, 203)
      Me.PtoLEL.Name = "PtoLEL"
      Me.PtoLEL.Size = New System.Drawing.Size(100, 20)
      Me.PtoLEL.TabIndex = 16
      Me.PtoLEL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      '
      'SkipBtn
      '
      Me.SkipBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.SkipBtn.Location = New System.Drawing.Point(413, 490)
      Me.SkipBtn.Name = "SkipBtn"
      Me.SkipBtn.Size = New System.Drawing.Size(75, 23)
      Me.SkipBtn.TabIndex = 6
      Me.SkipBtn.Text = "Skip"
      Me.SkipBtn.UseVisualStyleBackColor = True
      '
      'WizNIC
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(662, 525)
      Me.Controls.Add(Me.SkipBtn)
      Me.Controls.Add(Me.GroupBox1)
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
      Me.Name = "WizNIC"
      Me.ShowInTaskbar = False
      Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "   Earlier Year Update: National Insurance Contributions"
      Me.GroupBox2.ResumeLayout(False)
      Me.GroupBox1.ResumeLayout(False)
      Me.GroupBox1.PerformLayout()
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
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents NNILBtn As System.Windows.Forms.Button
  Friend WithEvents PNILBtn As System.Windows.Forms.Button
  Friend WithEvents Label17 As System.Windows.Forms.Label
  Friend WithEvents Label16 As System.Windows.Forms.Label
  Friend WithEvents lblSCON As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents lblNote As System.Windows.Forms.Label
  Friend WithEvents Label14 As System.Windows.Forms.Label
  Friend WithEvents Label13 As System.Windows.Forms.Label
  Friend WithEvents Label12 As System.Windows.Forms.Label
  Friend WithEvents lblEmpeeNI As System.Windows.Forms.Label
  Friend WithEvents lblEmperNI As System.Windows.Forms.Label
  Friend WithEvents lblUAPtoUEL As System.Windows.Forms.Label
  Friend WithEvents lblPTtoUAP As System.Windows.Forms.Label
  Friend WithEvents lblAboveLEL As System.Windows.Forms.Label
  Friend WithEvents lbltoLEL As System.Windows.Forms.Label
  Friend WithEvents AEmpeeNI As System.Windows.Forms.TextBox
  Friend WithEvents AEmperNI As System.Windows.Forms.TextBox
  Friend WithEvents AUAPtoUEL As System.Windows.Forms.TextBox
  Friend WithEvents APTtoUAP As System.Windows.Forms.TextBox
  Friend WithEvents AAboveLEL As System.Windows.Forms.TextBox
  Friend WithEvents AtoLEL As System.Windows.Forms.TextBox
  Friend WithEvents CEmpeeNI As System.Windows.Forms.TextBox
  Friend WithEvents CEmperNI As System.Windows.Forms.TextBox
  Friend WithEvents CUAPtoUEL As System.Windows.Forms.TextBox
  Friend WithEvents CPTtoUAP As System.Windows.Forms.TextBox
  Friend WithEvents CAboveLEL As System.Windows.Forms.TextBox
  Friend WithEvents CtoLEL As System.Windows.Forms.TextBox
  Friend WithEvents PEmpeeNI As System.Windows.Forms.TextBox
  Friend WithEvents PEmperNI As System.Windows.Forms.TextBox
  Friend WithEvents PUAPtoUEL As System.Windows.Forms.TextBox
  Friend WithEvents PPTtoUAP As System.Windows.Forms.TextBox
  Friend WithEvents PAboveLEL As System.Windows.Forms.TextBox
  Friend WithEvents PtoLEL As System.Windows.Forms.TextBox
  Friend WithEvents cboNIRef As System.Windows.Forms.ComboBox
  Friend WithEvents cboNILtr As System.Windows.Forms.ComboBox
  Friend WithEvents SCON As System.Windows.Forms.TextBox
  Friend WithEvents SkipBtn As System.Windows.Forms.Button
  Friend WithEvents lblGE As System.Windows.Forms.Label
  Friend WithEvents AGE As System.Windows.Forms.TextBox
  Friend WithEvents CGE As System.Windows.Forms.TextBox
  Friend WithEvents PGE As System.Windows.Forms.TextBox
  Friend WithEvents lblPTtoUEL As System.Windows.Forms.Label
  Friend WithEvents APTtoUEL As System.Windows.Forms.TextBox
  Friend WithEvents CPTtoUEL As System.Windows.Forms.TextBox
  Friend WithEvents PPTtoUEL As System.Windows.Forms.TextBox

End Class
