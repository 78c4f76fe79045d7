<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class P45Menu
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(P45Menu))
    Me.CloseBtn = New System.Windows.Forms.Button()
    Me.PrintP45Btn = New System.Windows.Forms.Button()
    Me.P45ExsDocBtn = New System.Windows.Forms.Button()
    Me.P45NewDocBtn = New System.Windows.Forms.Button()
    Me.GroupBox3 = New System.Windows.Forms.GroupBox()
    Me.GroupBox3.SuspendLayout()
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
    'PrintP45Btn
    '
    Me.PrintP45Btn.Location = New System.Drawing.Point(92, 131)
    Me.PrintP45Btn.Name = "PrintP45Btn"
    Me.PrintP45Btn.Size = New System.Drawing.Size(110, 42)
    Me.PrintP45Btn.TabIndex = 2
    Me.PrintP45Btn.Text = "Print P45 Forms"
    Me.PrintP45Btn.UseVisualStyleBackColor = True
    '
    'P45ExsDocBtn
    '
    Me.P45ExsDocBtn.Location = New System.Drawing.Point(92, 79)
    Me.P45ExsDocBtn.Name = "P45ExsDocBtn"
    Me.P45ExsDocBtn.Size = New System.Drawing.Size(110, 42)
    Me.P45ExsDocBtn.TabIndex = 1
    Me.P45ExsDocBtn.Text = "Import File"
    Me.P45ExsDocBtn.UseVisualStyleBackColor = True
    '
    'P45NewDocBtn
    '
    Me.P45NewDocBtn.Location = New System.Drawing.Point(92, 27)
    Me.P45NewDocBtn.Name = "P45NewDocBtn"
    Me.P45NewDocBtn.Size = New System.Drawing.Size(110, 42)
    Me.P45NewDocBtn.TabIndex = 0
    Me.P45NewDocBtn.Text = "Open Template"
    Me.P45NewDocBtn.UseVisualStyleBackColor = True
    '
    'GroupBox3
    '
    Me.GroupBox3.Controls.Add(Me.P45NewDocBtn)
    Me.GroupBox3.Controls.Add(Me.P45ExsDocBtn)
    Me.GroupBox3.Controls.Add(Me.PrintP45Btn)
    Me.GroupBox3.Controls.Add(Me.CloseBtn)
    Me.GroupBox3.Location = New System.Drawing.Point(31, 24)
    Me.GroupBox3.Name = "GroupBox3"
    Me.GroupBox3.Size = New System.Drawing.Size(294, 252)
    Me.GroupBox3.TabIndex = 0
    Me.GroupBox3.TabStop = False
    '
    'P45Menu
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(359, 302)
    Me.Controls.Add(Me.GroupBox3)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "P45Menu"
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "   Print P45 Forms"
    Me.GroupBox3.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents CloseBtn As System.Windows.Forms.Button
  Friend WithEvents PrintP45Btn As System.Windows.Forms.Button
  Friend WithEvents P45ExsDocBtn As System.Windows.Forms.Button
  Friend WithEvents P45NewDocBtn As System.Windows.Forms.Button
  Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
End Class
