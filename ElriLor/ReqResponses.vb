' Finds submissions still awaiting a response for one or more IDs and, when there are any, shows
' them in a modal dialog wired with the caller's callbacks and settings. The caller's data loader
' is wrapped by FunctionForReqPesp to fit the dialog's expected signature. The submission data
' access is opened before the dialog and closed after it.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module ReqResponses

    Public Sub CheckPrevSubmitted(ByVal DataCon As AlveNia.DataConnection, ByVal fLoadPRData As LoadPRData, ByVal fMoveReceipt As VELROLIXSubmitter.MoveReceipt, ByVal fNextFileName As VELROLIXSubmitter.NextFileName, ByVal fUpdStats As VELROLIXSubmitter.Misc.UpdateSubmitStatistics, ByVal fClearSubOnError As Boolean, ByVal fClearSub As VELROLIXSubmitter.ClearSubmitted, fAPP_REF As String, fAppDataPath As String, fSubServer As String, fSERVSTAT As String, fAppRef As String, prID As Long)
        ' Wraps the single ID in a one-element array and defers to the array overload.
        Dim PRs As Long() = {prID}
        CheckPrevSubmitted(DataCon, fLoadPRData, fMoveReceipt, fNextFileName, fUpdStats, fClearSubOnError, fClearSub, fAPP_REF, fAppDataPath, fSubServer, fSERVSTAT, fAppRef, PRs)
    End Sub

    Public Sub CheckPrevSubmitted(ByVal DataCon As AlveNia.DataConnection, ByVal fLoadPRData As LoadPRData, ByVal fMoveReceipt As VELROLIXSubmitter.MoveReceipt, ByVal fNextFileName As VELROLIXSubmitter.NextFileName, ByVal fUpdStats As VELROLIXSubmitter.Misc.UpdateSubmitStatistics, ByVal fClearSubOnError As Boolean, ByVal fClearSub As VELROLIXSubmitter.ClearSubmitted, fAPP_REF As String, fAppDataPath As String, fSubServer As String, fSERVSTAT As String, fAppRef As String, prID As Long())
        ' A throwaway ComboBox is only a target for PopulatePRCB; its item data and text become
        ' the lookup passed on, and a repeated item data value makes Dictionary.Add throw.
        Dim LB As New ComboBox()
        DataCon.PopulatePRCB(LB, False)
        Dim LN As New Dictionary(Of Integer, String)
        For X As Integer = 0 To LB.Items.Count - 1
            Dim D As Integer = GetItemData(LB, X)
            Dim S As String = GetItemString(LB, X)
            LN.Add(D, S)
        Next
        Dim SD As VELROLIXSubmissions.cDataAccess = VELROLIXSubmissions.SubmissionRecs.GetDataAccessComp(fAPP_REF, fAppDataPath)
        Dim LVI As List(Of ListViewItem)
        LVI = SD.GetAwaitingResponseLVI(LN, prID)
        If LVI.Count > 0 Then
            Dim FS As New FunctionForReqPesp(DataCon, fLoadPRData)
            Dim reqResp As New VELROLIXSubmitter.reqResp With {.SData = SD, .LoadPRDataForDPS = AddressOf FS.LoadPRDataForDPS, .MoveReceipt = fMoveReceipt, .NextFileName = fNextFileName,
                .UpdStats = fUpdStats, .ClearSubOnError = fClearSubOnError, .ClearSub = fClearSub,
                .APP_REF = fAPP_REF, .AppDataPath = fAppDataPath, .SubServer = fSubServer, .SERVSTAT = fSERVSTAT, .AppRef = fAppRef}
            reqResp.ListView1.Items.Clear()
            reqResp.ListView1.Items.AddRange(LVI.ToArray())
            ' ShowDialog blocks until the dialog closes, so SD stays open for the dialog's whole
            ' lifetime and is closed only afterwards.
            reqResp.ShowDialog()
            reqResp.Dispose()
        End If
        SD.Close()
    End Sub

    Public Class FunctionForReqPesp
        Public DC As AlveNia.DataConnection
        Public LoadPRData As LoadPRData
        Public Sub New(fDC As AlveNia.DataConnection, fLoadPRData As LoadPRData)
            DC = fDC
            LoadPRData = fLoadPRData
        End Sub
        ''' <summary>
        ''' Clears four outputs, then passes SN and SP on to LoadPRData only for positive i, with
        ''' empty strings for its other arguments; tr and HWM stay cleared and Typ is left as
        ''' passed.
        ''' </summary>
        Public Sub LoadPRDataForDPS(ByRef i As Integer, ByRef SN As String, ByRef SP As String, ByRef tr As String, ByRef HWM As Integer, ByRef Typ As String)
            SN = ""
            SP = ""
            tr = ""
            HWM = 0
            If i > 0 Then
                LoadPRData(i, SN, SP, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
            End If
        End Sub
    End Class

End Module
