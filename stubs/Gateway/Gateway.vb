' Stand-in for the tax authority's Government Gateway (GovTalk Document Submission Protocol, envelope 2.0):
' takes a submission, checks the envelope and the IRmark against the Body it was sent, acknowledges it
' with a correlation ID, answers a poll with a response (a receipt carrying the IRmark) or the business
' errors it found, and deletes the response on request. Listens on http://127.0.0.1:8731/ only.
' Start: mono Gateway.exe [prefix]
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml

''' <summary>
''' Runs an HttpListener on a background thread. Serve hands each request body to Handle and sends
''' back the GovTalk XML that Handle returns; any exception becomes a fatal 1001 error. Before
''' Handle acknowledges a submission, it stores the final answer in Answers under a lock, so a later
''' poll or delete with that correlation ID finds it.
''' </summary>
Public Module Gateway
    Public Const GT As String = "http://www.govtalk.gov.uk/CM/envelope"
    Public Const DefPrefix As String = "http://127.0.0.1:8731/"
    Private Listener As HttpListener
    ' Correlation ID -> the answer a poll gets (response or error), kept until deleted.
    Private ReadOnly Answers As New Dictionary(Of String, String)
    Public PollInterval As Integer = 1

    Sub Main(ByVal args() As String)
        Start(If(args.Length > 0, args(0), DefPrefix))
        Console.WriteLine("Gateway stand-in listening on " & If(args.Length > 0, args(0), DefPrefix))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start(Optional ByVal Prefix As String = DefPrefix)
        Listener = New HttpListener
        Listener.Prefixes.Add(Prefix)
        Listener.Start()
        Dim T As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        T.Start()
    End Sub

    Public Sub [Stop]()
        If Listener IsNot Nothing Then Listener.Close() : Listener = Nothing
    End Sub

    Private Sub Serve()
        Dim L As HttpListener = Listener
        Do While L.IsListening
            Dim Ctx As HttpListenerContext
            Try
                Ctx = L.GetContext()
            Catch
                Exit Do
            End Try
            Dim Ans As String
            Try
                Dim Req As String = New StreamReader(Ctx.Request.InputStream, Text.Encoding.UTF8).ReadToEnd()
                Ans = Handle(Req, "http://" & Ctx.Request.Url.Authority & "/poll")
            Catch ex As Exception
                Ans = Reply("error", "submit", "", Nothing, Errors("Gateway", "1001", "fatal", "The submitted XML document failed to validate: " & ex.Message))
            End Try
            Dim B() As Byte = Text.Encoding.UTF8.GetBytes(Ans)
            Ctx.Response.ContentType = "text/xml; charset=utf-8"
            Ctx.Response.ContentLength64 = B.Length
            Ctx.Response.OutputStream.Write(B, 0, B.Length)
            Ctx.Response.Close()
        Loop
    End Sub

    ''' <summary>One GovTalk message in, the gateway's answer out.</summary>
    Public Function Handle(ByVal Req As String, ByVal PollURL As String) As String
        Dim Doc As New XmlDocument With {.PreserveWhitespace = True}
        Doc.LoadXml(Req)
        Dim NS As New XmlNamespaceManager(Doc.NameTable)
        NS.AddNamespace("g", GT)
        Dim Root As XmlElement = Doc.DocumentElement
        If Root.LocalName <> "GovTalkMessage" OrElse Root.NamespaceURI <> GT OrElse Txt(Doc, NS, "g:EnvelopeVersion") <> "2.0" Then
            Return Reply("error", "submit", "", Nothing, Errors("Gateway", "1001", "fatal", "The document is not a GovTalk 2.0 envelope."))
        End If
        Dim Cls As String = Txt(Doc, NS, "g:Header/g:MessageDetails/g:Class")
        Dim Qual As String = Txt(Doc, NS, "g:Header/g:MessageDetails/g:Qualifier")
        Dim Fn As String = Txt(Doc, NS, "g:Header/g:MessageDetails/g:Function")
        Dim CorrID As String = Txt(Doc, NS, "g:Header/g:MessageDetails/g:CorrelationID")

        ' A poll gets the final answer at once, unlike the real gateway, which keeps answering
        ' with acknowledgements until it has processed the submission.
        If Qual = "poll" Then
            SyncLock Answers
                If Answers.ContainsKey(CorrID) Then Return Answers(CorrID)
            End SyncLock
            Return Reply("error", Fn, CorrID, Cls, Errors("Gateway", "2000", "fatal", "Unknown correlation ID: " & CorrID))
        End If
        If Qual = "request" AndAlso Fn = "delete" Then
            SyncLock Answers
                If Not Answers.Remove(CorrID) Then Return Reply("error", Fn, CorrID, Cls, Errors("Gateway", "2000", "fatal", "Unknown correlation ID: " & CorrID))
            End SyncLock
            Return Reply("response", Fn, CorrID, Cls, Nothing)
        End If
        If Qual <> "request" OrElse Fn <> "submit" Then
            Return Reply("error", Fn, CorrID, Cls, Errors("Gateway", "1001", "fatal", "Qualifier '" & Qual & "' with function '" & Fn & "' is not supported."))
        End If

        ' Envelope checks: fatal errors are answered at once, with no correlation ID.
        Dim Faults As New List(Of String)
        If Cls = "" Then Faults.Add("Class is missing.")
        If CorrID <> "" Then Faults.Add("CorrelationID must be empty on a submission.")
        If Txt(Doc, NS, "g:Header/g:SenderDetails/g:IDAuthentication/g:SenderID") = "" Then Faults.Add("SenderID is missing.")
        ' Only the presence of a value is checked; the real gateway also checks the credentials.
        If Txt(Doc, NS, "g:Header/g:SenderDetails/g:IDAuthentication/g:Authentication/g:Value") = "" Then Faults.Add("Authentication value is missing.")
        Dim Body As XmlElement = Root.SelectSingleNode("g:Body", NS)
        ' Only the presence of an IRenvelope is checked, whereas the real gateway also validates
        ' the business document against its schema.
        If Body Is Nothing OrElse Body.SelectSingleNode("*[local-name()='IRenvelope']") Is Nothing Then Faults.Add("Body holds no IRenvelope.")
        If Faults.Count > 0 Then
            Return Reply("error", Fn, "", Cls, Errors("Gateway", "1001", "fatal", String.Join(" ", Faults.ToArray())))
        End If

        ' Business checks: the IRmark sent against the one worked out from the Body.
        CorrID = Guid.NewGuid().ToString("N").ToUpper()
        Dim Sent As String = ""
        Dim Calc As String = IRmark(Body, Sent)
        Dim Ans As String
        If Sent = "" Then
            Ans = Reply("error", Fn, CorrID, Cls, Errors("ChRIS", "2021", "business", "The IRmark is missing from the IRheader."))
        ElseIf Sent <> Calc Then
            Ans = Reply("error", Fn, CorrID, Cls, Errors("ChRIS", "2021", "business", "The supplied IRmark is incorrect: received " & Sent & ", calculated " & Calc & "."))
        Else
            Dim Rcpt As String = "<SuccessResponse xmlns=""http://www.inlandrevenue.gov.uk/SuccessResponse""><IRmarkReceipt><Message code=""0000"">" &
                "HMRC has received the " & Cls & " document at " & Format(Now, "HH:mm") & " on " & Format(Now, "dd/MM/yyyy") &
                ". The associated IRmark was: " & Sent & "</Message></IRmarkReceipt><Message code=""0000"">Thank you for your submission</Message>" &
                "<AcceptedTime>" & Format(Now, "yyyy-MM-ddTHH:mm:ss") & "</AcceptedTime></SuccessResponse>"
            Ans = Reply("response", Fn, CorrID, Cls, Nothing, Rcpt)
        End If
        SyncLock Answers
            Answers(CorrID) = Ans
        End SyncLock
        Return Reply("acknowledgement", Fn, CorrID, Cls, Nothing, "", PollURL)
    End Function

    ''' <summary>IRmark rule: Body in the GovTalk namespace without its IRmark, C14N, SHA-1, Base64.</summary>
    Public Function IRmark(ByVal Body As XmlElement, ByRef Sent As String) As String
        Dim BD As New XmlDocument With {.PreserveWhitespace = True}
        BD.LoadXml(Body.OuterXml)
        Dim Mark As XmlNode = BD.SelectSingleNode("//*[local-name()='IRheader']/*[local-name()='IRmark']")
        Sent = ""
        If Mark IsNot Nothing Then
            Sent = Mark.InnerText
            Mark.ParentNode.RemoveChild(Mark)
        End If
        Dim C As New XmlDsigC14NTransform()
        C.LoadInput(BD)
        Return Convert.ToBase64String(C.GetDigestedOutput(SHA1.Create()))
    End Function

    Private Function Txt(ByVal Doc As XmlDocument, ByVal NS As XmlNamespaceManager, ByVal P As String) As String
        Dim N As XmlNode = Doc.DocumentElement.SelectSingleNode(P, NS)
        Return If(N Is Nothing, "", N.InnerText.Trim())
    End Function

    Private Function Errors(ByVal RaisedBy As String, ByVal Num As String, ByVal Typ As String, ByVal Msg As String) As String
        Return "<Error><RaisedBy>" & RaisedBy & "</RaisedBy><Number>" & Num & "</Number><Type>" & Typ & "</Type><Text>" &
            Global.System.Security.SecurityElement.Escape(Msg) & "</Text><Location></Location></Error>"
    End Function

    Private Function Reply(ByVal Qual As String, ByVal Fn As String, ByVal CorrID As String, ByVal Cls As String, ByVal Errs As String,
                           Optional ByVal BodyXml As String = "", Optional ByVal PollURL As String = "") As String
        Dim S As New Text.StringBuilder
        S.Append("<?xml version=""1.0"" encoding=""UTF-8""?><GovTalkMessage xmlns=""" & GT & """><EnvelopeVersion>2.0</EnvelopeVersion><Header><MessageDetails>")
        S.Append("<Class>" & Cls & "</Class><Qualifier>" & Qual & "</Qualifier><Function>" & Fn & "</Function><CorrelationID>" & CorrID & "</CorrelationID>")
        If PollURL <> "" Then S.Append("<ResponseEndPoint PollInterval=""" & PollInterval & """>" & PollURL & "</ResponseEndPoint>")
        S.Append("<GatewayTimestamp>" & Format(Now, "yyyy-MM-ddTHH:mm:ss.fff") & "</GatewayTimestamp></MessageDetails><SenderDetails/></Header><GovTalkDetails><Keys/>")
        If Errs IsNot Nothing Then S.Append("<GovTalkErrors>" & Errs & "</GovTalkErrors>")
        S.Append("</GovTalkDetails><Body>" & BodyXml & "</Body></GovTalkMessage>")
        Return S.ToString()
    End Function
End Module
