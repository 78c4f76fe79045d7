<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EXBMenu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EXBMenu))
        Me.EPSPrtReceiptBtn = New System.Windows.Forms.Button()
        Me.EPSSubmitBtn = New System.Windows.Forms.Button()
        Me.EPSExsDocBtn = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'EPSPrtReceiptBtn
        '
        Me.EPSPrtReceiptBtn.Location = New System.Drawing.Point(92, 119)
        Me.EPSPrtReceiptBtn.Name = "EPSPrtReceiptBtn"
        Me.EPSPrtReceiptBtn.Size = New System.Drawing.Size(110, 42)
        Me.EPSPrtReceiptBtn.TabIndex = 4
        Me.EPSPrtReceiptBtn.Text = "View Receipt"
        Me.EPSPrtReceiptBtn.UseVisualStyleBackColor = True
        '
        'EPSSubmitBtn
        '
        Me.EPSSubmitBtn.Location = New System.Drawing.Point(92, 67)
        Me.EPSSubmitBtn.Name = "EPSSubmitBtn"
        Me.EPSSubmitBtn.Size = New System.Drawing.Size(110, 42)
        Me.EPSSubmitBtn.TabIndex = 3
        Me.EPSSubmitBtn.Text = "Submit Data"
        Me.EPSSubmitBtn.UseVisualStyleBackColor = True
        '
        'EPSExsDocBtn
        '
        Me.EPSExsDocBtn.Location = New System.Drawing.Point(92, 19)
        Me.EPSExsDocBtn.Name = "EPSExsDocBtn"
        Me.EPSExsDocBtn.Size = New System.Drawing.Size(110, 42)
        Me.EPSExsDocBtn.TabIndex = 1
        Me.EPSExsDocBtn.Text = "Import File"
        Me.EPSExsDocBtn.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(31, 215)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(294, 15)
        Me.ProgressBar1.TabIndex = 1
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.EPSExsDocBtn)
        Me.GroupBox3.Controls.Add(Me.EPSPrtReceiptBtn)
        Me.GroupBox3.Controls.Add(Me.EPSSubmitBtn)
        Me.GroupBox3.Location = New System.Drawing.Point(31, 24)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(294, 185)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(28, 235)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 2
        '
        'EXBMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(359, 255)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EXBMenu"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Expenses and Benefits"
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EPSPrtReceiptBtn As System.Windows.Forms.Button
    Friend WithEvents EPSSubmitBtn As System.Windows.Forms.Button
    Friend WithEvents EPSExsDocBtn As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As Label
End Class
