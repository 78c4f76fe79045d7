<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AFLoginCtrl
    Inherits System.Windows.Forms.UserControl

    'AFLoginCtrl overrides dispose to clean up the component list.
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
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.BaseTableLayoutPanel1 = New VELROLIXControls.BaseTableLayoutPanel()
        Me.txtPIN = New VELROLIXControls.SLabel()
        Me.ctkpin = New VELROLIXControls.cKPIN()
        Me.lblMsg = New Label()
        Me.pnlMain.SuspendLayout()
        Me.BaseTableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlMain.Controls.Add(Me.BaseTableLayoutPanel1)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(233, 53)
        Me.pnlMain.TabIndex = 0
        '
        'BaseTableLayoutPanel1
        '
        Me.BaseTableLayoutPanel1.ColumnCount = 2
        Me.BaseTableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.0!))
        Me.BaseTableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 56.0!))
        Me.BaseTableLayoutPanel1.Controls.Add(Me.txtPIN, 0, 1)
        Me.BaseTableLayoutPanel1.Controls.Add(Me.ctkpin, 1, 1)
        Me.BaseTableLayoutPanel1.Controls.Add(Me.lblMsg, 0, 0)
        Me.BaseTableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BaseTableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.BaseTableLayoutPanel1.Name = "BaseTableLayoutPanel1"
        Me.BaseTableLayoutPanel1.RowCount = 2
        Me.BaseTableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.BaseTableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.BaseTableLayoutPanel1.Size = New System.Drawing.Size(233, 53)
        Me.BaseTableLayoutPanel1.TabIndex = 0
        '
        'txtPIN
        '
        Me.txtPIN.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.txtPIN.AutoEllipsis = True
        Me.txtPIN.BoxSize = 103
        Me.txtPIN.LabelSize = 80
        Me.txtPIN.Location = New System.Drawing.Point(3, 29)
        Me.txtPIN.Name = "txtPIN"
        Me.txtPIN.Size = New System.Drawing.Size(174, 20)
        Me.txtPIN.TabIndex = 0
        '
        'ctkpin
        '
        Me.ctkpin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.ctkpin.Location = New System.Drawing.Point(103, 23)
        Me.ctkpin.Name = "ctkpin"
        Me.ctkpin.Size = New System.Drawing.Size(102, 32)
        Me.ctkpin.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMsg.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(10, 10)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(10)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(213, 6)
        Me.lblMsg.TabIndex = 2
        '
        'AFLoginCtrl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.pnlMain)
        Me.Name = "AFLoginCtrl"
        Me.Size = New System.Drawing.Size(233, 53)
        Me.pnlMain.ResumeLayout(False)
        Me.BaseTableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlMain As Panel
    Friend WithEvents BaseTableLayoutPanel1 As VELROLIXControls.BaseTableLayoutPanel
    Friend WithEvents txtPIN As VELROLIXControls.SLabel
    Friend WithEvents ctkpin As VELROLIXControls.cKPIN
    Friend WithEvents lblMsg As Label
End Class
