<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizPayAndDeds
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizPayAndDeds))
		Me.CancelBtn = New System.Windows.Forms.Button()
		Me.NextBtn = New System.Windows.Forms.Button()
		Me.BackBtn = New System.Windows.Forms.Button()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.empName = New System.Windows.Forms.TextBox()
		Me.workNo = New System.Windows.Forms.TextBox()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.chkScotTR = New System.Windows.Forms.CheckBox()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.optw1m1No = New System.Windows.Forms.RadioButton()
		Me.taxCode = New System.Windows.Forms.TextBox()
		Me.optW1M1Yes = New System.Windows.Forms.RadioButton()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.GroupBox2 = New System.Windows.Forms.GroupBox()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.PTaxPay = New System.Windows.Forms.TextBox()
		Me.PTaxDed = New System.Windows.Forms.TextBox()
		Me.PBensTaxed = New System.Windows.Forms.TextBox()
		Me.PEPCViaNPA = New System.Windows.Forms.TextBox()
		Me.PEPCNotNPA = New System.Windows.Forms.TextBox()
		Me.PSLR = New System.Windows.Forms.TextBox()
		Me.CSLR = New System.Windows.Forms.TextBox()
		Me.CEPCNotNPA = New System.Windows.Forms.TextBox()
		Me.CEPCViaNPA = New System.Windows.Forms.TextBox()
		Me.CBensTaxed = New System.Windows.Forms.TextBox()
		Me.CTaxDed = New System.Windows.Forms.TextBox()
		Me.CTaxPay = New System.Windows.Forms.TextBox()
		Me.ASLR = New System.Windows.Forms.TextBox()
		Me.AEPCNotNPA = New System.Windows.Forms.TextBox()
		Me.AEPCViaNPA = New System.Windows.Forms.TextBox()
		Me.ABensTaxed = New System.Windows.Forms.TextBox()
		Me.ATaxDed = New System.Windows.Forms.TextBox()
		Me.ATaxPay = New System.Windows.Forms.TextBox()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.Label8 = New System.Windows.Forms.Label()
		Me.Label9 = New System.Windows.Forms.Label()
		Me.Label10 = New System.Windows.Forms.Label()
		Me.Label11 = New System.Windows.Forms.Label()
		Me.Label12 = New System.Windows.Forms.Label()
		Me.Label13 = New System.Windows.Forms.Label()
		Me.Label14 = New System.Windows.Forms.Label()
		Me.Label15 = New System.Windows.Forms.Label()
		Me.ADRI = New System.Windows.Forms.TextBox()
		Me.CDRI = New System.Windows.Forms.TextBox()
		Me.PDRI = New System.Windows.Forms.TextBox()
		Me.Label16 = New System.Windows.Forms.Label()
		Me.APGL = New System.Windows.Forms.TextBox()
		Me.CPGL = New System.Windows.Forms.TextBox()
		Me.PPGL = New System.Windows.Forms.TextBox()
		Me.chkWelshTR = New System.Windows.Forms.CheckBox()
		Me.GroupBox1.SuspendLayout()
		Me.GroupBox2.SuspendLayout()
		Me.SuspendLayout()
		'
		'CancelBtn
		'
		Me.CancelBtn.Location = New System.Drawing.Point(12, 471)
		Me.CancelBtn.Name = "CancelBtn"
		Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
		Me.CancelBtn.TabIndex = 41
		Me.CancelBtn.Text = "Cancel"
		Me.CancelBtn.UseVisualStyleBackColor = True
		'
		'NextBtn
		'
		Me.NextBtn.Location = New System.Drawing.Point(542, 471)
		Me.NextBtn.Name = "NextBtn"
		Me.NextBtn.Size = New System.Drawing.Size(75, 23)
		Me.NextBtn.TabIndex = 43
		Me.NextBtn.Text = "Next >"
		Me.NextBtn.UseVisualStyleBackColor = True
		'
		'BackBtn
		'
		Me.BackBtn.Location = New System.Drawing.Point(461, 471)
		Me.BackBtn.Name = "BackBtn"
		Me.BackBtn.Size = New System.Drawing.Size(75, 23)
		Me.BackBtn.TabIndex = 42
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
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.chkWelshTR)
		Me.GroupBox1.Controls.Add(Me.chkScotTR)
		Me.GroupBox1.Controls.Add(Me.Label3)
		Me.GroupBox1.Controls.Add(Me.optw1m1No)
		Me.GroupBox1.Controls.Add(Me.taxCode)
		Me.GroupBox1.Controls.Add(Me.optW1M1Yes)
		Me.GroupBox1.Controls.Add(Me.Label4)
		Me.GroupBox1.Location = New System.Drawing.Point(12, 38)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(200, 135)
		Me.GroupBox1.TabIndex = 4
		Me.GroupBox1.TabStop = False
		'
		'chkScotTR
		'
		Me.chkScotTR.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.chkScotTR.Location = New System.Drawing.Point(4, 39)
		Me.chkScotTR.Name = "chkScotTR"
		Me.chkScotTR.Size = New System.Drawing.Size(124, 17)
		Me.chkScotTR.TabIndex = 2
		Me.chkScotTR.Text = "Scottish Tax Regime"
		Me.chkScotTR.UseVisualStyleBackColor = True
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Location = New System.Drawing.Point(6, 16)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(78, 13)
		Me.Label3.TabIndex = 0
		Me.Label3.Text = "Final Tax Code"
		'
		'optw1m1No
		'
		Me.optw1m1No.AutoSize = True
		Me.optw1m1No.Location = New System.Drawing.Point(153, 106)
		Me.optw1m1No.Name = "optw1m1No"
		Me.optw1m1No.Size = New System.Drawing.Size(39, 17)
		Me.optw1m1No.TabIndex = 5
		Me.optw1m1No.TabStop = True
		Me.optw1m1No.Text = "No"
		Me.optw1m1No.UseVisualStyleBackColor = True
		'
		'taxCode
		'
		Me.taxCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.taxCode.Location = New System.Drawing.Point(94, 13)
		Me.taxCode.Name = "taxCode"
		Me.taxCode.Size = New System.Drawing.Size(100, 20)
		Me.taxCode.TabIndex = 1
		'
		'optW1M1Yes
		'
		Me.optW1M1Yes.AutoSize = True
		Me.optW1M1Yes.Location = New System.Drawing.Point(94, 106)
		Me.optW1M1Yes.Name = "optW1M1Yes"
		Me.optW1M1Yes.Size = New System.Drawing.Size(43, 17)
		Me.optW1M1Yes.TabIndex = 4
		Me.optW1M1Yes.TabStop = True
		Me.optW1M1Yes.Text = "Yes"
		Me.optW1M1Yes.UseVisualStyleBackColor = True
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Location = New System.Drawing.Point(6, 90)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(186, 13)
		Me.Label4.TabIndex = 3
		Me.Label4.Text = "Was this on a week 1/month 1 basis?"
		'
		'GroupBox2
		'
		Me.GroupBox2.Controls.Add(Me.Label5)
		Me.GroupBox2.Location = New System.Drawing.Point(218, 38)
		Me.GroupBox2.Name = "GroupBox2"
		Me.GroupBox2.Size = New System.Drawing.Size(398, 135)
		Me.GroupBox2.TabIndex = 5
		Me.GroupBox2.TabStop = False
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(6, 16)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(380, 116)
		Me.Label5.TabIndex = 0
		Me.Label5.Text = resources.GetString("Label5.Text")
		'
		'PTaxPay
		'
		Me.PTaxPay.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.PTaxPay.Location = New System.Drawing.Point(218, 200)
		Me.PTaxPay.Name = "PTaxPay"
		Me.PTaxPay.Size = New System.Drawing.Size(100, 20)
		Me.PTaxPay.TabIndex = 10
		Me.PTaxPay.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'PTaxDed
		'
		Me.PTaxDed.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.PTaxDed.Location = New System.Drawing.Point(218, 234)
		Me.PTaxDed.Name = "PTaxDed"
		Me.PTaxDed.Size = New System.Drawing.Size(100, 20)
		Me.PTaxDed.TabIndex = 14
		Me.PTaxDed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'PBensTaxed
		'
		Me.PBensTaxed.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.PBensTaxed.Location = New System.Drawing.Point(218, 268)
		Me.PBensTaxed.Name = "PBensTaxed"
		Me.PBensTaxed.Size = New System.Drawing.Size(100, 20)
		Me.PBensTaxed.TabIndex = 18
		Me.PBensTaxed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'PEPCViaNPA
		'
		Me.PEPCViaNPA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.PEPCViaNPA.Location = New System.Drawing.Point(218, 302)
		Me.PEPCViaNPA.Name = "PEPCViaNPA"
		Me.PEPCViaNPA.Size = New System.Drawing.Size(100, 20)
		Me.PEPCViaNPA.TabIndex = 22
		Me.PEPCViaNPA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'PEPCNotNPA
		'
		Me.PEPCNotNPA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.PEPCNotNPA.Location = New System.Drawing.Point(218, 336)
		Me.PEPCNotNPA.Name = "PEPCNotNPA"
		Me.PEPCNotNPA.Size = New System.Drawing.Size(100, 20)
		Me.PEPCNotNPA.TabIndex = 26
		Me.PEPCNotNPA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'PSLR
		'
		Me.PSLR.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.PSLR.Location = New System.Drawing.Point(218, 370)
		Me.PSLR.Name = "PSLR"
		Me.PSLR.Size = New System.Drawing.Size(100, 20)
		Me.PSLR.TabIndex = 30
		Me.PSLR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'CSLR
		'
		Me.CSLR.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.CSLR.Location = New System.Drawing.Point(367, 370)
		Me.CSLR.Name = "CSLR"
		Me.CSLR.Size = New System.Drawing.Size(100, 20)
		Me.CSLR.TabIndex = 31
		Me.CSLR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'CEPCNotNPA
		'
		Me.CEPCNotNPA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.CEPCNotNPA.Location = New System.Drawing.Point(367, 336)
		Me.CEPCNotNPA.Name = "CEPCNotNPA"
		Me.CEPCNotNPA.Size = New System.Drawing.Size(100, 20)
		Me.CEPCNotNPA.TabIndex = 27
		Me.CEPCNotNPA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'CEPCViaNPA
		'
		Me.CEPCViaNPA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.CEPCViaNPA.Location = New System.Drawing.Point(367, 302)
		Me.CEPCViaNPA.Name = "CEPCViaNPA"
		Me.CEPCViaNPA.Size = New System.Drawing.Size(100, 20)
		Me.CEPCViaNPA.TabIndex = 23
		Me.CEPCViaNPA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'CBensTaxed
		'
		Me.CBensTaxed.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.CBensTaxed.Location = New System.Drawing.Point(367, 268)
		Me.CBensTaxed.Name = "CBensTaxed"
		Me.CBensTaxed.Size = New System.Drawing.Size(100, 20)
		Me.CBensTaxed.TabIndex = 19
		Me.CBensTaxed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'CTaxDed
		'
		Me.CTaxDed.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.CTaxDed.Location = New System.Drawing.Point(367, 234)
		Me.CTaxDed.Name = "CTaxDed"
		Me.CTaxDed.Size = New System.Drawing.Size(100, 20)
		Me.CTaxDed.TabIndex = 15
		Me.CTaxDed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'CTaxPay
		'
		Me.CTaxPay.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.CTaxPay.Location = New System.Drawing.Point(367, 200)
		Me.CTaxPay.Name = "CTaxPay"
		Me.CTaxPay.Size = New System.Drawing.Size(100, 20)
		Me.CTaxPay.TabIndex = 11
		Me.CTaxPay.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'ASLR
		'
		Me.ASLR.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.ASLR.Location = New System.Drawing.Point(516, 370)
		Me.ASLR.Name = "ASLR"
		Me.ASLR.Size = New System.Drawing.Size(100, 20)
		Me.ASLR.TabIndex = 32
		Me.ASLR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'AEPCNotNPA
		'
		Me.AEPCNotNPA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.AEPCNotNPA.Location = New System.Drawing.Point(516, 336)
		Me.AEPCNotNPA.Name = "AEPCNotNPA"
		Me.AEPCNotNPA.Size = New System.Drawing.Size(100, 20)
		Me.AEPCNotNPA.TabIndex = 28
		Me.AEPCNotNPA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'AEPCViaNPA
		'
		Me.AEPCViaNPA.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.AEPCViaNPA.Location = New System.Drawing.Point(516, 302)
		Me.AEPCViaNPA.Name = "AEPCViaNPA"
		Me.AEPCViaNPA.Size = New System.Drawing.Size(100, 20)
		Me.AEPCViaNPA.TabIndex = 24
		Me.AEPCViaNPA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'ABensTaxed
		'
		Me.ABensTaxed.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.ABensTaxed.Location = New System.Drawing.Point(516, 268)
		Me.ABensTaxed.Name = "ABensTaxed"
		Me.ABensTaxed.Size = New System.Drawing.Size(100, 20)
		Me.ABensTaxed.TabIndex = 20
		Me.ABensTaxed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'ATaxDed
		'
		Me.ATaxDed.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.ATaxDed.Location = New System.Drawing.Point(516, 234)
		Me.ATaxDed.Name = "ATaxDed"
		Me.ATaxDed.Size = New System.Drawing.Size(100, 20)
		Me.ATaxDed.TabIndex = 16
		Me.ATaxDed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'ATaxPay
		'
		Me.ATaxPay.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.ATaxPay.Location = New System.Drawing.Point(516, 200)
		Me.ATaxPay.Name = "ATaxPay"
		Me.ATaxPay.Size = New System.Drawing.Size(100, 20)
		Me.ATaxPay.TabIndex = 12
		Me.ATaxPay.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.Location = New System.Drawing.Point(9, 203)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(66, 13)
		Me.Label6.TabIndex = 9
		Me.Label6.Text = "Taxable Pay"
		'
		'Label7
		'
		Me.Label7.AutoSize = True
		Me.Label7.Location = New System.Drawing.Point(9, 237)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(75, 13)
		Me.Label7.TabIndex = 13
		Me.Label7.Text = "Tax Deducted"
		'
		'Label8
		'
		Me.Label8.AutoSize = True
		Me.Label8.Location = New System.Drawing.Point(9, 271)
		Me.Label8.Name = "Label8"
		Me.Label8.Size = New System.Drawing.Size(129, 13)
		Me.Label8.TabIndex = 17
		Me.Label8.Text = "Benefits Taxed via Payroll"
		'
		'Label9
		'
		Me.Label9.AutoSize = True
		Me.Label9.Location = New System.Drawing.Point(9, 298)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(159, 26)
		Me.Label9.TabIndex = 21
		Me.Label9.Text = "Employee pension contributions " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "paid via ""net pay arrangements"""
		'
		'Label10
		'
		Me.Label10.AutoSize = True
		Me.Label10.Location = New System.Drawing.Point(9, 332)
		Me.Label10.Name = "Label10"
		Me.Label10.Size = New System.Drawing.Size(177, 26)
		Me.Label10.TabIndex = 25
		Me.Label10.Text = "Employee pension contributions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "not paid via ""net pay arrangements"""
		'
		'Label11
		'
		Me.Label11.AutoSize = True
		Me.Label11.Location = New System.Drawing.Point(9, 373)
		Me.Label11.Name = "Label11"
		Me.Label11.Size = New System.Drawing.Size(133, 13)
		Me.Label11.TabIndex = 29
		Me.Label11.Text = "Student Loan Repayments"
		'
		'Label12
		'
		Me.Label12.AutoSize = True
		Me.Label12.Location = New System.Drawing.Point(174, 184)
		Me.Label12.Name = "Label12"
		Me.Label12.Size = New System.Drawing.Size(144, 13)
		Me.Label12.TabIndex = 6
		Me.Label12.Text = "Previously Submitted Amount"
		'
		'Label13
		'
		Me.Label13.AutoSize = True
		Me.Label13.Location = New System.Drawing.Point(387, 184)
		Me.Label13.Name = "Label13"
		Me.Label13.Size = New System.Drawing.Size(80, 13)
		Me.Label13.TabIndex = 7
		Me.Label13.Text = "Correct Amount"
		'
		'Label14
		'
		Me.Label14.AutoSize = True
		Me.Label14.Location = New System.Drawing.Point(557, 184)
		Me.Label14.Name = "Label14"
		Me.Label14.Size = New System.Drawing.Size(59, 13)
		Me.Label14.TabIndex = 8
		Me.Label14.Text = "Adjustment"
		'
		'Label15
		'
		Me.Label15.AutoSize = True
		Me.Label15.Location = New System.Drawing.Point(9, 441)
		Me.Label15.Name = "Label15"
		Me.Label15.Size = New System.Drawing.Size(160, 13)
		Me.Label15.TabIndex = 37
		Me.Label15.Text = "Disguised Remuneration Income"
		'
		'ADRI
		'
		Me.ADRI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.ADRI.Location = New System.Drawing.Point(516, 438)
		Me.ADRI.Name = "ADRI"
		Me.ADRI.Size = New System.Drawing.Size(100, 20)
		Me.ADRI.TabIndex = 40
		Me.ADRI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'CDRI
		'
		Me.CDRI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.CDRI.Location = New System.Drawing.Point(367, 438)
		Me.CDRI.Name = "CDRI"
		Me.CDRI.Size = New System.Drawing.Size(100, 20)
		Me.CDRI.TabIndex = 39
		Me.CDRI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'PDRI
		'
		Me.PDRI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.PDRI.Location = New System.Drawing.Point(218, 438)
		Me.PDRI.Name = "PDRI"
		Me.PDRI.Size = New System.Drawing.Size(100, 20)
		Me.PDRI.TabIndex = 38
		Me.PDRI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'Label16
		'
		Me.Label16.AutoSize = True
		Me.Label16.Location = New System.Drawing.Point(9, 407)
		Me.Label16.Name = "Label16"
		Me.Label16.Size = New System.Drawing.Size(167, 13)
		Me.Label16.TabIndex = 33
		Me.Label16.Text = "Postgraduation Loan Repayments"
		'
		'APGL
		'
		Me.APGL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.APGL.Location = New System.Drawing.Point(516, 404)
		Me.APGL.Name = "APGL"
		Me.APGL.Size = New System.Drawing.Size(100, 20)
		Me.APGL.TabIndex = 36
		Me.APGL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'CPGL
		'
		Me.CPGL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.CPGL.Location = New System.Drawing.Point(367, 404)
		Me.CPGL.Name = "CPGL"
		Me.CPGL.Size = New System.Drawing.Size(100, 20)
		Me.CPGL.TabIndex = 35
		Me.CPGL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'PPGL
		'
		Me.PPGL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
		Me.PPGL.Location = New System.Drawing.Point(218, 404)
		Me.PPGL.Name = "PPGL"
		Me.PPGL.Size = New System.Drawing.Size(100, 20)
		Me.PPGL.TabIndex = 34
		Me.PPGL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'chkWelshTR
		'
		Me.chkWelshTR.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.chkWelshTR.Location = New System.Drawing.Point(4, 62)
		Me.chkWelshTR.Name = "chkWelshTR"
		Me.chkWelshTR.Size = New System.Drawing.Size(124, 17)
		Me.chkWelshTR.TabIndex = 6
		Me.chkWelshTR.Text = "Welsh Tax Regime"
		Me.chkWelshTR.UseVisualStyleBackColor = True
		'
		'WizPayAndDeds
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(629, 506)
		Me.Controls.Add(Me.Label16)
		Me.Controls.Add(Me.APGL)
		Me.Controls.Add(Me.CPGL)
		Me.Controls.Add(Me.PPGL)
		Me.Controls.Add(Me.Label15)
		Me.Controls.Add(Me.ADRI)
		Me.Controls.Add(Me.CDRI)
		Me.Controls.Add(Me.PDRI)
		Me.Controls.Add(Me.Label14)
		Me.Controls.Add(Me.Label13)
		Me.Controls.Add(Me.Label12)
		Me.Controls.Add(Me.Label11)
		Me.Controls.Add(Me.Label10)
		Me.Controls.Add(Me.Label9)
		Me.Controls.Add(Me.Label8)
		Me.Controls.Add(Me.Label7)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.ASLR)
		Me.Controls.Add(Me.AEPCNotNPA)
		Me.Controls.Add(Me.AEPCViaNPA)
		Me.Controls.Add(Me.ABensTaxed)
		Me.Controls.Add(Me.ATaxDed)
		Me.Controls.Add(Me.ATaxPay)
		Me.Controls.Add(Me.CSLR)
		Me.Controls.Add(Me.CEPCNotNPA)
		Me.Controls.Add(Me.CEPCViaNPA)
		Me.Controls.Add(Me.CBensTaxed)
		Me.Controls.Add(Me.CTaxDed)
		Me.Controls.Add(Me.CTaxPay)
		Me.Controls.Add(Me.PSLR)
		Me.Controls.Add(Me.PEPCNotNPA)
		Me.Controls.Add(Me.PEPCViaNPA)
		Me.Controls.Add(Me.PBensTaxed)
		Me.Controls.Add(Me.PTaxDed)
		Me.Controls.Add(Me.PTaxPay)
		Me.Controls.Add(Me.GroupBox2)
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
		Me.Name = "WizPayAndDeds"
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "   Earlier Year Update: Pay and Deductions"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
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
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents optw1m1No As System.Windows.Forms.RadioButton
	Friend WithEvents taxCode As System.Windows.Forms.TextBox
	Friend WithEvents optW1M1Yes As System.Windows.Forms.RadioButton
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents PTaxPay As System.Windows.Forms.TextBox
	Friend WithEvents PTaxDed As System.Windows.Forms.TextBox
	Friend WithEvents PBensTaxed As System.Windows.Forms.TextBox
	Friend WithEvents PEPCViaNPA As System.Windows.Forms.TextBox
	Friend WithEvents PEPCNotNPA As System.Windows.Forms.TextBox
	Friend WithEvents PSLR As System.Windows.Forms.TextBox
	Friend WithEvents CSLR As System.Windows.Forms.TextBox
	Friend WithEvents CEPCNotNPA As System.Windows.Forms.TextBox
	Friend WithEvents CEPCViaNPA As System.Windows.Forms.TextBox
	Friend WithEvents CBensTaxed As System.Windows.Forms.TextBox
	Friend WithEvents CTaxDed As System.Windows.Forms.TextBox
	Friend WithEvents CTaxPay As System.Windows.Forms.TextBox
	Friend WithEvents ASLR As System.Windows.Forms.TextBox
	Friend WithEvents AEPCNotNPA As System.Windows.Forms.TextBox
	Friend WithEvents AEPCViaNPA As System.Windows.Forms.TextBox
	Friend WithEvents ABensTaxed As System.Windows.Forms.TextBox
	Friend WithEvents ATaxDed As System.Windows.Forms.TextBox
	Friend WithEvents ATaxPay As System.Windows.Forms.TextBox
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents Label11 As System.Windows.Forms.Label
	Friend WithEvents Label12 As System.Windows.Forms.Label
	Friend WithEvents Label13 As System.Windows.Forms.Label
	Friend WithEvents Label14 As System.Windows.Forms.Label
	Friend WithEvents chkScotTR As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents ADRI As System.Windows.Forms.TextBox
    Friend WithEvents CDRI As System.Windows.Forms.TextBox
    Friend WithEvents PDRI As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents APGL As System.Windows.Forms.TextBox
    Friend WithEvents CPGL As System.Windows.Forms.TextBox
    Friend WithEvents PPGL As System.Windows.Forms.TextBox
    Friend WithEvents chkWelshTR As CheckBox
End Class
