Imports System.Text.RegularExpressions

Public Class EXBNamespace
    ''' <summary>
    ''' Closing is cancelled until the address is valid; only then is it saved.
    ''' </summary>
    Private Sub EXBNamespace_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim valid As Boolean = False

        ' A rejected value shows a message and puts focus back in the text box so it can be
        ' corrected.
        If Not ValidNamespace(EXBNameSpace.Text) Then
            MsgBox("Please enter a valid namespace", MsgBoxStyle.Information, "   Invalid Option")
            EXBNameSpace.Focus()
        Else
            valid = True
        End If

        If valid Then
            Properties.EXBNS = EXBNameSpace.Text
        Else
            ' Cancelling keeps the form open, so the CloseBtn click's Close call also cannot
            ' dismiss it while the text is invalid.
            e.Cancel = True
        End If
    End Sub

    Private Sub EXBNamespace_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The stored value is loaded, so closing without edits passes only if that value already
        ' matches the pattern.
        EXBNameSpace.Text = Properties.EXBNS
    End Sub

    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Function ValidNamespace(s As String) As Boolean
        ValidNamespace = False

        ' Empty text, and Nothing (which VB compares as equal to ""), returns False.
        If s <> "" Then
            If Regex.IsMatch(s, "^http[s]?://.*$", RegexOptions.IgnoreCase) Then
                ValidNamespace = True
            End If
        End If
    End Function
End Class
