''' <summary>
''' Handles the collection of an ECON
''' </summary>
Public Class frmECON
    Inherits System.Windows.Forms.Form

    '''<summary>
    '''Determines if user elected to continue (True) or exit the process (False)
    '''</summary>
    Public IsOK As Boolean = False
    ''' <summary>
    ''' Stays empty unless Ok passed validation; read it only when IsOK is True.
    ''' </summary>
    Public ECON As String = ""

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        ' Leaves IsOK False, as closing the window does, so the caller treats it as exit.
        Me.Close()
    End Sub

    Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click
        ' Check the ECON
        Dim FailReason As String = ""
        If TextBox1.Text = "" Then
            ' Do not allow a blank ECON
            MsgBox("Please enter a valid ECON", MsgBoxStyle.Exclamation, "Invalid Value")
            Return
        End If
        ' The box upper-cases typed input, so validation sees capitals.
        If Not Validation.ValidECON(TextBox1.Text, FailReason) Then
            MsgBox(FailReason, MsgBoxStyle.Exclamation, "Invalid Value")
            Return
        Else
            ' Set the ECON
            ECON = TextBox1.Text
            ' Note user has clicked OK
            IsOK = True
            ' Bring the form to the close event and close down
            Me.Close()
        End If
    End Sub
End Class
