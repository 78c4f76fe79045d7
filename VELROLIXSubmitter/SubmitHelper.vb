''' <summary>Talks to the gateway: posts a message and polls until the final answer comes.</summary>
Public Module SubmitHelper
    ''' <summary>How long the submitter waits for the final answer before leaving it to a later request.</summary>
    Friend Const TimeOut As Integer = 120

    Friend Function Post(ByVal URL As String, ByVal Xml As String) As XMLData.Answer
        Using W As New Net.WebClient
            W.Encoding = Text.Encoding.UTF8
            W.Headers(Net.HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
            Return New XMLData.Answer(W.UploadString(URL, Xml))
        End Using
    End Function

    ''' <summary>
    ''' Polls at the interval the gateway asks for until it gives a response or an error; Nothing
    ''' when it has not answered within TimeOut seconds.
    ''' </summary>
    Friend Function PollResponse(ByVal URL As String, ByVal Cls As String, ByVal CorrID As String, ByVal Interval As Integer) As XMLData.Answer
        Dim Until As Date = Now.AddSeconds(TimeOut)
        Do
            Dim A As XMLData.Answer = Post(URL, XMLTasks.PollMsg(Cls, CorrID))
            If A.Qualifier = "response" OrElse A.Qualifier = "error" Then Return A
            If A.PollURL <> "" Then URL = A.PollURL
            Interval = A.PollInterval
            Dim Wake As Date = Now.AddSeconds(Interval)
            Do While Now < Wake
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
        Loop While Now < Until
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps the final answer beside the document ("Rec " or "Err " and its name), and a copy named
    ''' by its correlation ID too, which the record points at (a later document of the same day gets
    ''' the same name); asks the gateway to delete it. Returns the file kept under the plain name.
    ''' </summary>
    Friend Function KeepAnswer(ByVal DA As VELROLIXSubmissions.cDataAccess, ByVal SubID As Long, ByVal A As XMLData.Answer, ByVal XMLFile As String, ByVal URL As String) As String
        Dim Ok As Boolean = (A.Qualifier = "response")
        Dim P As Integer = Math.Max(XMLFile.LastIndexOf("\"), XMLFile.LastIndexOf("/")) + 1
        Dim F As String = XMLFile.Substring(0, P) & If(Ok, "Rec ", "Err ") & XMLFile.Substring(P)
        Dim Own As String = XMLFile.Substring(0, P) & If(Ok, "Rec ", "Err ") & A.CorrID & " " & XMLFile.Substring(P)
        A.Save(F)
        IO.File.Copy(F, Own, True)
        If DA IsNot Nothing Then DA.SetResponse(SubID, If(Ok, "SUCCESS", "ERROR"), If(Ok, Own, ""), If(Ok, "", Own))
        Try
            Post(URL, XMLTasks.DeleteMsg(A.Cls, A.CorrID))
        Catch ex As Exception
            ' The answer is kept and recorded; an undeleted copy on the gateway does no harm.
        End Try
        Return F
    End Function

    ''' <summary>Folder and file name joined, with a separator only when the folder has none at its end.</summary>
    Friend Function JoinPath(ByVal Fldr As String, ByVal FN As String) As String
        If Fldr = "" OrElse Fldr.EndsWith("\") OrElse Fldr.EndsWith("/") Then Return Fldr & FN
        Return Fldr & IO.Path.DirectorySeparatorChar & FN
    End Function
End Module
