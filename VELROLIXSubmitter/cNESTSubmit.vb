Imports System.IO

''' <summary>
''' Sends NEST pension requests (update contributions, enrol workers, approve payment, request set-up
''' details) to the NEST service: each document goes in a SOAP envelope with the employer's NEST user
''' ID and password (WS-Security user name token) to the server address joined with the endpoint. The
''' answer is kept beside the document as "Rec " (a response) or "Err " (an error response) and its
''' name, handed to the program's ProcessFile call-back, and its messages listed through
''' ProcessExceptions.
''' </summary>
Public Class cNESTSubmit
    Public Const SOAP As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Public Const WSSE As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"

    Public Delegate Sub ProcessFile(ByVal Typ As String, ByVal File As String, ByVal OwnerID As Long)
    Public Delegate Function ProcessExceptions(ByVal Typ As String, ByVal subID() As Long, ByVal RespFile() As String, ByVal ErrFile() As String,
                                               ByVal OwnerID() As Long, ByVal EmpName() As String, ByVal EmpRef() As String, ByVal Key As String) As List(Of ListViewItem)

    ''' <summary>
    ''' Submits each of Files (or its text in XMLs when given) with UserIDs(i)/Pwds(i). IsRA(i) is True
    ''' when the service answered file i with a response; RecFiles/ErrFiles take the answers kept,
    ''' SubFiles the documents sent and LstExceptions the messages. True when the service answered.
    ''' Each file's usage statistics (NoRecs(i) and the counts C1(i)..C9(i)) go to the statistics server.
    ''' </summary>
    Public Shared Function SubmitFile(ByVal Server As String, ByVal Endpoint As String, ByVal Files() As String, ByVal UserIDs() As String, ByVal Pwds() As String,
                                      ByVal PRODNM As String, ByVal PRODVER As String, ByVal XMLs() As String, ByVal IsVista As Boolean, ByVal Corporate As Boolean,
                                      ByVal BatchSize As String, ByVal NoRecs() As Long, ByVal LicNo As String, ByVal SerNo As String, ByVal AppRef As String,
                                      ByVal Test As Boolean, ByVal StatServer As String, ByVal xmlPath As String, ByVal EmpRefs() As String, ByRef RecFiles() As String,
                                      ByVal Typ As String, ByVal ProcFile As ProcessFile, ByRef IsRA() As Boolean, ByVal ShowScreen As Boolean, ByVal SubIDs() As Long,
                                      ByVal ProcExcs As ProcessExceptions, ByVal OwnerIDs() As Long, ByRef ErrFiles() As String, ByRef SubFiles() As String,
                                      ByVal EmpNames() As String, ByRef LstExceptions As List(Of ListViewItem), ByVal UserSettingsFile As String,
                                      ByVal C1() As String, ByVal C2() As String, ByVal C3() As String, ByVal C4() As String, ByVal C5() As String,
                                      ByVal C6() As String, ByVal C7() As String, ByVal C8() As String, ByVal C9() As String) As Boolean
        Dim N As Integer = UBound(Files)
        ReDim RecFiles(N), ErrFiles(N), SubFiles(N), IsRA(N)
        Dim Answered As Boolean = False
        Dim Scr As New frmSubmit("NEST", Typ)
        If ShowScreen Then Scr.Show()
        Dim URL As String = New Uri(New Uri(Server), Endpoint).ToString()
        For i As Integer = 0 To N
            SubFiles(i) = Files(i)
            RecFiles(i) = ""
            ErrFiles(i) = ""
            Dim Xml As String = If(XMLs IsNot Nothing AndAlso i <= UBound(XMLs) AndAlso XMLs(i) <> "", XMLs(i), File.ReadAllText(Files(i)))
            Try
                Scr.Log("Sending " & Path.GetFileName(Files(i)) & " (" & EmpNames(i) & ") to " & URL)
                If Send(URL, UserIDs(i), Pwds(i), Xml, Files(i), RecFiles(i), ErrFiles(i)) Then
                    IsRA(i) = True
                    Scr.Log("Answered: response kept as " & RecFiles(i))
                    If ProcFile IsNot Nothing Then ProcFile(Typ, RecFiles(i), OwnerIDs(i))
                Else
                    Scr.Log("Refused: error response kept as " & ErrFiles(i))
                End If
                Answered = True
            Catch ex As Exception
                Scr.Log("The NEST service could not be reached: " & ex.Message)
            End Try
            Try
                JalriLix.SubmitStats.SubmitXML(xmlPath, JalriLix.SubmitStats.BuildXML(PRODNM, PRODVER, Typ, AppRef, LicNo, SerNo, "", EmpRefs(i), NoRecs(i),
                    cSubmit.Item(C1, i), cSubmit.Item(C2, i), cSubmit.Item(C3, i), cSubmit.Item(C4, i), cSubmit.Item(C5, i), cSubmit.Item(C6, i), cSubmit.Item(C7, i),
                    cSubmit.Item(C8, i), cSubmit.Item(C9, i), False, If(Test, "1", ""), IsRA(i), If(IsRA(i), "SUCCESS", "ERROR"), "", "", ""), False, False, UserSettingsFile)
            Catch ex As Exception
                Scr.Log("The statistics could not be sent: " & ex.Message)
            End Try
        Next
        If ProcExcs IsNot Nothing Then LstExceptions = ProcExcs(Typ, SubIDs, RecFiles, ErrFiles, OwnerIDs, EmpNames, EmpRefs, Typ)
        Scr.Done(False)
        Return Answered
    End Function

    ''' <summary>
    ''' Asks the NEST service for the set-up of employer ER (its payment sources and groups) and shows
    ''' the answer. The request and the answer are kept in Folder (the temporary folder when none).
    ''' </summary>
    Public Shared Sub fSubmitRequest(ByVal Server As String, ByVal Endpoint As String, ByVal ER As String, ByVal UserIDs() As String, ByVal PWs() As String,
                                     ByVal PRODNM As String, ByVal PRODVER As String, ByVal LicNo As String, ByVal SerNo As String, ByVal AppRef As String,
                                     ByVal Test As Boolean, ByVal StatServer As String, ByVal xmlPath As String, ByVal Keys() As String, ByVal Typ As String,
                                     ByVal Folder As String, ByVal ProcFile As ProcessFile, ByVal ProcExcs As ProcessExceptions, ByVal OwnerIDs() As Long,
                                     ByVal EName As String, ByRef Lst As List(Of ListViewItem), ByVal UserSettingsFile As String)
        Dim Xml As String = "<rsd:RequestSetUpDetailsRequest xmlns:rsd=""http://www.ws.nestpensions.org.uk/ns/RequestSetUpDetailsRequest"" " &
            "xmlns:emp=""http://www.ws.nestpensions.org.uk/ns/Employer""><rsd:Employer><emp:NESTEmployerReferenceNumber>" &
            Security.SecurityElement.Escape(ER) & "</emp:NESTEmployerReferenceNumber></rsd:Employer></rsd:RequestSetUpDetailsRequest>"
        If Folder = "" Then Folder = Path.GetTempPath()
        Directory.CreateDirectory(Folder)
        Dim F As String = JoinPath(Folder, Typ & " " & ER & " " & Format(Now, "yyyyMMddHHmmss") & ".xml")
        File.WriteAllText(F, Xml)
        Dim Rec() As String = Nothing, Errs() As String = Nothing, Subs() As String = Nothing, IsRA() As Boolean = Nothing
        If SubmitFile(Server, Endpoint, {F}, UserIDs, PWs, PRODNM, PRODVER, {Xml}, False, False, "", {0}, LicNo, SerNo, AppRef, Test, StatServer, xmlPath,
                      {ER}, Rec, Typ, ProcFile, IsRA, True, {0}, ProcExcs, OwnerIDs, Errs, Subs, {EName}, Lst, UserSettingsFile,
                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) Then
            VELROLIXXmlViewer.HSDXMLViewer.ShowXML(If(IsRA(0), Rec(0), Errs(0)), False)
        End If
    End Sub

    ''' <summary>
    ''' Posts one document; the answer's body is kept as "Rec " or "Err " beside File. True for a
    ''' response, False for an error response or fault.
    ''' </summary>
    Private Shared Function Send(ByVal URL As String, ByVal User As String, ByVal Pwd As String, ByVal Xml As String, ByVal File As String,
                                 ByRef RecFile As String, ByRef ErrFile As String) As Boolean
        Dim Req As New Xml.XmlDocument
        Req.LoadXml(Xml)
        Dim E As Func(Of String, String) = Function(S) Security.SecurityElement.Escape(If(S, ""))
        Dim Env As String = "<?xml version=""1.0"" encoding=""UTF-8""?><soap:Envelope xmlns:soap=""" & SOAP & """ xmlns:wsse=""" & WSSE & """><soap:Header><wsse:Security>" &
            "<wsse:UsernameToken><wsse:Username>" & E(User) & "</wsse:Username><wsse:Password>" & E(Pwd) & "</wsse:Password></wsse:UsernameToken></wsse:Security></soap:Header>" &
            "<soap:Body>" & Req.DocumentElement.OuterXml & "</soap:Body></soap:Envelope>"
        Dim Ans As String
        Using W As New Net.WebClient
            W.Encoding = Text.Encoding.UTF8
            W.Headers(Net.HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
            Try
                Ans = W.UploadString(URL, Env)
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                Ans = New StreamReader(ex.Response.GetResponseStream()).ReadToEnd()
            End Try
        End Using
        Dim Doc As New Xml.XmlDocument
        Doc.LoadXml(Ans)
        Dim NS As New Xml.XmlNamespaceManager(Doc.NameTable)
        NS.AddNamespace("soap", SOAP)
        Dim Body As Xml.XmlNode = Doc.SelectSingleNode("/soap:Envelope/soap:Body/*", NS)
        Dim Ok As Boolean = Body IsNot Nothing AndAlso Body.LocalName <> "ErrorResponse" AndAlso Body.LocalName <> "Fault"
        Dim Out As New Xml.XmlDocument
        Out.AppendChild(Out.ImportNode(If(Body, Doc.DocumentElement), True))
        Dim P As Integer = Math.Max(File.LastIndexOf("\"), File.LastIndexOf("/")) + 1
        Dim Kept As String = File.Substring(0, P) & If(Ok, "Rec ", "Err ") & File.Substring(P)
        Out.Save(Kept)
        If Ok Then RecFile = Kept Else ErrFile = Kept
        Return Ok
    End Function
End Class
