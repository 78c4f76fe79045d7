<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintingSetup
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbForms = New System.Windows.Forms.GroupBox()
        Me.chkPrePrintedP45 = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nudX = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.nudY = New System.Windows.Forms.NumericUpDown()
        Me.chkFullP60 = New System.Windows.Forms.CheckBox()
        Me.gbPSP = New System.Windows.Forms.GroupBox()
        Me.chkPSASD = New System.Windows.Forms.CheckBox()
        Me.chkPP60ASD = New System.Windows.Forms.CheckBox()
        Me.CloseBtn = New System.Windows.Forms.Button()
        Me.gbForms.SuspendLayout()
        CType(Me.nudX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudY, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPSP.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbForms
        '
        Me.gbForms.Controls.Add(Me.chkPrePrintedP45)
        Me.gbForms.Controls.Add(Me.Label1)
        Me.gbForms.Controls.Add(Me.nudX)
        Me.gbForms.Controls.Add(Me.Label2)
        Me.gbForms.Controls.Add(Me.nudY)
        Me.gbForms.Controls.Add(Me.chkFullP60)
        Me.gbForms.Location = New System.Drawing.Point(12, 12)
        Me.gbForms.Name = "gbForms"
        Me.gbForms.Size = New System.Drawing.Size(360, 104)
        Me.gbForms.TabIndex = 0
        Me.gbForms.TabStop = False
        Me.gbForms.Text = "P45 and P60 Forms"
        '
        'chkPrePrintedP45
        '
        Me.chkPrePrintedP45.AutoSize = True
        Me.chkPrePrintedP45.Location = New System.Drawing.Point(15, 20)
        Me.chkPrePrintedP45.Name = "chkPrePrintedP45"
        Me.chkPrePrintedP45.TabIndex = 0
        Me.chkPrePrintedP45.Text = "Print P45s on pre-printed stationery"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "P45 offset (mm)   X"
        '
        'nudX
        '
        Me.nudX.DecimalPlaces = 1
        Me.nudX.Location = New System.Drawing.Point(150, 46)
        Me.nudX.Minimum = New Decimal(New Integer() {50, 0, 0, -2147483648})
        Me.nudX.Name = "nudX"
        Me.nudX.Size = New System.Drawing.Size(60, 20)
        Me.nudX.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(220, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Y"
        '
        'nudY
        '
        Me.nudY.DecimalPlaces = 1
        Me.nudY.Location = New System.Drawing.Point(240, 46)
        Me.nudY.Minimum = New Decimal(New Integer() {50, 0, 0, -2147483648})
        Me.nudY.Name = "nudY"
        Me.nudY.Size = New System.Drawing.Size(60, 20)
        Me.nudY.TabIndex = 2
        '
        'chkFullP60
        '
        Me.chkFullP60.AutoSize = True
        Me.chkFullP60.Location = New System.Drawing.Point(15, 76)
        Me.chkFullP60.Name = "chkFullP60"
        Me.chkFullP60.TabIndex = 3
        Me.chkFullP60.Text = "Print the full P60 on plain paper"
        '
        'gbPSP
        '
        Me.gbPSP.Controls.Add(Me.chkPSASD)
        Me.gbPSP.Controls.Add(Me.chkPP60ASD)
        Me.gbPSP.Location = New System.Drawing.Point(12, 122)
        Me.gbPSP.Name = "gbPSP"
        Me.gbPSP.Size = New System.Drawing.Size(360, 82)
        Me.gbPSP.TabIndex = 1
        Me.gbPSP.TabStop = False
        Me.gbPSP.Text = "Payslip Printing"
        '
        'chkPSASD
        '
        Me.chkPSASD.AutoSize = True
        Me.chkPSASD.Location = New System.Drawing.Point(15, 24)
        Me.chkPSASD.Name = "chkPSASD"
        Me.chkPSASD.TabIndex = 0
        Me.chkPSASD.Text = "Print payslips as a single document"
        '
        'chkPP60ASD
        '
        Me.chkPP60ASD.AutoSize = True
        Me.chkPP60ASD.Location = New System.Drawing.Point(15, 50)
        Me.chkPP60ASD.Name = "chkPP60ASD"
        Me.chkPP60ASD.TabIndex = 1
        Me.chkPP60ASD.Text = "Print P60s as a single document"
        '
        'CloseBtn
        '
        Me.CloseBtn.Location = New System.Drawing.Point(297, 210)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.Size = New System.Drawing.Size(75, 23)
        Me.CloseBtn.TabIndex = 2
        Me.CloseBtn.Text = "Close"
        '
        'PrintingSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 245)
        Me.Controls.Add(Me.gbForms)
        Me.Controls.Add(Me.gbPSP)
        Me.Controls.Add(Me.CloseBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrintingSetup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "   Printing Options"
        Me.gbForms.ResumeLayout(False)
        Me.gbForms.PerformLayout()
        CType(Me.nudX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudY, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPSP.ResumeLayout(False)
        Me.gbPSP.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbForms As System.Windows.Forms.GroupBox
    Friend WithEvents chkPrePrintedP45 As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudY As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkFullP60 As System.Windows.Forms.CheckBox
    Public WithEvents gbPSP As System.Windows.Forms.GroupBox
    Friend WithEvents chkPSASD As System.Windows.Forms.CheckBox
    Public WithEvents chkPP60ASD As System.Windows.Forms.CheckBox
    Public WithEvents CloseBtn As System.Windows.Forms.Button
End Class
