Imports VELROLIXAdvancedSettings
Imports VELROLIXDataClasses
Imports AlveNia

''' <summary>
''' Payroll setup: lists the payrolls on file and adds, edits and deletes one with its PAYE
''' references, employer, contact and sender details, through the program's DataConnection.
''' </summary>
Public Class Payrolls

    Public ShowCeased As Boolean = False
    Public DataCon As DataConnection
    Public AppDataPath As String
    Public TestMode As Boolean
    Public RE_ECON As String
    Public CurrentTaxYearStartDate As Date
    Public AdvSetting As AdvSettings
    Public ImpPayroll As Delegates.ImportPayrolls

    Private PRObj As New Payroll
    ' The sender ID and password as loaded, in plain text; the record holds them encrypted.
    Private m_SenderID As String = ""
    Private m_SenderPassword As String = ""
    Private AllowLoading As Boolean = True
    Private m_IsSaving As Boolean = False

    Public Sub PrepForm()
        InitNew()
        ' False skips the autosave check, since the form was just reset to a blank record.
        PopLVR(False)
    End Sub

    Public Sub ShowPayrollV2()
        If lvPayrolls.Items.Count > 0 Then
            lvPayrolls.Items(0).Selected = True
            lvPayrolls_ItemClick(lvPayrolls.Items(0))
        Else
            InitNew()
        End If
    End Sub

    Private Sub InitNew()
        LoadData(0)
    End Sub

    Public Sub LoadData(ByVal id As Long)
        PRObj = DataCon.GetPayroll(id)
        ' A new payroll starts in the current tax year.
        If PRObj.ID <= 0 Then PRObj.CurrTaxYrEndDate = FormatXD(CurrentTaxYearStartDate.AddYears(1).AddDays(-1))

        payrollName.Text = PRObj.payrollName
        HMRCOfficeNo.Text = PRObj.HMRCOfficeNo
        HMRCOfficeRef.Text = PRObj.HMRCOfficeRef
        TaxRef.Text = PRObj.TaxRef
        SelfAssUnTaxRef.Text = PRObj.SelfAssUnTaxRef
        CorpTaxRef.Text = PRObj.CorpTaxRef
        SetDate(defDate, PRObj.defDate)
        SetDate(currTaxYearEndDate, PRObj.CurrTaxYrEndDate)
        Ceased.Checked = SToB(PRObj.Ceased)
        senderType.SelectedItem = IIf(PRObj.senderType = "", "Employer", PRObj.senderType)
        m_SenderID = AdvSetting.StringDec(PRObj.SenderID)
        m_SenderPassword = AdvSetting.StringDec(PRObj.SenderPassword)
        SenderID.Text = m_SenderID
        SenderPassword.Text = m_SenderPassword
        empName.Text = PRObj.empName
        empAddress1.Text = PRObj.empAddress1
        empAddress2.Text = PRObj.empAddress2
        empAddress3.Text = PRObj.empAddress3
        empAddress4.Text = PRObj.empAddress4
        empPostcode.Text = PRObj.empPostcode
        ContactTtl.Text = PRObj.ContactTtl
        ContactFore1.Text = PRObj.ContactFore1
        ContactFore2.Text = PRObj.ContactFore2
        ContactSur.Text = PRObj.ContactSur
        contactTelNo.Text = PRObj.contactTelNo
    End Sub

    Private Sub SetDate(ByVal D As DateTimePicker, ByVal S As String)
        If IsDate(S) Then D.Value = CDate(S)
        D.Checked = IsDate(S)
    End Sub

    Private Function GetDate(ByVal D As DateTimePicker) As String
        If Not D.Checked Then Return ""
        Return FormatXD(D.Value)
    End Function

    ''' <summary>
    ''' Writes the boxes into the record and saves it; a new record gets its ID here.
    ''' </summary>
    Private Sub SavePRRec()
        PRObj.payrollName = Trim(payrollName.Text)
        PRObj.HMRCOfficeNo = Trim(HMRCOfficeNo.Text)
        PRObj.HMRCOfficeRef = Trim(HMRCOfficeRef.Text)
        PRObj.TaxRef = Trim(TaxRef.Text)
        PRObj.SelfAssUnTaxRef = Trim(SelfAssUnTaxRef.Text)
        PRObj.CorpTaxRef = Trim(CorpTaxRef.Text)
        PRObj.defDate = GetDate(defDate)
        PRObj.CurrTaxYrEndDate = GetDate(currTaxYearEndDate)
        PRObj.Ceased = IIf(Ceased.Checked, "yes", "no")
        PRObj.senderType = senderType.Text
        ' Re-encrypted only when changed, so an untouched credential is not rewritten.
        If SenderID.Text <> m_SenderID Then PRObj.SenderID = AdvSetting.StringEnc(Trim(SenderID.Text))
        If SenderPassword.Text <> m_SenderPassword Then PRObj.SenderPassword = AdvSetting.StringEnc(SenderPassword.Text)
        PRObj.empName = Trim(empName.Text)
        PRObj.empAddress1 = Trim(empAddress1.Text)
        PRObj.empAddress2 = Trim(empAddress2.Text)
        PRObj.empAddress3 = Trim(empAddress3.Text)
        PRObj.empAddress4 = Trim(empAddress4.Text)
        PRObj.empPostcode = Trim(empPostcode.Text)
        PRObj.ContactTtl = Trim(ContactTtl.Text)
        PRObj.ContactFore1 = Trim(ContactFore1.Text)
        PRObj.ContactFore2 = Trim(ContactFore2.Text)
        PRObj.ContactSur = Trim(ContactSur.Text)
        PRObj.contactTelNo = Trim(contactTelNo.Text)
        DataCon.SavePayroll(PRObj)
        m_SenderID = SenderID.Text
        m_SenderPassword = SenderPassword.Text
    End Sub

    ''' <summary>
    ''' A payroll is not saved without a name.
    ''' </summary>
    Private Function AutoSave() As Boolean
        If Trim(payrollName.Text) = "" Then
            MsgBox("Please enter a valid Payroll Name.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "   Missing Value")
            payrollName.Focus()
            Return False
        End If
        SavePRRec()
        Return True
    End Function

    Private Function Save() As Boolean
        If Not AutoSave() Then Return False
        ' Tells the user what the returns will still need.
        VELROLIXBase.ValidatePayroll(DataCon, PRObj.ID, AdvSetting.ReqSenderID, AdvSetting.ReqSenderPassword, "   Payroll Details")
        Dim ID As Long = PRObj.ID
        If Not PopLVR(False) Then Return False
        ShowPayroll(ID)
        Return True
    End Function

    ''' <summary>
    ''' A stored payroll never counts as blank; a new one is blank while every box is empty.
    ''' </summary>
    Private ReadOnly Property IsBlank As Boolean
        Get
            If PRObj.ID > 0 Then Return False
            For Each T As TextBox In New TextBox() {payrollName, HMRCOfficeNo, HMRCOfficeRef, TaxRef, SelfAssUnTaxRef, CorpTaxRef,
                    SenderID, SenderPassword, empName, empAddress1, empAddress2, empAddress3, empAddress4, empPostcode,
                    ContactTtl, ContactFore1, ContactFore2, ContactSur, contactTelNo}
                If T.Text <> "" Then Return False
            Next
            Return True
        End Get
    End Property

    ''' <summary>
    ''' True when it is fine to move away from the current payroll: nothing entered, a save
    ''' running, or the autosave done.
    ''' </summary>
    Private Function ChkTouched() As Boolean
        If m_IsSaving Then Return True
        If IsBlank Then Return True
        If Not AutoSave() Then Return False
        Dim LI As ListViewItem = lvItem(PRObj.ID)
        If LI Is Nothing Then LI = lvPayrolls.Items.Add(PRObj.payrollName) : LI.SubItems.Add("") : LI.Tag = CStr(PRObj.ID)
        LI.Text = PRObj.payrollName
        LI.SubItems(1).Text = PRObj.HMRCOfficeRef
        Return True
    End Function

    Private Function lvItem(ByVal ID As Long) As ListViewItem
        For Each L As ListViewItem In lvPayrolls.Items
            If CLongS(L.Tag) = ID Then Return L
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reloads the list from the search boxes. False only when incSave is set and the current
    ''' payroll could not be autosaved.
    ''' </summary>
    Private Function PopLVR(ByVal incSave As Boolean) As Boolean
        If incSave AndAlso Not ChkTouched() Then Return False
        DataCon.PopulatePRLv(lvPayrolls, Trim(findPRName.Text), Trim(findPRRef.Text), Not ShowCeased)
        Return True
    End Function

    Public Sub ShowPayroll(ByVal ID As Long)
        AllowLoading = False
        Dim LI As ListViewItem = lvItem(ID)
        If LI IsNot Nothing Then LI.Selected = True : LI.EnsureVisible()
        AllowLoading = True
        LoadData(ID)
    End Sub

    Private Sub lvPayrolls_ItemClick(ByVal Item As ListViewItem)
        ' If the current payroll cannot be autosaved, its row is selected again.
        If CLongS(Item.Tag) <> PRObj.ID And AllowLoading Then
            If ChkTouched() Then
                LoadData(CLongS(Item.Tag))
            ElseIf PRObj.ID > 0 Then
                ShowPayroll(PRObj.ID)
            End If
        End If
    End Sub

    Private Sub lvPayrolls_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lvPayrolls.Click
        If lvPayrolls.SelectedItems.Count > 0 Then lvPayrolls_ItemClick(lvPayrolls.SelectedItems(0))
    End Sub

    Private Sub AddNewBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddNewBtn.Click
        If ChkTouched() Then
            lvPayrolls.SelectedItems.Clear()
            InitNew()
            payrollName.Focus()
        End If
    End Sub

    Private Sub SaveBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveBtn.Click
        If m_IsSaving Then Exit Sub
        m_IsSaving = True
        Try
            Save()
        Finally
            m_IsSaving = False
        End Try
    End Sub

    Private Sub DeleteBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteBtn.Click
        ' A payroll never saved has nothing to delete; the form is just cleared.
        If PRObj.ID > 0 Then
            If MsgBox("Are you sure that you want to delete this payroll?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "   Delete Payroll") <> MsgBoxResult.Yes Then Exit Sub
            DataCon.DeletePayroll(PRObj)
        End If
        InitNew()
        PopLVR(False)
        ShowPayrollV2()
    End Sub

    Private Sub CloseBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Sub Payrolls_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Entered details are kept: the form does not close until they can be saved.
        If Not IsBlank AndAlso Not AutoSave() Then e.Cancel = True
    End Sub

    Private Sub Find_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Find.Click
        If PopLVR(True) Then ShowPayrollV2()
    End Sub

    Private Sub find_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles findPRName.KeyDown, findPRRef.KeyDown
        If e.KeyData = Keys.Enter AndAlso PopLVR(True) Then ShowPayrollV2()
    End Sub

    Private Sub Upper_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles HMRCOfficeRef.KeyPress, TaxRef.KeyPress, findPRRef.KeyPress, empPostcode.KeyPress
        e.KeyChar = UCase(e.KeyChar)
    End Sub

    Private Sub ImportPRBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportPRBtn.Click
        If ImpPayroll Is Nothing Then Exit Sub
        If ChkTouched() AndAlso ImpPayroll.Invoke() AndAlso PopLVR(False) Then ShowPayrollV2()
    End Sub

End Class
