''' <summary>
''' The Folder Auto Import settings: the folders, whether the import runs, merging, when a run
''' stops, and the e-mails sent after it. They are read from and written to SettingObj.
''' </summary>
Public Class AFSettings
    ''' <summary>
    ''' Must be set before the form loads, because Load reads it with no Nothing check; OK then
    ''' writes the edited values back into this same object.
    ''' </summary>
    Public SettingObj As cAutoFolder
    ''' <summary>
    ''' Stays False unless OK is clicked, so the caller can check it after the form closes to learn
    ''' whether SettingObj was changed.
    ''' </summary>
    Public IsUpdated As Boolean = False

    ''' <summary>
    ''' Copies each setting into its control; it pairs one-for-one with OKBtn_Click, so a new
    ''' setting needs a line in both.
    ''' </summary>
    Private Sub AFSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        With SettingObj
            chkEnabled.Checked = .AIFEnabled
            fldrToProcess.SetPath(.FldrToProcess)
            fldrProcessed.SetPath(.FldrProcessed)
            chkMergeFPS.Checked = .MergeFPS
            chkMergeEPS.Checked = .MergeEPS
            chkQuitPayroll.Checked = .QuitPayroll
            chkQuitValidation.Checked = .QuitValidation
            chkQuitSubmission.Checked = .QuitSubmission
            chkEmailComp.Checked = .EmailComp
            txtEmailComp.Text = .EmailCompAddress
            chkEmailFail.Checked = .EmailFail
            txtEmailFail.Text = .EmailFailAddress
            txtFromName.Text = .EmailSenderName
            txtFromAddress.Text = .EmailSenderAddress
            txtServer.Text = .EmailServer
            txtPort.Text = .EmailPort
        End With
    End Sub

    Private Sub OKBtn_Click(sender As Object, e As EventArgs) Handles OKBtn.Click
        With SettingObj
            .AIFEnabled = chkEnabled.Checked
            .FldrToProcess = fldrToProcess.Folder
            .FldrProcessed = fldrProcessed.Folder
            .MergeFPS = chkMergeFPS.Checked
            .MergeEPS = chkMergeEPS.Checked
            .QuitPayroll = chkQuitPayroll.Checked
            .QuitValidation = chkQuitValidation.Checked
            .QuitSubmission = chkQuitSubmission.Checked
            .EmailComp = chkEmailComp.Checked
            .EmailCompAddress = txtEmailComp.Text
            .EmailFail = chkEmailFail.Checked
            .EmailFailAddress = txtEmailFail.Text
            .EmailSenderName = txtFromName.Text
            .EmailSenderAddress = txtFromAddress.Text
            .EmailServer = txtServer.Text
            .EmailPort = txtPort.Text
        End With
        ' Set only here, so Cancel or closing the window leaves it False.
        IsUpdated = True
        Close()
    End Sub

    ''' <summary>
    ''' Discards the edits, which exist only in the controls; SettingObj keeps its loaded values.
    ''' </summary>
    Private Sub CancelBtn_Click(sender As Object, e As EventArgs) Handles CancelBtn.Click
        Close()
    End Sub
End Class
