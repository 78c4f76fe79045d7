<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EPSPen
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
	Public WithEvents cboPayroll As System.Windows.Forms.ComboBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EPSPen))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.cboPayroll = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbEVOBFO = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cbFOTPMTE = New System.Windows.Forms.ComboBox()
        Me.cbServComp = New System.Windows.Forms.ComboBox()
        Me.cbP11DFD = New System.Windows.Forms.ComboBox()
        Me.cbPTSE = New System.Windows.Forms.ComboBox()
        Me.cbPEOOUKWF30DOM = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkSC = New System.Windows.Forms.CheckBox()
        Me.ceasedDate = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.chkFFY = New System.Windows.Forms.CheckBox()
        Me.Prog = New System.Windows.Forms.ProgressBar()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CDGOpen = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.opt2021 = New System.Windows.Forms.RadioButton()
        Me.lblMonthNo = New System.Windows.Forms.Label()
        Me.MonthNo = New System.Windows.Forms.TextBox()
        Me.rdYear = New System.Windows.Forms.TextBox()
        Me.rdMonth = New System.Windows.Forms.TextBox()
        Me.rdDay = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.gbCeased = New System.Windows.Forms.GroupBox()
        Me.gbBAD = New System.Windows.Forms.GroupBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.AccNo = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.BSocRef = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.SortCode = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.AccHolder = New System.Windows.Forms.TextBox()
        Me.SubFileBtn = New System.Windows.Forms.Button()
        Me.ViewFileBtn = New System.Windows.Forms.Button()
        Me.GFileBtn = New System.Windows.Forms.Button()
        Me.chkNPFP = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.NPFPFDDay = New System.Windows.Forms.TextBox()
        Me.NPFPFDMonth = New System.Windows.Forms.TextBox()
        Me.NPFPFDYear = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.NPFPTDDay = New System.Windows.Forms.TextBox()
        Me.NPFPTDMonth = New System.Windows.Forms.TextBox()
        Me.NPFPTDYear = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.chkPIA = New System.Windows.Forms.CheckBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.PIAFDDay = New System.Windows.Forms.TextBox()
        Me.PIAFDMonth = New System.Windows.Forms.TextBox()
        Me.PIAFDYear = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.PIATDDay = New System.Windows.Forms.TextBox()
        Me.PIATDMonth = New System.Windows.Forms.TextBox()
        Me.PIATDYear = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.gbPOI = New System.Windows.Forms.GroupBox()
        Me.opt2122 = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.gbCeased.SuspendLayout()
        Me.gbBAD.SuspendLayout()
        Me.gbPOI.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(666, 357)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(65, 25)
        Me.CancelBtn.TabIndex = 10
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = False
        '
        'cboPayroll
        '
        Me.cboPayroll.BackColor = System.Drawing.SystemColors.Window
        Me.cboPayroll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboPayroll.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPayroll.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboPayroll.Location = New System.Drawing.Point(116, 3)
        Me.cboPayroll.Name = "cboPayroll"
        Me.cboPayroll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboPayroll.Size = New System.Drawing.Size(440, 21)
        Me.cboPayroll.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(18, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(97, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Payroll"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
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
        Me.GroupBox1.Location = New System.Drawing.Point(809, 27)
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
        Me.Label4.Text = "Did anyone else pay expenses or in any way provide vouchers or benefits to any of " &
    "your employees while they were employed by you during the year?"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(6, 204)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(292, 40)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Have you paid any of employee's pay to someone other than the employee, for examp" &
    "le to a school, and did not Include this pay on a RTI submission?"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 139)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(292, 28)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Did anyone employed by a person or company outside the UK work for you in the UK f" &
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
        Me.Label1.Text = "Are you a service company and have operated the intermediaries legislation (someti" &
    "mes known as IR35) or the Managed Service Companies legislation"
        '
        'chkSC
        '
        Me.chkSC.BackColor = System.Drawing.SystemColors.Control
        Me.chkSC.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSC.Location = New System.Drawing.Point(16, 18)
        Me.chkSC.Name = "chkSC"
        Me.chkSC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSC.Size = New System.Drawing.Size(315, 17)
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
        Me.ceasedDate.Location = New System.Drawing.Point(235, 42)
        Me.ceasedDate.MaxLength = 0
        Me.ceasedDate.Name = "ceasedDate"
        Me.ceasedDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ceasedDate.Size = New System.Drawing.Size(89, 20)
        Me.ceasedDate.TabIndex = 2
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.SystemColors.Control
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(155, 42)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(74, 20)
        Me.Label20.TabIndex = 1
        Me.Label20.Text = "Date Ceased"
        '
        'chkFFY
        '
        Me.chkFFY.BackColor = System.Drawing.SystemColors.Control
        Me.chkFFY.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkFFY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkFFY.Location = New System.Drawing.Point(16, 70)
        Me.chkFFY.Name = "chkFFY"
        Me.chkFFY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkFFY.Size = New System.Drawing.Size(306, 19)
        Me.chkFFY.TabIndex = 9
        Me.chkFFY.Text = "This is the final submission for the tax year."
        Me.chkFFY.UseVisualStyleBackColor = False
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
        Me.Button1.Location = New System.Drawing.Point(300, 357)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(73, 25)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Import XML"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.opt2122)
        Me.GroupBox3.Controls.Add(Me.opt2021)
        Me.GroupBox3.Controls.Add(Me.lblMonthNo)
        Me.GroupBox3.Controls.Add(Me.MonthNo)
        Me.GroupBox3.Controls.Add(Me.rdYear)
        Me.GroupBox3.Controls.Add(Me.rdMonth)
        Me.GroupBox3.Controls.Add(Me.rdDay)
        Me.GroupBox3.Controls.Add(Me.Label32)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.chkFFY)
        Me.GroupBox3.Location = New System.Drawing.Point(5, 27)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(360, 100)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Period to which the submission relates "
        '
        'opt2021
        '
        Me.opt2021.AutoSize = True
        Me.opt2021.Location = New System.Drawing.Point(121, 20)
        Me.opt2021.Name = "opt2021"
        Me.opt2021.Size = New System.Drawing.Size(64, 17)
        Me.opt2021.TabIndex = 2
        Me.opt2021.TabStop = True
        Me.opt2021.Text = "2020-21"
        Me.opt2021.UseVisualStyleBackColor = True
        '
        'lblMonthNo
        '
        Me.lblMonthNo.AutoSize = True
        Me.lblMonthNo.BackColor = System.Drawing.SystemColors.Control
        Me.lblMonthNo.Cursor = System.Windows.Forms.Cursors.Default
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
        Me.gbCeased.Location = New System.Drawing.Point(5, 133)
        Me.gbCeased.Name = "gbCeased"
        Me.gbCeased.Size = New System.Drawing.Size(360, 78)
        Me.gbCeased.TabIndex = 3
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
        Me.gbBAD.Location = New System.Drawing.Point(5, 251)
        Me.gbBAD.Name = "gbBAD"
        Me.gbBAD.Size = New System.Drawing.Size(726, 100)
        Me.gbBAD.TabIndex = 5
        Me.gbBAD.TabStop = False
        Me.gbBAD.Text = " Bank account details to which any repayment is to be sent "
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.SystemColors.Control
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(494, 22)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(226, 72)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "You only need to enter these details when a refund is first identified.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You do not" &
    " need to provide the details again unless there is a change of details provided." &
    ""
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.SystemColors.Control
        Me.Label13.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(254, 51)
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
        Me.AccNo.Location = New System.Drawing.Point(347, 48)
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
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(13, 77)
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
        Me.BSocRef.Location = New System.Drawing.Point(154, 74)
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
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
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
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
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
        'SubFileBtn
        '
        Me.SubFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SubFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SubFileBtn.Enabled = False
        Me.SubFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubFileBtn.Location = New System.Drawing.Point(571, 357)
        Me.SubFileBtn.Name = "SubFileBtn"
        Me.SubFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SubFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.SubFileBtn.TabIndex = 9
        Me.SubFileBtn.Text = "Submit File"
        Me.SubFileBtn.UseVisualStyleBackColor = False
        '
        'ViewFileBtn
        '
        Me.ViewFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.ViewFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.ViewFileBtn.Enabled = False
        Me.ViewFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ViewFileBtn.Location = New System.Drawing.Point(475, 357)
        Me.ViewFileBtn.Name = "ViewFileBtn"
        Me.ViewFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ViewFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.ViewFileBtn.TabIndex = 8
        Me.ViewFileBtn.Text = "View File"
        Me.ViewFileBtn.UseVisualStyleBackColor = False
        '
        'GFileBtn
        '
        Me.GFileBtn.BackColor = System.Drawing.SystemColors.Control
        Me.GFileBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.GFileBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GFileBtn.Location = New System.Drawing.Point(379, 357)
        Me.GFileBtn.Name = "GFileBtn"
        Me.GFileBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GFileBtn.Size = New System.Drawing.Size(89, 25)
        Me.GFileBtn.TabIndex = 7
        Me.GFileBtn.Text = "Generate File"
        Me.GFileBtn.UseVisualStyleBackColor = False
        '
        'chkNPFP
        '
        Me.chkNPFP.Location = New System.Drawing.Point(16, 15)
        Me.chkNPFP.Name = "chkNPFP"
        Me.chkNPFP.Size = New System.Drawing.Size(338, 33)
        Me.chkNPFP.TabIndex = 0
        Me.chkNPFP.Text = "No payments were made to pensioners for a period of one or more complete tax month" &
    "s and there was no FPS made."
        Me.chkNPFP.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.SystemColors.Control
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(13, 57)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(54, 13)
        Me.Label21.TabIndex = 1
        Me.Label21.Text = "From date"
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
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.SystemColors.Control
        Me.Label22.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label22.Location = New System.Drawing.Point(13, 87)
        Me.Label22.Name = "Label22"
        Me.Label22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label22.Size = New System.Drawing.Size(44, 13)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "To date"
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
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(189, 51)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(165, 27)
        Me.Label23.TabIndex = 5
        Me.Label23.Text = "Enter the start date of the first tax month in which no payments made."
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(191, 81)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(163, 34)
        Me.Label24.TabIndex = 10
        Me.Label24.Text = "Enter the end date of the last tax month in which no payments made."
        '
        'chkPIA
        '
        Me.chkPIA.Location = New System.Drawing.Point(16, 113)
        Me.chkPIA.Name = "chkPIA"
        Me.chkPIA.Size = New System.Drawing.Size(338, 33)
        Me.chkPIA.TabIndex = 11
        Me.chkPIA.Text = "No FPS will be due for future period(s) as no pensioners" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " will be paid in the futur" &
    "e period(s)."
        Me.chkPIA.UseVisualStyleBackColor = True
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.BackColor = System.Drawing.SystemColors.Control
        Me.Label28.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label28.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label28.Location = New System.Drawing.Point(13, 155)
        Me.Label28.Name = "Label28"
        Me.Label28.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label28.Size = New System.Drawing.Size(54, 13)
        Me.Label28.TabIndex = 12
        Me.Label28.Text = "From date"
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
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.BackColor = System.Drawing.SystemColors.Control
        Me.Label27.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label27.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label27.Location = New System.Drawing.Point(13, 185)
        Me.Label27.Name = "Label27"
        Me.Label27.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label27.Size = New System.Drawing.Size(44, 13)
        Me.Label27.TabIndex = 17
        Me.Label27.Text = "To date"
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
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(191, 149)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(163, 27)
        Me.Label26.TabIndex = 16
        Me.Label26.Text = "Enter the start date of the first tax month of your 'period of inactivity'."
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(191, 179)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(163, 34)
        Me.Label25.TabIndex = 21
        Me.Label25.Text = "Enter the end date of the last tax month of your 'period of inactivity'."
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
        Me.gbPOI.Location = New System.Drawing.Point(371, 27)
        Me.gbPOI.Name = "gbPOI"
        Me.gbPOI.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbPOI.Size = New System.Drawing.Size(360, 218)
        Me.gbPOI.TabIndex = 4
        Me.gbPOI.TabStop = False
        Me.gbPOI.Text = " Period of inactivity "
        '
        'opt2122
        '
        Me.opt2122.AutoSize = True
        Me.opt2122.Location = New System.Drawing.Point(191, 20)
        Me.opt2122.Name = "opt2122"
        Me.opt2122.Size = New System.Drawing.Size(64, 17)
        Me.opt2122.TabIndex = 12
        Me.opt2122.TabStop = True
        Me.opt2122.Text = "2021-22"
        Me.opt2122.UseVisualStyleBackColor = True
        '
        'EPSPen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(743, 392)
        Me.Controls.Add(Me.SubFileBtn)
        Me.Controls.Add(Me.ViewFileBtn)
        Me.Controls.Add(Me.GFileBtn)
        Me.Controls.Add(Me.gbBAD)
        Me.Controls.Add(Me.gbCeased)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Prog)
        Me.Controls.Add(Me.gbPOI)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.cboPayroll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EPSPen"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Employer Payment Summary"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.gbCeased.ResumeLayout(False)
        Me.gbCeased.PerformLayout()
        Me.gbBAD.ResumeLayout(False)
        Me.gbBAD.PerformLayout()
        Me.gbPOI.ResumeLayout(False)
        Me.gbPOI.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents ceasedDate As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbServComp As System.Windows.Forms.ComboBox
    Public WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbP11DFD As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cbPTSE As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cbPEOOUKWF30DOM As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbEVOBFO As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents cbFOTPMTE As System.Windows.Forms.ComboBox
    Public WithEvents chkFFY As System.Windows.Forms.CheckBox
    Public WithEvents chkSC As System.Windows.Forms.CheckBox
    Public WithEvents Prog As System.Windows.Forms.ProgressBar
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents CDGOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Public WithEvents rdYear As System.Windows.Forms.TextBox
    Public WithEvents rdMonth As System.Windows.Forms.TextBox
    Public WithEvents rdDay As System.Windows.Forms.TextBox
    Friend WithEvents gbCeased As System.Windows.Forms.GroupBox
    Friend WithEvents gbBAD As System.Windows.Forms.GroupBox
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents AccNo As System.Windows.Forms.TextBox
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents BSocRef As System.Windows.Forms.TextBox
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents SortCode As System.Windows.Forms.TextBox
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents AccHolder As System.Windows.Forms.TextBox
    Public WithEvents SubFileBtn As System.Windows.Forms.Button
    Public WithEvents ViewFileBtn As System.Windows.Forms.Button
    Public WithEvents GFileBtn As System.Windows.Forms.Button
    Public WithEvents MonthNo As System.Windows.Forms.TextBox
    Public WithEvents lblMonthNo As System.Windows.Forms.Label
    Friend WithEvents chkNPFP As System.Windows.Forms.CheckBox
    Public WithEvents Label21 As System.Windows.Forms.Label
    Public WithEvents NPFPFDDay As System.Windows.Forms.TextBox
    Public WithEvents NPFPFDMonth As System.Windows.Forms.TextBox
    Public WithEvents NPFPFDYear As System.Windows.Forms.TextBox
    Public WithEvents Label22 As System.Windows.Forms.Label
    Public WithEvents NPFPTDDay As System.Windows.Forms.TextBox
    Public WithEvents NPFPTDMonth As System.Windows.Forms.TextBox
    Public WithEvents NPFPTDYear As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents chkPIA As System.Windows.Forms.CheckBox
    Public WithEvents Label28 As System.Windows.Forms.Label
    Public WithEvents PIAFDDay As System.Windows.Forms.TextBox
    Public WithEvents PIAFDMonth As System.Windows.Forms.TextBox
    Public WithEvents PIAFDYear As System.Windows.Forms.TextBox
    Public WithEvents Label27 As System.Windows.Forms.Label
    Public WithEvents PIATDDay As System.Windows.Forms.TextBox
    Public WithEvents PIATDMonth As System.Windows.Forms.TextBox
    Public WithEvents PIATDYear As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Public WithEvents gbPOI As System.Windows.Forms.GroupBox
    Public WithEvents opt2021 As System.Windows.Forms.RadioButton
    Public WithEvents opt2122 As System.Windows.Forms.RadioButton
End Class
