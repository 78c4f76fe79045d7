<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class aboutVELROLIX
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents Picture2 As System.Windows.Forms.PictureBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents licensedToLbl As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(aboutVELROLIX))
Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
Me.Picture2 = New System.Windows.Forms.PictureBox
Me.Label1 = New System.Windows.Forms.Label
Me.licensedToLbl = New System.Windows.Forms.Label
Me.Label2 = New System.Windows.Forms.Label
Me.Label5 = New System.Windows.Forms.Label
Me.Label3 = New System.Windows.Forms.Label
Me.Label4 = New System.Windows.Forms.Label
Me.MainMenu1 = New System.Windows.Forms.MenuStrip
Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem
Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
CType(Me.Picture2, System.ComponentModel.ISupportInitialize).BeginInit()
Me.MainMenu1.SuspendLayout()
Me.SuspendLayout()
'
'Picture2
'
Me.Picture2.BackColor = System.Drawing.SystemColors.Window
Me.Picture2.Cursor = System.Windows.Forms.Cursors.Default
Me.Picture2.ForeColor = System.Drawing.SystemColors.WindowText
Me.Picture2.Image = CType(resources.GetObject("Picture2.Image"), System.Drawing.Image)
Me.Picture2.Location = New System.Drawing.Point(84, 33)
Me.Picture2.Name = "Picture2"
Me.Picture2.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Picture2.Size = New System.Drawing.Size(193, 49)
Me.Picture2.TabIndex = 2
Me.Picture2.TabStop = False
'
'Label1
'
Me.Label1.BackColor = System.Drawing.Color.White
Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label1.Location = New System.Drawing.Point(60, 216)
Me.Label1.Name = "Label1"
Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label1.Size = New System.Drawing.Size(241, 17)
Me.Label1.TabIndex = 5
Me.Label1.Text = "Version 1.0"
Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
'
'licensedToLbl
'
Me.licensedToLbl.BackColor = System.Drawing.Color.White
Me.licensedToLbl.Cursor = System.Windows.Forms.Cursors.Default
Me.licensedToLbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.licensedToLbl.ForeColor = System.Drawing.Color.Blue
Me.licensedToLbl.Location = New System.Drawing.Point(28, 165)
Me.licensedToLbl.Name = "licensedToLbl"
Me.licensedToLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.licensedToLbl.Size = New System.Drawing.Size(310, 41)
Me.licensedToLbl.TabIndex = 4
Me.licensedToLbl.Text = "Unlicensed Product"
Me.licensedToLbl.TextAlign = System.Drawing.ContentAlignment.TopCenter
'
'Label2
'
Me.Label2.BackColor = System.Drawing.Color.White
Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label2.Location = New System.Drawing.Point(60, 256)
Me.Label2.Name = "Label2"
Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label2.Size = New System.Drawing.Size(241, 17)
Me.Label2.TabIndex = 7
Me.Label2.Text = "Valvatec Software"
Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
'
'Label5
'
Me.Label5.BackColor = System.Drawing.Color.White
Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label5.Location = New System.Drawing.Point(60, 240)
Me.Label5.Name = "Label5"
Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label5.Size = New System.Drawing.Size(241, 17)
Me.Label5.TabIndex = 6
Me.Label5.Text = "© 2013 - 2022"
Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
'
'Label3
'
Me.Label3.BackColor = System.Drawing.SystemColors.Window
Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label3.ForeColor = System.Drawing.SystemColors.WindowText
Me.Label3.Location = New System.Drawing.Point(58, 85)
Me.Label3.Name = "Label3"
Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label3.Size = New System.Drawing.Size(250, 17)
Me.Label3.TabIndex = 1
Me.Label3.Text = "Anytown, Countyshire"
Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
'
'Label4
'
Me.Label4.BackColor = System.Drawing.SystemColors.Window
Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label4.ForeColor = System.Drawing.SystemColors.WindowText
Me.Label4.Location = New System.Drawing.Point(58, 109)
Me.Label4.Name = "Label4"
Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label4.Size = New System.Drawing.Size(250, 17)
Me.Label4.TabIndex = 2
Me.Label4.Text = "Telephone: 01632 960000"
Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
'
'MainMenu1
'
Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClose})
Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
Me.MainMenu1.Name = "MainMenu1"
Me.MainMenu1.Size = New System.Drawing.Size(366, 24)
Me.MainMenu1.TabIndex = 0
'
'mnuClose
'
Me.mnuClose.Name = "mnuClose"
Me.mnuClose.Size = New System.Drawing.Size(48, 20)
Me.mnuClose.Text = "&Close"
'
'LinkLabel1
'
Me.LinkLabel1.AutoSize = True
Me.LinkLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.LinkLabel1.Location = New System.Drawing.Point(62, 133)
Me.LinkLabel1.Name = "LinkLabel1"
Me.LinkLabel1.Size = New System.Drawing.Size(230, 16)
Me.LinkLabel1.TabIndex = 3
Me.LinkLabel1.TabStop = True
Me.LinkLabel1.Text = "support@vendor.example"
'
'aboutVELROLIX
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.SystemColors.Window
Me.ClientSize = New System.Drawing.Size(366, 290)
Me.Controls.Add(Me.LinkLabel1)
Me.Controls.Add(Me.Picture2)
Me.Controls.Add(Me.Label1)
Me.Controls.Add(Me.licensedToLbl)
Me.Controls.Add(Me.Label2)
Me.Controls.Add(Me.Label5)
Me.Controls.Add(Me.Label3)
Me.Controls.Add(Me.Label4)
Me.Controls.Add(Me.MainMenu1)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.ForeColor = System.Drawing.SystemColors.WindowText
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.Location = New System.Drawing.Point(73, 118)
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "aboutVELROLIX"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.ShowInTaskbar = False
Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
Me.Text = "   Developed by Valvatec Software Design Limited"
CType(Me.Picture2, System.ComponentModel.ISupportInitialize).EndInit()
Me.MainMenu1.ResumeLayout(False)
Me.MainMenu1.PerformLayout()
Me.ResumeLayout(False)
Me.PerformLayout()

End Sub
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
#End Region 
End Class
