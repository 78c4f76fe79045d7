<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class reportPOI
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(reportPOI))
        Me.Label2 = New System.Windows.Forms.Label
        Me.endDay = New System.Windows.Forms.TextBox
        Me.endMonth = New System.Windows.Forms.TextBox
        Me.listBtn = New System.Windows.Forms.Button
        Me.endYear = New System.Windows.Forms.TextBox
        Me.expBtn = New System.Windows.Forms.Button
        Me.genBtn = New System.Windows.Forms.Button
        Me.ShowBtn = New System.Windows.Forms.Button
        Me.UnchkAllBtn = New System.Windows.Forms.Button
        Me.CheckAllBtn = New System.Windows.Forms.Button
        Me.lvRptF = New ElriLor.SortedLV
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.lvRpt = New ElriLor.SortedLV
        Me.colPR = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.colN = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Tax month end date"
        '
        'endDay
        '
        Me.endDay.Location = New System.Drawing.Point(138, 6)
        Me.endDay.MaxLength = 2
        Me.endDay.Name = "endDay"
        Me.endDay.ReadOnly = True
        Me.endDay.Size = New System.Drawing.Size(31, 20)
        Me.endDay.TabIndex = 1
        Me.endDay.TabStop = False
        Me.endDay.Text = "05"
        '
        'endMonth
        '
        Me.endMonth.Location = New System.Drawing.Point(175, 6)
        Me.endMonth.MaxLength = 2
        Me.endMonth.Name = "endMonth"
        Me.endMonth.Size = New System.Drawing.Size(31, 20)
        Me.endMonth.TabIndex = 2
        '
        'listBtn
        '
        Me.listBtn.Location = New System.Drawing.Point(434, 5)
        Me.listBtn.Name = "listBtn"
        Me.listBtn.Size = New System.Drawing.Size(97, 47)
        Me.listBtn.TabIndex = 4
        Me.listBtn.Text = "List inactive payroll schemes"
        Me.listBtn.UseVisualStyleBackColor = True
        '
        'endYear
        '
        Me.endYear.Location = New System.Drawing.Point(212, 6)
        Me.endYear.MaxLength = 4
        Me.endYear.Name = "endYear"
        Me.endYear.Size = New System.Drawing.Size(54, 20)
        Me.endYear.TabIndex = 3
        '
        'expBtn
        '
        Me.expBtn.Location = New System.Drawing.Point(15, 478)
        Me.expBtn.Name = "expBtn"
        Me.expBtn.Size = New System.Drawing.Size(75, 23)
        Me.expBtn.TabIndex = 10
        Me.expBtn.Text = "Export list"
        Me.expBtn.UseVisualStyleBackColor = True
        '
        'genBtn
        '
        Me.genBtn.Location = New System.Drawing.Point(196, 478)
        Me.genBtn.Name = "genBtn"
        Me.genBtn.Size = New System.Drawing.Size(232, 23)
        Me.genBtn.TabIndex = 11
        Me.genBtn.Text = "Generate EPS for selected payroll schemes"
        Me.genBtn.UseVisualStyleBackColor = True
        '
        'ShowBtn
        '
        Me.ShowBtn.Location = New System.Drawing.Point(434, 118)
        Me.ShowBtn.Name = "ShowBtn"
        Me.ShowBtn.Size = New System.Drawing.Size(97, 23)
        Me.ShowBtn.TabIndex = 8
        Me.ShowBtn.Text = "Show selected"
        Me.ShowBtn.UseVisualStyleBackColor = True
        '
        'UnchkAllBtn
        '
        Me.UnchkAllBtn.Location = New System.Drawing.Point(434, 89)
        Me.UnchkAllBtn.Name = "UnchkAllBtn"
        Me.UnchkAllBtn.Size = New System.Drawing.Size(97, 23)
        Me.UnchkAllBtn.TabIndex = 7
        Me.UnchkAllBtn.Text = "Clear selection"
        Me.UnchkAllBtn.UseVisualStyleBackColor = True
        '
        'CheckAllBtn
        '
        Me.CheckAllBtn.Location = New System.Drawing.Point(434, 58)
        Me.CheckAllBtn.Name = "CheckAllBtn"
        Me.CheckAllBtn.Size = New System.Drawing.Size(97, 23)
        Me.CheckAllBtn.TabIndex = 6
        Me.CheckAllBtn.Text = "Select all"
        Me.CheckAllBtn.UseVisualStyleBackColor = True
        '
        'lvRptF
        '
        Me.lvRptF.CheckBoxes = True
        Me.lvRptF.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvRptF.DataRangeCol = -1
        Me.lvRptF.FullRowSelect = True
        Me.lvRptF.GridLines = True
        Me.lvRptF.Location = New System.Drawing.Point(15, 58)
        Me.lvRptF.Name = "lvRptF"
        Me.lvRptF.Size = New System.Drawing.Size(413, 414)
        Me.lvRptF.TabIndex = 5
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
        Me.lvRpt.Location = New System.Drawing.Point(434, 147)
        Me.lvRpt.Name = "lvRpt"
        Me.lvRpt.Size = New System.Drawing.Size(95, 44)
        Me.lvRpt.TabIndex = 9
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
        'reportPOI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(541, 509)
        Me.Controls.Add(Me.lvRptF)
        Me.Controls.Add(Me.ShowBtn)
        Me.Controls.Add(Me.UnchkAllBtn)
        Me.Controls.Add(Me.CheckAllBtn)
        Me.Controls.Add(Me.genBtn)
        Me.Controls.Add(Me.expBtn)
        Me.Controls.Add(Me.lvRpt)
        Me.Controls.Add(Me.endYear)
        Me.Controls.Add(Me.listBtn)
        Me.Controls.Add(Me.endMonth)
        Me.Controls.Add(Me.endDay)
        Me.Controls.Add(Me.Label2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "reportPOI"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Period of inactivity report"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents endDay As System.Windows.Forms.TextBox
    Friend WithEvents endMonth As System.Windows.Forms.TextBox
    Friend WithEvents listBtn As System.Windows.Forms.Button
    Friend WithEvents endYear As System.Windows.Forms.TextBox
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
End Class
