Partial Class EPS
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EPS))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbPV = New System.Windows.Forms.GroupBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.Label36 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.NICCompSNCP = New System.Windows.Forms.TextBox
        Me.RecSNCP = New System.Windows.Forms.TextBox
        Me.NICCompSPBP = New System.Windows.Forms.TextBox
        Me.RecSPBP = New System.Windows.Forms.TextBox
        Me.lblSNCP = New System.Windows.Forms.Label
        Me.AnnALAmt = New System.Windows.Forms.TextBox
        Me.ApprLevy = New System.Windows.Forms.TextBox
        Me.TaxMnthForLevy = New System.Windows.Forms.TextBox
        Me.lblAnnALAmt = New System.Windows.Forms.Label
        Me.lblApprLevy = New System.Windows.Forms.Label
        Me.lblTaxMnthForLevy = New System.Windows.Forms.Label
        Me.NICCompSMP = New System.Windows.Forms.TextBox
        Me.RecSMP = New System.Windows.Forms.TextBox
        Me.NICCompOSPP = New System.Windows.Forms.TextBox
        Me.RecOSPP = New System.Windows.Forms.TextBox
        Me.NICCompSAP = New System.Windows.Forms.TextBox
        Me.RecSAP = New System.Windows.Forms.TextBox
        Me.NICCompASPP = New System.Windows.Forms.TextBox
        Me.RecASPP = New System.Windows.Forms.TextBox
        Me.CISDeds = New System.Windows.Forms.TextBox
        Me.lblSMP = New System.Windows.Forms.Label
        Me.lblRecSMP = New System.Windows.Forms.Label
        Me.lblNICCompOSPP = New System.Windows.Forms.Label
        Me.lblRecOSPP = New System.Windows.Forms.Label
        Me.lblSAP = New System.Windows.Forms.Label
        Me.lblSPP = New System.Windows.Forms.Label
        Me.lblSPBP = New System.Windows.Forms.Label
        Me.lblShPP = New System.Windows.Forms.Label
        Me.lblCISDeds = New System.Windows.Forms.Label
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.lstPayroll = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cbEVOBFO = New System.Windows.Forms.ComboBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.cbFOTPMTE = New System.Windows.Forms.ComboBox
        Me.cbServComp = New System.Windows.Forms.ComboBox
        Me.cbP11DFD = New System.Windows.Forms.ComboBox
        Me.cbPTSE = New System.Windows.Forms.ComboBox
        Me.cbPEOOUKWF30DOM = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkSC = New System.Windows.Forms.CheckBox
        Me.ceasedDate = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.chkFFY = New System.Windows.Forms.CheckBox
        Me.gbPOI = New System.Windows.Forms.GroupBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.PIATDYear = New System.Windows.Forms.TextBox
        Me.PIATDMonth = New System.Windows.Forms.TextBox
        Me.PIATDDay = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.PIAFDYear = New System.Windows.Forms.TextBox
        Me.PIAFDMonth = New System.Windows.Forms.TextBox
        Me.PIAFDDay = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.chkPIA = New System.Windows.Forms.CheckBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.NPFPTDYear = New System.Windows.Forms.TextBox
        Me.NPFPTDMonth = New System.Windows.Forms.TextBox
        Me.NPFPTDDay = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.NPFPFDYear = New System.Windows.Forms.TextBox
        Me.NPFPFDMonth = New System.Windows.Forms.TextBox
        Me.NPFPFDDay = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.chkNPFP = New System.Windows.Forms.CheckBox
        Me.Prog = New System.Windows.Forms.ProgressBar
        Me.Button1 = New System.Windows.Forms.Button
        Me.CDGOpen = New System.Windows.Forms.OpenFileDialog
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.opt2425 = New System.Windows.Forms.RadioButton
        Me.opt2526 = New System.Windows.Forms.RadioButton
        Me.lblMonthNo = New System.Windows.Forms.Label
        Me.MonthNo = New System.Windows.Forms.TextBox
        Me.rdYear = New System.Windows.Forms.TextBox
        Me.rdMonth = New System.Windows.Forms.TextBox
        Me.rdDay = New System.Windows.Forms.TextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.gbCeased = New System.Windows.Forms.GroupBox
        Me.gbBAD = New System.Windows.Forms.GroupBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.AccNo = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.BSocRef = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.SortCode = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.AccHolder = New System.Windows.Forms.TextBox
        Me.gbEAI = New System.Windows.Forms.GroupBox
        Me.lblEAP2 = New System.Windows.Forms.Label
        Me.lblEAP1 = New System.Windows.Forms.Label
        Me.lblEA4 = New System.Windows.Forms.Label
        Me.lblEA2 = New System.Windows.Forms.Label
        Me.optEAINS = New System.Windows.Forms.RadioButton
        Me.optEAIN = New System.Windows.Forms.RadioButton
        Me.optEAIY = New System.Windows.Forms.RadioButton
        Me.lblEA3 = New System.Windows.Forms.Label
        Me.lblEA1 = New System.Windows.Forms.Label
        Me.SubFileBtn = New System.Windows.Forms.Button
        Me.ViewFileBtn = New System.Windows.Forms.Button
        Me.GFileBtn = New System.Windows.Forms.Button
        Me.ImpExcCSVBtn = New System.Windows.Forms.Button
        Me.chkIncCeased = New System.Windows.Forms.CheckBox
        Me.FindBtn = New System.Windows.Forms.Button
        Me.gbDeMinimisStateAid = New System.Windows.Forms.GroupBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkDMSANonApp = New System.Windows.Forms.CheckBox
        Me.chkDMSAInd = New System.Windows.Forms.CheckBox
        Me.chkDMSARoadT = New System.Windows.Forms.CheckBox
        Me.chkDMSAFish = New System.Windows.Forms.CheckBox
        Me.chkDMSAAgri = New System.Windows.Forms.CheckBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.TabPage7 = New System.Windows.Forms.TabPage
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.gbPV.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbPOI.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.gbCeased.SuspendLayout()
        Me.gbBAD.SuspendLayout()
        Me.gbEAI.SuspendLayout()
        Me.gbDeMinimisStateAid.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbPV
        '
        Me.gbPV.BackColor = System.Drawing.SystemColors.Control
        Me.gbPV.Controls.Add(Me.Label37)
        Me.gbPV.Controls.Add(Me.Label36)
        Me.gbPV.Controls.Add(Me.Label35)
        Me.gbPV.Controls.Add(Me.Label34)
        Me.gbPV.Controls.Add(Me.Label33)
        Me.gbPV.Controls.Add(Me.Label31)
        Me.gbPV.Controls.Add(Me.Label30)
        Me.gbPV.Controls.Add(Me.Label19)
        Me.gbPV.Controls.Add(Me.Label17)
        Me.gbPV.Controls.Add(Me.Label16)
        Me.gbPV.Controls.Add(Me.Label15)
        Me.gbPV.Controls.Add(Me.Label9)
        Me.gbPV.Controls.Add(Me.NICCompSNCP)
        Me.gbPV.Controls.Add(Me.RecSNCP)
        Me.gbPV.Controls.Add(Me.NICCompSPBP)
        Me.gbPV.Controls.Add(Me.RecSPBP)
        Me.gbPV.Controls.Add(Me.lblSNCP)
        Me.gbPV.Controls.Add(Me.AnnALAmt)
        Me.gbPV.Controls.Add(Me.ApprLevy)
        Me.gbPV.Controls.Add(Me.TaxMnthForLevy)
        Me.gbPV.Controls.Add(Me.lblAnnALAmt)
        Me.gbPV.Controls.Add(Me.lblApprLevy)
        Me.gbPV.Controls.Add(Me.lblTaxMnthForLevy)
        Me.gbPV.Controls.Add(Me.NICCompSMP)
        Me.gbPV.Controls.Add(Me.RecSMP)
        Me.gbPV.Controls.Add(Me.NICCompOSPP)
        Me.gbPV.Controls.Add(Me.RecOSPP)
        Me.gbPV.Controls.Add(Me.NICCompSAP)
        Me.gbPV.Controls.Add(Me.RecSAP)
        Me.gbPV.Controls.Add(Me.NICCompASPP)
        Me.gbPV.Controls.Add(Me.RecASPP)
        Me.gbPV.Controls.Add(Me.CISDeds)
        Me.gbPV.Controls.Add(Me.lblSMP)
        Me.gbPV.Controls.Add(Me.lblRecSMP)
        Me.gbPV.Controls.Add(Me.lblNICCompOSPP)
        Me.gbPV.Controls.Add(Me.lblRecOSPP)
        Me.gbPV.Controls.Add(Me.lblSAP)
        Me.gbPV.Controls.Add(Me.lblSPP)
        Me.gbPV.Controls.Add(Me.lblSPBP)
        Me.gbPV.Controls.Add(Me.lblShPP)
        Me.gbPV.Controls.Add(Me.lblCISDeds)
        Me.gbPV.Location = New System.Drawing.Point(3, 6)
        Me.gbPV.Name = "gbPV"
        Me.gbPV.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbPV.Size = New System.Drawing.Size(584, 390)
        Me.gbPV.TabIndex = 10
        Me.gbPV.TabStop = False
        Me.gbPV.Text = " Payment Values"
        '
        'Label37
        '
        Me.Label37.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label37.Location = New System.Drawing.Point(224, 132)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(1, 235)
        Me.Label37.TabIndex = 41
        '
        'Label36
        '
        Me.Label36.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label36.Location = New System.Drawing.Point(381, 132)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(1, 235)
        Me.Label36.TabIndex = 40
        '
        'Label35
        '
        Me.Label35.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label35.Location = New System.Drawing.Point(9, 131)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(1, 235)
        Me.Label35.TabIndex = 39
        '
        'Label34
        '
        Me.Label34.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label34.Location = New System.Drawing.Point(543, 131)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(1, 235)
        Me.Label34.TabIndex = 38
        '
        'Label33
        '
        Me.Label33.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label33.Location = New System.Drawing.Point(9, 160)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(534, 1)
        Me.Label33.TabIndex = 37
        '
        'Label31
        '
        Me.Label31.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label31.Location = New System.Drawing.Point(9, 194)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(534, 1)
        Me.Label31.TabIndex = 36
        '
        'Label30
        '
        Me.Label30.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label30.Location = New System.Drawing.Point(9, 228)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(534, 1)
        Me.Label30.TabIndex = 35
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label19.Location = New System.Drawing.Point(9, 262)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(534, 1)
        Me.Label19.TabIndex = 34
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label17.Location = New System.Drawing.Point(9, 295)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(534, 1)
        Me.Label17.TabIndex = 33
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label16.Location = New System.Drawing.Point(9, 329)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(534, 1)
        Me.Label16.TabIndex = 32
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label15.Location = New System.Drawing.Point(9, 365)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(534, 1)
        Me.Label15.TabIndex = 31
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label9.Location = New System.Drawing.Point(9, 131)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(534, 1)
        Me.Label9.TabIndex = 30
        '
        'NICCompSNCP
        '
        Me.NICCompSNCP.AcceptsReturn = True
        Me.NICCompSNCP.BackColor = System.Drawing.SystemColors.Window
        Me.NICCompSNCP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NICCompSNCP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NICCompSNCP.Location = New System.Drawing.Point(441, 337)
        Me.NICCompSNCP.MaxLength = 0
        Me.NICCompSNCP.Name = "NICCompSNCP"
        Me.NICCompSNCP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NICCompSNCP.Size = New System.Drawing.Size(89, 20)
        Me.NICCompSNCP.TabIndex = 28
        '
        'RecSNCP
        '
        Me.RecSNCP.AcceptsReturn = True
        Me.RecSNCP.BackColor = System.Drawing.SystemColors.Window
        Me.RecSNCP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.RecSNCP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RecSNCP.Location = New System.Drawing.Point(286, 337)
        Me.RecSNCP.MaxLength = 0
        Me.RecSNCP.Name = "RecSNCP"
        Me.RecSNCP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RecSNCP.Size = New System.Drawing.Size(89, 20)
        Me.RecSNCP.TabIndex = 27
        '
        'NICCompSPBP
        '
        Me.NICCompSPBP.AcceptsReturn = True
        Me.NICCompSPBP.BackColor = System.Drawing.SystemColors.Window
        Me.NICCompSPBP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NICCompSPBP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NICCompSPBP.Location = New System.Drawing.Point(441, 303)
        Me.NICCompSPBP.MaxLength = 0
        Me.NICCompSPBP.Name = "NICCompSPBP"
        Me.NICCompSPBP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NICCompSPBP.Size = New System.Drawing.Size(89, 20)
        Me.NICCompSPBP.TabIndex = 25
        '
        'RecSPBP
        '
        Me.RecSPBP.AcceptsReturn = True
        Me.RecSPBP.BackColor = System.Drawing.SystemColors.Window
        Me.RecSPBP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.RecSPBP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RecSPBP.Location = New System.Drawing.Point(286, 303)
        Me.RecSPBP.MaxLength = 0
        Me.RecSPBP.Name = "RecSPBP"
        Me.RecSPBP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RecSPBP.Size = New System.Drawing.Size(89, 20)
        Me.RecSPBP.TabIndex = 24
        '
        'lblSNCP
        '
        Me.lblSNCP.AutoSize = True
        Me.lblSNCP.BackColor = System.Drawing.SystemColors.Control
        Me.lblSNCP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSNCP.Location = New System.Drawing.Point(20, 340)
        Me.lblSNCP.Name = "lblSNCP"
        Me.lblSNCP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSNCP.Size = New System.Drawing.Size(141, 13)
        Me.lblSNCP.TabIndex = 26
        Me.lblSNCP.Text = "Statutory Neonatal Care Pay"
        '
        'AnnALAmt
        '
        Me.AnnALAmt.AcceptsReturn = True
        Me.AnnALAmt.BackColor = System.Drawing.SystemColors.Window
        Me.AnnALAmt.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.AnnALAmt.ForeColor = System.Drawing.SystemColors.WindowText
        Me.AnnALAmt.Location = New System.Drawing.Point(290, 71)
        Me.AnnALAmt.MaxLength = 0
        Me.AnnALAmt.Name = "AnnALAmt"
        Me.AnnALAmt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AnnALAmt.Size = New System.Drawing.Size(89, 20)
        Me.AnnALAmt.TabIndex = 5
        '
        'ApprLevy
        '
        Me.ApprLevy.AcceptsReturn = True
        Me.ApprLevy.BackColor = System.Drawing.SystemColors.Window
        Me.ApprLevy.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ApprLevy.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ApprLevy.Location = New System.Drawing.Point(290, 44)
        Me.ApprLevy.MaxLength = 0
        Me.ApprLevy.Name = "ApprLevy"
        Me.ApprLevy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ApprLevy.Size = New System.Drawing.Size(89, 20)
        Me.ApprLevy.TabIndex = 3
        '
        'TaxMnthForLevy
        '
        Me.TaxMnthForLevy.AcceptsReturn = True
        Me.TaxMnthForLevy.BackColor = System.Drawing.SystemColors.Window
        Me.TaxMnthForLevy.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TaxMnthForLevy.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TaxMnthForLevy.Location = New System.Drawing.Point(290, 98)
        Me.TaxMnthForLevy.MaxLength = 0
        Me.TaxMnthForLevy.Name = "TaxMnthForLevy"
        Me.TaxMnthForLevy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TaxMnthForLevy.Size = New System.Drawing.Size(23, 20)
        Me.TaxMnthForLevy.TabIndex = 7
        '
        'lblAnnALAmt
        '
        Me.lblAnnALAmt.AutoSize = True
        Me.lblAnnALAmt.BackColor = System.Drawing.SystemColors.Control
        Me.lblAnnALAmt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAnnALAmt.Location = New System.Drawing.Point(9, 74)
        Me.lblAnnALAmt.Name = "lblAnnALAmt"
        Me.lblAnnALAmt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAnnALAmt.Size = New System.Drawing.Size(228, 13)
        Me.lblAnnALAmt.TabIndex = 4
        Me.lblAnnALAmt.Text = "Annual Apprenticeship Levy allowance amount"
        '
        'lblApprLevy
        '
        Me.lblApprLevy.AutoSize = True
        Me.lblApprLevy.BackColor = System.Drawing.SystemColors.Control
        Me.lblApprLevy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblApprLevy.Location = New System.Drawing.Point(9, 47)
        Me.lblApprLevy.Name = "lblApprLevy"
        Me.lblApprLevy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblApprLevy.Size = New System.Drawing.Size(183, 13)
        Me.lblApprLevy.TabIndex = 2
        Me.lblApprLevy.Text = "Apprenticeship Levy due year to date"
        '
        'lblTaxMnthForLevy
        '
        Me.lblTaxMnthForLevy.AutoSize = True
        Me.lblTaxMnthForLevy.BackColor = System.Drawing.SystemColors.Control
        Me.lblTaxMnthForLevy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTaxMnthForLevy.Location = New System.Drawing.Point(9, 101)
        Me.lblTaxMnthForLevy.Name = "lblTaxMnthForLevy"
        Me.lblTaxMnthForLevy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTaxMnthForLevy.Size = New System.Drawing.Size(207, 13)
        Me.lblTaxMnthForLevy.TabIndex = 6
        Me.lblTaxMnthForLevy.Text = "Tax month for the levy due to date amount"
        '
        'NICCompSMP
        '
        Me.NICCompSMP.AcceptsReturn = True
        Me.NICCompSMP.BackColor = System.Drawing.SystemColors.Window
        Me.NICCompSMP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NICCompSMP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NICCompSMP.Location = New System.Drawing.Point(441, 167)
        Me.NICCompSMP.MaxLength = 0
        Me.NICCompSMP.Name = "NICCompSMP"
        Me.NICCompSMP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NICCompSMP.Size = New System.Drawing.Size(89, 20)
        Me.NICCompSMP.TabIndex = 13
        '
        'RecSMP
        '
        Me.RecSMP.AcceptsReturn = True
        Me.RecSMP.BackColor = System.Drawing.SystemColors.Window
        Me.RecSMP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.RecSMP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RecSMP.Location = New System.Drawing.Point(286, 167)
        Me.RecSMP.MaxLength = 0
        Me.RecSMP.Name = "RecSMP"
        Me.RecSMP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RecSMP.Size = New System.Drawing.Size(89, 20)
        Me.RecSMP.TabIndex = 12
        '
        'NICCompOSPP
        '
        Me.NICCompOSPP.AcceptsReturn = True
        Me.NICCompOSPP.BackColor = System.Drawing.SystemColors.Window
        Me.NICCompOSPP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NICCompOSPP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NICCompOSPP.Location = New System.Drawing.Point(441, 201)
        Me.NICCompOSPP.MaxLength = 0
        Me.NICCompOSPP.Name = "NICCompOSPP"
        Me.NICCompOSPP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NICCompOSPP.Size = New System.Drawing.Size(89, 20)
        Me.NICCompOSPP.TabIndex = 16
        '
        'RecOSPP
        '
        Me.RecOSPP.AcceptsReturn = True
        Me.RecOSPP.BackColor = System.Drawing.SystemColors.Window
        Me.RecOSPP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.RecOSPP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RecOSPP.Location = New System.Drawing.Point(286, 201)
        Me.RecOSPP.MaxLength = 0
        Me.RecOSPP.Name = "RecOSPP"
        Me.RecOSPP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RecOSPP.Size = New System.Drawing.Size(89, 20)
        Me.RecOSPP.TabIndex = 15
        '
        'NICCompSAP
        '
        Me.NICCompSAP.AcceptsReturn = True
        Me.NICCompSAP.BackColor = System.Drawing.SystemColors.Window
        Me.NICCompSAP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NICCompSAP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NICCompSAP.Location = New System.Drawing.Point(441, 235)
        Me.NICCompSAP.MaxLength = 0
        Me.NICCompSAP.Name = "NICCompSAP"
        Me.NICCompSAP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NICCompSAP.Size = New System.Drawing.Size(89, 20)
        Me.NICCompSAP.TabIndex = 19
        '
        'RecSAP
        '
        Me.RecSAP.AcceptsReturn = True
        Me.RecSAP.BackColor = System.Drawing.SystemColors.Window
        Me.RecSAP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.RecSAP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RecSAP.Location = New System.Drawing.Point(286, 235)
        Me.RecSAP.MaxLength = 0
        Me.RecSAP.Name = "RecSAP"
        Me.RecSAP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RecSAP.Size = New System.Drawing.Size(89, 20)
        Me.RecSAP.TabIndex = 18
        '
        'NICCompASPP
        '
        Me.NICCompASPP.AcceptsReturn = True
        Me.NICCompASPP.BackColor = System.Drawing.SystemColors.Window
        Me.NICCompASPP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NICCompASPP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NICCompASPP.Location = New System.Drawing.Point(441, 269)
        Me.NICCompASPP.MaxLength = 0
        Me.NICCompASPP.Name = "NICCompASPP"
        Me.NICCompASPP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NICCompASPP.Size = New System.Drawing.Size(89, 20)
        Me.NICCompASPP.TabIndex = 22
        '
        'RecASPP
        '
        Me.RecASPP.AcceptsReturn = True
        Me.RecASPP.BackColor = System.Drawing.SystemColors.Window
        Me.RecASPP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.RecASPP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RecASPP.Location = New System.Drawing.Point(286, 269)
        Me.RecASPP.MaxLength = 0
        Me.RecASPP.Name = "RecASPP"
        Me.RecASPP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RecASPP.Size = New System.Drawing.Size(89, 20)
        Me.RecASPP.TabIndex = 21
        '
        'CISDeds
        '
        Me.CISDeds.AcceptsReturn = True
        Me.CISDeds.BackColor = System.Drawing.SystemColors.Window
        Me.CISDeds.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CISDeds.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CISDeds.Location = New System.Drawing.Point(290, 17)
        Me.CISDeds.MaxLength = 0
        Me.CISDeds.Name = "CISDeds"
        Me.CISDeds.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CISDeds.Size = New System.Drawing.Size(89, 20)
        Me.CISDeds.TabIndex = 1
        '
        'lblSMP
        '
        Me.lblSMP.AutoSize = True
        Me.lblSMP.BackColor = System.Drawing.SystemColors.Control
        Me.lblSMP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSMP.Location = New System.Drawing.Point(20, 170)
        Me.lblSMP.Name = "lblSMP"
        Me.lblSMP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSMP.Size = New System.Drawing.Size(116, 13)
        Me.lblSMP.TabIndex = 11
        Me.lblSMP.Text = "Statutory Maternity Pay"
        '
        'lblRecSMP
        '
        Me.lblRecSMP.AutoSize = True
        Me.lblRecSMP.BackColor = System.Drawing.SystemColors.Control
        Me.lblRecSMP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblRecSMP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRecSMP.Location = New System.Drawing.Point(20, 139)
        Me.lblRecSMP.Name = "lblRecSMP"
        Me.lblRecSMP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRecSMP.Size = New System.Drawing.Size(116, 13)
        Me.lblRecSMP.TabIndex = 8
        Me.lblRecSMP.Text = "Statutory Payments"
        '
        'lblNICCompOSPP
        '
        Me.lblNICCompOSPP.AutoSize = True
        Me.lblNICCompOSPP.BackColor = System.Drawing.SystemColors.Control
        Me.lblNICCompOSPP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblNICCompOSPP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNICCompOSPP.Location = New System.Drawing.Point(391, 139)
        Me.lblNICCompOSPP.Name = "lblNICCompOSPP"
        Me.lblNICCompOSPP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNICCompOSPP.Size = New System.Drawing.Size(140, 13)
        Me.lblNICCompOSPP.TabIndex = 10
        Me.lblNICCompOSPP.Text = "NIC Compensation YTD"
        '
        'lblRecOSPP
        '
        Me.lblRecOSPP.AutoSize = True
        Me.lblRecOSPP.BackColor = System.Drawing.SystemColors.Control
        Me.lblRecOSPP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblRecOSPP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRecOSPP.Location = New System.Drawing.Point(231, 139)
        Me.lblRecOSPP.Name = "lblRecOSPP"
        Me.lblRecOSPP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRecOSPP.Size = New System.Drawing.Size(144, 13)
        Me.lblRecOSPP.TabIndex = 9
        Me.lblRecOSPP.Text = "Amount Recovered YTD"
        '
        'lblSAP
        '
        Me.lblSAP.AutoSize = True
        Me.lblSAP.BackColor = System.Drawing.SystemColors.Control
        Me.lblSAP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSAP.Location = New System.Drawing.Point(19, 238)
        Me.lblSAP.Name = "lblSAP"
        Me.lblSAP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSAP.Size = New System.Drawing.Size(115, 13)
        Me.lblSAP.TabIndex = 17
        Me.lblSAP.Text = "Statutory Adoption Pay"
        '
        'lblSPP
        '
        Me.lblSPP.AutoSize = True
        Me.lblSPP.BackColor = System.Drawing.SystemColors.Control
        Me.lblSPP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSPP.Location = New System.Drawing.Point(19, 204)
        Me.lblSPP.Name = "lblSPP"
        Me.lblSPP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSPP.Size = New System.Drawing.Size(114, 13)
        Me.lblSPP.TabIndex = 14
        Me.lblSPP.Text = "Statutory Paternity Pay"
        '
        'lblSPBP
        '
        Me.lblSPBP.AutoSize = True
        Me.lblSPBP.BackColor = System.Drawing.SystemColors.Control
        Me.lblSPBP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSPBP.Location = New System.Drawing.Point(19, 306)
        Me.lblSPBP.Name = "lblSPBP"
        Me.lblSPBP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSPBP.Size = New System.Drawing.Size(178, 13)
        Me.lblSPBP.TabIndex = 23
        Me.lblSPBP.Text = "Statutory Parental Bereavement Pay"
        '
        'lblShPP
        '
        Me.lblShPP.AutoSize = True
        Me.lblShPP.BackColor = System.Drawing.SystemColors.Control
        Me.lblShPP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShPP.Location = New System.Drawing.Point(20, 272)
        Me.lblShPP.Name = "lblShPP"
        Me.lblShPP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShPP.Size = New System.Drawing.Size(104, 13)
        Me.lblShPP.TabIndex = 20
        Me.lblShPP.Text = "Shared Parental Pay"
        '
        'lblCISDeds
        '
        Me.lblCISDeds.AutoSize = True
        Me.lblCISDeds.BackColor = System.Drawing.SystemColors.Control
        Me.lblCISDeds.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCISDeds.Location = New System.Drawing.Point(9, 20)
        Me.lblCISDeds.Name = "lblCISDeds"
        Me.lblCISDeds.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCISDeds.Size = New System.Drawing.Size(221, 13)
        Me.lblCISDeds.TabIndex = 0
        Me.lblCISDeds.Text = "Value of CIS deductions suffered year to date"
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(545, 602)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(68, 25)
        Me.CancelBtn.TabIndex = 12
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = False
        '
        'lstPayroll
        '
        Me.lstPayroll.BackColor = System.Drawing.SystemColors.Window
        Me.lstPayroll.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstPayroll.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstPayroll.Location = New System.Drawing.Point(112, 9)
        Me.lstPayroll.Name = "lstPayroll"
        Me.lstPayroll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstPayroll.Size = New System.Drawing.Size(260, 21)
        Me.lstPayroll.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(9, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(97, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Select a Payroll"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(13, 47)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(107, 19)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Tax Month End Date"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbEVOBFO)
        Me.GroupBox1.Controls.Add(Me.Label18)
        Me.GroupBox1.Controls.Add(Me.cbFOTPMTE)
        Me.GroupBox1.Controls.Add(Me.cbServComp)
        Me.GroupBox1.Controls.Add(Me.cbP11DFD)
        Me.GroupBox1.Controls.Add(Me.cbPTSE)
        Me.GroupBox1.Controls.Add(Me.cbPEOOUKWF30DOM)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(1238, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(304, 413)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Questions and Declarations for Final Submissions "
        Me.GroupBox1.Visible = False
        '
        'cbEVOBFO
        '
        Me.cbEVOBFO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEVOBFO.FormattingEnabled = True
        Me.cbEVOBFO.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbEVOBFO.Location = New System.Drawing.Point(9, 115)
        Me.cbEVOBFO.Name = "cbEVOBFO"
        Me.cbEVOBFO.Size = New System.Drawing.Size(50, 21)
        Me.cbEVOBFO.TabIndex = 3
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(6, 18)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(292, 16)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Did you make any free of tax payments to an employee?"
        '
        'cbFOTPMTE
        '
        Me.cbFOTPMTE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFOTPMTE.FormattingEnabled = True
        Me.cbFOTPMTE.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbFOTPMTE.Location = New System.Drawing.Point(9, 42)
        Me.cbFOTPMTE.Name = "cbFOTPMTE"
        Me.cbFOTPMTE.Size = New System.Drawing.Size(50, 21)
        Me.cbFOTPMTE.TabIndex = 1
        '
        'cbServComp
        '
        Me.cbServComp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbServComp.FormattingEnabled = True
        Me.cbServComp.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbServComp.Location = New System.Drawing.Point(7, 366)
        Me.cbServComp.Name = "cbServComp"
        Me.cbServComp.Size = New System.Drawing.Size(50, 21)
        Me.cbServComp.TabIndex = 11
        '
        'cbP11DFD
        '
        Me.cbP11DFD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbP11DFD.FormattingEnabled = True
        Me.cbP11DFD.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbP11DFD.Location = New System.Drawing.Point(7, 299)
        Me.cbP11DFD.Name = "cbP11DFD"
        Me.cbP11DFD.Size = New System.Drawing.Size(50, 21)
        Me.cbP11DFD.TabIndex = 9
        '
        'cbPTSE
        '
        Me.cbPTSE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPTSE.FormattingEnabled = True
        Me.cbPTSE.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbPTSE.Location = New System.Drawing.Point(9, 247)
        Me.cbPTSE.Name = "cbPTSE"
        Me.cbPTSE.Size = New System.Drawing.Size(50, 21)
        Me.cbPTSE.TabIndex = 7
        '
        'cbPEOOUKWF30DOM
        '
        Me.cbPEOOUKWF30DOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPEOOUKWF30DOM.FormattingEnabled = True
        Me.cbPEOOUKWF30DOM.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbPEOOUKWF30DOM.Location = New System.Drawing.Point(9, 175)
        Me.cbPEOOUKWF30DOM.Name = "cbPEOOUKWF30DOM"
        Me.cbPEOOUKWF30DOM.Size = New System.Drawing.Size(50, 21)
        Me.cbPEOOUKWF30DOM.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 71)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(292, 41)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Did anyone else pay expenses or in any way provide vouchers or benefits to any of" & _
            " your employees while they were employed by you during the year?"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(6, 204)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(292, 40)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Have you paid any of employee's pay to someone other than the employee, for exampl" & _
            "e to a school, and did not Include this pay on a RTI submission?"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 139)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(292, 28)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Did anyone employed by a person or company outside the UK work for you in the UK f" & _
            "or 30 days or more in a row?"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 273)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(292, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Are completed  forms P11D and P11D(b) due for the year?"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 323)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(292, 44)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Are you a service company and have operated the intermediaries legislation (someti" & _
            "mes known as IR35) or the Managed Service Companies legislation"
        '
        'chkSC
        '
        Me.chkSC.BackColor = System.Drawing.SystemColors.Control
        Me.chkSC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSC.Location = New System.Drawing.Point(16, 18)
        Me.chkSC.Name = "chkSC"
        Me.chkSC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSC.Size = New System.Drawing.Size(213, 46)
        Me.chkSC.TabIndex = 0
        Me.chkSC.Text = "This is the final submission because the scheme has ceased."
        Me.chkSC.UseVisualStyleBackColor = False
        '
        'ceasedDate
        '
        Me.ceasedDate.AcceptsReturn = True
        Me.ceasedDate.BackColor = System.Drawing.SystemColors.Window
        Me.ceasedDate.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ceasedDate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ceasedDate.Location = New System.Drawing.Point(96, 74)
        Me.ceasedDate.MaxLength = 0
        Me.ceasedDate.Name = "ceasedDate"
        Me.ceasedDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ceasedDate.Size = New System.Drawing.Size(89, 20)
        Me.ceasedDate.TabIndex = 2
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.SystemColors.Control
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(16, 74)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(74, 20)
        Me.Label20.TabIndex = 1
        Me.Label20.Text = "Date Ceased"
        '
        'chkFFY
        '
        Me.chkFFY.BackColor = System.Drawing.SystemColors.Control
        Me.chkFFY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkFFY.Location = New System.Drawing.Point(16, 70)
        Me.chkFFY.Name = "chkFFY"
        Me.chkFFY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkFFY.Size = New System.Drawing.Size(306, 19)
        Me.chkFFY.TabIndex = 9
        Me.chkFFY.Text = "This is the final submission for the tax year."
        Me.chkFFY.UseVisualStyleBackColor = False
        '
        'gbPOI
        '
        Me.gbPOI.BackColor = System.Drawing.SystemColors.Control
        Me.gbPOI.Controls.Add(Me.Label25)
        Me.gbPOI.Controls.Add(Me.Label26)
        Me.gbPOI.Controls.Add(Me.PIATDYear)
        Me.gbPOI.Controls.Add(Me.PIATDMonth)
        Me.gbPOI.Controls.Add(Me.PIATDDay)
        Me.gbPOI.Controls.Add(Me.Label27)
        Me.gbPOI.Controls.Add(Me.PIAFDYear)
        Me.gbPOI.Controls.Add(Me.PIAFDMonth)
        Me.gbPOI.Controls.Add(Me.PIAFDDay)
        Me.gbPOI.Controls.Add(Me.Label28)
        Me.gbPOI.Controls.Add(Me.chkPIA)
        Me.gbPOI.Controls.Add(Me.Label24)
        Me.gbPOI.Controls.Add(Me.Label23)
        Me.gbPOI.Controls.Add(Me.NPFPTDYear)
        Me.gbPOI.Controls.Add(Me.NPFPTDMonth)
        Me.gbPOI.Controls.Add(Me.NPFPTDDay)
        Me.gbPOI.Controls.Add(Me.Label22)
        Me.gbPOI.Controls.Add(Me.NPFPFDYear)
        Me.gbPOI.Controls.Add(Me.NPFPFDMonth)
        Me.gbPOI.Controls.Add(Me.NPFPFDDay)
        Me.gbPOI.Controls.Add(Me.Label21)
        Me.gbPOI.Controls.Add(Me.chkNPFP)
        Me.gbPOI.Location = New System.Drawing.Point(3, 6)
        Me.gbPOI.Name = "gbPOI"
        Me.gbPOI.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbPOI.Size = New System.Drawing.Size(584, 239)
        Me.gbPOI.TabIndex = 11
        Me.gbPOI.TabStop = False
        Me.gbPOI.Text = " Period of inactivity "
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(189, 186)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(379, 19)
        Me.Label25.TabIndex = 21
        Me.Label25.Text = "Enter the end date of the last tax month of your 'period of inactivity'."
        '
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(189, 156)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(379, 19)
        Me.Label26.TabIndex = 16
        Me.Label26.Text = "Enter the start date of the first tax month of your 'period of inactivity'."
        '
        'PIATDYear
        '
        Me.PIATDYear.AcceptsReturn = True
        Me.PIATDYear.BackColor = System.Drawing.SystemColors.Window
        Me.PIATDYear.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PIATDYear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PIATDYear.Location = New System.Drawing.Point(128, 182)
        Me.PIATDYear.MaxLength = 4
        Me.PIATDYear.Name = "PIATDYear"
        Me.PIATDYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PIATDYear.Size = New System.Drawing.Size(47, 20)
        Me.PIATDYear.TabIndex = 20
        '
        'PIATDMonth
        '
        Me.PIATDMonth.AcceptsReturn = True
        Me.PIATDMonth.BackColor = System.Drawing.SystemColors.Window
        Me.PIATDMonth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PIATDMonth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PIATDMonth.Location = New System.Drawing.Point(100, 182)
        Me.PIATDMonth.MaxLength = 2
        Me.PIATDMonth.Name = "PIATDMonth"
        Me.PIATDMonth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PIATDMonth.Size = New System.Drawing.Size(22, 20)
        Me.PIATDMonth.TabIndex = 19
        '
        'PIATDDay
        '
        Me.PIATDDay.AcceptsReturn = True
        Me.PIATDDay.BackColor = System.Drawing.SystemColors.Window
        Me.PIATDDay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PIATDDay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PIATDDay.Location = New System.Drawing.Point(72, 181)
        Me.PIATDDay.MaxLength = 0
        Me.PIATDDay.Name = "PIATDDay"
        Me.PIATDDay.ReadOnly = True
        Me.PIATDDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PIATDDay.Size = New System.Drawing.Size(22, 20)
        Me.PIATDDay.TabIndex = 18
        Me.PIATDDay.Text = "05"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.BackColor = System.Drawing.SystemColors.Control
        Me.Label27.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label27.Location = New System.Drawing.Point(13, 185)
        Me.Label27.Name = "Label27"
        Me.Label27.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label27.Size = New System.Drawing.Size(44, 13)
        Me.Label27.TabIndex = 17
        Me.Label27.Text = "To date"
        '
        'PIAFDYear
        '
        Me.PIAFDYear.AcceptsReturn = True
        Me.PIAFDYear.BackColor = System.Drawing.SystemColors.Window
        Me.PIAFDYear.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PIAFDYear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PIAFDYear.Location = New System.Drawing.Point(128, 152)
        Me.PIAFDYear.MaxLength = 4
        Me.PIAFDYear.Name = "PIAFDYear"
        Me.PIAFDYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PIAFDYear.Size = New System.Drawing.Size(47, 20)
        Me.PIAFDYear.TabIndex = 15
        '
        'PIAFDMonth
        '
        Me.PIAFDMonth.AcceptsReturn = True
        Me.PIAFDMonth.BackColor = System.Drawing.SystemColors.Window
        Me.PIAFDMonth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PIAFDMonth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PIAFDMonth.Location = New System.Drawing.Point(100, 152)
        Me.PIAFDMonth.MaxLength = 2
        Me.PIAFDMonth.Name = "PIAFDMonth"
        Me.PIAFDMonth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PIAFDMonth.Size = New System.Drawing.Size(22, 20)
        Me.PIAFDMonth.TabIndex = 14
        '
        'PIAFDDay
        '
        Me.PIAFDDay.AcceptsReturn = True
        Me.PIAFDDay.BackColor = System.Drawing.SystemColors.Window
        Me.PIAFDDay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PIAFDDay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PIAFDDay.Location = New System.Drawing.Point(72, 152)
        Me.PIAFDDay.MaxLength = 0
        Me.PIAFDDay.Name = "PIAFDDay"
        Me.PIAFDDay.ReadOnly = True
        Me.PIAFDDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PIAFDDay.Size = New System.Drawing.Size(22, 20)
        Me.PIAFDDay.TabIndex = 13
        Me.PIAFDDay.Text = "06"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.BackColor = System.Drawing.SystemColors.Control
        Me.Label28.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label28.Location = New System.Drawing.Point(13, 155)
        Me.Label28.Name = "Label28"
        Me.Label28.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label28.Size = New System.Drawing.Size(54, 13)
        Me.Label28.TabIndex = 12
        Me.Label28.Text = "From date"
        '
        'chkPIA
        '
        Me.chkPIA.Location = New System.Drawing.Point(16, 113)
        Me.chkPIA.Name = "chkPIA"
        Me.chkPIA.Size = New System.Drawing.Size(552, 33)
        Me.chkPIA.TabIndex = 11
        Me.chkPIA.Text = "No FPS will be due for future period(s) as no employees or directors will be paid" & _
            " in the future period(s)."
        Me.chkPIA.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(189, 87)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(379, 19)
        Me.Label24.TabIndex = 10
        Me.Label24.Text = "Enter the end date of the last tax month in which no payments made."
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(189, 58)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(379, 19)
        Me.Label23.TabIndex = 5
        Me.Label23.Text = "Enter the start date of the first tax month in which no payments made."
        '
        'NPFPTDYear
        '
        Me.NPFPTDYear.AcceptsReturn = True
        Me.NPFPTDYear.BackColor = System.Drawing.SystemColors.Window
        Me.NPFPTDYear.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NPFPTDYear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NPFPTDYear.Location = New System.Drawing.Point(128, 84)
        Me.NPFPTDYear.MaxLength = 4
        Me.NPFPTDYear.Name = "NPFPTDYear"
        Me.NPFPTDYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NPFPTDYear.Size = New System.Drawing.Size(47, 20)
        Me.NPFPTDYear.TabIndex = 9
        '
        'NPFPTDMonth
        '
        Me.NPFPTDMonth.AcceptsReturn = True
        Me.NPFPTDMonth.BackColor = System.Drawing.SystemColors.Window
        Me.NPFPTDMonth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NPFPTDMonth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NPFPTDMonth.Location = New System.Drawing.Point(100, 84)
        Me.NPFPTDMonth.MaxLength = 2
        Me.NPFPTDMonth.Name = "NPFPTDMonth"
        Me.NPFPTDMonth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NPFPTDMonth.Size = New System.Drawing.Size(22, 20)
        Me.NPFPTDMonth.TabIndex = 8
        '
        'NPFPTDDay
        '
        Me.NPFPTDDay.AcceptsReturn = True
        Me.NPFPTDDay.BackColor = System.Drawing.SystemColors.Window
        Me.NPFPTDDay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NPFPTDDay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NPFPTDDay.Location = New System.Drawing.Point(72, 83)
        Me.NPFPTDDay.MaxLength = 0
        Me.NPFPTDDay.Name = "NPFPTDDay"
        Me.NPFPTDDay.ReadOnly = True
        Me.NPFPTDDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NPFPTDDay.Size = New System.Drawing.Size(22, 20)
        Me.NPFPTDDay.TabIndex = 7
        Me.NPFPTDDay.Text = "05"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.SystemColors.Control
        Me.Label22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label22.Location = New System.Drawing.Point(13, 87)
        Me.Label22.Name = "Label22"
        Me.Label22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label22.Size = New System.Drawing.Size(44, 13)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "To date"
        '
        'NPFPFDYear
        '
        Me.NPFPFDYear.AcceptsReturn = True
        Me.NPFPFDYear.BackColor = System.Drawing.SystemColors.Window
        Me.NPFPFDYear.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NPFPFDYear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NPFPFDYear.Location = New System.Drawing.Point(128, 54)
        Me.NPFPFDYear.MaxLength = 4
        Me.NPFPFDYear.Name = "NPFPFDYear"
        Me.NPFPFDYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NPFPFDYear.Size = New System.Drawing.Size(47, 20)
        Me.NPFPFDYear.TabIndex = 4
        '
        'NPFPFDMonth
        '
        Me.NPFPFDMonth.AcceptsReturn = True
        Me.NPFPFDMonth.BackColor = System.Drawing.SystemColors.Window
        Me.NPFPFDMonth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NPFPFDMonth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NPFPFDMonth.Location = New System.Drawing.Point(100, 54)
        Me.NPFPFDMonth.MaxLength = 2
        Me.NPFPFDMonth.Name = "NPFPFDMonth"
        Me.NPFPFDMonth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NPFPFDMonth.Size = New System.Drawing.Size(22, 20)
        Me.NPFPFDMonth.TabIndex = 3
        '
        'NPFPFDDay
        '
        Me.NPFPFDDay.AcceptsReturn = True
        Me.NPFPFDDay.BackColor = System.Drawing.SystemColors.Window
        Me.NPFPFDDay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NPFPFDDay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NPFPFDDay.Location = New System.Drawing.Point(72, 54)
        Me.NPFPFDDay.MaxLength = 0
        Me.NPFPFDDay.Name = "NPFPFDDay"
        Me.NPFPFDDay.ReadOnly = True
        Me.NPFPFDDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NPFPFDDay.Size = New System.Drawing.Size(22, 20)
        Me.NPFPFDDay.TabIndex = 2
        Me.NPFPFDDay.Text = "06"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.SystemColors.Control
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(13, 57)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(54, 13)
        Me.Label21.TabIndex = 1
        Me.Label21.Text = "From date"
        '
        'chkNPFP
        '
        Me.chkNPFP.Location = New System.Drawing.Point(16, 15)
        Me.chkNPFP.Name = "chkNPFP"
        Me.chkNPFP.Size = New System.Drawing.Size(552, 33)
        Me.chkNPFP.TabIndex = 0
        Me.chkNPFP.Text = "No payments were made to employees or directors for a period of one or more comple" & _
            "te tax months and there was no FPS made."
        Me.chkNPFP.UseVisualStyleBackColor = True
        '
        'Prog
        '
        Me.Prog.Location = New System.Drawing.Point(14, 683)
        Me.Prog.Name = "Prog"
        Me.Prog.Size = New System.Drawing.Size(681, 17)
        Me.Prog.TabIndex = 10
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(161, 602)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(73, 25)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "Import XML"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.opt2425)
        Me.GroupBox3.Controls.Add(Me.opt2526)
        Me.GroupBox3.Controls.Add(Me.lblMonthNo)
        Me.GroupBox3.Controls.Add(Me.MonthNo)
        Me.GroupBox3.Controls.Add(Me.rdYear)
        Me.GroupBox3.Controls.Add(Me.rdMonth)
        Me.GroupBox3.Controls.Add(Me.rdDay)
        Me.GroupBox3.Controls.Add(Me.Label32)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.chkFFY)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 59)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(360, 100)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Period to which the submission relates "
        '
        'opt2425
        '
        Me.opt2425.AutoSize = True
        Me.opt2425.Location = New System.Drawing.Point(104, 18)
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
        Me.opt2526.Location = New System.Drawing.Point(192, 18)
        Me.opt2526.Name = "opt2526"
        Me.opt2526.Size = New System.Drawing.Size(64, 17)
        Me.opt2526.TabIndex = 11
        Me.opt2526.TabStop = True
        Me.opt2526.Text = "2025-26"
        Me.opt2526.UseVisualStyleBackColor = True
        '
        'lblMonthNo
        '
        Me.lblMonthNo.AutoSize = True
        Me.lblMonthNo.BackColor = System.Drawing.SystemColors.Control
        Me.lblMonthNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMonthNo.Location = New System.Drawing.Point(229, 47)
        Me.lblMonthNo.Name = "lblMonthNo"
        Me.lblMonthNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMonthNo.Size = New System.Drawing.Size(57, 13)
        Me.lblMonthNo.TabIndex = 7
        Me.lblMonthNo.Text = "Month No."
        '
        'MonthNo
        '
        Me.MonthNo.AcceptsReturn = True
        Me.MonthNo.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.MonthNo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MonthNo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.MonthNo.Location = New System.Drawing.Point(292, 44)
        Me.MonthNo.MaxLength = 2
        Me.MonthNo.Name = "MonthNo"
        Me.MonthNo.ReadOnly = True
        Me.MonthNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MonthNo.Size = New System.Drawing.Size(49, 20)
        Me.MonthNo.TabIndex = 8
        '
        'rdYear
        '
        Me.rdYear.AcceptsReturn = True
        Me.rdYear.BackColor = System.Drawing.SystemColors.Window
        Me.rdYear.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.rdYear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.rdYear.Location = New System.Drawing.Point(177, 44)
        Me.rdYear.MaxLength = 4
        Me.rdYear.Name = "rdYear"
        Me.rdYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rdYear.Size = New System.Drawing.Size(47, 20)
        Me.rdYear.TabIndex = 6
        '
        'rdMonth
        '
        Me.rdMonth.AcceptsReturn = True
        Me.rdMonth.BackColor = System.Drawing.SystemColors.Window
        Me.rdMonth.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.rdMonth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.rdMonth.Location = New System.Drawing.Point(149, 44)
        Me.rdMonth.MaxLength = 2
        Me.rdMonth.Name = "rdMonth"
        Me.rdMonth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rdMonth.Size = New System.Drawing.Size(22, 20)
        Me.rdMonth.TabIndex = 5
        '
        'rdDay
        '
        Me.rdDay.AcceptsReturn = True
        Me.rdDay.BackColor = System.Drawing.SystemColors.Window
        Me.rdDay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.rdDay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.rdDay.Location = New System.Drawing.Point(121, 44)
        Me.rdDay.MaxLength = 0
        Me.rdDay.Name = "rdDay"
        Me.rdDay.ReadOnly = True
        Me.rdDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rdDay.Size = New System.Drawing.Size(22, 20)
        Me.rdDay.TabIndex = 4
        Me.rdDay.Text = "05"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(13, 20)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(50, 13)
        Me.Label32.TabIndex = 0
        Me.Label32.Text = "Tax Year"
        '
        'gbCeased
        '
        Me.gbCeased.Controls.Add(Me.chkSC)
        Me.gbCeased.Controls.Add(Me.Label20)
        Me.gbCeased.Controls.Add(Me.ceasedDate)
        Me.gbCeased.Location = New System.Drawing.Point(378, 59)
        Me.gbCeased.Name = "gbCeased"
        Me.gbCeased.Size = New System.Drawing.Size(235, 100)
        Me.gbCeased.TabIndex = 5
        Me.gbCeased.TabStop = False
        Me.gbCeased.Text = " Scheme has ceased "
        '
        'gbBAD
        '
        Me.gbBAD.Controls.Add(Me.Label14)
        Me.gbBAD.Controls.Add(Me.Label13)
        Me.gbBAD.Controls.Add(Me.AccNo)
        Me.gbBAD.Controls.Add(Me.Label12)
        Me.gbBAD.Controls.Add(Me.BSocRef)
        Me.gbBAD.Controls.Add(Me.Label11)
        Me.gbBAD.Controls.Add(Me.SortCode)
        Me.gbBAD.Controls.Add(Me.Label10)
        Me.gbBAD.Controls.Add(Me.AccHolder)
        Me.gbBAD.Location = New System.Drawing.Point(3, 55)
        Me.gbBAD.Name = "gbBAD"
        Me.gbBAD.Size = New System.Drawing.Size(492, 140)
        Me.gbBAD.TabIndex = 14
        Me.gbBAD.TabStop = False
        Me.gbBAD.Text = " Bank account details to which any repayment is to be sent "
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.SystemColors.Control
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(494, 22)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(255, 72)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "You only need to enter these details when a refund is first identified.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You do n" & _
            "ot need to provide the details again unless there is a change of details provided" & _
            "."
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.SystemColors.Control
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(13, 81)
        Me.Label13.Name = "Label13"
        Me.Label13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label13.Size = New System.Drawing.Size(87, 13)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "Account Number"
        '
        'AccNo
        '
        Me.AccNo.AcceptsReturn = True
        Me.AccNo.BackColor = System.Drawing.SystemColors.Window
        Me.AccNo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.AccNo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.AccNo.Location = New System.Drawing.Point(154, 76)
        Me.AccNo.MaxLength = 8
        Me.AccNo.Name = "AccNo"
        Me.AccNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AccNo.Size = New System.Drawing.Size(136, 20)
        Me.AccNo.TabIndex = 5
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(13, 111)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(135, 13)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Building Society Reference"
        '
        'BSocRef
        '
        Me.BSocRef.AcceptsReturn = True
        Me.BSocRef.BackColor = System.Drawing.SystemColors.Window
        Me.BSocRef.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.BSocRef.ForeColor = System.Drawing.SystemColors.WindowText
        Me.BSocRef.Location = New System.Drawing.Point(154, 108)
        Me.BSocRef.MaxLength = 18
        Me.BSocRef.Name = "BSocRef"
        Me.BSocRef.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BSocRef.Size = New System.Drawing.Size(329, 20)
        Me.BSocRef.TabIndex = 7
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.SystemColors.Control
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(13, 51)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(54, 13)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Sort Code"
        '
        'SortCode
        '
        Me.SortCode.AcceptsReturn = True
        Me.SortCode.BackColor = System.Drawing.SystemColors.Window
        Me.SortCode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SortCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SortCode.Location = New System.Drawing.Point(154, 48)
        Me.SortCode.MaxLength = 6
        Me.SortCode.Name = "SortCode"
        Me.SortCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SortCode.Size = New System.Drawing.Size(89, 20)
        Me.SortCode.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(13, 25)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(135, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Name of Account Holder(s)"
        '
        'AccHolder
        '
        Me.AccHolder.AcceptsReturn = True
        Me.AccHolder.BackColor = System.Drawing.SystemColors.Window
        Me.AccHolder.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.AccHolder.ForeColor = System.Drawing.SystemColors.WindowText
        Me.AccHolder.Location = New System.Drawing.Point(154, 22)
        Me.AccHolder.MaxLength = 28
        Me.AccHolder.Name = "AccHolder"
        Me.AccHolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AccHolder.Size = New System.Drawing.Size(329, 20)
        Me.AccHolder.TabIndex = 1
        '
        'gbEAI
        '
        Me.gbEAI.Controls.Add(Me.lblEAP2)
        Me.gbEAI.Controls.Add(Me.lblEAP1)
        Me.gbEAI.Controls.Add(Me.lblEA4)
        Me.gbEAI.Controls.Add(Me.lblEA2)
        Me.gbEAI.Controls.Add(Me.optEAINS)
        Me.gbEAI.Controls.Add(Me.optEAIN)
        Me.gbEAI.Controls.Add(Me.optEAIY)
        Me.gbEAI.Controls.Add(Me.lblEA3)
        Me.gbEAI.Controls.Add(Me.lblEA1)
        Me.gbEAI.Location = New System.Drawing.Point(3, 6)
        Me.gbEAI.Name = "gbEAI"
        Me.gbEAI.Size = New System.Drawing.Size(584, 196)
        Me.gbEAI.TabIndex = 12
        Me.gbEAI.TabStop = False
        Me.gbEAI.Text = " Employment Allowance Indicator "
        '
        'lblEAP2
        '
        Me.lblEAP2.Location = New System.Drawing.Point(13, 127)
        Me.lblEAP2.Name = "lblEAP2"
        Me.lblEAP2.Size = New System.Drawing.Size(558, 16)
        Me.lblEAP2.TabIndex = 8
        Me.lblEAP2.Text = "This indicator should only be submitted when the claim is originally made or when " & _
            "the allowance is ceased."
        '
        'lblEAP1
        '
        Me.lblEAP1.Location = New System.Drawing.Point(13, 22)
        Me.lblEAP1.Name = "lblEAP1"
        Me.lblEAP1.Size = New System.Drawing.Size(565, 46)
        Me.lblEAP1.TabIndex = 7
        Me.lblEAP1.Text = resources.GetString("lblEAP1.Text")
        '
        'lblEA4
        '
        Me.lblEA4.Location = New System.Drawing.Point(13, 163)
        Me.lblEA4.Name = "lblEA4"
        Me.lblEA4.Size = New System.Drawing.Size(561, 13)
        Me.lblEA4.TabIndex = 6
        Me.lblEA4.Text = "Employment Allowance must be claimed every year."
        '
        'lblEA2
        '
        Me.lblEA2.Location = New System.Drawing.Point(13, 64)
        Me.lblEA2.Name = "lblEA2"
        Me.lblEA2.Size = New System.Drawing.Size(565, 18)
        Me.lblEA2.TabIndex = 1
        Me.lblEA2.Text = "Employment Allowance claims will be checked on submission, and you will be notifie" & _
            "d by letter if successful."
        '
        'optEAINS
        '
        Me.optEAINS.AutoSize = True
        Me.optEAINS.Checked = True
        Me.optEAINS.Location = New System.Drawing.Point(523, 95)
        Me.optEAINS.Name = "optEAINS"
        Me.optEAINS.Size = New System.Drawing.Size(45, 17)
        Me.optEAINS.TabIndex = 4
        Me.optEAINS.TabStop = True
        Me.optEAINS.Text = "N/A"
        Me.optEAINS.UseVisualStyleBackColor = True
        '
        'optEAIN
        '
        Me.optEAIN.AutoSize = True
        Me.optEAIN.Location = New System.Drawing.Point(478, 95)
        Me.optEAIN.Name = "optEAIN"
        Me.optEAIN.Size = New System.Drawing.Size(39, 17)
        Me.optEAIN.TabIndex = 3
        Me.optEAIN.Text = "No"
        Me.optEAIN.UseVisualStyleBackColor = True
        '
        'optEAIY
        '
        Me.optEAIY.AutoSize = True
        Me.optEAIY.Location = New System.Drawing.Point(429, 95)
        Me.optEAIY.Name = "optEAIY"
        Me.optEAIY.Size = New System.Drawing.Size(43, 17)
        Me.optEAIY.TabIndex = 2
        Me.optEAIY.Text = "Yes"
        Me.optEAIY.UseVisualStyleBackColor = True
        '
        'lblEA3
        '
        Me.lblEA3.Location = New System.Drawing.Point(13, 127)
        Me.lblEA3.Name = "lblEA3"
        Me.lblEA3.Size = New System.Drawing.Size(561, 36)
        Me.lblEA3.TabIndex = 5
        Me.lblEA3.Text = "The claim will be retained for the full tax year, until such time as you cease to " & _
            "qualify, at which point you should select ‘No’."
        '
        'lblEA1
        '
        Me.lblEA1.Location = New System.Drawing.Point(13, 22)
        Me.lblEA1.Name = "lblEA1"
        Me.lblEA1.Size = New System.Drawing.Size(565, 30)
        Me.lblEA1.TabIndex = 0
        Me.lblEA1.Text = resources.GetString("lblEA1.Text")
        '
        'SubFileBtn
        '
        Me.SubFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SubFileBtn.Enabled = False
        Me.SubFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubFileBtn.Location = New System.Drawing.Point(445, 602)
        Me.SubFileBtn.Name = "SubFileBtn"
        Me.SubFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SubFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.SubFileBtn.TabIndex = 11
        Me.SubFileBtn.Text = "Submit File"
        Me.SubFileBtn.UseVisualStyleBackColor = False
        '
        'ViewFileBtn
        '
        Me.ViewFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.ViewFileBtn.Enabled = False
        Me.ViewFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ViewFileBtn.Location = New System.Drawing.Point(345, 602)
        Me.ViewFileBtn.Name = "ViewFileBtn"
        Me.ViewFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ViewFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.ViewFileBtn.TabIndex = 10
        Me.ViewFileBtn.Text = "View File"
        Me.ViewFileBtn.UseVisualStyleBackColor = False
        '
        'GFileBtn
        '
        Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GFileBtn.Location = New System.Drawing.Point(245, 602)
        Me.GFileBtn.Name = "GFileBtn"
        Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.GFileBtn.TabIndex = 9
        Me.GFileBtn.Text = "Generate File"
        Me.GFileBtn.UseVisualStyleBackColor = False
        '
        'ImpExcCSVBtn
        '
        Me.ImpExcCSVBtn.Location = New System.Drawing.Point(12, 602)
        Me.ImpExcCSVBtn.Name = "ImpExcCSVBtn"
        Me.ImpExcCSVBtn.Size = New System.Drawing.Size(138, 25)
        Me.ImpExcCSVBtn.TabIndex = 7
        Me.ImpExcCSVBtn.Text = "Import Excel/CSV File"
        Me.ImpExcCSVBtn.UseVisualStyleBackColor = False
        Me.ImpExcCSVBtn.Visible = False
        '
        'chkIncCeased
        '
        Me.chkIncCeased.AutoSize = True
        Me.chkIncCeased.Location = New System.Drawing.Point(112, 36)
        Me.chkIncCeased.Name = "chkIncCeased"
        Me.chkIncCeased.Size = New System.Drawing.Size(147, 17)
        Me.chkIncCeased.TabIndex = 2
        Me.chkIncCeased.Text = "Include Ceased Schemes"
        Me.chkIncCeased.UseVisualStyleBackColor = True
        '
        'FindBtn
        '
        Me.FindBtn.Location = New System.Drawing.Point(378, 5)
        Me.FindBtn.Name = "FindBtn"
        Me.FindBtn.Size = New System.Drawing.Size(73, 25)
        Me.FindBtn.TabIndex = 3
        Me.FindBtn.Text = "Find Payroll"
        Me.FindBtn.UseVisualStyleBackColor = False
        '
        'gbDeMinimisStateAid
        '
        Me.gbDeMinimisStateAid.Controls.Add(Me.Label8)
        Me.gbDeMinimisStateAid.Controls.Add(Me.chkDMSANonApp)
        Me.gbDeMinimisStateAid.Controls.Add(Me.chkDMSAInd)
        Me.gbDeMinimisStateAid.Controls.Add(Me.chkDMSARoadT)
        Me.gbDeMinimisStateAid.Controls.Add(Me.chkDMSAFish)
        Me.gbDeMinimisStateAid.Controls.Add(Me.chkDMSAAgri)
        Me.gbDeMinimisStateAid.Location = New System.Drawing.Point(3, 208)
        Me.gbDeMinimisStateAid.Name = "gbDeMinimisStateAid"
        Me.gbDeMinimisStateAid.Size = New System.Drawing.Size(584, 191)
        Me.gbDeMinimisStateAid.TabIndex = 13
        Me.gbDeMinimisStateAid.TabStop = False
        Me.gbDeMinimisStateAid.Text = " De minimis State aid "
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(13, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(565, 23)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "If the business is involved in economic activity, please tick all of the followin" & _
            "g that apply:"
        '
        'chkDMSANonApp
        '
        Me.chkDMSANonApp.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDMSANonApp.Location = New System.Drawing.Point(13, 120)
        Me.chkDMSANonApp.Name = "chkDMSANonApp"
        Me.chkDMSANonApp.Size = New System.Drawing.Size(565, 48)
        Me.chkDMSANonApp.TabIndex = 4
        Me.chkDMSANonApp.Text = resources.GetString("chkDMSANonApp.Text")
        Me.chkDMSANonApp.UseVisualStyleBackColor = True
        '
        'chkDMSAInd
        '
        Me.chkDMSAInd.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDMSAInd.Location = New System.Drawing.Point(305, 76)
        Me.chkDMSAInd.Name = "chkDMSAInd"
        Me.chkDMSAInd.Size = New System.Drawing.Size(273, 38)
        Me.chkDMSAInd.TabIndex = 3
        Me.chkDMSAInd.Text = "Employer IS NOT within Agriculture, Fisheries and Aquaculture, or Road Transport s" & _
            "ectors"
        Me.chkDMSAInd.UseVisualStyleBackColor = True
        '
        'chkDMSARoadT
        '
        Me.chkDMSARoadT.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDMSARoadT.Location = New System.Drawing.Point(305, 50)
        Me.chkDMSARoadT.Name = "chkDMSARoadT"
        Me.chkDMSARoadT.Size = New System.Drawing.Size(273, 24)
        Me.chkDMSARoadT.TabIndex = 2
        Me.chkDMSARoadT.Text = "Employer is in the road transport sector"
        Me.chkDMSARoadT.UseVisualStyleBackColor = True
        '
        'chkDMSAFish
        '
        Me.chkDMSAFish.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDMSAFish.Location = New System.Drawing.Point(13, 83)
        Me.chkDMSAFish.Name = "chkDMSAFish"
        Me.chkDMSAFish.Size = New System.Drawing.Size(273, 24)
        Me.chkDMSAFish.TabIndex = 1
        Me.chkDMSAFish.Text = "Employer is in the fisheries and aquaculture sector"
        Me.chkDMSAFish.UseVisualStyleBackColor = True
        '
        'chkDMSAAgri
        '
        Me.chkDMSAAgri.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDMSAAgri.Location = New System.Drawing.Point(13, 50)
        Me.chkDMSAAgri.Name = "chkDMSAAgri"
        Me.chkDMSAAgri.Size = New System.Drawing.Size(273, 24)
        Me.chkDMSAAgri.TabIndex = 0
        Me.chkDMSAAgri.Text = "Employer is in the agriculture sector"
        Me.chkDMSAAgri.UseVisualStyleBackColor = True
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(9, 12)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(477, 30)
        Me.Label29.TabIndex = 15
        Me.Label29.Text = "The Bank Account details only need to be entered when a refund is first identifie" & _
            "d, you do not need to provide again unless there is a change of details provided" & _
            "."
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Controls.Add(Me.TabPage6)
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage8)
        Me.TabControl2.Location = New System.Drawing.Point(12, 165)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(601, 431)
        Me.TabControl2.TabIndex = 6
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage5.Controls.Add(Me.gbPV)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(593, 405)
        Me.TabPage5.TabIndex = 0
        Me.TabPage5.Text = "Payment Values"
        '
        'TabPage6
        '
        Me.TabPage6.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage6.Controls.Add(Me.gbPOI)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(593, 405)
        Me.TabPage6.TabIndex = 1
        Me.TabPage6.Text = "Period of inactivity"
        '
        'TabPage7
        '
        Me.TabPage7.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage7.Controls.Add(Me.gbEAI)
        Me.TabPage7.Controls.Add(Me.gbDeMinimisStateAid)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(593, 405)
        Me.TabPage7.TabIndex = 2
        Me.TabPage7.Text = "Employment Allowance Indicator"
        '
        'TabPage8
        '
        Me.TabPage8.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage8.Controls.Add(Me.Label29)
        Me.TabPage8.Controls.Add(Me.gbBAD)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(593, 405)
        Me.TabPage8.TabIndex = 3
        Me.TabPage8.Text = "Bank Account Details"
        '
        'EPS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(627, 639)
        Me.Controls.Add(Me.TabControl2)
        Me.Controls.Add(Me.FindBtn)
        Me.Controls.Add(Me.chkIncCeased)
        Me.Controls.Add(Me.ImpExcCSVBtn)
        Me.Controls.Add(Me.SubFileBtn)
        Me.Controls.Add(Me.ViewFileBtn)
        Me.Controls.Add(Me.GFileBtn)
        Me.Controls.Add(Me.gbCeased)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Prog)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.lstPayroll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EPS"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Employer Payment Summary"
        Me.gbPV.ResumeLayout(False)
        Me.gbPV.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.gbPOI.ResumeLayout(False)
        Me.gbPOI.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.gbCeased.ResumeLayout(False)
        Me.gbCeased.PerformLayout()
        Me.gbBAD.ResumeLayout(False)
        Me.gbBAD.PerformLayout()
        Me.gbEAI.ResumeLayout(False)
        Me.gbEAI.PerformLayout()
        Me.gbDeMinimisStateAid.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
