<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmColHdrs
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lvPairings = New System.Windows.Forms.ListView()
        Me.colField = New System.Windows.Forms.ColumnHeader()
        Me.colSource = New System.Windows.Forms.ColumnHeader()
        Me.lstH = New System.Windows.Forms.ListBox()
        Me.PairBtn = New System.Windows.Forms.Button()
        Me.ClearBtn = New System.Windows.Forms.Button()
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Fields and the spreadsheet columns paired with them"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(482, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Unpaired spreadsheet columns"
        '
        'lvPairings
        '
        Me.lvPairings.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colField, Me.colSource})
        Me.lvPairings.FullRowSelect = True
        Me.lvPairings.HideSelection = False
        Me.lvPairings.Location = New System.Drawing.Point(12, 28)
        Me.lvPairings.MultiSelect = False
        Me.lvPairings.Name = "lvPairings"
        Me.lvPairings.Size = New System.Drawing.Size(380, 380)
        Me.lvPairings.TabIndex = 0
        Me.lvPairings.UseCompatibleStateImageBehavior = False
        Me.lvPairings.View = System.Windows.Forms.View.Details
        '
        'colField
        '
        Me.colField.Text = "Field"
        Me.colField.Width = 190
        '
        'colSource
        '
        Me.colSource.Text = "Spreadsheet Column"
        Me.colSource.Width = 180
        '
        'lstH
        '
        Me.lstH.Location = New System.Drawing.Point(485, 28)
        Me.lstH.Name = "lstH"
        Me.lstH.Size = New System.Drawing.Size(220, 380)
        Me.lstH.TabIndex = 3
        '
        'PairBtn
        '
        Me.PairBtn.Location = New System.Drawing.Point(400, 150)
        Me.PairBtn.Name = "PairBtn"
        Me.PairBtn.Size = New System.Drawing.Size(78, 25)
        Me.PairBtn.TabIndex = 1
        Me.PairBtn.Text = "<< Pair"
        Me.PairBtn.UseVisualStyleBackColor = True
        '
        'ClearBtn
        '
        Me.ClearBtn.Location = New System.Drawing.Point(400, 185)
        Me.ClearBtn.Name = "ClearBtn"
        Me.ClearBtn.Size = New System.Drawing.Size(78, 25)
        Me.ClearBtn.TabIndex = 2
        Me.ClearBtn.Text = "Clear >>"
        Me.ClearBtn.UseVisualStyleBackColor = True
        '
        'OKBtn
        '
        Me.OKBtn.Location = New System.Drawing.Point(549, 420)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 25)
        Me.OKBtn.TabIndex = 4
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(630, 420)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 25)
        Me.CancelBtn.TabIndex = 5
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'frmColHdrs
        '
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(717, 457)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lvPairings)
        Me.Controls.Add(Me.PairBtn)
        Me.Controls.Add(Me.ClearBtn)
        Me.Controls.Add(Me.lstH)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmColHdrs"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "   Match Spreadsheet Columns"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents lvPairings As System.Windows.Forms.ListView
    Friend WithEvents colField As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSource As System.Windows.Forms.ColumnHeader
    Public WithEvents lstH As System.Windows.Forms.ListBox
    Friend WithEvents PairBtn As System.Windows.Forms.Button
    Friend WithEvents ClearBtn As System.Windows.Forms.Button
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
End Class
