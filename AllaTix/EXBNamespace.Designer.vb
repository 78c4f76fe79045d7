<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EXBNamespace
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EXBNamespace))
        Me.CloseBtn = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.EXBNameSpace = New System.Windows.Forms.TextBox()
        Me.gbExcel = New System.Windows.Forms.GroupBox()
        Me.gbExcel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CloseBtn
        '
        Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseBtn.Location = New System.Drawing.Point(521, 78)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseBtn.Size = New System.Drawing.Size(81, 25)
        Me.CloseBtn.TabIndex = 4
        Me.CloseBtn.Text = "Close"
        Me.CloseBtn.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(115, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "Expenses and Benefits"
        '
        'EXBNameSpace
        '
        Me.EXBNameSpace.Location = New System.Drawing.Point(127, 22)
        Me.EXBNameSpace.MaxLength = 50
        Me.EXBNameSpace.Name = "DateFormat"
        Me.EXBNameSpace.Size = New System.Drawing.Size(446, 20)
        Me.EXBNameSpace.TabIndex = 4
        '
        'gbExcel
        '
        Me.gbExcel.Controls.Add(Me.Label7)
        Me.gbExcel.Controls.Add(Me.EXBNameSpace)
        Me.gbExcel.Location = New System.Drawing.Point(12, 12)
        Me.gbExcel.Name = "gbExcel"
        Me.gbExcel.Size = New System.Drawing.Size(590, 60)
        Me.gbExcel.TabIndex = 1
        Me.gbExcel.TabStop = False
        Me.gbExcel.Text = "Namespaces"
        '
        'EXBNamespace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(614, 119)
        Me.Controls.Add(Me.gbExcel)
        Me.Controls.Add(Me.CloseBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EXBNamespace"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Update Namespace"
        Me.gbExcel.ResumeLayout(False)
        Me.gbExcel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents CloseBtn As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents EXBNameSpace As System.Windows.Forms.TextBox
    Friend WithEvents gbExcel As System.Windows.Forms.GroupBox
End Class
