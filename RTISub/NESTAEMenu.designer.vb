<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NESTAEMenu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NESTAEMenu))
        Me.UpdContExsDocBtn = New System.Windows.Forms.Button()
        Me.UpdContNewDocBtn = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.UpdContViewExcBtn = New System.Windows.Forms.Button()
        Me.UpdContViewSubBtn = New System.Windows.Forms.Button()
        Me.UpdContResponseBtn = New System.Windows.Forms.Button()
        Me.UpdContValidateBtn = New System.Windows.Forms.Button()
        Me.UpdContSubmitBtn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.EnrEmpViewExcBtn = New System.Windows.Forms.Button()
        Me.EnrEmpViewSubBtn = New System.Windows.Forms.Button()
        Me.EnrEmpResponseBtn = New System.Windows.Forms.Button()
        Me.EnrEmpValidateBtn = New System.Windows.Forms.Button()
        Me.EnrEmpSubmitBtn = New System.Windows.Forms.Button()
        Me.EnrEmpNewDocBtn = New System.Windows.Forms.Button()
        Me.EnrEmpExsDocBtn = New System.Windows.Forms.Button()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UpdContExsDocBtn
        '
        Me.UpdContExsDocBtn.Location = New System.Drawing.Point(68, 77)
        Me.UpdContExsDocBtn.Name = "UpdContExsDocBtn"
        Me.UpdContExsDocBtn.Size = New System.Drawing.Size(110, 42)
        Me.UpdContExsDocBtn.TabIndex = 1
        Me.UpdContExsDocBtn.Text = "Import File"
        Me.UpdContExsDocBtn.UseVisualStyleBackColor = True
        '
        'UpdContNewDocBtn
        '
        Me.UpdContNewDocBtn.Location = New System.Drawing.Point(68, 27)
        Me.UpdContNewDocBtn.Name = "UpdContNewDocBtn"
        Me.UpdContNewDocBtn.Size = New System.Drawing.Size(110, 42)
        Me.UpdContNewDocBtn.TabIndex = 0
        Me.UpdContNewDocBtn.Text = "Open Template"
        Me.UpdContNewDocBtn.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.UpdContViewExcBtn)
        Me.GroupBox3.Controls.Add(Me.UpdContViewSubBtn)
        Me.GroupBox3.Controls.Add(Me.UpdContResponseBtn)
        Me.GroupBox3.Controls.Add(Me.UpdContValidateBtn)
        Me.GroupBox3.Controls.Add(Me.UpdContSubmitBtn)
        Me.GroupBox3.Controls.Add(Me.UpdContNewDocBtn)
        Me.GroupBox3.Controls.Add(Me.UpdContExsDocBtn)
        Me.GroupBox3.Location = New System.Drawing.Point(294, 21)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(246, 397)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Update Contributions "
        '
        'UpdContViewExcBtn
        '
        Me.UpdContViewExcBtn.Location = New System.Drawing.Point(68, 225)
        Me.UpdContViewExcBtn.Name = "UpdContViewExcBtn"
        Me.UpdContViewExcBtn.Size = New System.Drawing.Size(110, 42)
        Me.UpdContViewExcBtn.TabIndex = 4
        Me.UpdContViewExcBtn.Text = "View Exceptions"
        Me.UpdContViewExcBtn.UseVisualStyleBackColor = True
        '
        'UpdContViewSubBtn
        '
        Me.UpdContViewSubBtn.Location = New System.Drawing.Point(68, 277)
        Me.UpdContViewSubBtn.Name = "UpdContViewSubBtn"
        Me.UpdContViewSubBtn.Size = New System.Drawing.Size(110, 42)
        Me.UpdContViewSubBtn.TabIndex = 5
        Me.UpdContViewSubBtn.Text = "View Submissions"
        Me.UpdContViewSubBtn.UseVisualStyleBackColor = True
        '
        'UpdContResponseBtn
        '
        Me.UpdContResponseBtn.Location = New System.Drawing.Point(68, 327)
        Me.UpdContResponseBtn.Name = "UpdContResponseBtn"
        Me.UpdContResponseBtn.Size = New System.Drawing.Size(110, 42)
        Me.UpdContResponseBtn.TabIndex = 6
        Me.UpdContResponseBtn.Text = "View Responses"
        Me.UpdContResponseBtn.UseVisualStyleBackColor = True
        '
        'UpdContValidateBtn
        '
        Me.UpdContValidateBtn.Location = New System.Drawing.Point(68, 127)
        Me.UpdContValidateBtn.Name = "UpdContValidateBtn"
        Me.UpdContValidateBtn.Size = New System.Drawing.Size(110, 42)
        Me.UpdContValidateBtn.TabIndex = 2
        Me.UpdContValidateBtn.Text = "Validate Data"
        Me.UpdContValidateBtn.UseVisualStyleBackColor = True
        '
        'UpdContSubmitBtn
        '
        Me.UpdContSubmitBtn.Location = New System.Drawing.Point(68, 177)
        Me.UpdContSubmitBtn.Name = "UpdContSubmitBtn"
        Me.UpdContSubmitBtn.Size = New System.Drawing.Size(110, 42)
        Me.UpdContSubmitBtn.TabIndex = 3
        Me.UpdContSubmitBtn.Text = "Submit Data"
        Me.UpdContSubmitBtn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(28, 433)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 2
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(31, 454)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(509, 15)
        Me.ProgressBar1.TabIndex = 3
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.EnrEmpViewExcBtn)
        Me.GroupBox1.Controls.Add(Me.EnrEmpViewSubBtn)
        Me.GroupBox1.Controls.Add(Me.EnrEmpResponseBtn)
        Me.GroupBox1.Controls.Add(Me.EnrEmpValidateBtn)
        Me.GroupBox1.Controls.Add(Me.EnrEmpSubmitBtn)
        Me.GroupBox1.Controls.Add(Me.EnrEmpNewDocBtn)
        Me.GroupBox1.Controls.Add(Me.EnrEmpExsDocBtn)
        Me.GroupBox1.Location = New System.Drawing.Point(31, 21)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(246, 397)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Enrol Workers "
        '
        'EnrEmpViewExcBtn
        '
        Me.EnrEmpViewExcBtn.Location = New System.Drawing.Point(68, 225)
        Me.EnrEmpViewExcBtn.Name = "EnrEmpViewExcBtn"
        Me.EnrEmpViewExcBtn.Size = New System.Drawing.Size(110, 42)
        Me.EnrEmpViewExcBtn.TabIndex = 4
        Me.EnrEmpViewExcBtn.Text = "View Exceptions"
        Me.EnrEmpViewExcBtn.UseVisualStyleBackColor = True
        '
        'EnrEmpViewSubBtn
        '
        Me.EnrEmpViewSubBtn.Location = New System.Drawing.Point(68, 277)
        Me.EnrEmpViewSubBtn.Name = "EnrEmpViewSubBtn"
        Me.EnrEmpViewSubBtn.Size = New System.Drawing.Size(110, 42)
        Me.EnrEmpViewSubBtn.TabIndex = 5
        Me.EnrEmpViewSubBtn.Text = "View Submissions"
        Me.EnrEmpViewSubBtn.UseVisualStyleBackColor = True
        '
        'EnrEmpResponseBtn
        '
        Me.EnrEmpResponseBtn.Location = New System.Drawing.Point(68, 327)
        Me.EnrEmpResponseBtn.Name = "EnrEmpResponseBtn"
        Me.EnrEmpResponseBtn.Size = New System.Drawing.Size(110, 42)
        Me.EnrEmpResponseBtn.TabIndex = 6
        Me.EnrEmpResponseBtn.Text = "View Responses"
        Me.EnrEmpResponseBtn.UseVisualStyleBackColor = True
        '
        'EnrEmpValidateBtn
        '
        Me.EnrEmpValidateBtn.Location = New System.Drawing.Point(68, 127)
        Me.EnrEmpValidateBtn.Name = "EnrEmpValidateBtn"
        Me.EnrEmpValidateBtn.Size = New System.Drawing.Size(110, 42)
        Me.EnrEmpValidateBtn.TabIndex = 2
        Me.EnrEmpValidateBtn.Text = "Validate Data"
        Me.EnrEmpValidateBtn.UseVisualStyleBackColor = True
        '
        'EnrEmpSubmitBtn
        '
        Me.EnrEmpSubmitBtn.Location = New System.Drawing.Point(68, 177)
        Me.EnrEmpSubmitBtn.Name = "EnrEmpSubmitBtn"
        Me.EnrEmpSubmitBtn.Size = New System.Drawing.Size(110, 42)
        Me.EnrEmpSubmitBtn.TabIndex = 3
        Me.EnrEmpSubmitBtn.Text = "Submit Data"
        Me.EnrEmpSubmitBtn.UseVisualStyleBackColor = True
        '
        'EnrEmpNewDocBtn
        '
        Me.EnrEmpNewDocBtn.Location = New System.Drawing.Point(68, 27)
        Me.EnrEmpNewDocBtn.Name = "EnrEmpNewDocBtn"
        Me.EnrEmpNewDocBtn.Size = New System.Drawing.Size(110, 42)
        Me.EnrEmpNewDocBtn.TabIndex = 0
        Me.EnrEmpNewDocBtn.Text = "Open Template"
        Me.EnrEmpNewDocBtn.UseVisualStyleBackColor = True
        '
        'EnrEmpExsDocBtn
        '
        Me.EnrEmpExsDocBtn.Location = New System.Drawing.Point(68, 77)
        Me.EnrEmpExsDocBtn.Name = "EnrEmpExsDocBtn"
        Me.EnrEmpExsDocBtn.Size = New System.Drawing.Size(110, 42)
        Me.EnrEmpExsDocBtn.TabIndex = 1
        Me.EnrEmpExsDocBtn.Text = "Import File"
        Me.EnrEmpExsDocBtn.UseVisualStyleBackColor = True
        '
        'NESTAEMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 481)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NESTAEMenu"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Auto Enrolment NEST"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents UpdContExsDocBtn As Button
    Friend WithEvents UpdContNewDocBtn As Button
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents UpdContValidateBtn As Button
    Friend WithEvents UpdContSubmitBtn As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents UpdContResponseBtn As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents EnrEmpResponseBtn As Button
    Friend WithEvents EnrEmpValidateBtn As Button
    Friend WithEvents EnrEmpSubmitBtn As Button
    Friend WithEvents EnrEmpNewDocBtn As Button
    Friend WithEvents EnrEmpExsDocBtn As Button
    Friend WithEvents EnrEmpViewExcBtn As Button
    Friend WithEvents EnrEmpViewSubBtn As Button
    Friend WithEvents UpdContViewExcBtn As Button
    Friend WithEvents UpdContViewSubBtn As Button
End Class
