<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class reportNstApprove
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
        Me.lblEmp = New System.Windows.Forms.Label()
        Me.cbEmp = New System.Windows.Forms.ComboBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cbStatus = New System.Windows.Forms.ComboBox()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.FromDate = New System.Windows.Forms.TextBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.ToDate = New System.Windows.Forms.TextBox()
        Me.ListBtn = New System.Windows.Forms.Button()
        Me.lvScheds = New System.Windows.Forms.ListView()
        Me.colRef = New System.Windows.Forms.ColumnHeader()
        Me.colOrg = New System.Windows.Forms.ColumnHeader()
        Me.colSch = New System.Windows.Forms.ColumnHeader()
        Me.colAmt = New System.Windows.Forms.ColumnHeader()
        Me.colEPED = New System.Windows.Forms.ColumnHeader()
        Me.colStat = New System.Windows.Forms.ColumnHeader()
        Me.ApproveBtn = New System.Windows.Forms.Button()
        Me.CloseBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblEmp
        '
        Me.lblEmp.AutoSize = True
        Me.lblEmp.Location = New System.Drawing.Point(12, 15)
        Me.lblEmp.Name = "lblEmp"
        Me.lblEmp.Text = "Employer:"
        '
        'cbEmp
        '
        Me.cbEmp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEmp.Location = New System.Drawing.Point(80, 12)
        Me.cbEmp.Name = "cbEmp"
        Me.cbEmp.Size = New System.Drawing.Size(260, 21)
        Me.cbEmp.TabIndex = 0
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(355, 15)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Text = "Status:"
        '
        'cbStatus
        '
        Me.cbStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStatus.Location = New System.Drawing.Point(405, 12)
        Me.cbStatus.Name = "cbStatus"
        Me.cbStatus.Size = New System.Drawing.Size(160, 21)
        Me.cbStatus.TabIndex = 1
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(12, 45)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Text = "Period end from:"
        '
        'FromDate
        '
        Me.FromDate.Location = New System.Drawing.Point(110, 42)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Size = New System.Drawing.Size(90, 20)
        Me.FromDate.TabIndex = 2
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(210, 45)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Text = "to:"
        '
        'ToDate
        '
        Me.ToDate.Location = New System.Drawing.Point(235, 42)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Size = New System.Drawing.Size(90, 20)
        Me.ToDate.TabIndex = 3
        '
        'ListBtn
        '
        Me.ListBtn.Location = New System.Drawing.Point(490, 40)
        Me.ListBtn.Name = "ListBtn"
        Me.ListBtn.Size = New System.Drawing.Size(75, 23)
        Me.ListBtn.TabIndex = 4
        Me.ListBtn.Text = "List"
        '
        'lvScheds
        '
        Me.lvScheds.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvScheds.CheckBoxes = True
        Me.lvScheds.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colRef, Me.colOrg, Me.colSch, Me.colAmt, Me.colEPED, Me.colStat})
        Me.lvScheds.FullRowSelect = True
        Me.lvScheds.Location = New System.Drawing.Point(12, 72)
        Me.lvScheds.Name = "lvScheds"
        Me.lvScheds.Size = New System.Drawing.Size(660, 300)
        Me.lvScheds.TabIndex = 5
        Me.lvScheds.UseCompatibleStateImageBehavior = False
        Me.lvScheds.View = System.Windows.Forms.View.Details
        '
        'columns
        '
        Me.colRef.Text = "Employer Ref"
        Me.colRef.Width = 110
        Me.colOrg.Text = "Organisation"
        Me.colOrg.Width = 160
        Me.colSch.Text = "Schedule Ref"
        Me.colSch.Width = 100
        Me.colAmt.Text = "Total"
        Me.colAmt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colAmt.Width = 80
        Me.colEPED.Text = "Period End"
        Me.colEPED.Width = 80
        Me.colStat.Text = "Status"
        Me.colStat.Width = 120
        '
        'ApproveBtn
        '
        Me.ApproveBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ApproveBtn.Location = New System.Drawing.Point(516, 380)
        Me.ApproveBtn.Name = "ApproveBtn"
        Me.ApproveBtn.Size = New System.Drawing.Size(75, 23)
        Me.ApproveBtn.TabIndex = 6
        Me.ApproveBtn.Text = "Approve"
        '
        'CloseBtn
        '
        Me.CloseBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseBtn.Location = New System.Drawing.Point(597, 380)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.Size = New System.Drawing.Size(75, 23)
        Me.CloseBtn.TabIndex = 7
        Me.CloseBtn.Text = "Close"
        '
        'reportNstApprove
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 412)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblEmp, Me.cbEmp, Me.lblStatus, Me.cbStatus, Me.lblFrom, Me.FromDate, Me.lblTo, Me.ToDate, Me.ListBtn, Me.lvScheds, Me.ApproveBtn, Me.CloseBtn})
        Me.Name = "reportNstApprove"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "   NEST Contribution Schedules"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblEmp As System.Windows.Forms.Label
    Friend WithEvents cbEmp As System.Windows.Forms.ComboBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cbStatus As System.Windows.Forms.ComboBox
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents FromDate As System.Windows.Forms.TextBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents ToDate As System.Windows.Forms.TextBox
    Friend WithEvents ListBtn As System.Windows.Forms.Button
    Friend WithEvents lvScheds As System.Windows.Forms.ListView
    Friend WithEvents colRef As System.Windows.Forms.ColumnHeader
    Friend WithEvents colOrg As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSch As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAmt As System.Windows.Forms.ColumnHeader
    Friend WithEvents colEPED As System.Windows.Forms.ColumnHeader
    Friend WithEvents colStat As System.Windows.Forms.ColumnHeader
    Friend WithEvents ApproveBtn As System.Windows.Forms.Button
    Friend WithEvents CloseBtn As System.Windows.Forms.Button
End Class
