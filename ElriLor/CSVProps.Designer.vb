<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSVProps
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CSVProps))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Del = New System.Windows.Forms.TextBox()
        Me.chkOther = New System.Windows.Forms.CheckBox()
        Me.chkSpace = New System.Windows.Forms.CheckBox()
        Me.chkTab = New System.Windows.Forms.CheckBox()
        Me.chkSemicolon = New System.Windows.Forms.CheckBox()
        Me.chkComma = New System.Windows.Forms.CheckBox()
        Me.chkDataIncHdrs = New System.Windows.Forms.CheckBox()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.NextBtn = New System.Windows.Forms.Button()
        Me.chkDataEnc = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(272, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "This screen lets you set the delimiters your data contains"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Del)
        Me.GroupBox1.Controls.Add(Me.chkOther)
        Me.GroupBox1.Controls.Add(Me.chkSpace)
        Me.GroupBox1.Controls.Add(Me.chkTab)
        Me.GroupBox1.Controls.Add(Me.chkSemicolon)
        Me.GroupBox1.Controls.Add(Me.chkComma)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 35)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(269, 72)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Delimiters"
        '
        'Del
        '
        Me.Del.Location = New System.Drawing.Point(139, 42)
        Me.Del.MaxLength = 1
        Me.Del.Name = "Del"
        Me.Del.ReadOnly = True
        Me.Del.Size = New System.Drawing.Size(22, 20)
        Me.Del.TabIndex = 5
        '
        'chkOther
        '
        Me.chkOther.AutoSize = True
        Me.chkOther.Location = New System.Drawing.Point(86, 42)
        Me.chkOther.Name = "chkOther"
        Me.chkOther.Size = New System.Drawing.Size(58, 17)
        Me.chkOther.TabIndex = 4
        Me.chkOther.Text = "Other: "
        Me.chkOther.UseVisualStyleBackColor = True
        '
        'chkSpace
        '
        Me.chkSpace.AutoSize = True
        Me.chkSpace.Location = New System.Drawing.Point(6, 42)
        Me.chkSpace.Name = "chkSpace"
        Me.chkSpace.Size = New System.Drawing.Size(57, 17)
        Me.chkSpace.TabIndex = 3
        Me.chkSpace.Text = "Space"
        Me.chkSpace.UseVisualStyleBackColor = True
        '
        'chkTab
        '
        Me.chkTab.AutoSize = True
        Me.chkTab.Location = New System.Drawing.Point(166, 19)
        Me.chkTab.Name = "chkTab"
        Me.chkTab.Size = New System.Drawing.Size(45, 17)
        Me.chkTab.TabIndex = 2
        Me.chkTab.Text = "Tab"
        Me.chkTab.UseVisualStyleBackColor = True
        '
        'chkSemicolon
        '
        Me.chkSemicolon.AutoSize = True
        Me.chkSemicolon.Location = New System.Drawing.Point(86, 19)
        Me.chkSemicolon.Name = "chkSemicolon"
        Me.chkSemicolon.Size = New System.Drawing.Size(75, 17)
        Me.chkSemicolon.TabIndex = 1
        Me.chkSemicolon.Text = "Semicolon"
        Me.chkSemicolon.UseVisualStyleBackColor = True
        '
        'chkComma
        '
        Me.chkComma.AutoSize = True
        Me.chkComma.Checked = True
        Me.chkComma.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkComma.Location = New System.Drawing.Point(6, 19)
        Me.chkComma.Name = "chkComma"
        Me.chkComma.Size = New System.Drawing.Size(61, 17)
        Me.chkComma.TabIndex = 0
        Me.chkComma.Text = "Comma"
        Me.chkComma.UseVisualStyleBackColor = True
        '
        'chkDataIncHdrs
        '
        Me.chkDataIncHdrs.AutoSize = True
        Me.chkDataIncHdrs.Checked = True
        Me.chkDataIncHdrs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDataIncHdrs.Location = New System.Drawing.Point(15, 113)
        Me.chkDataIncHdrs.Name = "chkDataIncHdrs"
        Me.chkDataIncHdrs.Size = New System.Drawing.Size(169, 17)
        Me.chkDataIncHdrs.TabIndex = 2
        Me.chkDataIncHdrs.Text = "Data includes column headers"
        Me.chkDataIncHdrs.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(209, 161)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 5
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'NextBtn
        '
        Me.NextBtn.Location = New System.Drawing.Point(128, 161)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.Size = New System.Drawing.Size(75, 23)
        Me.NextBtn.TabIndex = 4
        Me.NextBtn.Text = "Ok"
        Me.NextBtn.UseVisualStyleBackColor = True
        '
        'chkDataEnc
        '
        Me.chkDataEnc.AutoSize = True
        Me.chkDataEnc.Checked = True
        Me.chkDataEnc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDataEnc.Location = New System.Drawing.Point(12, 166)
        Me.chkDataEnc.Name = "chkDataEnc"
        Me.chkDataEnc.Size = New System.Drawing.Size(186, 17)
        Me.chkDataEnc.TabIndex = 3
        Me.chkDataEnc.Text = "Data is enclosed in double quotes"
        Me.chkDataEnc.UseVisualStyleBackColor = True
        Me.chkDataEnc.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 133)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(272, 30)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Double quotes will be removed from the start and end of the text fields."
        '
        'CSVProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 195)
        Me.Controls.Add(Me.NextBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.chkDataIncHdrs)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkDataEnc)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CSVProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Import CSV File"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Del As System.Windows.Forms.TextBox
    Friend WithEvents chkOther As System.Windows.Forms.CheckBox
    Friend WithEvents chkSpace As System.Windows.Forms.CheckBox
    Friend WithEvents chkTab As System.Windows.Forms.CheckBox
    Friend WithEvents chkSemicolon As System.Windows.Forms.CheckBox
    Friend WithEvents chkComma As System.Windows.Forms.CheckBox
    Friend WithEvents chkDataIncHdrs As System.Windows.Forms.CheckBox
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents NextBtn As System.Windows.Forms.Button
    Friend WithEvents chkDataEnc As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
