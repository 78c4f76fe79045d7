' Stand-in for the vendor's statistics server, which takes the usage statistics the programs send
' after each submission (003 JalriLix SubmitStats): the queued records posted as one payload
' (<Root><Payload><VELROLIX>encrypted record</VELROLIX>...</Payload></Root>) to the page of the
' LicTest address, answered "Submitted" when every record in it is read; and, in the old mode, one
' plain <SubStat> to stats.aspx or <UpdStat> to updstats.aspx, answered "SUCCESS". A post it cannot
' read gets the reason instead, so the client keeps its queue. Records taken are printed and kept in
' Records. Listens on http://127.0.0.1:8733/ only.
' Start: mono StatsServer.exe [prefix]
Imports System.IO
Imports System.Net

Public Module StatsServer
    Public Const DefPrefix As String = "http://127.0.0.1:8733/"
    ' The password the client's EncryptFunctions.StringEnc encrypts each queued record with.
    Private Const Stats_PWD As String = "<STATS_PASSWORD>"
    Private Listener As HttpListener
    Public ReadOnly Records As New List(Of String)

    Sub Main(ByVal args() As String)
        Start(If(args.Length > 0, args(0), DefPrefix))
        Console.WriteLine("Statistics server stand-in listening on " & If(args.Length > 0, args(0), DefPrefix))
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
            Dim Page As String = LCase(C.Request.Url.AbsolutePath)
            If C.Request.HttpMethod <> "POST" Then
                Status = 405 : Ans = "POST only"
            Else
                Dim Body As String
                Using R As New StreamReader(C.Request.InputStream)
                    Body = R.ReadToEnd()
                End Using
                Try
                    Select Case Page
                        Case "/lictest.aspx" : Ans = TakePayload(Body)
                        Case "/stats.aspx" : Take(Body, "SubStat") : Ans = "SUCCESS"
                        Case "/updstats.aspx" : Take(Body, "UpdStat") : Ans = "SUCCESS"
                        Case Else : Status = 404 : Ans = "Not found"
                    End Select
                Catch Ex As Exception
                    Ans = "Not taken: " & Ex.Message
                    Console.WriteLine(Now.ToString("s") & " " & Page & " " & Ans)
                End Try
            End If
            Dim B() As Byte = Text.Encoding.UTF8.GetBytes(Ans)
            C.Response.StatusCode = Status
            C.Response.ContentType = "text/plain; charset=utf-8"
            C.Response.OutputStream.Write(B, 0, B.Length)
            C.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' The queue: encrypted records, and plain ones the old mode left in the same file. All or none
    ''' are taken.
    ''' </summary>
    Private Function TakePayload(ByVal Body As String) As String
        Dim Doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
        Doc.LoadXml(Body)
        Dim Recs As Xml.XmlNodeList = Doc.SelectNodes("/Root/Payload/*")
        If Recs.Count = 0 Then Throw New InvalidDataException("no statistics records in the post")
        Dim Got As New List(Of String)
        For Each R As Xml.XmlElement In Recs
            If R.Name = "VELROLIX" Then
                Got.Add(Check(New VELROLIXDataClasses.Encryptor().DecryptString(R.InnerText, Stats_PWD), "SubStat", "UpdStat"))
            Else
                Got.Add(Check(R.OuterXml, "SubStat", "UpdStat"))
            End If
        Next
        For Each R As String In Got
            Keep(R)
        Next
        Return "Submitted"
    End Function

    Private Sub Take(ByVal Body As String, ByVal Root As String)
        Keep(Check(Body, Root))
    End Sub

    ''' <summary>
    ''' The record, when it is one of the kinds named and carries its correlation ID and status.
    ''' </summary>
    Private Function Check(ByVal Rec As String, ByVal ParamArray Roots() As String) As String
        Dim Doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
        Doc.LoadXml(Rec)
        If Array.IndexOf(Roots, Doc.DocumentElement.Name) < 0 Then Throw New InvalidDataException("<" & Doc.DocumentElement.Name & "> is not a statistics record")
        For Each N As String In {"AppRef", "LicNo", "SerNo", "CorrelationID", "Status"}
            If Doc.DocumentElement.SelectSingleNode(N) Is Nothing Then Throw New InvalidDataException("the record has no " & N)
        Next
        Return Doc.OuterXml
    End Function

    Private Sub Keep(ByVal Rec As String)
        SyncLock Records
            Records.Add(Rec)
        End SyncLock
        Console.WriteLine(Now.ToString("s") & " taken: " & Rec)
    End Sub
End Module
