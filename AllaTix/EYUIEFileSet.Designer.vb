<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EYUIEFileSet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EYUIEFileSet))
        Me.CloseBtn = New System.Windows.Forms.Button()
        Me.gbDIFT = New System.Windows.Forms.GroupBox()
        Me.optXML = New System.Windows.Forms.RadioButton()
        Me.optCSV = New System.Windows.Forms.RadioButton()
        Me.optXLS = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DateFormat = New System.Windows.Forms.TextBox()
        Me.gbExcel = New System.Windows.Forms.GroupBox()
        Me.gbDIFT.SuspendLayout()
        Me.gbExcel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CloseBtn
        '
        Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseBtn.Location = New System.Drawing.Point(156, 142)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseBtn.Size = New System.Drawing.Size(81, 25)
        Me.CloseBtn.TabIndex = 4
        Me.CloseBtn.Text = "Close"
        Me.CloseBtn.UseVisualStyleBackColor = False
        '
        'gbDIFT
        '
        Me.gbDIFT.Controls.Add(Me.optXML)
        Me.gbDIFT.Controls.Add(Me.optCSV)
        Me.gbDIFT.Controls.Add(Me.optXLS)
        Me.gbDIFT.Location = New System.Drawing.Point(12, 12)
        Me.gbDIFT.Name = "gbDIFT"
        Me.gbDIFT.Size = New System.Drawing.Size(225, 67)
        Me.gbDIFT.TabIndex = 0
        Me.gbDIFT.TabStop = False
        Me.gbDIFT.Text = " Default Import File Type "
        '
        'optXML
        '
        Me.optXML.AutoSize = True
        Me.optXML.Location = New System.Drawing.Point(81, 42)
        Me.optXML.Name = "optXML"
        Me.optXML.Size = New System.Drawing.Size(47, 17)
        Me.optXML.TabIndex = 2
        Me.optXML.TabStop = True
        Me.optXML.Text = "XML"
        Me.optXML.UseVisualStyleBackColor = True
        '
        'optCSV
        '
        Me.optCSV.AutoSize = True
        Me.optCSV.Location = New System.Drawing.Point(14, 41)
        Me.optCSV.Name = "optCSV"
        Me.optCSV.Size = New System.Drawing.Size(46, 17)
        Me.optCSV.TabIndex = 1
        Me.optCSV.TabStop = True
        Me.optCSV.Text = "CSV"
        Me.optCSV.UseVisualStyleBackColor = True
        '
        'optXLS
        '
        Me.optXLS.AutoSize = True
        Me.optXLS.Location = New System.Drawing.Point(14, 19)
        Me.optXLS.Name = "optXLS"
        Me.optXLS.Size = New System.Drawing.Size(114, 17)
        Me.optXLS.TabIndex = 0
        Me.optXLS.TabStop = True
        Me.optXLS.Text = "Excel Spreadsheet"
        Me.optXLS.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "CSV date format"
        '
        'DateFormat
        '
        Me.DateFormat.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DateFormat.Location = New System.Drawing.Point(101, 23)
        Me.DateFormat.MaxLength = 50
        Me.DateFormat.Name = "DateFormat"
        Me.DateFormat.Size = New System.Drawing.Size(112, 20)
        Me.DateFormat.TabIndex = 4
        '
        'gbExcel
        '
        Me.gbExcel.Controls.Add(Me.Label7)
        Me.gbExcel.Controls.Add(Me.DateFormat)
        Me.gbExcel.Location = New System.Drawing.Point(12, 85)
        Me.gbExcel.Name = "gbExcel"
        Me.gbExcel.Size = New System.Drawing.Size(225, 51)
        Me.gbExcel.TabIndex = 1
        Me.gbExcel.TabStop = False
        Me.gbExcel.Text = " File Import Options "
        '
        'EYUIEFileSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(256, 186)
        Me.Controls.Add(Me.gbExcel)
        Me.Controls.Add(Me.gbDIFT)
        Me.Controls.Add(Me.CloseBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EYUIEFileSet"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   Import / Export File Options"
        Me.gbDIFT.ResumeLayout(False)
        Me.gbDIFT.PerformLayout()
        Me.gbExcel.ResumeLayout(False)
        Me.gbExcel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents CloseBtn As System.Windows.Forms.Button
    Friend WithEvents gbDIFT As System.Windows.Forms.GroupBox
    Public WithEvents optXML As System.Windows.Forms.RadioButton
    Public WithEvents optCSV As System.Windows.Forms.RadioButton
    Public WithEvents optXLS As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents DateFormat As System.Windows.Forms.TextBox
    Friend WithEvents gbExcel As System.Windows.Forms.GroupBox
End Class
