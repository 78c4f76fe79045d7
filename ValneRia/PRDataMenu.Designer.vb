<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PRDataMenu
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FileLbl = New System.Windows.Forms.Label()
        Me.FileBox = New System.Windows.Forms.TextBox()
        Me.OpenBtn = New System.Windows.Forms.Button()
        Me.ValidateBtn = New System.Windows.Forms.Button()
        Me.ImportBtn = New System.Windows.Forms.Button()
        Me.CloseBtn = New System.Windows.Forms.Button()
        Me.PB = New System.Windows.Forms.ProgressBar()
        Me.Lbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'FileLbl
        '
        Me.FileLbl.AutoSize = True
        Me.FileLbl.Location = New System.Drawing.Point(12, 15)
        Me.FileLbl.Name = "FileLbl"
        Me.FileLbl.Text = "File:"
        '
        'FileBox
        '
        Me.FileBox.Location = New System.Drawing.Point(50, 12)
        Me.FileBox.Name = "FileBox"
        Me.FileBox.ReadOnly = True
        Me.FileBox.Size = New System.Drawing.Size(330, 20)
        Me.FileBox.TabIndex = 0
        '
        'OpenBtn
        '
        Me.OpenBtn.Location = New System.Drawing.Point(12, 44)
        Me.OpenBtn.Name = "OpenBtn"
        Me.OpenBtn.Size = New System.Drawing.Size(87, 25)
        Me.OpenBtn.TabIndex = 1
        Me.OpenBtn.Text = "Import File..."
        '
        'ValidateBtn
        '
        Me.ValidateBtn.Location = New System.Drawing.Point(105, 44)
        Me.ValidateBtn.Name = "ValidateBtn"
        Me.ValidateBtn.Size = New System.Drawing.Size(87, 25)
        Me.ValidateBtn.TabIndex = 2
        Me.ValidateBtn.Text = "Validate"
        '
        'ImportBtn
        '
        Me.ImportBtn.Location = New System.Drawing.Point(198, 44)
        Me.ImportBtn.Name = "ImportBtn"
        Me.ImportBtn.Size = New System.Drawing.Size(87, 25)
        Me.ImportBtn.TabIndex = 3
        Me.ImportBtn.Text = "Import"
        '
        'CloseBtn
        '
        Me.CloseBtn.Location = New System.Drawing.Point(293, 44)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.Size = New System.Drawing.Size(87, 25)
        Me.CloseBtn.TabIndex = 4
        Me.CloseBtn.Text = "Close"
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(12, 80)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(368, 16)
        '
        'Lbl
        '
        Me.Lbl.Location = New System.Drawing.Point(12, 100)
        Me.Lbl.Name = "Lbl"
        Me.Lbl.Size = New System.Drawing.Size(368, 16)
        '
        'PRDataMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 124)
        Me.Controls.Add(Me.FileLbl)
        Me.Controls.Add(Me.FileBox)
        Me.Controls.Add(Me.OpenBtn)
        Me.Controls.Add(Me.ValidateBtn)
        Me.Controls.Add(Me.ImportBtn)
        Me.Controls.Add(Me.CloseBtn)
        Me.Controls.Add(Me.PB)
        Me.Controls.Add(Me.Lbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PRDataMenu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "   Import NEST Employers"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents FileLbl As System.Windows.Forms.Label
    Friend WithEvents FileBox As System.Windows.Forms.TextBox
    Friend WithEvents OpenBtn As System.Windows.Forms.Button
    Friend WithEvents ValidateBtn As System.Windows.Forms.Button
    Friend WithEvents ImportBtn As System.Windows.Forms.Button
    Friend WithEvents CloseBtn As System.Windows.Forms.Button
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
    Friend WithEvents Lbl As System.Windows.Forms.Label
End Class
