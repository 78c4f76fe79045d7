''' <summary>
''' Sends GovTalk documents to the gateway, polls until the response, keeps a copy of each document
''' and its receipt (or errors) side by side, records the submission and asks the gateway to delete
''' the answer.
''' </summary>
Public Class cSubmit
    Public AppPath As String = ""
    Public RegPath As String = ""
    Public ComsFldr As String = ""
    Public DOCDESC As String = ""
    Public SubTyp As String = ""
    Public IsVista As Boolean
    ''' <summary>The payroll ID of the sender, or one per file in Senders.</summary>
    Public Sender As String = ""
    Public Senders() As String
    ''' <summary>One slot per file: the correlation ID the gateway gave it.</summary>
    Public CorrID() As String
    Public GenClass(), GenIRMark(), GenMaxDt(), GenMinDt(), GenOffNo(), GenOffRef() As String
    Public Stats() As SubmitterStats
    Public SetSubmitted As Misc.SetSubmitted
    Public ClearSubmitted As Misc.ClearSubmitted
    Public SetSubmittedPR As Misc.SetSubmittedPR
    Public ClearSubmittedPR As Misc.ClearSubmittedPR

    ''' <summary>Submits Fldr &amp; FN; RecFile takes the receipt (or error) file. True when sent.</summary>
    Public Function HMRCSubmitXML(ByVal SubmitStatistics As Misc.SubmitStatistics, ByVal MoveReceipt As Misc.MoveReceipt, ByVal URL As String, ByVal Fldr As String,
                                  ByVal FN As String, ByVal Desc As String, ByVal Typ As String, ByRef RecFile As String, ByVal CloseScreen As Boolean) As Boolean
        Dim Rec() As String = Nothing
        Dim Res() As Boolean = HMRCSubmitXML(SubmitStatistics, MoveReceipt, URL, Fldr, New String() {FN}, Desc, Typ, Rec, CloseScreen)
        RecFile = Rec(0)
        Return Res(0)
    End Function

    Public Function HMRCSubmitXML(ByVal SubmitStatistics As Misc.SubmitStatistics, ByVal MoveReceipt As Misc.MoveReceipt, ByVal URL As String, ByVal Fldr As String,
                                  ByVal FN() As String, ByVal Desc As String, ByVal Typ As String, ByRef RecFiles() As String, ByVal CloseScreen As Boolean) As Boolean()
        Dim Xml(UBound(FN)) As String
        For i As Integer = 0 To UBound(FN)
            ' A saved document is laid out with indents, which the IRmark was not made over: the
            ' document goes as the builder made it, without them.
            Dim Doc As New XmlDocument
            Doc.Load(JoinPath(Fldr, FN(i)))
            Xml(i) = Doc.OuterXml
        Next
        Return HMRCSubmitXMLString(SubmitStatistics, MoveReceipt, URL, Xml, Fldr, FN, Desc, Typ, RecFiles, CloseScreen)
    End Function

    ''' <summary>
    ''' Submits each document of Xml (kept as Fldr &amp; FN). Each file gives True when the gateway took
    ''' it; RecFiles gives its receipt, its error file, or "" while the response is still awaited.
    ''' </summary>
    Public Function HMRCSubmitXMLString(ByVal SubmitStatistics As Misc.SubmitStatistics, ByVal MoveReceipt As Misc.MoveReceipt, ByVal URL As String, ByVal Xml() As String,
                                        ByVal Fldr As String, ByVal FN() As String, ByVal Desc As String, ByVal Typ As String, ByRef RecFiles() As String,
                                        Optional ByVal CloseScreen As Boolean = False) As Boolean()
        Dim Res(UBound(FN)) As Boolean
        ReDim RecFiles(UBound(FN))
        If CorrID Is Nothing OrElse UBound(CorrID) < UBound(FN) Then ReDim Preserve CorrID(UBound(FN))
        Dim Scr As New frmSubmit(DOCDESC, Desc)
        Scr.Show()
        Dim DA As VELROLIXSubmissions.cDataAccess = Nothing
        Try
            DA = VELROLIXSubmissions.SubmissionRecs.GetDataAccessComp(RegPath, AppPath)
        Catch ex As Exception
            Scr.Log("The submission records cannot be opened: " & ex.Message)
        End Try
        For i As Integer = 0 To UBound(FN)
            Dim File As String = JoinPath(Fldr, FN(i))
            Dim Status As String = "ERROR"
            Dim ErrMsg As String = ""
            Dim SubID As Long = 0
            RecFiles(i) = ""
            Try
                Scr.Log("Sending " & FN(i) & " to " & URL)
                ' A document the caller holds only as its saved file ("" here) goes as HMRCSubmitXML sends it.
                If Xml(i) = "" Then
                    Dim Doc As New XmlDocument
                    Doc.Load(File)
                    Xml(i) = Doc.OuterXml
                End If
                Dim A As XMLData.Answer = Post(URL, Xml(i))
                CorrID(i) = A.CorrID
                If A.Qualifier = "acknowledgement" Then Status = VELROLIXSubmissions.cDataAccess.AWAITING
                ' The forms delete the files they generated when they close: the record points at a
                ' copy of the document as sent, kept beside its receipt, named by its correlation ID
                ' too, as a later document of the same day gets the same name.
                Dim Kept As String = JoinPath(Fldr, "Sub " & A.CorrID & " " & FN(i))
                IO.File.WriteAllText(Kept, Xml(i))
                If DA IsNot Nothing Then SubID = DA.AddSubmission(Item(Senders, i, Sender), Typ, Kept, Status, Item(GenIRMark, i), Item(GenClass, i),
                                                                 Item(GenOffNo, i) & "/" & Item(GenOffRef, i), A.CorrID, Item(GenMinDt, i), Item(GenMaxDt, i))
                If A.Qualifier = "acknowledgement" Then
                    Res(i) = True
                    If SetSubmitted IsNot Nothing Then SetSubmitted(A.CorrID, SubID)
                    If SetSubmittedPR IsNot Nothing Then SetSubmittedPR(A.CorrID, SubID, Item(GenOffNo, i) & "/" & Item(GenOffRef, i))
                    Scr.Log("Acknowledged, correlation ID " & A.CorrID & "; waiting for the response")
                    Dim PollURL As String = If(A.PollURL <> "", A.PollURL, URL)
                    Dim R As XMLData.Answer = PollResponse(PollURL, A.Cls, A.CorrID, A.PollInterval)
                    If R Is Nothing Then
                        Scr.Log("No response yet: it can be requested later from the submission history")
                    Else
                        A = R
                        RecFiles(i) = KeepAnswer(DA, SubID, A, File, PollURL)
                        Status = If(A.Qualifier = "response", "SUCCESS", "ERROR")
                    End If
                ElseIf A.Qualifier = "error" Then
                    RecFiles(i) = KeepAnswer(DA, SubID, A, File, URL)
                End If
                If Status = "SUCCESS" Then
                    Scr.Log("Accepted: receipt kept as " & RecFiles(i))
                    If MoveReceipt IsNot Nothing Then MoveReceipt(Typ)
                ElseIf Status = "ERROR" Then
                    ErrMsg = A.Errors
                    Res(i) = False
                    Scr.Log("Rejected:" & vbCrLf & ErrMsg)
                    If SubID > 0 AndAlso ClearSubmitted IsNot Nothing Then ClearSubmitted(A.CorrID, SubID)
                    If SubID > 0 AndAlso ClearSubmittedPR IsNot Nothing Then ClearSubmittedPR(A.CorrID, SubID, Item(GenOffNo, i) & "/" & Item(GenOffRef, i))
                End If
                If ComsFldr <> "" Then A.Doc.Save(JoinPath(ComsFldr, Status & " " & FN(i)))
            Catch ex As Exception
                ErrMsg = ex.Message
                Scr.Log("The gateway could not be reached: " & ErrMsg)
            End Try
            If SubmitStatistics IsNot Nothing Then
                Dim St As SubmitterStats = If(Stats IsNot Nothing AndAlso i <= UBound(Stats) AndAlso Stats(i) IsNot Nothing, Stats(i), New SubmitterStats(Item(GenOffRef, i), Item(GenOffNo, i)))
                St.ErrMsg = ErrMsg
                Try
                    SubmitStatistics(DA, Typ, Res(i) AndAlso Status <> "ERROR", SubTyp, CorrID(i), Status, St)
                Catch ex As Exception
                    Scr.Log("The statistics could not be sent: " & ex.Message)
                End Try
            End If
        Next
        If DA IsNot Nothing Then DA.Close()
        Scr.Done(CloseScreen)
        Return Res
    End Function

    ''' <summary>Element i of an optional array, or the default when there is none.</summary>
    Friend Shared Function Item(ByVal A() As String, ByVal i As Integer, Optional ByVal Def As String = "") As String
        If A Is Nothing OrElse i > UBound(A) OrElse A(i) Is Nothing Then Return Def
        Return A(i)
    End Function
End Class
