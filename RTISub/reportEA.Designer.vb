<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class reportEA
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(reportEA))
        Me.listBtn = New System.Windows.Forms.Button()
        Me.expBtn = New System.Windows.Forms.Button()
        Me.genBtn = New System.Windows.Forms.Button()
        Me.ShowBtn = New System.Windows.Forms.Button()
        Me.UnchkAllBtn = New System.Windows.Forms.Button()
        Me.CheckAllBtn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optEAANS = New System.Windows.Forms.RadioButton()
        Me.optEAANo = New System.Windows.Forms.RadioButton()
        Me.optEAAYes = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.optEACNS = New System.Windows.Forms.RadioButton()
        Me.optEACNo = New System.Windows.Forms.RadioButton()
        Me.optEACYes = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lvRptF = New ElriLor.SortedLV()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lvRpt = New ElriLor.SortedLV()
        Me.colPR = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colN = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'listBtn
        '
        Me.listBtn.Location = New System.Drawing.Point(434, 19)
        Me.listBtn.Name = "listBtn"
        Me.listBtn.Size = New System.Drawing.Size(97, 47)
        Me.listBtn.TabIndex = 0
        Me.listBtn.Text = "List payroll schemes"
        Me.listBtn.UseVisualStyleBackColor = True
        '
        'expBtn
        '
        Me.expBtn.Location = New System.Drawing.Point(15, 478)
        Me.expBtn.Name = "expBtn"
        Me.expBtn.Size = New System.Drawing.Size(75, 23)
        Me.expBtn.TabIndex = 7
        Me.expBtn.Text = "Export list"
        Me.expBtn.UseVisualStyleBackColor = True
        '
        'genBtn
        '
        Me.genBtn.Location = New System.Drawing.Point(96, 478)
        Me.genBtn.Name = "genBtn"
        Me.genBtn.Size = New System.Drawing.Size(232, 23)
        Me.genBtn.TabIndex = 8
        Me.genBtn.Text = "Generate EPS for selected payroll schemes"
        Me.genBtn.UseVisualStyleBackColor = True
        '
        'ShowBtn
        '
        Me.ShowBtn.Location = New System.Drawing.Point(434, 142)
        Me.ShowBtn.Name = "ShowBtn"
        Me.ShowBtn.Size = New System.Drawing.Size(97, 23)
        Me.ShowBtn.TabIndex = 5
        Me.ShowBtn.Text = "Show selected"
        Me.ShowBtn.UseVisualStyleBackColor = True
        '
        'UnchkAllBtn
        '
        Me.UnchkAllBtn.Location = New System.Drawing.Point(434, 113)
        Me.UnchkAllBtn.Name = "UnchkAllBtn"
        Me.UnchkAllBtn.Size = New System.Drawing.Size(97, 23)
        Me.UnchkAllBtn.TabIndex = 4
        Me.UnchkAllBtn.Text = "Clear selection"
        Me.UnchkAllBtn.UseVisualStyleBackColor = True
        '
        'CheckAllBtn
        '
        Me.CheckAllBtn.Location = New System.Drawing.Point(434, 82)
        Me.CheckAllBtn.Name = "CheckAllBtn"
        Me.CheckAllBtn.Size = New System.Drawing.Size(97, 23)
        Me.CheckAllBtn.TabIndex = 3
        Me.CheckAllBtn.Text = "Select all"
        Me.CheckAllBtn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(167, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Employment Allowance applicable"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optEAANS)
        Me.Panel1.Controls.Add(Me.optEAANo)
        Me.Panel1.Controls.Add(Me.optEAAYes)
        Me.Panel1.Location = New System.Drawing.Point(222, 14)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(177, 21)
        Me.Panel1.TabIndex = 1
        '
        'optEAANS
        '
        Me.optEAANS.AutoSize = True
        Me.optEAANS.Location = New System.Drawing.Point(94, 0)
        Me.optEAANS.Name = "optEAANS"
        Me.optEAANS.Size = New System.Drawing.Size(61, 17)
        Me.optEAANS.TabIndex = 2
        Me.optEAANS.Text = "Not Set"
        Me.optEAANS.UseVisualStyleBackColor = True
        '
        'optEAANo
        '
        Me.optEAANo.AutoSize = True
        Me.optEAANo.Location = New System.Drawing.Point(49, 0)
        Me.optEAANo.Name = "optEAANo"
        Me.optEAANo.Size = New System.Drawing.Size(39, 17)
        Me.optEAANo.TabIndex = 1
        Me.optEAANo.Text = "No"
        Me.optEAANo.UseVisualStyleBackColor = True
        '
        'optEAAYes
        '
        Me.optEAAYes.AutoSize = True
        Me.optEAAYes.Checked = True
        Me.optEAAYes.Location = New System.Drawing.Point(0, 0)
        Me.optEAAYes.Name = "optEAAYes"
        Me.optEAAYes.Size = New System.Drawing.Size(43, 17)
        Me.optEAAYes.TabIndex = 0
        Me.optEAAYes.TabStop = True
        Me.optEAAYes.Text = "Yes"
        Me.optEAAYes.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.optEACNS)
        Me.Panel2.Controls.Add(Me.optEACNo)
        Me.Panel2.Controls.Add(Me.optEACYes)
        Me.Panel2.Location = New System.Drawing.Point(222, 41)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(177, 21)
        Me.Panel2.TabIndex = 3
        '
        'optEACNS
        '
        Me.optEACNS.AutoSize = True
        Me.optEACNS.Location = New System.Drawing.Point(94, 0)
        Me.optEACNS.Name = "optEACNS"
        Me.optEACNS.Size = New System.Drawing.Size(61, 17)
        Me.optEACNS.TabIndex = 2
        Me.optEACNS.Text = "Not Set"
        Me.optEACNS.UseVisualStyleBackColor = True
        '
        'optEACNo
        '
        Me.optEACNo.AutoSize = True
        Me.optEACNo.Checked = True
        Me.optEACNo.Location = New System.Drawing.Point(49, 0)
        Me.optEACNo.Name = "optEACNo"
        Me.optEACNo.Size = New System.Drawing.Size(39, 17)
        Me.optEACNo.TabIndex = 1
        Me.optEACNo.TabStop = True
        Me.optEACNo.Text = "No"
        Me.optEACNo.UseVisualStyleBackColor = True
        '
        'optEACYes
        '
        Me.optEACYes.AutoSize = True
        Me.optEACYes.Location = New System.Drawing.Point(0, 0)
        Me.optEACYes.Name = "optEACYes"
        Me.optEACYes.Size = New System.Drawing.Size(43, 17)
        Me.optEACYes.TabIndex = 0
        Me.optEACYes.Text = "Yes"
        Me.optEACYes.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Employment Allowance claimed"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(413, 69)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Selection Criteria "
        '
        'lvRptF
        '
        Me.lvRptF.CheckBoxes = True
        Me.lvRptF.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvRptF.DataRangeCol = -1
        Me.lvRptF.FullRowSelect = True
        Me.lvRptF.GridLines = True
        Me.lvRptF.Location = New System.Drawing.Point(12, 82)
        Me.lvRptF.Name = "lvRptF"
        Me.lvRptF.Size = New System.Drawing.Size(413, 390)
        Me.lvRptF.TabIndex = 2
        Me.lvRptF.UseCompatibleStateImageBehavior = False
        Me.lvRptF.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "PAYE Ref"
        Me.ColumnHeader1.Width = 127
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Name"
        Me.ColumnHeader2.Width = 258
        '
        'lvRpt
        '
        Me.lvRpt.CheckBoxes = True
        Me.lvRpt.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colPR, Me.colN})
        Me.lvRpt.DataRangeCol = -1
        Me.lvRpt.FullRowSelect = True
        Me.lvRpt.GridLines = True
        Me.lvRpt.Location = New System.Drawing.Point(434, 171)
        Me.lvRpt.Name = "lvRpt"
        Me.lvRpt.Size = New System.Drawing.Size(95, 44)
        Me.lvRpt.TabIndex = 6
        Me.lvRpt.UseCompatibleStateImageBehavior = False
        Me.lvRpt.View = System.Windows.Forms.View.Details
        Me.lvRpt.Visible = False
        '
        'colPR
        '
        Me.colPR.Text = "PAYE Ref"
        Me.colPR.Width = 127
        '
        'colN
        '
        Me.colN.Text = "Name"
        Me.colN.Width = 258
        '
        'reportEA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(541, 509)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lvRptF)
        Me.Controls.Add(Me.ShowBtn)
        Me.Controls.Add(Me.UnchkAllBtn)
        Me.Controls.Add(Me.CheckAllBtn)
        Me.Controls.Add(Me.genBtn)
        Me.Controls.Add(Me.expBtn)
        Me.Controls.Add(Me.lvRpt)
        Me.Controls.Add(Me.listBtn)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "reportEA"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Annual NICs Employment Allowance Report"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents listBtn As System.Windows.Forms.Button
    Friend WithEvents lvRpt As ElriLor.SortedLV
    Friend WithEvents colPR As System.Windows.Forms.ColumnHeader
    Friend WithEvents colN As System.Windows.Forms.ColumnHeader
    Friend WithEvents expBtn As System.Windows.Forms.Button
    Friend WithEvents genBtn As System.Windows.Forms.Button
    Friend WithEvents ShowBtn As System.Windows.Forms.Button
    Friend WithEvents UnchkAllBtn As System.Windows.Forms.Button
    Friend WithEvents CheckAllBtn As System.Windows.Forms.Button
    Friend WithEvents lvRptF As ElriLor.SortedLV
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents optEAANS As System.Windows.Forms.RadioButton
    Friend WithEvents optEAANo As System.Windows.Forms.RadioButton
    Friend WithEvents optEAAYes As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents optEACNS As System.Windows.Forms.RadioButton
    Friend WithEvents optEACNo As System.Windows.Forms.RadioButton
    Friend WithEvents optEACYes As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
