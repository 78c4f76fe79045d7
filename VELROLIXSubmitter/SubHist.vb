Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' The submissions of a payroll, newest first: view the document sent or the answer kept, and
''' request the responses still awaited.
''' </summary>
Public Class SubHist
    Inherits Form
    ''' <summary>
    ''' Set by the caller before showing the form and handed on unchanged to reqResp; APP_REF and
    ''' AppDataPath locate the payroll database.
    ''' </summary>
    Public APP_REF, AppRef, AppDataPath, SubServer, SERVSTAT As String
    ''' <summary>
    ''' Must be set before the form loads, because SubHist_Load calls it to fill the payroll list.
    ''' </summary>
    Public PopulatePRCB As PopulatePRCB
    Public LoadPRDataForDPS As LoadPRDataForDPS
    Public MoveReceipt As MoveReceipt
    Public NextFileName As NextFileName
    Public UpdStats As Misc.UpdateSubmitStatistics
    Private WithEvents cbPayroll As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private lvSubs As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False}
    Private WithEvents btnViewSub As New Button With {.Text = "View Submission", .Dock = DockStyle.Bottom}
    Private WithEvents btnViewResp As New Button With {.Text = "View Response", .Dock = DockStyle.Bottom}
    Private WithEvents btnRequest As New Button With {.Text = "Request Responses", .Dock = DockStyle.Bottom}
    Private WithEvents btnClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom}
    ''' <summary>
    ''' Maps payroll ID (the combo item data) to its name, so list rows show names instead of
    ''' SenderID numbers.
    ''' </summary>
    Private Names As New Dictionary(Of Integer, String)

    Public Sub New()
        Text = "Submission History"
        Size = New Size(760, 480)
        StartPosition = FormStartPosition.CenterParent
        For Each H As String In {"Payroll", "Type", "Sent", "Status", "Correlation ID"}
            lvSubs.Columns.Add(H, If(H = "Correlation ID", 250, 110))
        Next
        ' lvSubs is added first so that it is docked last and fills the space left by the combo
        ' box and the buttons.
        Controls.Add(lvSubs)
        Controls.Add(cbPayroll)
        Controls.Add(btnViewSub)
        Controls.Add(btnViewResp)
        Controls.Add(btnRequest)
        Controls.Add(btnClose)
    End Sub

    Private Sub SubHist_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PopulatePRCB(cbPayroll, False)
        For X As Integer = 0 To cbPayroll.Items.Count - 1
            ' Item data and item text come through the VB6 compatibility helpers, which pair each
            ' combo entry with a payroll ID.
            Names(GetItemData(cbPayroll, X)) = GetItemString(cbPayroll, X)
        Next
        ' Selecting index 0 raises SelectedIndexChanged, which fills the list for the first
        ' payroll.
        If cbPayroll.Items.Count > 0 Then cbPayroll.SelectedIndex = 0
    End Sub

    Private Function PayrollID() As Long
        ' Gives 0 when nothing is selected, which matches no payroll's submissions.
        Return If(cbPayroll.SelectedIndex < 0, 0, GetItemData(cbPayroll, cbPayroll.SelectedIndex))
    End Function

    Private Sub cbPayroll_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbPayroll.SelectedIndexChanged
        ' A connection is opened and closed for each refresh instead of being held by the form.
        Dim DA = VELROLIXSubmissions.SubmissionRecs.GetDataAccessComp(APP_REF, AppDataPath)
        lvSubs.Items.Clear()
        lvSubs.Items.AddRange(DA.GetSubmissionsLVI(Names, PayrollID()).ToArray())
        DA.Close()
    End Sub

    ''' <summary>The file of the selected submission named by Col (xmlFile, or RecFile/ErrorFile for its answer).</summary>
    Private Sub ViewFile(ParamArray Cols() As String)
        If lvSubs.SelectedItems.Count = 0 Then Exit Sub
        Dim DA = VELROLIXSubmissions.SubmissionRecs.GetDataAccessComp(APP_REF, AppDataPath)
        ' Tag holds the subID that LVI put there. The connection is closed before any viewer
        ' opens.
        Dim R = DA.GetSubmission(CLng(lvSubs.SelectedItems(0).Tag))
        DA.Close()
        ' Columns are tried in order and the first existing file is shown. SetResponse fills only
        ' one of RecFile and ErrorFile, leaving the other "".
        For Each C As String In Cols
            If CStr(R(C)) <> "" AndAlso IO.File.Exists(CStr(R(C))) Then
                VELROLIXXmlViewer.HSDXMLViewer.ShowXML(CStr(R(C)), True)
                Exit Sub
            End If
        Next
        MsgBox("The file is not available.", MsgBoxStyle.Information, Text)
    End Sub

    Private Sub btnViewSub_Click(sender As Object, e As EventArgs) Handles btnViewSub.Click
        ViewFile("xmlFile")
    End Sub

    Private Sub btnViewResp_Click(sender As Object, e As EventArgs) Handles btnViewResp.Click
        ViewFile("RecFile", "ErrorFile")
    End Sub

    Private Sub btnRequest_Click(sender As Object, e As EventArgs) Handles btnRequest.Click
        Dim SD = VELROLIXSubmissions.SubmissionRecs.GetDataAccessComp(APP_REF, AppDataPath)
        ' reqResp is given the open connection, which is closed only after its dialog returns.
        Dim R As New reqResp With {.SData = SD, .LoadPRDataForDPS = LoadPRDataForDPS, .MoveReceipt = MoveReceipt, .NextFileName = NextFileName,
            .UpdStats = UpdStats, .APP_REF = APP_REF, .AppDataPath = AppDataPath, .SubServer = SubServer, .SERVSTAT = SERVSTAT, .AppRef = AppRef}
        ' Only the selected payroll's submissions that are still awaiting a response are listed,
        ' passed as an array of one ID.
        R.ListView1.Items.AddRange(SD.GetAwaitingResponseLVI(Names, {PayrollID()}).ToArray())
        R.ShowDialog(Me)
        SD.Close()
        ' The list is refreshed so that statuses changed by the requests appear.
        cbPayroll_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
