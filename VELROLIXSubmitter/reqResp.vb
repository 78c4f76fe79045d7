''' <summary>
''' Asks the gateway for the responses still awaited for earlier submissions (the ones in
''' ListView1, Tag = subID), keeps each receipt or error beside its document and records it.
''' </summary>
Public Class reqResp
    Inherits Form
    ''' <summary>
    ''' Source of the submission records: RequestResponse reads one by its ID, and KeepAnswer
    ''' records the answer in it.
    ''' </summary>
    Public SData As VELROLIXSubmissions.cDataAccess
    Public LoadPRDataForDPS As LoadPRDataForDPS
    Public MoveReceipt As MoveReceipt
    Public NextFileName As NextFileName
    Public UpdStats As Misc.UpdateSubmitStatistics
    Public ClearSubOnError As Boolean
    ''' <summary>
    ''' Called with the submission ID as text, only for an error answer and only when
    ''' ClearSubOnError is set.
    ''' </summary>
    Public ClearSub As ClearSubmitted
    Public APP_REF, AppDataPath, SubServer, SERVSTAT, AppRef As String
    ''' <summary>
    ''' The caller fills the rows: each Tag must convert to Long as the submission ID, and
    ''' SubItems(3) is the Status column, since the constructor adds the columns in the order
    ''' Payroll, Type, Sent, Status, Correlation ID.
    ''' </summary>
    Public ListView1 As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
    Private lblInfo As New Label With {.Dock = DockStyle.Top, .Height = 36, .Text = "These submissions are still waiting for the Government Gateway's response."}
    Private WithEvents btnRequest As New Button With {.Text = "Request Responses", .Dock = DockStyle.Bottom}
    Private WithEvents btnClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Request Responses"
        Size = New Size(760, 380)
        StartPosition = FormStartPosition.CenterParent
        For Each H As String In {"Payroll", "Type", "Sent", "Status", "Correlation ID"}
            ListView1.Columns.Add(H, If(H = "Correlation ID", 250, 110))
        Next
        ' ListView1 goes first, so the docked label and buttons take their edges and the list
        ' fills the space left.
        Controls.Add(ListView1)
        Controls.Add(lblInfo)
        Controls.Add(btnRequest)
        Controls.Add(btnClose)
    End Sub

    Private Sub btnRequest_Click(sender As Object, e As EventArgs) Handles btnRequest.Click
        Cursor = Cursors.WaitCursor
        For Each I As ListViewItem In ListView1.Items
            ' Only rows still reading AWAITING are polled, and the cell takes the new status, so a
            ' second click skips the rows already answered; e.g. AWAITING, then a "response"
            ' answer, gives SUCCESS.
            If I.SubItems(3).Text = VELROLIXSubmissions.cDataAccess.AWAITING Then I.SubItems(3).Text = RequestResponse(CLng(I.Tag))
            ' Lets the form repaint between polls, each of which waits on the network.
            Application.DoEvents()
        Next
        Cursor = Cursors.Default
    End Sub

    ''' <summary>One poll for one submission; gives its status afterwards.</summary>
    Private Function RequestResponse(ByVal SubID As Long) As String
        Dim R As Dictionary(Of String, Object) = SData.GetSubmission(SubID)
        Dim Typ As String = CStr(R("SubmissionType"))
        Try
            ' Polls SubServer itself, with the class and correlation ID saved when the document
            ' was sent.
            Dim A As XMLData.Answer = Post(SubServer, XMLTasks.PollMsg(CStr(R("ClassString")), CStr(R("CorrelationID"))))
            ' An acknowledgement or any other qualifier means the answer is not ready: nothing is
            ' kept and the row stays AWAITING.
            If A.Qualifier <> "response" AndAlso A.Qualifier <> "error" Then Return VELROLIXSubmissions.cDataAccess.AWAITING
            ' The record points at the copy kept as sent ("Sub <correlation ID> <name>"): the answer is kept under the document's name.
            Dim XMLFile As String = CStr(R("xmlFile")).Replace("Sub " & CStr(R("CorrelationID")) & " ", "")
            ' Used only when the record holds no file name.
            If XMLFile = "" AndAlso NextFileName IsNot Nothing Then XMLFile = NextFileName(Typ, CStr(R("SenderID")), "")
            ' The answer is recorded against SubID; the name KeepAnswer returns is not used here.
            KeepAnswer(SData, SubID, A, XMLFile, SubServer)
            Dim Status As String = If(A.Qualifier = "response", "SUCCESS", "ERROR")
            If UpdStats IsNot Nothing Then UpdStats(CStr(R("CorrelationID")), Status, A.Errors)
            If Status = "SUCCESS" Then
                If MoveReceipt IsNot Nothing Then MoveReceipt(Typ)
            Else
                If ClearSubOnError AndAlso ClearSub IsNot Nothing Then ClearSub(CStr(SubID))
                MsgBox("The " & Typ & " was rejected:" & vbCrLf & A.Errors, MsgBoxStyle.Exclamation, Text)
            End If
            Return Status
        Catch ex As Exception
            ' The failure is reported and the row stays AWAITING, so the next click tries again.
            MsgBox("The Government Gateway could not be reached: " & ex.Message, MsgBoxStyle.Exclamation, Text)
            Return VELROLIXSubmissions.cDataAccess.AWAITING
        End Try
    End Function

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
