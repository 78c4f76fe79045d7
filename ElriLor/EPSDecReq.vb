''' <summary>
''' OK sets IsOk to True and closes the dialog. Every close, including Cancel, invokes SetBoxs with
''' this form, and the caller can check IsOk inside that delegate.
''' </summary>
Public Class EPSDecReq
    Public SetBoxs As SetBoxs
    Public IsOk As Boolean = False
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Close()
    End Sub

    Private Sub OkBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkBtn.Click
        IsOk = True
        Close()
    End Sub

    Private Sub EPSDecReq_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SetBoxs.Invoke(Me)
    End Sub
End Class
