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

    ''' <summary>
    ''' The auto import submits on its worker thread. The screen is then shown, written to and
    ''' finished on the thread of the program's open window, which owns the display.
    ''' </summary>
    Private ReadOnly Owner As Form = If(Application.OpenForms.Count > 0, Application.OpenForms(0), Nothing)

    Public Shadows Sub Show()
        If Owner IsNot Nothing AndAlso Owner.InvokeRequired Then Owner.Invoke(New MethodInvoker(AddressOf MyBase.Show)) Else MyBase.Show()
    End Sub

    ''' <summary>The submission is over: the screen can be closed, and with CloseScreen it closes.</summary>
    Public Sub Done(ByVal CloseScreen As Boolean)
        If InvokeRequired Then Invoke(New Action(Of Boolean)(AddressOf Done), CloseScreen) : Exit Sub
        btnClose.Enabled = True
        If CloseScreen Then Close()
    End Sub

    Public Sub Log(ByVal Msg As String)
        If InvokeRequired Then Invoke(New Action(Of String)(AddressOf Log), Msg) : Exit Sub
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
