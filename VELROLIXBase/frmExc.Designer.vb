<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmExc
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
        Me.lvExcs = New System.Windows.Forms.ListView()
        Me.colRow = New System.Windows.Forms.ColumnHeader()
        Me.colMsg = New System.Windows.Forms.ColumnHeader()
        Me.CloseBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvExcs
        '
        Me.lvExcs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvExcs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colRow, Me.colMsg})
        Me.lvExcs.FullRowSelect = True
        Me.lvExcs.Location = New System.Drawing.Point(12, 12)
        Me.lvExcs.Name = "lvExcs"
        Me.lvExcs.Size = New System.Drawing.Size(660, 380)
        Me.lvExcs.TabIndex = 0
        Me.lvExcs.UseCompatibleStateImageBehavior = False
        Me.lvExcs.View = System.Windows.Forms.View.Details
        '
        'colRow
        '
        Me.colRow.Text = "Row"
        Me.colRow.Width = 120
        '
        'colMsg
        '
        Me.colMsg.Text = "Exception"
        Me.colMsg.Width = 520
        '
        'CloseBtn
        '
        Me.CloseBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseBtn.Location = New System.Drawing.Point(597, 400)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.Size = New System.Drawing.Size(75, 25)
        Me.CloseBtn.TabIndex = 1
        Me.CloseBtn.Text = "Close"
        Me.CloseBtn.UseVisualStyleBackColor = True
        '
        'frmExc
        '
        Me.AcceptButton = Me.CloseBtn
        Me.CancelButton = Me.CloseBtn
        Me.ClientSize = New System.Drawing.Size(684, 437)
        Me.Controls.Add(Me.CloseBtn)
        Me.Controls.Add(Me.lvExcs)
        Me.Name = "frmExc"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "   Exceptions"
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents lvExcs As System.Windows.Forms.ListView
    Friend WithEvents colRow As System.Windows.Forms.ColumnHeader
    Friend WithEvents colMsg As System.Windows.Forms.ColumnHeader
    Friend WithEvents CloseBtn As System.Windows.Forms.Button
End Class
