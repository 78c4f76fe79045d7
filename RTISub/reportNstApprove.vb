Imports VELROLIXDataClasses

''' <summary>
''' Contribution schedules: lists the NEST contribution schedules (NESTContributionSchedules) by
''' employer, status and earnings period end, and sends the approval for payment of the chosen
''' schedules awaiting it. The NEST service's answer sets a schedule APPROVED (NESTMods.ProcessNESTFile).
''' </summary>
Public Class reportNstApprove

    Const NestPWD As String = "ENCRYPTION_KEY_PLACEHOLDER"
    ''' <summary>
    ''' Filled once when the form loads and keyed so that the upper-cased text of a schedule row
    ''' finds that row's employer during approval.
    ''' </summary>
    Private Emps As Dictionary(Of String, NestEmpRef)

    Private Sub reportNstApprove_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Emps = My.Application.DataCon.PopulateNestList()
        ' ID 0 means all employers: ListScheds sends an empty employer filter whenever the
        ' selected ID is not above 0.
        cbEmp.Items.Add(New LstItem("(All employers)", 0))
        For Each R As NestEmpRef In Emps.Values
            cbEmp.Items.Add(New LstItem(R.OrganisationName & " (" & R.EmployerRef & ")", R.ID))
        Next
        cbEmp.SelectedIndex = 0
        cbStatus.Items.AddRange({"", NESTMods.NEST_STAT_AA, NESTMods.NEST_STAT_AP, NESTMods.NEST_STAT_ER})
        ' Index 0 is an empty entry. Index 1 picks NEST_STAT_AA, the only status that
        ' ApproveBtn_Click acts on.
        cbStatus.SelectedIndex = 1
        ListScheds()
    End Sub

    Private Sub ListScheds()
        Dim ID As Long = CType(cbEmp.SelectedItem, LstItem).ID
        ' The date boxes are passed on as their raw text.
        My.Application.DataCon.ListContSchedules(lvScheds, cbStatus.Text, IIf(ID > 0, CStr(ID), ""), FromDate.Text, ToDate.Text)
    End Sub

    Private Sub ListBtn_Click(sender As Object, e As EventArgs) Handles ListBtn.Click
        ListScheds()
    End Sub

    Private Sub ApproveBtn_Click(sender As Object, e As EventArgs) Handles ApproveBtn.Click
        If Not Licensing.CheckTest() Then Exit Sub
        Dim Lst As New List(Of ListViewItem)
        For Each LI As ListViewItem In lvScheds.CheckedItems
            ' A ticked row whose sixth column holds any status other than NEST_STAT_AA is skipped.
            If LI.SubItems(5).Text <> NESTMods.NEST_STAT_AA Then Continue For
            ' The row's upper-cased text must be a key of Emps as it was at load time, or this
            ' dictionary lookup throws.
            Dim R As NestEmpRef = Emps(UCase(LI.Text))
            Dim Enc As New Encryptor
            ' The stored credentials are encrypted. An empty stored value stays empty and is not
            ' decrypted.
            Dim UID As String = IIf(R.UserID <> "", Enc.DecryptString(R.UserID, NestPWD), "")
            Dim Pwd As String = IIf(R.UserPass <> "", Enc.DecryptString(R.UserPass, NestPWD), "")
            ' When PromptForNESTDetails is on, the sender ID and password from the advanced
            ' settings replace the stored ones, each only when its own Req flag is set.
            If My.Application.AdvSetting.PromptForNESTDetails Then
                If My.Application.AdvSetting.ReqSenderID Then UID = My.Application.AdvSetting.NESTSenderID
                If My.Application.AdvSetting.ReqSenderPassword Then Pwd = My.Application.AdvSetting.NESTSenderPassword
            End If
            Dim Fldr As String = Properties.NESTAEFolder
            ' With no folder configured, the system temp folder is used. CreateDirectory makes the
            ' folder if it is missing.
            If Fldr = "" Then Fldr = IO.Path.GetTempPath()
            IO.Directory.CreateDirectory(Fldr)
            Dim F As String = IO.Path.Combine(Fldr, NESTMods.NEST_ApprovePayment & " " & LI.SubItems(2).Text & ".xml")
            Dim X As New ElriLor.cNEST
            ' The amount is column four with "£" and commas removed, read by Val. For example,
            ' "£1,234.50" becomes 1234.5. Val stops at the first character that is not numeric.
            X.StartDocApprove(LI.Text, LI.SubItems(2).Text, CDec(Val(LI.SubItems(3).Text.Replace("£", "").Replace(",", ""))), "")
            X.CloseFile(F)
            Dim Rec() As String = Nothing, Errs() As String = Nothing, Subs() As String = Nothing, IsRA() As Boolean = Nothing
            Dim Excs As List(Of ListViewItem) = Nothing
            ' Sends this one schedule's file with one-element arrays. ProcessNESTFile handles the
            ' answer, ProcessExceptions handles the problems, and Excs receives the rows that were
            ' reported back.
            VELROLIXSubmitter.cNESTSubmit.SubmitFile(NESTMods.NESTSERVER, NESTMods.NESTApprovePayment, {F}, {UID}, {Pwd}, Properties.PRODNM, Properties.PRODVER, {""},
                        Properties.IsVista, My.Application.AdvSetting.BSSubType = "C", NESTMods.NESTBatchSize, {1}, Licensing.LicNo, Licensing.SerNo, Licensing.AppRef,
                        Properties.SERVSTAT = "1", Properties.StatServer, Properties.xmlPath, {LI.Text}, Rec, NESTMods.NEST_ApprovePayment, AddressOf NESTMods.ProcessNESTFile,
                        IsRA, True, {CLng(LI.Tag)}, AddressOf NESTMods.ProcessExceptions, {CLng(LI.Tag)}, Errs, Subs, {LI.SubItems(1).Text}, Excs, Properties.UserSettingsFile,
                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Exceptions are gathered across all rows so that a single message is shown after the
            ' loop.
            If Excs IsNot Nothing Then Lst.AddRange(Excs)
        Next
        If Lst.Count > 0 Then
            MsgBox(String.Join(vbNewLine, Lst.Select(Function(I) I.SubItems(1).Text & ": " & I.SubItems(4).Text)), MsgBoxStyle.Exclamation, "   Approve Contribution Schedules")
        End If
        ' Lists again so that status changes made while the answers were processed are shown.
        ListScheds()
    End Sub

    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Close()
    End Sub
End Class
