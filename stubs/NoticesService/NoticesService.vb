' Stand-in for the tax authority's notices service (data provisioning service): an employer's software asks,
' with its sender credentials (WS-Security user name and password), for the notices of one kind (P6, P9,
' SL1, SL2, PGL1, PGL2, RTI, AR, NOT) for one employer reference issued after its high water mark, and gets
' them in sequence order with the new mark. The notices are the files placed in the data folder, each
'   <Notice Type="P6" EmployerRef="123/A6" SequenceNumber="1" Issued="2026-12-01">...details...</Notice>
' Listens on http://127.0.0.1:8735/ only.
' Start: mono NoticesService.exe [prefix] [data folder]   (data folder defaults to "notices" beside the program)
Imports System.IO
Imports System.Net

''' <summary>
''' Serves DPSretrieve requests one at a time on a background thread and accepts any non-empty user
''' name and password. Handle reads the data folder afresh on each request and keeps the Notice
''' files whose type and employer reference match and whose sequence number is above the high water
''' mark. It returns them in sequence order, with the highest number as the new mark. Each refusal
''' is thrown, and Serve turns it into a SOAP fault with status 500.
''' </summary>
Public Module NoticesService
    Public Const SOAP As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Public Const WSSE As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
    Public Const DefPrefix As String = "http://127.0.0.1:8735/"
    Public ReadOnly Kinds() As String = {"P6", "P9", "SL1", "SL2", "PGL1", "PGL2", "RTI", "AR", "NOT"}
    Private Listener As HttpListener

    Sub Main(ByVal args() As String)
        Dim Prefix As String = If(args.Length > 0, args(0), DefPrefix)
        Dim Data As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "notices"))
        Directory.CreateDirectory(Data)
        Start(Prefix, Data)
        Console.WriteLine("Notices service stand-in listening on " & Prefix & ", serving " & Data)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start(ByVal Prefix As String, ByVal DataFolder As String)
        Listener = New HttpListener
        Listener.Prefixes.Add(Prefix)
        Listener.Start()
        Dim L As HttpListener = Listener
        Dim T As New Threading.Thread(Sub() Serve(L, DataFolder)) With {.IsBackground = True}
        T.Start()
    End Sub

    Public Sub [Stop]()
        If Listener IsNot Nothing Then Listener.Close() : Listener = Nothing
    End Sub

    Private Sub Serve(ByVal L As HttpListener, ByVal DataFolder As String)
        Do While L.IsListening
            Dim Ctx As HttpListenerContext
            Try
                Ctx = L.GetContext()
            Catch
                Exit Do
            End Try
            Dim Ans As String
            Try
                Ans = Handle(New StreamReader(Ctx.Request.InputStream, Text.Encoding.UTF8).ReadToEnd(), DataFolder)
            Catch ex As Exception
                Ctx.Response.StatusCode = CInt(HttpStatusCode.InternalServerError)
                Ans = Envelope("<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & Global.System.Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>")
            End Try
            Dim B() As Byte = Text.Encoding.UTF8.GetBytes(Ans)
            Ctx.Response.ContentType = "text/xml; charset=utf-8"
            Ctx.Response.ContentLength64 = B.Length
            Ctx.Response.OutputStream.Write(B, 0, B.Length)
            Ctx.Response.Close()
        Loop
    End Sub

    ''' <summary>One DPSretrieve request in, the notices after its high water mark out; a refusal throws.</summary>
    Public Function Handle(ByVal Req As String, ByVal DataFolder As String) As String
        Dim Doc As New XmlDocument
        Doc.LoadXml(Req)
        Dim NS As New XmlNamespaceManager(Doc.NameTable)
        NS.AddNamespace("soap", SOAP)
        NS.AddNamespace("wsse", WSSE)
        Dim Token As XmlNode = Doc.SelectSingleNode("/soap:Envelope/soap:Header/wsse:Security/wsse:UsernameToken", NS)
        If Token Is Nothing OrElse Txt(Token, "wsse:Username", NS) = "" OrElse Txt(Token, "wsse:Password", NS) = "" Then
            Throw New ApplicationException("Authentication failure: the sender ID and password are required.")
        End If
        Dim R As XmlNode = Doc.SelectSingleNode("/soap:Envelope/soap:Body/DPSretrieve", NS)
        If R Is Nothing Then Throw New ApplicationException("The body holds no DPSretrieve request.")
        Dim EmpRef As String = Txt(R, "entityId", NS)
        Dim Kind As String = Txt(R, "dataType", NS).ToUpper()
        If EmpRef = "" Then Throw New ApplicationException("No employer reference (entityId) was given.")
        If Array.IndexOf(Kinds, Kind) < 0 Then Throw New ApplicationException("Unknown data type '" & Kind & "'.")
        Dim HWM As Integer = CInt(Val(Txt(R, "highWaterMark", NS)))

        Dim Found As New SortedList(Of Integer, XmlElement)
        For Each F As String In Directory.GetFiles(DataFolder, "*.xml")
            Dim N As New XmlDocument
            Try
                N.Load(F)
            Catch
                Continue For
            End Try
            Dim E As XmlElement = N.DocumentElement
            If E.LocalName = "Notice" AndAlso E.GetAttribute("Type").ToUpper() = Kind AndAlso
               String.Equals(E.GetAttribute("EmployerRef").Trim(), EmpRef, StringComparison.OrdinalIgnoreCase) Then
                Dim Seq As Integer = CInt(Val(E.GetAttribute("SequenceNumber")))
                If Seq > HWM AndAlso Not Found.ContainsKey(Seq) Then Found.Add(Seq, E)
            End If
        Next
        Dim S As New Text.StringBuilder("<DPSretrieveResponse><highWaterMark>")
        S.Append(If(Found.Count > 0, Found.Keys(Found.Count - 1), HWM)).Append("</highWaterMark><DPSdata>")
        For Each E As XmlElement In Found.Values
            S.Append(E.OuterXml)
        Next
        Return Envelope(S.Append("</DPSdata></DPSretrieveResponse>").ToString())
    End Function

    Private Function Txt(ByVal N As XmlNode, ByVal P As String, ByVal NS As XmlNamespaceManager) As String
        Dim C As XmlNode = N.SelectSingleNode(P, NS)
        Return If(C Is Nothing, "", C.InnerText.Trim())
    End Function

    Private Function Envelope(ByVal Body As String) As String
        Return "<?xml version=""1.0"" encoding=""UTF-8""?><soap:Envelope xmlns:soap=""" & SOAP & """><soap:Body>" & Body & "</soap:Body></soap:Envelope>"
    End Function
End Module
