''' <summary>
''' Asks the user to confirm the submission of the listed files
''' </summary>
Public Class frmIRME
    Inherits System.Windows.Forms.Form

    '''<summary>
    '''Determines if user elected to continue (True) or exit the process (False)
    '''</summary>
    Public OK As Boolean = False

    ''' <summary>
    ''' Handles user opting to continue
    ''' </summary>
    ''' <param name="sender">Standard form OnClick parameter</param>
    ''' <param name="e">Standard form OnClick parameter</param>
    Private Sub YesBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YesBtn.Click
        ' User wants to continue
        OK = True
        ' Bring the form to the close event and close down
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles user opting to cancel the request
    ''' </summary>
    ''' <param name="sender">Standard form OnClick parameter</param>
    ''' <param name="e">Standard form OnClick parameter</param>
    Private Sub NoBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoBtn.Click
        ' Bring the form to the close event and close down; NO we do not want to continue
        Me.Close()
    End Sub
End Class
