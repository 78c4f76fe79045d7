' Stand-in for the vendor's licence server, which validates licences (lictest.aspx: the periodic
' test and the expiry date) and releases them (revoke.aspx). This one holds no licences, so it
' reads each call, checks it, and refuses it in the form the client (010 WebLice) reads as a
' refusal: "ERR", an error number and the reason, one a line. Listens on http://127.0.0.1:8732/ only.
' Start: mono LicenceServer.exe [prefix]
Imports System.IO
Imports System.Net

Public Module LicenceServer
    Public Const DefPrefix As String = "http://127.0.0.1:8732/"
    Private Listener As HttpListener

    Sub Main(ByVal args() As String)
        Start(If(args.Length > 0, args(0), DefPrefix))
        Console.WriteLine("Licence server stand-in listening on " & If(args.Length > 0, args(0), DefPrefix))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start(Optional ByVal Prefix As String = DefPrefix)
        Listener = New HttpListener
        Listener.Prefixes.Add(Prefix)
        Listener.Start()
        Dim T As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        T.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim C As HttpListenerContext = Listener.GetContext()
            Dim Status As Integer = 200
            Dim Ans As String
            Dim Path As String = LCase(C.Request.Url.AbsolutePath)
            If C.Request.HttpMethod <> "POST" Then
                Status = 405 : Ans = "POST only"
            ElseIf Path <> "/lictest.aspx" AndAlso Path <> "/revoke.aspx" Then
                Status = 404 : Ans = "Not found"
            Else
                Dim Body As String
                Using R As New StreamReader(C.Request.InputStream)
                    Body = R.ReadToEnd()
                End Using
                If Body.TrimStart().StartsWith("<") Then Ans = AnswerXml(Body) Else Ans = Answer(Path, Web.HttpUtility.ParseQueryString(Body))
            End If
            Dim B() As Byte = Text.Encoding.UTF8.GetBytes(Ans)
            C.Response.StatusCode = Status
            C.Response.ContentType = "text/plain; charset=utf-8"
            C.Response.OutputStream.Write(B, 0, B.Length)
            C.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' The refusal for one call: what is missing from it, else why the licence it names is refused.
    ''' </summary>
    Private Function Answer(ByVal Path As String, ByVal F As Specialized.NameValueCollection) As String
        Dim Action As String = F("Action") & ""
        If (Path = "/revoke.aspx") <> (Action = "Revoke") OrElse (Action <> "Revoke" AndAlso Action <> "Test" AndAlso Action <> "ExpDate") Then
            Return Refuse(1, "Unknown request '" & Action & "' for " & Path)
        End If
        For Each N As String In {"SerNo", "LicNo", "Pin", "AppRef"}
            If Trim(F(N) & "") = "" Then Return Refuse(2, "No " & N & " was sent")
        Next
        If Action = "Revoke" AndAlso Trim(F("RevCode") & "") = "" Then Return Refuse(2, "No RevCode was sent")
        Dim Msg As String = "Licence " & F("LicNo") & " (serial " & F("SerNo") & ", " & F("AppRef") & ") is not registered with this server"
        If Action = "Revoke" Then Msg &= "; there is nothing to revoke"
        Return Refuse(101, Msg)
    End Function

    ''' <summary>
    ''' The settings window's licence request (Root/App with Option REQLIC), refused in the form it
    ''' reads: Root/App/Error.
    ''' </summary>
    Private Function AnswerXml(ByVal Body As String) As String
        Dim Msg As String
        Try
            Dim App As Xml.XmlNode
            Dim Doc As New Xml.XmlDocument
            Doc.LoadXml(Body)
            App = Doc.SelectSingleNode("Root/App")
            If App Is Nothing OrElse App.SelectSingleNode("Option")?.InnerText <> "REQLIC" Then
                Msg = "Unknown request"
            ElseIf App.SelectSingleNode("Serial")?.InnerText & "" = "" OrElse App.SelectSingleNode("Licence")?.InnerText & "" = "" Then
                Msg = "No licence was sent"
            Else
                Msg = "Licence " & App.SelectSingleNode("Licence").InnerText & " (serial " & App.SelectSingleNode("Serial").InnerText &
                      ", " & App.SelectSingleNode("Ref")?.InnerText & ") is not registered with this server; no licence can be issued"
            End If
        Catch Ex As Xml.XmlException
            Msg = "The request is not well-formed XML"
        End Try
        Console.WriteLine(Now.ToString("s") & " refused: " & Msg)
        Dim R As New Xml.XmlDocument
        R.AppendChild(R.CreateElement("Root")).AppendChild(R.CreateElement("App")).AppendChild(R.CreateElement("Error")).InnerText = Msg
        Return R.OuterXml
    End Function

    Private Function Refuse(ByVal No As Integer, ByVal Msg As String) As String
        Console.WriteLine(Now.ToString("s") & " refused: " & No & " " & Msg)
        Return "ERR" & vbLf & No & vbLf & Msg & vbLf
    End Function
End Module
