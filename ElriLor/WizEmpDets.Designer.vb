<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizEmpDets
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizEmpDets))
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.NextBtn = New System.Windows.Forms.Button()
        Me.BackBtn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Ttl = New System.Windows.Forms.TextBox()
        Me.Fore1 = New System.Windows.Forms.TextBox()
        Me.Fore2 = New System.Windows.Forms.TextBox()
        Me.Init = New System.Windows.Forms.TextBox()
        Me.Surname = New System.Windows.Forms.TextBox()
        Me.DOB = New System.Windows.Forms.TextBox()
        Me.NINO = New System.Windows.Forms.TextBox()
        Me.WorkNo = New System.Windows.Forms.TextBox()
        Me.PassportNo = New System.Windows.Forms.TextBox()
        Me.Add1 = New System.Windows.Forms.TextBox()
        Me.Add2 = New System.Windows.Forms.TextBox()
        Me.Add3 = New System.Windows.Forms.TextBox()
        Me.Add4 = New System.Windows.Forms.TextBox()
        Me.PostCode = New System.Windows.Forms.TextBox()
        Me.Country = New System.Windows.Forms.TextBox()
        Me.optMale = New System.Windows.Forms.RadioButton()
        Me.optFemale = New System.Windows.Forms.RadioButton()
        Me.chkPTNI = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.Location = New System.Drawing.Point(12, 504)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 3
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'NextBtn
        '
        Me.NextBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextBtn.Location = New System.Drawing.Point(447, 504)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.Size = New System.Drawing.Size(75, 23)
        Me.NextBtn.TabIndex = 5
        Me.NextBtn.Text = "Next >"
        Me.NextBtn.UseVisualStyleBackColor = True
        '
        'BackBtn
        '
        Me.BackBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackBtn.Location = New System.Drawing.Point(366, 504)
        Me.BackBtn.Name = "BackBtn"
        Me.BackBtn.Size = New System.Drawing.Size(75, 23)
        Me.BackBtn.TabIndex = 4
        Me.BackBtn.Text = "< Back"
        Me.BackBtn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(513, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Enter the details of the person this Earlier Year Update is for. Fields marked * must be entered."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Title"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Forenames"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 77)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Initials"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 103)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Surname *"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 129)
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Gender *"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 155)
        Me.Label8.Name = "Label8"
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Date of Birth"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 181)
        Me.Label9.Name = "Label9"
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "NI Number"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 207)
        Me.Label10.Name = "Label10"
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Works Number"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 233)
        Me.Label11.Name = "Label11"
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "Passport Number"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 25)
        Me.Label12.Name = "Label12"
        Me.Label12.TabIndex = 9
        Me.Label12.Text = "Address"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 129)
        Me.Label13.Name = "Label13"
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "UK Post Code"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 155)
        Me.Label14.Name = "Label14"
        Me.Label14.TabIndex = 11
        Me.Label14.Text = "Non UK Country"
        '
        'Ttl
        '
        Me.Ttl.Location = New System.Drawing.Point(100, 22)
        Me.Ttl.MaxLength = 35
        Me.Ttl.Name = "Ttl"
        Me.Ttl.Size = New System.Drawing.Size(100, 20)
        Me.Ttl.TabIndex = 12
        '
        'Fore1
        '
        Me.Fore1.Location = New System.Drawing.Point(100, 48)
        Me.Fore1.MaxLength = 35
        Me.Fore1.Name = "Fore1"
        Me.Fore1.Size = New System.Drawing.Size(170, 20)
        Me.Fore1.TabIndex = 13
        '
        'Fore2
        '
        Me.Fore2.Location = New System.Drawing.Point(276, 48)
        Me.Fore2.MaxLength = 35
        Me.Fore2.Name = "Fore2"
        Me.Fore2.Size = New System.Drawing.Size(170, 20)
        Me.Fore2.TabIndex = 14
        '
        'Init
        '
        Me.Init.Location = New System.Drawing.Point(100, 74)
        Me.Init.MaxLength = 5
        Me.Init.Name = "Init"
        Me.Init.Size = New System.Drawing.Size(100, 20)
        Me.Init.TabIndex = 15
        '
        'Surname
        '
        Me.Surname.Location = New System.Drawing.Point(100, 100)
        Me.Surname.MaxLength = 35
        Me.Surname.Name = "Surname"
        Me.Surname.Size = New System.Drawing.Size(346, 20)
        Me.Surname.TabIndex = 16
        '
        'DOB
        '
        Me.DOB.Location = New System.Drawing.Point(100, 152)
        Me.DOB.MaxLength = 10
        Me.DOB.Name = "DOB"
        Me.DOB.Size = New System.Drawing.Size(100, 20)
        Me.DOB.TabIndex = 17
        '
        'NINO
        '
        Me.NINO.Location = New System.Drawing.Point(100, 178)
        Me.NINO.MaxLength = 9
        Me.NINO.Name = "NINO"
        Me.NINO.Size = New System.Drawing.Size(100, 20)
        Me.NINO.TabIndex = 18
        '
        'WorkNo
        '
        Me.WorkNo.Location = New System.Drawing.Point(100, 204)
        Me.WorkNo.MaxLength = 35
        Me.WorkNo.Name = "WorkNo"
        Me.WorkNo.Size = New System.Drawing.Size(170, 20)
        Me.WorkNo.TabIndex = 19
        '
        'PassportNo
        '
        Me.PassportNo.Location = New System.Drawing.Point(100, 230)
        Me.PassportNo.MaxLength = 35
        Me.PassportNo.Name = "PassportNo"
        Me.PassportNo.Size = New System.Drawing.Size(170, 20)
        Me.PassportNo.TabIndex = 20
        '
        'Add1
        '
        Me.Add1.Location = New System.Drawing.Point(100, 22)
        Me.Add1.MaxLength = 35
        Me.Add1.Name = "Add1"
        Me.Add1.Size = New System.Drawing.Size(346, 20)
        Me.Add1.TabIndex = 21
        '
        'Add2
        '
        Me.Add2.Location = New System.Drawing.Point(100, 48)
        Me.Add2.MaxLength = 35
        Me.Add2.Name = "Add2"
        Me.Add2.Size = New System.Drawing.Size(346, 20)
        Me.Add2.TabIndex = 22
        '
        'Add3
        '
        Me.Add3.Location = New System.Drawing.Point(100, 74)
        Me.Add3.MaxLength = 35
        Me.Add3.Name = "Add3"
        Me.Add3.Size = New System.Drawing.Size(346, 20)
        Me.Add3.TabIndex = 23
        '
        'Add4
        '
        Me.Add4.Location = New System.Drawing.Point(100, 100)
        Me.Add4.MaxLength = 35
        Me.Add4.Name = "Add4"
        Me.Add4.Size = New System.Drawing.Size(346, 20)
        Me.Add4.TabIndex = 24
        '
        'PostCode
        '
        Me.PostCode.Location = New System.Drawing.Point(100, 126)
        Me.PostCode.MaxLength = 10
        Me.PostCode.Name = "PostCode"
        Me.PostCode.Size = New System.Drawing.Size(100, 20)
        Me.PostCode.TabIndex = 25
        '
        'Country
        '
        Me.Country.Location = New System.Drawing.Point(100, 152)
        Me.Country.MaxLength = 35
        Me.Country.Name = "Country"
        Me.Country.Size = New System.Drawing.Size(200, 20)
        Me.Country.TabIndex = 26
        '
        'optMale
        '
        Me.optMale.AutoSize = True
        Me.optMale.Location = New System.Drawing.Point(100, 127)
        Me.optMale.Name = "optMale"
        Me.optMale.Size = New System.Drawing.Size(48, 17)
        Me.optMale.TabIndex = 27
        Me.optMale.TabStop = True
        Me.optMale.Text = "Male"
        Me.optMale.UseVisualStyleBackColor = True
        '
        'optFemale
        '
        Me.optFemale.AutoSize = True
        Me.optFemale.Location = New System.Drawing.Point(170, 127)
        Me.optFemale.Name = "optFemale"
        Me.optFemale.Size = New System.Drawing.Size(59, 17)
        Me.optFemale.TabIndex = 28
        Me.optFemale.TabStop = True
        Me.optFemale.Text = "Female"
        Me.optFemale.UseVisualStyleBackColor = True
        '
        'chkPTNI
        '
        Me.chkPTNI.AutoSize = True
        Me.chkPTNI.Location = New System.Drawing.Point(276, 154)
        Me.chkPTNI.Name = "chkPTNI"
        Me.chkPTNI.Size = New System.Drawing.Size(160, 17)
        Me.chkPTNI.TabIndex = 29
        Me.chkPTNI.Text = "Payment to a non-individual"
        Me.chkPTNI.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Ttl)
        Me.GroupBox1.Controls.Add(Me.Fore1)
        Me.GroupBox1.Controls.Add(Me.Fore2)
        Me.GroupBox1.Controls.Add(Me.Init)
        Me.GroupBox1.Controls.Add(Me.Surname)
        Me.GroupBox1.Controls.Add(Me.DOB)
        Me.GroupBox1.Controls.Add(Me.NINO)
        Me.GroupBox1.Controls.Add(Me.WorkNo)
        Me.GroupBox1.Controls.Add(Me.PassportNo)
        Me.GroupBox1.Controls.Add(Me.optMale)
        Me.GroupBox1.Controls.Add(Me.optFemale)
        Me.GroupBox1.Controls.Add(Me.chkPTNI)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 42)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(510, 262)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Personal Details"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Add1)
        Me.GroupBox2.Controls.Add(Me.Add2)
        Me.GroupBox2.Controls.Add(Me.Add3)
        Me.GroupBox2.Controls.Add(Me.Add4)
        Me.GroupBox2.Controls.Add(Me.PostCode)
        Me.GroupBox2.Controls.Add(Me.Country)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 310)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(510, 184)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Address"
        '
        'WizEmpDets
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(534, 539)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BackBtn)
        Me.Controls.Add(Me.NextBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WizEmpDets"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Earlier Year Update: Employee Details"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents NextBtn As System.Windows.Forms.Button
    Friend WithEvents BackBtn As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Ttl As System.Windows.Forms.TextBox
    Friend WithEvents Fore1 As System.Windows.Forms.TextBox
    Friend WithEvents Fore2 As System.Windows.Forms.TextBox
    Friend WithEvents Init As System.Windows.Forms.TextBox
    Friend WithEvents Surname As System.Windows.Forms.TextBox
    Friend WithEvents DOB As System.Windows.Forms.TextBox
    Friend WithEvents NINO As System.Windows.Forms.TextBox
    Friend WithEvents WorkNo As System.Windows.Forms.TextBox
    Friend WithEvents PassportNo As System.Windows.Forms.TextBox
    Friend WithEvents Add1 As System.Windows.Forms.TextBox
    Friend WithEvents Add2 As System.Windows.Forms.TextBox
    Friend WithEvents Add3 As System.Windows.Forms.TextBox
    Friend WithEvents Add4 As System.Windows.Forms.TextBox
    Friend WithEvents PostCode As System.Windows.Forms.TextBox
    Friend WithEvents Country As System.Windows.Forms.TextBox
    Friend WithEvents optMale As System.Windows.Forms.RadioButton
    Friend WithEvents optFemale As System.Windows.Forms.RadioButton
    Friend WithEvents chkPTNI As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox

End Class
