''' <summary>Lists the rows an import rejected and why.</summary>
Public Class frmExc

    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Close()
    End Sub

End Class
