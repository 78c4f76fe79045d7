<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLateReason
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLateReason))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtEmpName = New System.Windows.Forms.TextBox()
        Me.txtWrkNo = New System.Windows.Forms.TextBox()
        Me.txtLvDt = New System.Windows.Forms.TextBox()
        Me.cboLRR = New System.Windows.Forms.ComboBox()
        Me.chkATA = New System.Windows.Forms.CheckBox()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.ContinueBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(343, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Please select the reason that the following record is being reported late."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(317, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "You should not provide a reason where none of the options apply."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Employee Name"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 83)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Works Number"
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(9, 111)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(71, 13)
        Me.lblDate.TabIndex = 6
        Me.lblDate.Text = "Leaving Date"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 139)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(117, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Late Reporting Reason"
        '
        'txtEmpName
        '
        Me.txtEmpName.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtEmpName.Location = New System.Drawing.Point(132, 52)
        Me.txtEmpName.Name = "txtEmpName"
        Me.txtEmpName.ReadOnly = True
        Me.txtEmpName.Size = New System.Drawing.Size(375, 20)
        Me.txtEmpName.TabIndex = 3
        '
        'txtWrkNo
        '
        Me.txtWrkNo.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtWrkNo.Location = New System.Drawing.Point(132, 80)
        Me.txtWrkNo.Name = "txtWrkNo"
        Me.txtWrkNo.ReadOnly = True
        Me.txtWrkNo.Size = New System.Drawing.Size(100, 20)
        Me.txtWrkNo.TabIndex = 5
        '
        'txtLvDt
        '
        Me.txtLvDt.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtLvDt.Location = New System.Drawing.Point(132, 108)
        Me.txtLvDt.Name = "txtLvDt"
        Me.txtLvDt.ReadOnly = True
        Me.txtLvDt.Size = New System.Drawing.Size(100, 20)
        Me.txtLvDt.TabIndex = 7
        '
        'cboLRR
        '
        Me.cboLRR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLRR.FormattingEnabled = True
        Me.cboLRR.Location = New System.Drawing.Point(132, 136)
        Me.cboLRR.Name = "cboLRR"
        Me.cboLRR.Size = New System.Drawing.Size(375, 21)
        Me.cboLRR.TabIndex = 9
        '
        'chkATA
        '
        Me.chkATA.Location = New System.Drawing.Point(334, 163)
        Me.chkATA.Name = "chkATA"
        Me.chkATA.Size = New System.Drawing.Size(173, 35)
        Me.chkATA.TabIndex = 10
        Me.chkATA.Text = "Apply the same reason to all the records in this submission"
        Me.chkATA.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(12, 204)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 11
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'ContinueBtn
        '
        Me.ContinueBtn.Location = New System.Drawing.Point(432, 204)
        Me.ContinueBtn.Name = "ContinueBtn"
        Me.ContinueBtn.Size = New System.Drawing.Size(75, 23)
        Me.ContinueBtn.TabIndex = 12
        Me.ContinueBtn.Text = "Continue"
        Me.ContinueBtn.UseVisualStyleBackColor = True
        '
        'frmLateReason
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(519, 241)
        Me.Controls.Add(Me.ContinueBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.chkATA)
        Me.Controls.Add(Me.cboLRR)
        Me.Controls.Add(Me.txtLvDt)
        Me.Controls.Add(Me.txtWrkNo)
        Me.Controls.Add(Me.txtEmpName)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLateReason"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Late Reporting"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtEmpName As System.Windows.Forms.TextBox
    Friend WithEvents txtWrkNo As System.Windows.Forms.TextBox
    Friend WithEvents txtLvDt As System.Windows.Forms.TextBox
    Friend WithEvents cboLRR As System.Windows.Forms.ComboBox
    Friend WithEvents chkATA As System.Windows.Forms.CheckBox
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents ContinueBtn As System.Windows.Forms.Button

End Class
