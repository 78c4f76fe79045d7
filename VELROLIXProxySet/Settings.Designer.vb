<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NoProxyRb = New System.Windows.Forms.RadioButton()
        Me.DefProxyRb = New System.Windows.Forms.RadioButton()
        Me.PCProxyLbl = New System.Windows.Forms.Label()
        Me.UseSetRb = New System.Windows.Forms.RadioButton()
        Me.ServerLbl = New System.Windows.Forms.Label()
        Me.ServerTxt = New System.Windows.Forms.TextBox()
        Me.PortLbl = New System.Windows.Forms.Label()
        Me.PortTxt = New System.Windows.Forms.TextBox()
        Me.TestBtn = New System.Windows.Forms.Button()
        Me.SaveBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'NoProxyRb
        '
        Me.NoProxyRb.Location = New System.Drawing.Point(12, 12)
        Me.NoProxyRb.Name = "NoProxyRb"
        Me.NoProxyRb.Size = New System.Drawing.Size(330, 20)
        Me.NoProxyRb.TabIndex = 0
        Me.NoProxyRb.Text = "No proxy (direct connection)"
        '
        'DefProxyRb
        '
        Me.DefProxyRb.Location = New System.Drawing.Point(12, 38)
        Me.DefProxyRb.Name = "DefProxyRb"
        Me.DefProxyRb.Size = New System.Drawing.Size(175, 20)
        Me.DefProxyRb.TabIndex = 1
        Me.DefProxyRb.Text = "Use this computer's proxy:"
        '
        'PCProxyLbl
        '
        Me.PCProxyLbl.Location = New System.Drawing.Point(190, 41)
        Me.PCProxyLbl.Name = "PCProxyLbl"
        Me.PCProxyLbl.Size = New System.Drawing.Size(160, 17)
        Me.PCProxyLbl.TabIndex = 2
        '
        'UseSetRb
        '
        Me.UseSetRb.Location = New System.Drawing.Point(12, 64)
        Me.UseSetRb.Name = "UseSetRb"
        Me.UseSetRb.Size = New System.Drawing.Size(330, 20)
        Me.UseSetRb.TabIndex = 3
        Me.UseSetRb.Text = "Use this proxy server:"
        '
        'ServerLbl
        '
        Me.ServerLbl.Location = New System.Drawing.Point(30, 93)
        Me.ServerLbl.Name = "ServerLbl"
        Me.ServerLbl.Size = New System.Drawing.Size(45, 17)
        Me.ServerLbl.TabIndex = 4
        Me.ServerLbl.Text = "Server"
        '
        'ServerTxt
        '
        Me.ServerTxt.Location = New System.Drawing.Point(78, 90)
        Me.ServerTxt.Name = "ServerTxt"
        Me.ServerTxt.Size = New System.Drawing.Size(170, 20)
        Me.ServerTxt.TabIndex = 5
        '
        'PortLbl
        '
        Me.PortLbl.Location = New System.Drawing.Point(256, 93)
        Me.PortLbl.Name = "PortLbl"
        Me.PortLbl.Size = New System.Drawing.Size(32, 17)
        Me.PortLbl.TabIndex = 6
        Me.PortLbl.Text = "Port"
        '
        'PortTxt
        '
        Me.PortTxt.Location = New System.Drawing.Point(290, 90)
        Me.PortTxt.Name = "PortTxt"
        Me.PortTxt.Size = New System.Drawing.Size(58, 20)
        Me.PortTxt.TabIndex = 7
        '
        'TestBtn
        '
        Me.TestBtn.Location = New System.Drawing.Point(12, 128)
        Me.TestBtn.Name = "TestBtn"
        Me.TestBtn.Size = New System.Drawing.Size(110, 25)
        Me.TestBtn.TabIndex = 8
        Me.TestBtn.Text = "Test Connection"
        Me.TestBtn.UseVisualStyleBackColor = True
        '
        'SaveBtn
        '
        Me.SaveBtn.Location = New System.Drawing.Point(192, 128)
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.Size = New System.Drawing.Size(75, 25)
        Me.SaveBtn.TabIndex = 9
        Me.SaveBtn.Text = "Save"
        Me.SaveBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(273, 128)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 25)
        Me.CancelBtn.TabIndex = 10
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'Settings
        '
        Me.AcceptButton = Me.SaveBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(360, 165)
        Me.Controls.Add(Me.NoProxyRb)
        Me.Controls.Add(Me.DefProxyRb)
        Me.Controls.Add(Me.PCProxyLbl)
        Me.Controls.Add(Me.UseSetRb)
        Me.Controls.Add(Me.ServerLbl)
        Me.Controls.Add(Me.ServerTxt)
        Me.Controls.Add(Me.PortLbl)
        Me.Controls.Add(Me.PortTxt)
        Me.Controls.Add(Me.TestBtn)
        Me.Controls.Add(Me.SaveBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Settings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Proxy Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents NoProxyRb As RadioButton
    Friend WithEvents DefProxyRb As RadioButton
    Friend WithEvents PCProxyLbl As Label
    Friend WithEvents UseSetRb As RadioButton
    Friend WithEvents ServerLbl As Label
    Friend WithEvents ServerTxt As TextBox
    Friend WithEvents PortLbl As Label
    Friend WithEvents PortTxt As TextBox
    Friend WithEvents TestBtn As Button
    Friend WithEvents SaveBtn As Button
    Friend WithEvents CancelBtn As Button
End Class
