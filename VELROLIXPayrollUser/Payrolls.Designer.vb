<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Payrolls
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public WithEvents Frame1 As GroupBox
    Public WithEvents findPRName As TextBox
    Public WithEvents findPRRef As TextBox
    Public WithEvents Find As Button
    Public WithEvents lvPayrolls As ListView
    Public WithEvents AddNewBtn As Button
    Public WithEvents grpPR As GroupBox
    Public WithEvents payrollName As TextBox
    Public WithEvents HMRCOfficeNo As TextBox
    Public WithEvents HMRCOfficeRef As TextBox
    Public WithEvents TaxRef As TextBox
    Public WithEvents SelfAssUnTaxRef As TextBox
    Public WithEvents CorpTaxRef As TextBox
    Public WithEvents lbldefDate As Label
    Public WithEvents defDate As DateTimePicker
    Public WithEvents lblcurrTaxYearEndDate As Label
    Public WithEvents currTaxYearEndDate As DateTimePicker
    Public WithEvents Ceased As CheckBox
    Public WithEvents grpSender As GroupBox
    Public WithEvents senderType As ComboBox
    Public WithEvents SenderID As TextBox
    Public WithEvents SenderPassword As TextBox
    Public WithEvents grpEmp As GroupBox
    Public WithEvents empName As TextBox
    Public WithEvents empAddress1 As TextBox
    Public WithEvents empAddress2 As TextBox
    Public WithEvents empAddress3 As TextBox
    Public WithEvents empAddress4 As TextBox
    Public WithEvents empPostcode As TextBox
    Public WithEvents grpContact As GroupBox
    Public WithEvents ContactTtl As TextBox
    Public WithEvents ContactFore1 As TextBox
    Public WithEvents ContactFore2 As TextBox
    Public WithEvents ContactSur As TextBox
    Public WithEvents contactTelNo As TextBox
    Public WithEvents ImportPRBtn As Button
    Public WithEvents SaveBtn As Button
    Public WithEvents DeleteBtn As Button
    Public WithEvents CloseBtn As Button

    ' The form is laid out here in code; it has no resources.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.SuspendLayout()

        Me.Frame1 = NewGroup(" Payrolls List ", 8, 8, 300, 400)
        Me.findPRName = NewText(Frame1, "Payroll Name", 20, 120, 50, 90)
        Me.findPRRef = NewText(Frame1, "PAYE Ref", 46, 120, 10, 90)
        Me.Find = NewButton(Frame1, "Find", 216, 18, 76)
        Me.lvPayrolls = New ListView With {.Location = New Point(8, 74), .Size = New Size(284, 288), .View = View.Details,
            .FullRowSelect = True, .GridLines = True, .HideSelection = False, .MultiSelect = False, .Sorting = SortOrder.Ascending}
        Me.lvPayrolls.Columns.Add("Payroll Name", 180)
        Me.lvPayrolls.Columns.Add("PAYE Ref", 90)
        Me.Frame1.Controls.Add(Me.lvPayrolls)
        Me.AddNewBtn = NewButton(Frame1, "Add New", 8, 368, 80)

        Me.grpPR = NewGroup(" Payroll Details ", 316, 8, 330, 232)
        Me.payrollName = NewText(grpPR, "Payroll Name", 20, 190, 50)
        Me.HMRCOfficeNo = NewText(grpPR, "PAYE Reference", 46, 50, 3)
        Me.HMRCOfficeRef = NewText(grpPR, "", 46, 128, 10)
        Me.HMRCOfficeRef.Left = 192
        grpPR.Controls.Add(New Label With {.Text = "/", .Location = New Point(181, 49), .AutoSize = True})
        Me.TaxRef = NewText(grpPR, "Accounts Office Ref", 72, 190, 13)
        Me.SelfAssUnTaxRef = NewText(grpPR, "SA UTR", 98, 190, 10)
        Me.CorpTaxRef = NewText(grpPR, "COTAX Ref", 124, 190, 10)
        Me.defDate = NewDate(grpPR, 150)
        Me.lbldefDate = LabelOf(grpPR, "Default Pay Date", 150)
        Me.currTaxYearEndDate = NewDate(grpPR, 176)
        Me.lblcurrTaxYearEndDate = LabelOf(grpPR, "Tax Year End", 176)
        Me.Ceased = New CheckBox With {.Text = "Payroll has ceased", .Location = New Point(130, 202), .AutoSize = True}
        Me.grpPR.Controls.Add(Me.Ceased)

        Me.grpSender = NewGroup(" Sender Details ", 316, 246, 330, 104)
        Me.senderType = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(130, 20), .Size = New Size(190, 21)}
        Me.senderType.Items.AddRange(New Object() {"Employer", "Agent", "Bureau", "Company", "Partnership", "Trust", "Individual", "Government", "Acting in Capacity", "Other"})
        Me.grpSender.Controls.Add(Me.senderType)
        LabelOf(grpSender, "Sender Type", 20)
        Me.SenderID = NewText(grpSender, "Sender ID", 46, 190, 100)
        Me.SenderPassword = NewText(grpSender, "Sender Password", 72, 190, 100)
        Me.SenderPassword.PasswordChar = "*"c

        Me.grpEmp = NewGroup(" Employer ", 654, 8, 330, 182)
        Me.empName = NewText(grpEmp, "Employer Name", 20, 190, 100)
        Me.empAddress1 = NewText(grpEmp, "Address", 46, 190, 35)
        Me.empAddress2 = NewText(grpEmp, "", 72, 190, 35)
        Me.empAddress3 = NewText(grpEmp, "", 98, 190, 35)
        Me.empAddress4 = NewText(grpEmp, "", 124, 190, 35)
        Me.empPostcode = NewText(grpEmp, "Postcode", 150, 100, 10)

        Me.grpContact = NewGroup(" Contact ", 654, 196, 330, 154)
        Me.ContactTtl = NewText(grpContact, "Title", 20, 60, 4)
        Me.ContactFore1 = NewText(grpContact, "Forename", 46, 190, 35)
        Me.ContactFore2 = NewText(grpContact, "Second Forename", 72, 190, 35)
        Me.ContactSur = NewText(grpContact, "Surname", 98, 190, 35)
        Me.contactTelNo = NewText(grpContact, "Telephone", 124, 190, 30)

        Me.ImportPRBtn = NewButton(Me, "Import Payrolls", 8, 416, 110)
        Me.ImportPRBtn.Visible = False
        Me.SaveBtn = NewButton(Me, "Save", 738, 416, 79)
        Me.DeleteBtn = NewButton(Me, "Delete", 821, 416, 79)
        Me.CloseBtn = NewButton(Me, "Close", 904, 416, 79)

        Me.Controls.AddRange(New Control() {Me.Frame1, Me.grpPR, Me.grpSender, Me.grpEmp, Me.grpContact})
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(992, 452)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Payrolls"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "   Payrolls"
        Me.ResumeLayout(False)
    End Sub

    Private Function NewGroup(T As String, X As Integer, Y As Integer, W As Integer, H As Integer) As GroupBox
        Return New GroupBox With {.Text = T, .Location = New Point(X, Y), .Size = New Size(W, H)}
    End Function

    Private Function LabelOf(G As Control, T As String, Y As Integer, Optional X As Integer = 130) As Label
        Dim L As New Label With {.Text = T, .Location = New Point(8, Y + 3), .Size = New Size(X - 10, 17)}
        G.Controls.Add(L)
        Return L
    End Function

    Private Function NewText(G As Control, T As String, Y As Integer, W As Integer, MaxLen As Integer, Optional X As Integer = 130) As TextBox
        If T <> "" Then LabelOf(G, T, Y, X)
        Dim TB As New TextBox With {.Location = New Point(X, Y), .Size = New Size(W, 20), .MaxLength = MaxLen}
        G.Controls.Add(TB)
        Return TB
    End Function

    ' A date box with a tick box: unticked, the date is left blank.
    Private Function NewDate(G As Control, Y As Integer) As DateTimePicker
        Dim D As New DateTimePicker With {.Location = New Point(130, Y), .Size = New Size(130, 20), .Format = DateTimePickerFormat.Short, .ShowCheckBox = True}
        G.Controls.Add(D)
        Return D
    End Function

    Private Function NewButton(G As Control, T As String, X As Integer, Y As Integer, W As Integer) As Button
        Dim B As New Button With {.Text = T, .Location = New Point(X, Y), .Size = New Size(W, 25)}
        G.Controls.Add(B)
        Return B
    End Function

End Class
