<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NESTEmployers
    Inherits System.Windows.Forms.Form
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
    Public WithEvents CloseBtn As System.Windows.Forms.Button
    Public WithEvents SaveBtn As System.Windows.Forms.Button
    Public WithEvents AddNewBtn As System.Windows.Forms.Button
    Public WithEvents OrganizationName As System.Windows.Forms.TextBox
    Public WithEvents NESTEmployerReferenceNumber As System.Windows.Forms.TextBox
    Public WithEvents NESTPassword As System.Windows.Forms.TextBox
    Public WithEvents NESTUserID As System.Windows.Forms.TextBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents v As System.Windows.Forms.GroupBox
    Public WithEvents col1 As System.Windows.Forms.ColumnHeader
    Public WithEvents col2 As System.Windows.Forms.ColumnHeader
    Public WithEvents lvEmps As System.Windows.Forms.ListView
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NESTEmployers))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.CloseBtn = New System.Windows.Forms.Button
        Me.SaveBtn = New System.Windows.Forms.Button
        Me.AddNewBtn = New System.Windows.Forms.Button
        Me.v = New System.Windows.Forms.GroupBox
        Me.RetCurSetupBtn = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.PAYEOffNo = New System.Windows.Forms.TextBox
        Me.PAYEOffRef = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.OrganizationName = New System.Windows.Forms.TextBox
        Me.NESTEmployerReferenceNumber = New System.Windows.Forms.TextBox
        Me.NESTPassword = New System.Windows.Forms.TextBox
        Me.NESTUserID = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.Find = New System.Windows.Forms.Button
        Me.findOrgName = New System.Windows.Forms.TextBox
        Me.lvEmps = New System.Windows.Forms.ListView
        Me.col1 = New System.Windows.Forms.ColumnHeader
        Me.col2 = New System.Windows.Forms.ColumnHeader
        Me.findEmpRef = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.DeleteBtn = New System.Windows.Forms.Button
        Me.ImportBtn = New System.Windows.Forms.Button
        Me.v.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CloseBtn
        '
        Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseBtn.Location = New System.Drawing.Point(688, 236)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseBtn.Size = New System.Drawing.Size(79, 25)
        Me.CloseBtn.TabIndex = 4
        Me.CloseBtn.Text = "Close"
        Me.CloseBtn.UseVisualStyleBackColor = False
        '
        'SaveBtn
        '
        Me.SaveBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SaveBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SaveBtn.Location = New System.Drawing.Point(518, 236)
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveBtn.Size = New System.Drawing.Size(79, 25)
        Me.SaveBtn.TabIndex = 2
        Me.SaveBtn.Text = "Save"
        Me.SaveBtn.UseVisualStyleBackColor = False
        '
        'AddNewBtn
        '
        Me.AddNewBtn.BackColor = System.Drawing.SystemColors.Control
        Me.AddNewBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.AddNewBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AddNewBtn.Location = New System.Drawing.Point(336, 68)
        Me.AddNewBtn.Name = "AddNewBtn"
        Me.AddNewBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AddNewBtn.Size = New System.Drawing.Size(79, 25)
        Me.AddNewBtn.TabIndex = 6
        Me.AddNewBtn.Text = "Add New"
        Me.AddNewBtn.UseVisualStyleBackColor = False
        '
        'v
        '
        Me.v.BackColor = System.Drawing.SystemColors.Control
        Me.v.Controls.Add(Me.RetCurSetupBtn)
        Me.v.Controls.Add(Me.Label3)
        Me.v.Controls.Add(Me.PAYEOffNo)
        Me.v.Controls.Add(Me.PAYEOffRef)
        Me.v.Controls.Add(Me.Label21)
        Me.v.Controls.Add(Me.OrganizationName)
        Me.v.Controls.Add(Me.NESTEmployerReferenceNumber)
        Me.v.Controls.Add(Me.NESTPassword)
        Me.v.Controls.Add(Me.NESTUserID)
        Me.v.Controls.Add(Me.Label2)
        Me.v.Controls.Add(Me.Label5)
        Me.v.Controls.Add(Me.Label7)
        Me.v.Controls.Add(Me.Label8)
        Me.v.ForeColor = System.Drawing.SystemColors.ControlText
        Me.v.Location = New System.Drawing.Point(440, 8)
        Me.v.Name = "v"
        Me.v.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.v.Size = New System.Drawing.Size(327, 222)
        Me.v.TabIndex = 1
        Me.v.TabStop = False
        Me.v.Text = " NEST Employer Details "
        '
        'RetCurSetupBtn
        '
        Me.RetCurSetupBtn.Location = New System.Drawing.Point(205, 174)
        Me.RetCurSetupBtn.Name = "RetCurSetupBtn"
        Me.RetCurSetupBtn.Size = New System.Drawing.Size(110, 42)
        Me.RetCurSetupBtn.TabIndex = 12
        Me.RetCurSetupBtn.Text = "Retreive Current Setup Details"
        Me.RetCurSetupBtn.UseVisualStyleBackColor = True
        Me.RetCurSetupBtn.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(180, 128)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(12, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "/"
        '
        'PAYEOffNo
        '
        Me.PAYEOffNo.AcceptsReturn = True
        Me.PAYEOffNo.BackColor = System.Drawing.SystemColors.Window
        Me.PAYEOffNo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PAYEOffNo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PAYEOffNo.Location = New System.Drawing.Point(117, 125)
        Me.PAYEOffNo.MaxLength = 3
        Me.PAYEOffNo.Name = "PAYEOffNo"
        Me.PAYEOffNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PAYEOffNo.Size = New System.Drawing.Size(61, 20)
        Me.PAYEOffNo.TabIndex = 9
        '
        'PAYEOffRef
        '
        Me.PAYEOffRef.AcceptsReturn = True
        Me.PAYEOffRef.BackColor = System.Drawing.SystemColors.Window
        Me.PAYEOffRef.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PAYEOffRef.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PAYEOffRef.Location = New System.Drawing.Point(194, 125)
        Me.PAYEOffRef.MaxLength = 10
        Me.PAYEOffRef.Name = "PAYEOffRef"
        Me.PAYEOffRef.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PAYEOffRef.Size = New System.Drawing.Size(121, 20)
        Me.PAYEOffRef.TabIndex = 11
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.SystemColors.Control
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(6, 128)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(105, 17)
        Me.Label21.TabIndex = 8
        Me.Label21.Text = "PAYE reference"
        '
        'OrganizationName
        '
        Me.OrganizationName.AcceptsReturn = True
        Me.OrganizationName.BackColor = System.Drawing.SystemColors.Window
        Me.OrganizationName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.OrganizationName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.OrganizationName.Location = New System.Drawing.Point(117, 47)
        Me.OrganizationName.MaxLength = 50
        Me.OrganizationName.Name = "OrganizationName"
        Me.OrganizationName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OrganizationName.Size = New System.Drawing.Size(198, 20)
        Me.OrganizationName.TabIndex = 3
        '
        'NESTEmployerReferenceNumber
        '
        Me.NESTEmployerReferenceNumber.AcceptsReturn = True
        Me.NESTEmployerReferenceNumber.BackColor = System.Drawing.SystemColors.Window
        Me.NESTEmployerReferenceNumber.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NESTEmployerReferenceNumber.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NESTEmployerReferenceNumber.Location = New System.Drawing.Point(117, 21)
        Me.NESTEmployerReferenceNumber.MaxLength = 12
        Me.NESTEmployerReferenceNumber.Name = "NESTEmployerReferenceNumber"
        Me.NESTEmployerReferenceNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NESTEmployerReferenceNumber.Size = New System.Drawing.Size(198, 20)
        Me.NESTEmployerReferenceNumber.TabIndex = 1
        '
        'NESTPassword
        '
        Me.NESTPassword.AcceptsReturn = True
        Me.NESTPassword.BackColor = System.Drawing.SystemColors.Window
        Me.NESTPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NESTPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NESTPassword.Location = New System.Drawing.Point(117, 99)
        Me.NESTPassword.MaxLength = 100
        Me.NESTPassword.Name = "NESTPassword"
        Me.NESTPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NESTPassword.Size = New System.Drawing.Size(198, 20)
        Me.NESTPassword.TabIndex = 7
        '
        'NESTUserID
        '
        Me.NESTUserID.AcceptsReturn = True
        Me.NESTUserID.BackColor = System.Drawing.SystemColors.Window
        Me.NESTUserID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.NESTUserID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NESTUserID.Location = New System.Drawing.Point(117, 73)
        Me.NESTUserID.MaxLength = 100
        Me.NESTUserID.Name = "NESTUserID"
        Me.NESTUserID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NESTUserID.Size = New System.Drawing.Size(198, 20)
        Me.NESTUserID.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(6, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(105, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Organisation Name"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(6, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(105, 28)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "NEST Employer Reference Number"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(6, 76)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(105, 17)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "NEST Username"
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(6, 102)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(105, 17)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "NEST Password"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.Find)
        Me.Frame1.Controls.Add(Me.findOrgName)
        Me.Frame1.Controls.Add(Me.lvEmps)
        Me.Frame1.Controls.Add(Me.findEmpRef)
        Me.Frame1.Controls.Add(Me.Label9)
        Me.Frame1.Controls.Add(Me.AddNewBtn)
        Me.Frame1.Controls.Add(Me.Label22)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(10, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(424, 222)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = " Employers List "
        '
        'Find
        '
        Me.Find.BackColor = System.Drawing.SystemColors.Control
        Me.Find.Cursor = System.Windows.Forms.Cursors.Default
        Me.Find.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Find.Location = New System.Drawing.Point(336, 16)
        Me.Find.Name = "Find"
        Me.Find.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Find.Size = New System.Drawing.Size(79, 25)
        Me.Find.TabIndex = 4
        Me.Find.Text = "Find"
        Me.Find.UseVisualStyleBackColor = False
        '
        'findOrgName
        '
        Me.findOrgName.AcceptsReturn = True
        Me.findOrgName.BackColor = System.Drawing.SystemColors.Window
        Me.findOrgName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.findOrgName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.findOrgName.Location = New System.Drawing.Point(150, 16)
        Me.findOrgName.MaxLength = 50
        Me.findOrgName.Name = "findOrgName"
        Me.findOrgName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.findOrgName.Size = New System.Drawing.Size(180, 20)
        Me.findOrgName.TabIndex = 1
        '
        'lvEmps
        '
        Me.lvEmps.BackColor = System.Drawing.SystemColors.Window
        Me.lvEmps.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col1, Me.col2})
        Me.lvEmps.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvEmps.FullRowSelect = True
        Me.lvEmps.GridLines = True
        Me.lvEmps.HideSelection = False
        Me.lvEmps.Location = New System.Drawing.Point(11, 68)
        Me.lvEmps.MultiSelect = False
        Me.lvEmps.Name = "lvEmps"
        Me.lvEmps.Size = New System.Drawing.Size(319, 148)
        Me.lvEmps.TabIndex = 5
        Me.lvEmps.UseCompatibleStateImageBehavior = False
        Me.lvEmps.View = System.Windows.Forms.View.Details
        '
        'col1
        '
        Me.col1.Text = "Organisation Name"
        Me.col1.Width = 199
        '
        'col2
        '
        Me.col2.Text = "Employers Ref"
        Me.col2.Width = 96
        '
        'findEmpRef
        '
        Me.findEmpRef.AcceptsReturn = True
        Me.findEmpRef.BackColor = System.Drawing.SystemColors.Window
        Me.findEmpRef.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.findEmpRef.ForeColor = System.Drawing.SystemColors.WindowText
        Me.findEmpRef.Location = New System.Drawing.Point(150, 42)
        Me.findEmpRef.MaxLength = 50
        Me.findEmpRef.Name = "findEmpRef"
        Me.findEmpRef.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.findEmpRef.Size = New System.Drawing.Size(180, 20)
        Me.findEmpRef.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(8, 19)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(97, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Organisation Name"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.SystemColors.Control
        Me.Label22.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label22.Location = New System.Drawing.Point(8, 44)
        Me.Label22.Name = "Label22"
        Me.Label22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label22.Size = New System.Drawing.Size(102, 13)
        Me.Label22.TabIndex = 2
        Me.Label22.Text = "NEST Employer Ref"
        '
        'DeleteBtn
        '
        Me.DeleteBtn.BackColor = System.Drawing.SystemColors.Control
        Me.DeleteBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.DeleteBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DeleteBtn.Location = New System.Drawing.Point(603, 236)
        Me.DeleteBtn.Name = "DeleteBtn"
        Me.DeleteBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DeleteBtn.Size = New System.Drawing.Size(79, 25)
        Me.DeleteBtn.TabIndex = 3
        Me.DeleteBtn.Text = "Delete"
        Me.DeleteBtn.UseVisualStyleBackColor = False
        '
        'ImportBtn
        '
        Me.ImportBtn.BackColor = System.Drawing.SystemColors.Control
        Me.ImportBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImportBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ImportBtn.Location = New System.Drawing.Point(10, 236)
        Me.ImportBtn.Name = "ImportBtn"
        Me.ImportBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ImportBtn.Size = New System.Drawing.Size(110, 25)
        Me.ImportBtn.TabIndex = 5
        Me.ImportBtn.Text = "Import Employers"
        Me.ImportBtn.UseVisualStyleBackColor = False
        '
        'NESTEmployers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(785, 273)
        Me.Controls.Add(Me.ImportBtn)
        Me.Controls.Add(Me.DeleteBtn)
        Me.Controls.Add(Me.CloseBtn)
        Me.Controls.Add(Me.SaveBtn)
        Me.Controls.Add(Me.v)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(18, 83)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NESTEmployers"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "   NEST Employers"
        Me.v.ResumeLayout(False)
        Me.v.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents DeleteBtn As System.Windows.Forms.Button
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents PAYEOffNo As System.Windows.Forms.TextBox
    Public WithEvents PAYEOffRef As System.Windows.Forms.TextBox
    Public WithEvents Label21 As System.Windows.Forms.Label
    Public WithEvents findOrgName As System.Windows.Forms.TextBox
    Public WithEvents findEmpRef As System.Windows.Forms.TextBox
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label22 As System.Windows.Forms.Label
    Public WithEvents Find As System.Windows.Forms.Button
    Friend WithEvents RetCurSetupBtn As System.Windows.Forms.Button
    Public WithEvents ImportBtn As System.Windows.Forms.Button
#End Region
End Class
