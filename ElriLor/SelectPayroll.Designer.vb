<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectPayroll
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectPayroll))
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkIncCeased = New System.Windows.Forms.CheckBox
        Me.findPName = New System.Windows.Forms.TextBox
        Me.findPRef = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.OkBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.lvPayrolls = New System.Windows.Forms.ListView
        Me._lvPayrolls_ColumnHeader_1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me._lvPayrolls_ColumnHeader_2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(6, 89)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(97, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Select a Payroll"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkIncCeased)
        Me.GroupBox1.Controls.Add(Me.findPName)
        Me.GroupBox1.Controls.Add(Me.findPRef)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(506, 60)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Find Payroll "
        '
        'chkIncCeased
        '
        Me.chkIncCeased.AutoSize = True
        Me.chkIncCeased.Location = New System.Drawing.Point(81, 37)
        Me.chkIncCeased.Name = "chkIncCeased"
        Me.chkIncCeased.Size = New System.Drawing.Size(147, 17)
        Me.chkIncCeased.TabIndex = 4
        Me.chkIncCeased.Text = "Include Ceased Schemes"
        Me.chkIncCeased.UseVisualStyleBackColor = True
        '
        'findPName
        '
        Me.findPName.AcceptsReturn = True
        Me.findPName.BackColor = System.Drawing.SystemColors.Window
        Me.findPName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.findPName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.findPName.Location = New System.Drawing.Point(81, 13)
        Me.findPName.MaxLength = 50
        Me.findPName.Name = "findPName"
        Me.findPName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.findPName.Size = New System.Drawing.Size(235, 20)
        Me.findPName.TabIndex = 1
        '
        'findPRef
        '
        Me.findPRef.AcceptsReturn = True
        Me.findPRef.BackColor = System.Drawing.SystemColors.Window
        Me.findPRef.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.findPRef.ForeColor = System.Drawing.SystemColors.WindowText
        Me.findPRef.Location = New System.Drawing.Point(383, 13)
        Me.findPRef.MaxLength = 50
        Me.findPRef.Name = "findPRef"
        Me.findPRef.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.findPRef.Size = New System.Drawing.Size(117, 20)
        Me.findPRef.TabIndex = 3
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.SystemColors.Control
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(6, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(69, 13)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Payroll Name"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.SystemColors.Control
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(322, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(55, 13)
        Me.Label16.TabIndex = 2
        Me.Label16.Text = "PAYE Ref"
        '
        'OkBtn
        '
        Me.OkBtn.Location = New System.Drawing.Point(359, 308)
        Me.OkBtn.Name = "OkBtn"
        Me.OkBtn.Size = New System.Drawing.Size(75, 23)
        Me.OkBtn.TabIndex = 3
        Me.OkBtn.Text = "OK"
        Me.OkBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(440, 308)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 4
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'lvPayrolls
        '
        Me.lvPayrolls.BackColor = System.Drawing.SystemColors.Window
        Me.lvPayrolls.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me._lvPayrolls_ColumnHeader_1, Me._lvPayrolls_ColumnHeader_2})
        Me.lvPayrolls.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvPayrolls.FullRowSelect = True
        Me.lvPayrolls.GridLines = True
        Me.lvPayrolls.HideSelection = False
        Me.lvPayrolls.Location = New System.Drawing.Point(90, 79)
        Me.lvPayrolls.Name = "lvPayrolls"
        Me.lvPayrolls.Size = New System.Drawing.Size(425, 222)
        Me.lvPayrolls.TabIndex = 2
        Me.lvPayrolls.UseCompatibleStateImageBehavior = False
        Me.lvPayrolls.View = System.Windows.Forms.View.Details
        '
        '_lvPayrolls_ColumnHeader_1
        '
        Me._lvPayrolls_ColumnHeader_1.Text = "Name"
        Me._lvPayrolls_ColumnHeader_1.Width = 320
        '
        '_lvPayrolls_ColumnHeader_2
        '
        Me._lvPayrolls_ColumnHeader_2.Text = "PAYE Ref"
        Me._lvPayrolls_ColumnHeader_2.Width = 75
        '
        'SelectPayroll
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(530, 343)
        Me.Controls.Add(Me.lvPayrolls)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OkBtn)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SelectPayroll"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Find Payroll"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents chkIncCeased As System.Windows.Forms.CheckBox
    Public WithEvents findPName As System.Windows.Forms.TextBox
    Public WithEvents findPRef As System.Windows.Forms.TextBox
    Public WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents OkBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Public WithEvents lvPayrolls As System.Windows.Forms.ListView
    Public WithEvents _lvPayrolls_ColumnHeader_1 As System.Windows.Forms.ColumnHeader
    Public WithEvents _lvPayrolls_ColumnHeader_2 As System.Windows.Forms.ColumnHeader
End Class
