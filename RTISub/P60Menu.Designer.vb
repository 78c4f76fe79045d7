<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class P60Menu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(P60Menu))
        Me.CloseBtn = New System.Windows.Forms.Button()
        Me.PrintP60Btn = New System.Windows.Forms.Button()
        Me.P60ExsDocBtn = New System.Windows.Forms.Button()
        Me.P60NewDocBtn = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboTY = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CloseBtn
        '
        Me.CloseBtn.Location = New System.Drawing.Point(92, 183)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.Size = New System.Drawing.Size(110, 42)
        Me.CloseBtn.TabIndex = 3
        Me.CloseBtn.Text = "Close"
        Me.CloseBtn.UseVisualStyleBackColor = True
        '
        'PrintP60Btn
        '
        Me.PrintP60Btn.Location = New System.Drawing.Point(92, 131)
        Me.PrintP60Btn.Name = "PrintP60Btn"
        Me.PrintP60Btn.Size = New System.Drawing.Size(110, 42)
        Me.PrintP60Btn.TabIndex = 2
        Me.PrintP60Btn.Text = "Print P60 Forms"
        Me.PrintP60Btn.UseVisualStyleBackColor = True
        '
        'P60ExsDocBtn
        '
        Me.P60ExsDocBtn.Location = New System.Drawing.Point(92, 79)
        Me.P60ExsDocBtn.Name = "P60ExsDocBtn"
        Me.P60ExsDocBtn.Size = New System.Drawing.Size(110, 42)
        Me.P60ExsDocBtn.TabIndex = 1
        Me.P60ExsDocBtn.Text = "Import File"
        Me.P60ExsDocBtn.UseVisualStyleBackColor = True
        '
        'P60NewDocBtn
        '
        Me.P60NewDocBtn.Location = New System.Drawing.Point(92, 27)
        Me.P60NewDocBtn.Name = "P60NewDocBtn"
        Me.P60NewDocBtn.Size = New System.Drawing.Size(110, 42)
        Me.P60NewDocBtn.TabIndex = 0
        Me.P60NewDocBtn.Text = "Open Template"
        Me.P60NewDocBtn.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.P60NewDocBtn)
        Me.GroupBox3.Controls.Add(Me.P60ExsDocBtn)
        Me.GroupBox3.Controls.Add(Me.PrintP60Btn)
        Me.GroupBox3.Controls.Add(Me.CloseBtn)
        Me.GroupBox3.Location = New System.Drawing.Point(29, 78)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(294, 252)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboTY)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(29, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(294, 49)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Related Tax Year "
        '
        'cboTY
        '
        Me.cboTY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTY.FormattingEnabled = True
        Me.cboTY.Location = New System.Drawing.Point(194, 16)
        Me.cboTY.Name = "cboTY"
        Me.cboTY.Size = New System.Drawing.Size(94, 21)
        Me.cboTY.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(3, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(185, 30)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Please select the tax year that the P60 is in respect of"
        '
        'P60Menu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(359, 362)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "P60Menu"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Print P60 Forms"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CloseBtn As System.Windows.Forms.Button
    Friend WithEvents PrintP60Btn As System.Windows.Forms.Button
    Friend WithEvents P60ExsDocBtn As System.Windows.Forms.Button
    Friend WithEvents P60NewDocBtn As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cboTY As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
