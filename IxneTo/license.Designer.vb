<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class license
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
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblSerNo = New System.Windows.Forms.Label()
        Me.serNo = New System.Windows.Forms.TextBox()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.licKey = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(360, 30)
        Me.lblInfo.Text = "Enter the serial number and licence key you were given for this product."
        '
        'lblSerNo
        '
        Me.lblSerNo.Location = New System.Drawing.Point(12, 48)
        Me.lblSerNo.Name = "lblSerNo"
        Me.lblSerNo.Size = New System.Drawing.Size(90, 20)
        Me.lblSerNo.Text = "Serial Number"
        '
        'serNo
        '
        Me.serNo.Location = New System.Drawing.Point(108, 45)
        Me.serNo.Name = "serNo"
        Me.serNo.Size = New System.Drawing.Size(264, 20)
        Me.serNo.TabIndex = 0
        '
        'lblKey
        '
        Me.lblKey.Location = New System.Drawing.Point(12, 78)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(90, 20)
        Me.lblKey.Text = "Licence Key"
        '
        'licKey
        '
        Me.licKey.Location = New System.Drawing.Point(108, 75)
        Me.licKey.Name = "licKey"
        Me.licKey.Size = New System.Drawing.Size(264, 20)
        Me.licKey.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(216, 110)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(297, 110)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'license
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 145)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblSerNo)
        Me.Controls.Add(Me.serNo)
        Me.Controls.Add(Me.lblKey)
        Me.Controls.Add(Me.licKey)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "license"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Licence"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblSerNo As System.Windows.Forms.Label
    Friend WithEvents serNo As System.Windows.Forms.TextBox
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents licKey As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
