<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizStarter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizStarter))
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.NextBtn = New System.Windows.Forms.Button()
        Me.BackBtn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.empName = New System.Windows.Forms.TextBox()
        Me.workNo = New System.Windows.Forms.TextBox()
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.optNewPen = New System.Windows.Forms.RadioButton()
        Me.optSecNew = New System.Windows.Forms.RadioButton()
        Me.optNew = New System.Windows.Forms.RadioButton()
        Me.optEE = New System.Windows.Forms.RadioButton()
        Me.gbSD = New System.Windows.Forms.GroupBox()
        Me.optSDC = New System.Windows.Forms.RadioButton()
        Me.optSDB = New System.Windows.Forms.RadioButton()
        Me.optSDA = New System.Windows.Forms.RadioButton()
        Me.StartDate = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.gbNewDets = New System.Windows.Forms.GroupBox()
        Me.gbOccPen = New System.Windows.Forms.GroupBox()
        Me.OccPen = New System.Windows.Forms.TextBox()
        Me.chkBereaved = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.gbEPM6 = New System.Windows.Forms.GroupBox()
        Me.optEPM6N = New System.Windows.Forms.RadioButton()
        Me.optEPM6Y = New System.Windows.Forms.RadioButton()
        Me.gbEEACommCit = New System.Windows.Forms.GroupBox()
        Me.optEEACommCitN = New System.Windows.Forms.RadioButton()
        Me.optEEACommCitY = New System.Windows.Forms.RadioButton()
        Me.gbSLD = New System.Windows.Forms.GroupBox()
        Me.optSLDNo = New System.Windows.Forms.RadioButton()
        Me.optSLDYes = New System.Windows.Forms.RadioButton()
        Me.gbSec = New System.Windows.Forms.GroupBox()
        Me.optInOut = New System.Windows.Forms.RadioButton()
        Me.opt183Less = New System.Windows.Forms.RadioButton()
        Me.opt183More = New System.Windows.Forms.RadioButton()
        Me.SkipBtn = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.gbPGLD = New System.Windows.Forms.GroupBox()
        Me.optPGLDNo = New System.Windows.Forms.RadioButton()
        Me.optPGLDYes = New System.Windows.Forms.RadioButton()
        Me.gb1.SuspendLayout()
        Me.gbSD.SuspendLayout()
        Me.gbNewDets.SuspendLayout()
        Me.gbOccPen.SuspendLayout()
        Me.gbEPM6.SuspendLayout()
        Me.gbEEACommCit.SuspendLayout()
        Me.gbSLD.SuspendLayout()
        Me.gbSec.SuspendLayout()
        Me.gbPGLD.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(12, 436)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 7
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'NextBtn
        '
        Me.NextBtn.Location = New System.Drawing.Point(542, 436)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.Size = New System.Drawing.Size(75, 23)
        Me.NextBtn.TabIndex = 10
        Me.NextBtn.Text = "Next >"
        Me.NextBtn.UseVisualStyleBackColor = True
        '
        'BackBtn
        '
        Me.BackBtn.Location = New System.Drawing.Point(461, 436)
        Me.BackBtn.Name = "BackBtn"
        Me.BackBtn.Size = New System.Drawing.Size(75, 23)
        Me.BackBtn.TabIndex = 9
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
        'gb1
        '
        Me.gb1.Controls.Add(Me.Label3)
        Me.gb1.Controls.Add(Me.optNewPen)
        Me.gb1.Controls.Add(Me.optSecNew)
        Me.gb1.Controls.Add(Me.optNew)
        Me.gb1.Controls.Add(Me.optEE)
        Me.gb1.Location = New System.Drawing.Point(12, 38)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(604, 129)
        Me.gb1.TabIndex = 4
        Me.gb1.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(358, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(229, 38)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Please only enter the fields that require an adjustment and leave the other field" & _
    "s blank."
        '
        'optNewPen
        '
        Me.optNewPen.AutoSize = True
        Me.optNewPen.Location = New System.Drawing.Point(16, 94)
        Me.optNewPen.Name = "optNewPen"
        Me.optNewPen.Size = New System.Drawing.Size(97, 17)
        Me.optNewPen.TabIndex = 4
        Me.optNewPen.TabStop = True
        Me.optNewPen.Text = "New Pensioner"
        Me.optNewPen.UseVisualStyleBackColor = True
        '
        'optSecNew
        '
        Me.optSecNew.AutoSize = True
        Me.optSecNew.Location = New System.Drawing.Point(16, 69)
        Me.optSecNew.Name = "optSecNew"
        Me.optSecNew.Size = New System.Drawing.Size(231, 17)
        Me.optSecNew.TabIndex = 3
        Me.optSecNew.TabStop = True
        Me.optSecNew.Text = "New Employee seconded to work in the UK"
        Me.optSecNew.UseVisualStyleBackColor = True
        '
        'optNew
        '
        Me.optNew.AutoSize = True
        Me.optNew.Location = New System.Drawing.Point(16, 44)
        Me.optNew.Name = "optNew"
        Me.optNew.Size = New System.Drawing.Size(155, 17)
        Me.optNew.TabIndex = 2
        Me.optNew.TabStop = True
        Me.optNew.Text = "New Employee from the UK"
        Me.optNew.UseVisualStyleBackColor = True
        '
        'optEE
        '
        Me.optEE.AutoSize = True
        Me.optEE.Location = New System.Drawing.Point(16, 19)
        Me.optEE.Name = "optEE"
        Me.optEE.Size = New System.Drawing.Size(110, 17)
        Me.optEE.TabIndex = 0
        Me.optEE.TabStop = True
        Me.optEE.Text = "Existing Employee"
        Me.optEE.UseVisualStyleBackColor = True
        '
        'gbSD
        '
        Me.gbSD.Controls.Add(Me.optSDC)
        Me.gbSD.Controls.Add(Me.optSDB)
        Me.gbSD.Controls.Add(Me.optSDA)
        Me.gbSD.Location = New System.Drawing.Point(16, 42)
        Me.gbSD.Name = "gbSD"
        Me.gbSD.Size = New System.Drawing.Size(340, 100)
        Me.gbSD.TabIndex = 5
        Me.gbSD.TabStop = False
        Me.gbSD.Text = "Starter Declaration"
        '
        'optSDC
        '
        Me.optSDC.AutoSize = True
        Me.optSDC.Location = New System.Drawing.Point(16, 69)
        Me.optSDC.Name = "optSDC"
        Me.optSDC.Size = New System.Drawing.Size(200, 17)
        Me.optSDC.TabIndex = 2
        Me.optSDC.TabStop = True
        Me.optSDC.Text = "C. They have another job or pension."
        Me.optSDC.UseVisualStyleBackColor = True
        '
        'optSDB
        '
        Me.optSDB.AutoSize = True
        Me.optSDB.Location = New System.Drawing.Point(16, 44)
        Me.optSDB.Name = "optSDB"
        Me.optSDB.Size = New System.Drawing.Size(176, 17)
        Me.optSDB.TabIndex = 1
        Me.optSDB.TabStop = True
        Me.optSDB.Text = "B. This is currently their only job."
        Me.optSDB.UseVisualStyleBackColor = True
        '
        'optSDA
        '
        Me.optSDA.AutoSize = True
        Me.optSDA.Location = New System.Drawing.Point(16, 19)
        Me.optSDA.Name = "optSDA"
        Me.optSDA.Size = New System.Drawing.Size(316, 17)
        Me.optSDA.TabIndex = 0
        Me.optSDA.TabStop = True
        Me.optSDA.Text = "A. This is their first job since the start of the tax year (6th April)."
        Me.optSDA.UseVisualStyleBackColor = True
        '
        'StartDate
        '
        Me.StartDate.Location = New System.Drawing.Point(147, 16)
        Me.StartDate.Name = "StartDate"
        Me.StartDate.Size = New System.Drawing.Size(100, 20)
        Me.StartDate.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Starting Date"
        '
        'gbNewDets
        '
        Me.gbNewDets.Controls.Add(Me.gbPGLD)
        Me.gbNewDets.Controls.Add(Me.gbSD)
        Me.gbNewDets.Controls.Add(Me.gbOccPen)
        Me.gbNewDets.Controls.Add(Me.StartDate)
        Me.gbNewDets.Controls.Add(Me.Label4)
        Me.gbNewDets.Controls.Add(Me.gbEPM6)
        Me.gbNewDets.Controls.Add(Me.gbEEACommCit)
        Me.gbNewDets.Controls.Add(Me.gbSLD)
        Me.gbNewDets.Controls.Add(Me.gbSec)
        Me.gbNewDets.Location = New System.Drawing.Point(12, 173)
        Me.gbNewDets.Name = "gbNewDets"
        Me.gbNewDets.Size = New System.Drawing.Size(605, 257)
        Me.gbNewDets.TabIndex = 6
        Me.gbNewDets.TabStop = False
        '
        'gbOccPen
        '
        Me.gbOccPen.Controls.Add(Me.OccPen)
        Me.gbOccPen.Controls.Add(Me.chkBereaved)
        Me.gbOccPen.Controls.Add(Me.Label5)
        Me.gbOccPen.Location = New System.Drawing.Point(16, 42)
        Me.gbOccPen.Name = "gbOccPen"
        Me.gbOccPen.Size = New System.Drawing.Size(374, 86)
        Me.gbOccPen.TabIndex = 4
        Me.gbOccPen.TabStop = False
        '
        'OccPen
        '
        Me.OccPen.Location = New System.Drawing.Point(253, 16)
        Me.OccPen.Name = "OccPen"
        Me.OccPen.Size = New System.Drawing.Size(100, 20)
        Me.OccPen.TabIndex = 1
        Me.OccPen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkBereaved
        '
        Me.chkBereaved.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkBereaved.Location = New System.Drawing.Point(11, 41)
        Me.chkBereaved.Name = "chkBereaved"
        Me.chkBereaved.Size = New System.Drawing.Size(342, 35)
        Me.chkBereaved.TabIndex = 2
        Me.chkBereaved.Text = "The pension is being paid because they are a recently bereaved spouse or civil par" & _
    "tner"
        Me.chkBereaved.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(182, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Annual Amount of Pension or Annuity"
        '
        'gbEPM6
        '
        Me.gbEPM6.Controls.Add(Me.optEPM6N)
        Me.gbEPM6.Controls.Add(Me.optEPM6Y)
        Me.gbEPM6.Location = New System.Drawing.Point(16, 92)
        Me.gbEPM6.Name = "gbEPM6"
        Me.gbEPM6.Size = New System.Drawing.Size(359, 44)
        Me.gbEPM6.TabIndex = 3
        Me.gbEPM6.TabStop = False
        Me.gbEPM6.Text = "Is this an EPM6 (modified) scheme?"
        '
        'optEPM6N
        '
        Me.optEPM6N.AutoSize = True
        Me.optEPM6N.Location = New System.Drawing.Point(71, 19)
        Me.optEPM6N.Name = "optEPM6N"
        Me.optEPM6N.Size = New System.Drawing.Size(39, 17)
        Me.optEPM6N.TabIndex = 1
        Me.optEPM6N.TabStop = True
        Me.optEPM6N.Text = "No"
        Me.optEPM6N.UseVisualStyleBackColor = True
        '
        'optEPM6Y
        '
        Me.optEPM6Y.AutoSize = True
        Me.optEPM6Y.Location = New System.Drawing.Point(16, 19)
        Me.optEPM6Y.Name = "optEPM6Y"
        Me.optEPM6Y.Size = New System.Drawing.Size(43, 17)
        Me.optEPM6Y.TabIndex = 0
        Me.optEPM6Y.TabStop = True
        Me.optEPM6Y.Text = "Yes"
        Me.optEPM6Y.UseVisualStyleBackColor = True
        '
        'gbEEACommCit
        '
        Me.gbEEACommCit.Controls.Add(Me.optEEACommCitN)
        Me.gbEEACommCit.Controls.Add(Me.optEEACommCitY)
        Me.gbEEACommCit.Location = New System.Drawing.Point(16, 42)
        Me.gbEEACommCit.Name = "gbEEACommCit"
        Me.gbEEACommCit.Size = New System.Drawing.Size(359, 44)
        Me.gbEEACommCit.TabIndex = 2
        Me.gbEEACommCit.TabStop = False
        Me.gbEEACommCit.Text = "Is the employee a European Economic Area citizen?"
        '
        'optEEACommCitN
        '
        Me.optEEACommCitN.AutoSize = True
        Me.optEEACommCitN.Location = New System.Drawing.Point(71, 19)
        Me.optEEACommCitN.Name = "optEEACommCitN"
        Me.optEEACommCitN.Size = New System.Drawing.Size(39, 17)
        Me.optEEACommCitN.TabIndex = 1
        Me.optEEACommCitN.TabStop = True
        Me.optEEACommCitN.Text = "No"
        Me.optEEACommCitN.UseVisualStyleBackColor = True
        '
        'optEEACommCitY
        '
        Me.optEEACommCitY.AutoSize = True
        Me.optEEACommCitY.Location = New System.Drawing.Point(16, 19)
        Me.optEEACommCitY.Name = "optEEACommCitY"
        Me.optEEACommCitY.Size = New System.Drawing.Size(43, 17)
        Me.optEEACommCitY.TabIndex = 0
        Me.optEEACommCitY.TabStop = True
        Me.optEEACommCitY.Text = "Yes"
        Me.optEEACommCitY.UseVisualStyleBackColor = True
        '
        'gbSLD
        '
        Me.gbSLD.Controls.Add(Me.optSLDNo)
        Me.gbSLD.Controls.Add(Me.optSLDYes)
        Me.gbSLD.Location = New System.Drawing.Point(16, 148)
        Me.gbSLD.Name = "gbSLD"
        Me.gbSLD.Size = New System.Drawing.Size(340, 44)
        Me.gbSLD.TabIndex = 7
        Me.gbSLD.TabStop = False
        Me.gbSLD.Text = " Student Loan Deductions Apply? "
        '
        'optSLDNo
        '
        Me.optSLDNo.AutoSize = True
        Me.optSLDNo.Location = New System.Drawing.Point(71, 19)
        Me.optSLDNo.Name = "optSLDNo"
        Me.optSLDNo.Size = New System.Drawing.Size(39, 17)
        Me.optSLDNo.TabIndex = 1
        Me.optSLDNo.TabStop = True
        Me.optSLDNo.Text = "No"
        Me.optSLDNo.UseVisualStyleBackColor = True
        '
        'optSLDYes
        '
        Me.optSLDYes.AutoSize = True
        Me.optSLDYes.Location = New System.Drawing.Point(16, 19)
        Me.optSLDYes.Name = "optSLDYes"
        Me.optSLDYes.Size = New System.Drawing.Size(43, 17)
        Me.optSLDYes.TabIndex = 0
        Me.optSLDYes.TabStop = True
        Me.optSLDYes.Text = "Yes"
        Me.optSLDYes.UseVisualStyleBackColor = True
        '
        'gbSec
        '
        Me.gbSec.Controls.Add(Me.optInOut)
        Me.gbSec.Controls.Add(Me.opt183Less)
        Me.gbSec.Controls.Add(Me.opt183More)
        Me.gbSec.Location = New System.Drawing.Point(16, 142)
        Me.gbSec.Name = "gbSec"
        Me.gbSec.Size = New System.Drawing.Size(359, 101)
        Me.gbSec.TabIndex = 6
        Me.gbSec.TabStop = False
        Me.gbSec.Text = "Seconded Employee Statement"
        '
        'optInOut
        '
        Me.optInOut.Location = New System.Drawing.Point(16, 61)
        Me.optInOut.Name = "optInOut"
        Me.optInOut.Size = New System.Drawing.Size(337, 34)
        Me.optInOut.TabIndex = 2
        Me.optInOut.TabStop = True
        Me.optInOut.Text = "C. Will be working for the employer both inside and outside the UK, but will be li" & _
    "ving abroad"
        Me.optInOut.UseVisualStyleBackColor = True
        '
        'opt183Less
        '
        Me.opt183Less.AutoSize = True
        Me.opt183Less.Location = New System.Drawing.Point(16, 44)
        Me.opt183Less.Name = "opt183Less"
        Me.opt183Less.Size = New System.Drawing.Size(260, 17)
        Me.opt183Less.TabIndex = 1
        Me.opt183Less.TabStop = True
        Me.opt183Less.Text = "B. Intends to live in the UK for less than 183 days."
        Me.opt183Less.UseVisualStyleBackColor = True
        '
        'opt183More
        '
        Me.opt183More.AutoSize = True
        Me.opt183More.Location = New System.Drawing.Point(16, 19)
        Me.opt183More.Name = "opt183More"
        Me.opt183More.Size = New System.Drawing.Size(253, 17)
        Me.opt183More.TabIndex = 0
        Me.opt183More.TabStop = True
        Me.opt183More.Text = "A. Intends to live in the UK for 183 days or more."
        Me.opt183More.UseVisualStyleBackColor = True
        '
        'SkipBtn
        '
        Me.SkipBtn.Location = New System.Drawing.Point(380, 436)
        Me.SkipBtn.Name = "SkipBtn"
        Me.SkipBtn.Size = New System.Drawing.Size(75, 23)
        Me.SkipBtn.TabIndex = 8
        Me.SkipBtn.Text = "Skip"
        Me.SkipBtn.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 38)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(604, 19)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Please only enter the fields that require an adjustment and leave the other field" & _
    "s blank."
        '
        'gbPGLD
        '
        Me.gbPGLD.Controls.Add(Me.optPGLDNo)
        Me.gbPGLD.Controls.Add(Me.optPGLDYes)
        Me.gbPGLD.Location = New System.Drawing.Point(16, 199)
        Me.gbPGLD.Name = "gbPGLD"
        Me.gbPGLD.Size = New System.Drawing.Size(340, 44)
        Me.gbPGLD.TabIndex = 8
        Me.gbPGLD.TabStop = False
        Me.gbPGLD.Text = " Postgraduate Loan Deductions Apply? "
        '
        'optPGLDNo
        '
        Me.optPGLDNo.AutoSize = True
        Me.optPGLDNo.Location = New System.Drawing.Point(71, 19)
        Me.optPGLDNo.Name = "optPGLDNo"
        Me.optPGLDNo.Size = New System.Drawing.Size(39, 17)
        Me.optPGLDNo.TabIndex = 1
        Me.optPGLDNo.TabStop = True
        Me.optPGLDNo.Text = "No"
        Me.optPGLDNo.UseVisualStyleBackColor = True
        '
        'optPGLDYes
        '
        Me.optPGLDYes.AutoSize = True
        Me.optPGLDYes.Location = New System.Drawing.Point(16, 19)
        Me.optPGLDYes.Name = "optPGLDYes"
        Me.optPGLDYes.Size = New System.Drawing.Size(43, 17)
        Me.optPGLDYes.TabIndex = 0
        Me.optPGLDYes.TabStop = True
        Me.optPGLDYes.Text = "Yes"
        Me.optPGLDYes.UseVisualStyleBackColor = True
        '
        'WizStarter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(639, 471)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.SkipBtn)
        Me.Controls.Add(Me.gb1)
        Me.Controls.Add(Me.workNo)
        Me.Controls.Add(Me.empName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BackBtn)
        Me.Controls.Add(Me.NextBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.gbNewDets)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WizStarter"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Earlier Year Update: Starter Details"
        Me.gb1.ResumeLayout(False)
        Me.gb1.PerformLayout()
        Me.gbSD.ResumeLayout(False)
        Me.gbSD.PerformLayout()
        Me.gbNewDets.ResumeLayout(False)
        Me.gbNewDets.PerformLayout()
        Me.gbOccPen.ResumeLayout(False)
        Me.gbOccPen.PerformLayout()
        Me.gbEPM6.ResumeLayout(False)
        Me.gbEPM6.PerformLayout()
        Me.gbEEACommCit.ResumeLayout(False)
        Me.gbEEACommCit.PerformLayout()
        Me.gbSLD.ResumeLayout(False)
        Me.gbSLD.PerformLayout()
        Me.gbSec.ResumeLayout(False)
        Me.gbSec.PerformLayout()
        Me.gbPGLD.ResumeLayout(False)
        Me.gbPGLD.PerformLayout()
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
    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents optNewPen As System.Windows.Forms.RadioButton
    Friend WithEvents optSecNew As System.Windows.Forms.RadioButton
    Friend WithEvents optNew As System.Windows.Forms.RadioButton
    Friend WithEvents optEE As System.Windows.Forms.RadioButton
    Friend WithEvents gbSD As System.Windows.Forms.GroupBox
    Friend WithEvents optSDC As System.Windows.Forms.RadioButton
    Friend WithEvents optSDB As System.Windows.Forms.RadioButton
    Friend WithEvents optSDA As System.Windows.Forms.RadioButton
    Friend WithEvents StartDate As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents gbNewDets As System.Windows.Forms.GroupBox
    Friend WithEvents gbEEACommCit As System.Windows.Forms.GroupBox
    Friend WithEvents gbEPM6 As System.Windows.Forms.GroupBox
    Friend WithEvents gbSec As System.Windows.Forms.GroupBox
    Friend WithEvents optEEACommCitN As System.Windows.Forms.RadioButton
    Friend WithEvents optEEACommCitY As System.Windows.Forms.RadioButton
    Friend WithEvents optEPM6N As System.Windows.Forms.RadioButton
    Friend WithEvents optEPM6Y As System.Windows.Forms.RadioButton
    Friend WithEvents optInOut As System.Windows.Forms.RadioButton
    Friend WithEvents opt183Less As System.Windows.Forms.RadioButton
    Friend WithEvents opt183More As System.Windows.Forms.RadioButton
    Friend WithEvents gbOccPen As System.Windows.Forms.GroupBox
    Friend WithEvents OccPen As System.Windows.Forms.TextBox
    Friend WithEvents chkBereaved As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents SkipBtn As System.Windows.Forms.Button
    Friend WithEvents gbSLD As System.Windows.Forms.GroupBox
    Friend WithEvents optSLDNo As System.Windows.Forms.RadioButton
    Friend WithEvents optSLDYes As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents gbPGLD As System.Windows.Forms.GroupBox
    Friend WithEvents optPGLDNo As System.Windows.Forms.RadioButton
    Friend WithEvents optPGLDYes As System.Windows.Forms.RadioButton
End Class
