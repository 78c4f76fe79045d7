' Stand-in for the NEST pension service (the pension scheme's web services for employers' software). A
' request comes in a SOAP envelope with the employer's NEST user ID and password (WS-Security user name
' token) and is answered from what was sent, and from what earlier requests sent:
'   EnrolWorkersRequest         enrols each member (by NI number, or alternative ID) with the employer;
'                               one already enrolled gets an error record
'   UpdateContributionsRequest  makes a contribution schedule (SCHnnnnnn) whose total is the employer and
'                               member contributions sent; a member never enrolled gets an error record
'   ApproveForPaymentRequest    approves a schedule it issued, for its total; otherwise an error response
'   RequestSetUpDetailsRequest  the employer's payment sources and groups seen so far
' A request without credentials, or of another kind, gets an error response (ns0:ErrorResponse).
' Listens on http://127.0.0.1:8734/ only.
' Start: mono NestService.exe [prefix]
Imports System.IO
Imports System.Net
Imports System.Xml

''' <summary>
''' Answers SOAP requests one at a time on a background thread. Serve reads each body and, holding a
''' lock on Enrolled, passes it to Handle, which checks the user name token, picks the request by
''' the body element's local name and returns the answer's body XML; Serve then wraps that in a SOAP
''' envelope. Enrolments, issued schedule totals, and payment sources or groups live only in memory,
''' all keyed by the upper-cased employer reference, so a schedule can be approved only after an
''' UpdateContributionsRequest in the same run has issued it. Stop closes the listener, which makes
''' the waiting GetContext throw and ends the loop. An exception while handling, such as malformed
''' XML, becomes an error response rather than a failed HTTP reply.
''' </summary>
Public Module NestService
    Public Const SOAP As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Public Const WSSE As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
    Public Const DefPrefix As String = "http://127.0.0.1:8734/"
    Private Const NSB As String = "http://www.ws.nestpensions.org.uk/ns/"
    Private Listener As HttpListener
    Private ReadOnly Enrolled As New HashSet(Of String)
    Private ReadOnly Schedules As New Dictionary(Of String, Decimal)
    Private ReadOnly SetUp As New Dictionary(Of String, SortedSet(Of String))
    Private LastSched As Integer = 0

    Sub Main(ByVal args() As String)
        Dim Prefix As String = If(args.Length > 0, args(0), DefPrefix)
        Start(Prefix)
        Console.WriteLine("NEST service stand-in listening on " & Prefix)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start(Optional ByVal Prefix As String = DefPrefix)
        Listener = New HttpListener
        Listener.Prefixes.Add(Prefix)
        Listener.Start()
        Dim L As HttpListener = Listener
        Dim T As New Threading.Thread(Sub() Serve(L)) With {.IsBackground = True}
        T.Start()
    End Sub

    Public Sub [Stop]()
        If Listener IsNot Nothing Then Listener.Close() : Listener = Nothing
    End Sub

    Private Sub Serve(ByVal L As HttpListener)
        Do While L.IsListening
            Dim Ctx As HttpListenerContext
            Try
                Ctx = L.GetContext()
            Catch
                Exit Do
            End Try
            Dim Ans As String
            Try
                SyncLock Enrolled
                    Ans = Handle(New StreamReader(Ctx.Request.InputStream, Text.Encoding.UTF8).ReadToEnd())
                End SyncLock
            Catch ex As Exception
                Ans = ErrorResponse("REQ", ex.Message)
            End Try
            Console.WriteLine(Ctx.Request.Url.AbsolutePath & ": " & Ans.Length & " characters answered")
            Dim B() As Byte = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8""?><soap:Envelope xmlns:soap=""" & SOAP & """><soap:Body>" & Ans & "</soap:Body></soap:Envelope>")
            Ctx.Response.ContentType = "text/xml; charset=utf-8"
            Ctx.Response.ContentLength64 = B.Length
            Ctx.Response.OutputStream.Write(B, 0, B.Length)
            Ctx.Response.Close()
        Loop
    End Sub

    ''' <summary>One request envelope in, the body of the answer out.</summary>
    Public Function Handle(ByVal Req As String) As String
        Dim Doc As New XmlDocument
        Doc.LoadXml(Req)
        Dim NS As New XmlNamespaceManager(Doc.NameTable)
        NS.AddNamespace("soap", SOAP)
        NS.AddNamespace("wsse", WSSE)
        Dim Token As XmlNode = Doc.SelectSingleNode("/soap:Envelope/soap:Header/wsse:Security/wsse:UsernameToken", NS)
        ' Only the presence of a non-empty user ID and password is checked here, and the values
        ' are compared with nothing, whereas the real service authenticates them against the
        ' employer's account.
        If Token Is Nothing OrElse Val1(Token, "Username") = "" OrElse Val1(Token, "Password") = "" Then
            Return ErrorResponse("AUTH", "Authentication failed: a NEST user ID and password are required.")
        End If
        Dim R As XmlElement = CType(Doc.SelectSingleNode("/soap:Envelope/soap:Body/*", NS), XmlElement)
        If R Is Nothing Then Return ErrorResponse("REQ", "The body holds no request.")
        Dim Emp As String = Val1(R, "NESTEmployerReferenceNumber").ToUpper()
        If Emp = "" Then Return ErrorResponse("EMP", "No NEST employer reference number was given.")
        If Not SetUp.ContainsKey(Emp) Then SetUp(Emp) = New SortedSet(Of String)
        Dim Msgs As New Text.StringBuilder

        Select Case R.LocalName
            Case "EnrolWorkersRequest"
                Dim N As Integer = 0
                For Each M As XmlElement In All(R, "Member")
                    Dim ID As String = Emp & "|" & If(Val1(M, "NINumber") <> "", Val1(M, "NINumber"), Val1(M, "AlternativeUniqueId")).ToUpper()
                    If Not Enrolled.Add(ID) Then
                        AddRecord(Msgs, Val1(M, "UniqueRecordIdentifier"), "EW001", "The member is already enrolled with this employer.")
                    Else
                        N += 1
                    End If
                    If Val1(M, "GroupName") <> "" Then SetUp(Emp).Add("Group: " & Val1(M, "GroupName"))
                    If Val1(M, "PaymentSourceName") <> "" Then SetUp(Emp).Add("Payment source: " & Val1(M, "PaymentSourceName"))
                Next
                Return "<ewp:EnrolWorkersResponse " & Decl("ewp", "EnrolWorkersResponse") & "><ewp:Header><ewp:Employer><emp:NESTEmployerReferenceNumber>" & X(Emp) &
                    "</emp:NESTEmployerReferenceNumber></ewp:Employer></ewp:Header><ewp:Counts><ewp:MembersEnrolled>" & N & "</ewp:MembersEnrolled></ewp:Counts>" &
                    "<ewp:Messages>" & Msgs.ToString() & "</ewp:Messages></ewp:EnrolWorkersResponse>"

            Case "UpdateContributionsRequest"
                Dim Total As Decimal = 0
                Dim N As Integer = 0
                For Each D As XmlElement In All(R, "Detail")
                    Dim M As XmlElement = All(D, "Member").FirstOrDefault()
                    If M Is Nothing Then Continue For
                    N += 1
                    For Each S As XmlElement In D.ChildNodes.OfType(Of XmlElement).Where(Function(E) E.LocalName = "Schedule")
                        Total += Amt(S, "EmployerContribution") + Amt(S, "MemberContribution")
                    Next
                    Dim ID As String = Emp & "|" & If(Val1(M, "NINumber") <> "", Val1(M, "NINumber"), Val1(M, "AlternativeUniqueId")).ToUpper()
                    If Not Enrolled.Contains(ID) Then AddRecord(Msgs, Val1(M, "UniqueRecordIdentifier"), "UC001", "The member is not enrolled with this employer.")
                Next
                Dim Src As String = Val1(R, "PaymentSourceName")
                If Src <> "" Then SetUp(Emp).Add("Payment source: " & Src)
                LastSched += 1
                Dim Ref As String = "SCH" & LastSched.ToString("000000")
                Schedules(Emp & "|" & Ref) = Total
                Return "<ucp:UpdateContributionsResponse " & Decl("ucp", "UpdateContributionsResponse") & "><ucp:Header><ucp:Employer><emp:NESTEmployerReferenceNumber>" & X(Emp) &
                    "</emp:NESTEmployerReferenceNumber></ucp:Employer><ucp:Schedule><sch:ScheduleRefNumber>" & Ref & "</sch:ScheduleRefNumber><sch:EarningsPeriodEndDate>" &
                    X(Val1(R, "EarningsPeriodEndDate")) & "</sch:EarningsPeriodEndDate><sch:EarningsPeriodStartDate>" & X(Val1(R, "EarningsPeriodStartDate")) &
                    "</sch:EarningsPeriodStartDate><sch:DueDate>" & X(Val1(R, "DueDate")) & "</sch:DueDate></ucp:Schedule><ucp:PaymentSource><pms:PaymentSourceName>" & X(Src) &
                    "</pms:PaymentSourceName></ucp:PaymentSource><ucp:Frequency><grp:PaymentFrequency>" & X(Val1(R, "PaymentFrequency")) & "</grp:PaymentFrequency></ucp:Frequency></ucp:Header>" &
                    "<ucp:AmountAndCounts><ucp:TotalAmountPayable>" & Total.ToString("0.00", Globalization.CultureInfo.InvariantCulture) & "</ucp:TotalAmountPayable><ucp:NumberOfMembers>" & N &
                    "</ucp:NumberOfMembers></ucp:AmountAndCounts><ucp:Messages>" & Msgs.ToString() & "</ucp:Messages></ucp:UpdateContributionsResponse>"

            Case "ApproveForPaymentRequest"
                Dim Ref As String = Val1(R, "ScheduleRefNumber")
                If Not Schedules.ContainsKey(Emp & "|" & Ref) Then Return ErrorResponse("AP001", "Schedule " & Ref & " was not issued to this employer.")
                If Amt(R, "TotalAmountPayable") <> Schedules(Emp & "|" & Ref) Then Return ErrorResponse("AP002", "The amount approved is not the schedule's total of " & Schedules(Emp & "|" & Ref).ToString("0.00", Globalization.CultureInfo.InvariantCulture) & ".")
                Return "<app:ApproveForPaymentResponse " & Decl("app", "ApproveForPaymentResponse") & "><app:Header><app:Employer><emp:NESTEmployerReferenceNumber>" & X(Emp) &
                    "</emp:NESTEmployerReferenceNumber></app:Employer><app:Schedule><sch:ScheduleRefNumber>" & X(Ref) & "</sch:ScheduleRefNumber><sch:Status>APPROVED</sch:Status></app:Schedule></app:Header>" &
                    "<app:Messages/></app:ApproveForPaymentResponse>"

            Case "RequestSetUpDetailsRequest"
                For Each S As String In SetUp(Emp)
                    Msgs.Append("<rsp:SetUpItem>").Append(X(S)).Append("</rsp:SetUpItem>")
                Next
                Return "<rsp:RequestSetUpDetailsResponse " & Decl("rsp", "RequestSetUpDetailsResponse") & "><rsp:Employer><emp:NESTEmployerReferenceNumber>" & X(Emp) &
                    "</emp:NESTEmployerReferenceNumber></rsp:Employer><rsp:SetUp>" & Msgs.ToString() & "</rsp:SetUp></rsp:RequestSetUpDetailsResponse>"
        End Select
        Return ErrorResponse("REQ", "Unknown request " & R.LocalName & ".")
    End Function

    Private Function Decl(ByVal P As String, ByVal Nm As String) As String
        Return "xmlns:" & P & "=""" & NSB & Nm & """ xmlns:emp=""" & NSB & "Employer"" xmlns:sch=""" & NSB & "Schedule"" xmlns:pms=""" & NSB & "PaymentSource"" xmlns:grp=""" &
            NSB & "Group"" xmlns:msg=""" & NSB & "Messages"""
    End Function

    Private Sub AddRecord(ByVal Msgs As Text.StringBuilder, ByVal URID As String, ByVal Code As String, ByVal Msg As String)
        Msgs.Append("<msg:Record UniqueRecordIdentifier=""" & X(URID) & """><msg:Error><msg:ErrorCode>" & Code & "</msg:ErrorCode><msg:ErrorMessage>" & X(Msg) & "</msg:ErrorMessage></msg:Error></msg:Record>")
    End Sub

    Private Function ErrorResponse(ByVal Code As String, ByVal Msg As String) As String
        Return "<ns0:ErrorResponse xmlns:ns0=""" & NSB & "ErrorResponse"" xmlns:ns1=""" & NSB & "Messages""><ns0:Messages><ns1:Record><ns1:Error><ns1:ErrorCode>" & Code &
            "</ns1:ErrorCode><ns1:ErrorMessage>" & X(Msg) & "</ns1:ErrorMessage></ns1:Error></ns1:Record></ns0:Messages></ns0:ErrorResponse>"
    End Function

    Private Function All(ByVal N As XmlNode, ByVal LocalName As String) As IEnumerable(Of XmlElement)
        Return N.SelectNodes(".//*[local-name()='" & LocalName & "']").OfType(Of XmlElement)()
    End Function

    Private Function Val1(ByVal N As XmlNode, ByVal LocalName As String) As String
        Dim E As XmlElement = All(N, LocalName).FirstOrDefault()
        Return If(E Is Nothing, "", E.InnerText.Trim())
    End Function

    Private Function Amt(ByVal N As XmlNode, ByVal LocalName As String) As Decimal
        Dim V As Decimal = 0
        Decimal.TryParse(Val1(N, LocalName), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, V)
        Return V
    End Function

    Private Function X(ByVal S As String) As String
        Return Global.System.Security.SecurityElement.Escape(S)
    End Function
End Module
