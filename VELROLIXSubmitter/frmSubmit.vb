''' <summary>Shows what the submitter is doing and what the gateway answered, errors included.</summary>
Friend Class frmSubmit
    Inherits Form
    Friend lblDesc As New Label With {.Dock = DockStyle.Top, .Height = 40}
    Friend lstLog As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True}
    Friend WithEvents btnClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .Enabled = False}

    Public Sub New(ByVal Title As String, ByVal Desc As String)
        Text = "Submit " & Title
        Size = New Size(640, 360)
        lblDesc.Text = Desc
        Controls.Add(lstLog)
        Controls.Add(lblDesc)
        Controls.Add(btnClose)
    End Sub

    Public Sub Log(ByVal Msg As String)
        For Each L As String In Msg.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            lstLog.Items.Add(L)
        Next
        lstLog.TopIndex = Math.Max(0, lstLog.Items.Count - 1)
        Application.DoEvents()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
