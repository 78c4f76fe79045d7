<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EPSDecReq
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EPSDecReq))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbServComp = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbP11DFD = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbPTSE = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbPEOOUKWF30DOM = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbEVOBFO = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cbFOTPMTE = New System.Windows.Forms.ComboBox()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.OkBtn = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cbServComp)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.cbP11DFD)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.cbPTSE)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cbPEOOUKWF30DOM)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.cbEVOBFO)
        Me.GroupBox1.Controls.Add(Me.Label18)
        Me.GroupBox1.Controls.Add(Me.cbFOTPMTE)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(361, 245)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Questions and Declarations for Final Submissions "
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 194)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(292, 44)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Are you a Service Company and have operated Intermediaries legislation (Chapter 8" & _
    " of part 2 of ITEPA, sometimes known as IR35)?"
        '
        'cbServComp
        '
        Me.cbServComp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbServComp.FormattingEnabled = True
        Me.cbServComp.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbServComp.Location = New System.Drawing.Point(308, 208)
        Me.cbServComp.Name = "cbServComp"
        Me.cbServComp.Size = New System.Drawing.Size(50, 21)
        Me.cbServComp.TabIndex = 15
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 173)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(292, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Are completed forms P11D and P11D(b) due for the year?"
        '
        'cbP11DFD
        '
        Me.cbP11DFD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbP11DFD.FormattingEnabled = True
        Me.cbP11DFD.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbP11DFD.Location = New System.Drawing.Point(308, 170)
        Me.cbP11DFD.Name = "cbP11DFD"
        Me.cbP11DFD.Size = New System.Drawing.Size(50, 21)
        Me.cbP11DFD.TabIndex = 13
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(4, 125)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(292, 40)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Have you paid any of employee's pay to someone other than the employee, for exampl" & _
    "e to a school, and did not include this pay on a RTI submission?"
        '
        'cbPTSE
        '
        Me.cbPTSE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPTSE.FormattingEnabled = True
        Me.cbPTSE.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbPTSE.Location = New System.Drawing.Point(308, 134)
        Me.cbPTSE.Name = "cbPTSE"
        Me.cbPTSE.Size = New System.Drawing.Size(50, 21)
        Me.cbPTSE.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 89)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(292, 28)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Did anyone employed by a person or company outside the UK work for you in the UK f" & _
    "or 30 days or more in a row?"
        '
        'cbPEOOUKWF30DOM
        '
        Me.cbPEOOUKWF30DOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPEOOUKWF30DOM.FormattingEnabled = True
        Me.cbPEOOUKWF30DOM.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbPEOOUKWF30DOM.Location = New System.Drawing.Point(308, 96)
        Me.cbPEOOUKWF30DOM.Name = "cbPEOOUKWF30DOM"
        Me.cbPEOOUKWF30DOM.Size = New System.Drawing.Size(50, 21)
        Me.cbPEOOUKWF30DOM.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(292, 41)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Did anyone else pay expenses or in any way provide vouchers or benefits to any of " & _
    "your employees while they were employed by you during the year?"
        '
        'cbEVOBFO
        '
        Me.cbEVOBFO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEVOBFO.FormattingEnabled = True
        Me.cbEVOBFO.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbEVOBFO.Location = New System.Drawing.Point(308, 50)
        Me.cbEVOBFO.Name = "cbEVOBFO"
        Me.cbEVOBFO.Size = New System.Drawing.Size(50, 21)
        Me.cbEVOBFO.TabIndex = 7
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(6, 16)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(292, 16)
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "Did you make any free of tax payments to an employee?"
        '
        'cbFOTPMTE
        '
        Me.cbFOTPMTE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFOTPMTE.FormattingEnabled = True
        Me.cbFOTPMTE.Items.AddRange(New Object() {"No", "Yes"})
        Me.cbFOTPMTE.Location = New System.Drawing.Point(308, 11)
        Me.cbFOTPMTE.Name = "cbFOTPMTE"
        Me.cbFOTPMTE.Size = New System.Drawing.Size(50, 21)
        Me.cbFOTPMTE.TabIndex = 5
        '
        'CancelBtn
        '
        Me.CancelBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CancelBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelBtn.Location = New System.Drawing.Point(299, 256)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelBtn.Size = New System.Drawing.Size(65, 25)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = False
        '
        'OkBtn
        '
        Me.OkBtn.BackColor = System.Drawing.SystemColors.Control
        Me.OkBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkBtn.Location = New System.Drawing.Point(219, 256)
        Me.OkBtn.Name = "OkBtn"
        Me.OkBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkBtn.Size = New System.Drawing.Size(73, 25)
        Me.OkBtn.TabIndex = 1
        Me.OkBtn.Text = "Ok"
        Me.OkBtn.UseVisualStyleBackColor = False
        '
        'EPSDecReq
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(374, 289)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OkBtn)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EPSDecReq"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Employer Payment Summary"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbServComp As System.Windows.Forms.ComboBox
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
    Public WithEvents CancelBtn As System.Windows.Forms.Button
    Public WithEvents OkBtn As System.Windows.Forms.Button
End Class
