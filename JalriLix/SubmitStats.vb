' Sends statistics records as XML to a server and keeps a local queue file named "submissions" for
' records that still have to go. Server URLs come from the Servers/LicTest entry of Settings.xml:
' the payload path posts to that URL, and the other endpoints are built from its folder part. A
' caller builds a record with BuildXML or BuildUpdXML and passes it to SubmitXML with an xml
' folder path ending in a backslash. In the default mode that record is encrypted, appended to the
' queue, and the whole queue is posted and then emptied on success; in the old mode it is posted
' directly. Queue access goes through GetFileStream, which takes an exclusive lock and retries.
' PeformTest separately builds a test document from licence data, posts it to subtest.aspx and
' checks the reply for a server error.
Option Explicit On
Imports System.Net
Imports System.IO
Imports System.Xml
Imports VELROLIXProxySet
Imports IxneTo
Imports System.Reflection

Public Class SubmitStats
    ''' <summary>
    ''' reads server settings for given xml path
    ''' </summary>
    ''' <param name="xmlPath">XML file path</param>
    ''' <param name="nm">node name</param>
    ''' <returns>server path for given name</returns>
    ''' <remarks>removed dummy result where node not found
    ''' substituted AppPath with passed path as passing dll path as XML stopped it working with 2007 proxy upgrade</remarks>
    Protected Shared ReadOnly Property SettingVELROLIX(ByVal xmlPath As String, ByVal nm As String) As String
        Get
            ' Settings.xml is reloaded from disk on every read, so each URL property below costs
            ' one file load; a missing or malformed file throws here and nothing in this class
            ' catches it.
            Dim XmlD As New XmlDocument
            ' With no resolver, external DTDs or entities referenced by the file are not fetched
            ' during Load.
            XmlD.XmlResolver = Nothing
            Dim Pth As String
            Pth = xmlPath
            ' The separator is added only when absent, so both "X" and "X\" give "X\Settings.xml".
            If Not Pth.EndsWith("\") Then
                Pth &= "\"
            End If
            Pth = Pth & "Settings.xml"
            XmlD.Load(Pth)
            ' The path is relative to the document element, so the file must look like root >
            ' Servers > nm; a missing node gives "".
            Return ReadNode(XmlD, "Servers/" & nm)
        End Get
    End Property

    ''' <summary>gets license test URL for given xml path</summary>
    ''' <param name="xmlPath">xml path</param>
    ''' <remarks>dll path changedtoa XML path</remarks>
    Protected Shared ReadOnly Property LicTestURL(ByVal xmlPath As String) As String
        Get
            ' This is the only setting read; every other server URL in this class is derived from
            ' this value.
            Return SettingVELROLIX(xmlPath, "LicTest")
        End Get
    End Property

    ''' <summary>gets submission test URL</summary>
    ''' <param name="xmlPath">xml path</param>
    Protected Shared ReadOnly Property SubTestURL(ByVal xmlPath As String) As String
        Get
            ' For example, a LicTest value of "a/b/lictest.aspx" gives "a/b/subtest.aspx".
            Return BaseURL(xmlPath) & "subtest.aspx"
        End Get
    End Property

    ''' <summary>gets base server URL</summary>
    ''' <param name="xmlPath">xml path</param>
    Protected Shared ReadOnly Property BaseURL(ByVal xmlPath As String) As String
        Get
            Dim LicURL As String
            Dim XInd As Integer
            LicURL = LicTestURL(xmlPath)
            If LicURL <> "" Then
                ' InStrRev gives the 1-based position of the last slash and Mid keeps everything
                ' up to and including it, so "a/b/lictest.aspx" becomes "a/b/"; a value with no
                ' slash gives position 0 and Mid returns it unchanged.
                XInd = InStrRev(LicURL, "/")
                LicURL = Mid(LicURL, 1, XInd)
            End If
            Return LicURL
        End Get
    End Property

    ''' <summary>gets update status URL</summary>
    ''' <param name="xmlPath">xml path</param>
    Protected Shared ReadOnly Property UpdStatURL(ByVal xmlPath As String) As String
        Get
            Return BaseURL(xmlPath) & "updstats.aspx"
        End Get
    End Property

    ''' <summary>gets single submission URL</summary>
    ''' <param name="xmlPath">xml path</param>
    Protected Shared ReadOnly Property SubStatURL(ByVal xmlPath As String) As String
        Get
            Return BaseURL(xmlPath) & "stats.aspx"
        End Get
    End Property

    ''' <summary>
    ''' submits one line of xml
    ''' </summary>
    ''' <param name="xmlPath">xml path</param>
    ''' <param name="Xml">one of xml</param>
    ''' <param name="OldProc">use old processing (no payload)</param>
    ''' <param name="IsUpd">set if USF location for update stats rather than submission</param>
    ''' <param name="USF">optional User Save File path</param>
    ''' <returns>true if xml submitted ok and has been put into large xml file</returns>
    Public Shared Function SubmitXML(ByVal xmlPath As String, ByVal Xml As String,
                                     ByVal OldProc As Boolean, ByVal IsUpd As Boolean,
                                     ByVal USF As String) As Boolean
        Dim FPath As String
        Dim LocalErr As Boolean
        Dim Succ As Boolean
        ' No separator is inserted, so xmlPath must already end in a backslash, as xmlPathForDP
        ' returns it, or the queue file lands beside the folder instead of inside it.
        FPath = xmlPath & "submissions"
        LocalErr = False
        Succ = False
        ' Old mode posts this single record straight to stats.aspx or updstats.aspx and does not
        ' send the queue.
        If OldProc Then
            Dim UseURL As String
            UseURL = ""
            If IsUpd Then
                UseURL = UpdStatURL(xmlPath)
            Else
                UseURL = SubStatURL(xmlPath)
            End If
            Dim SubStr As String
            ' A failed request comes back as "", which is treated like any non-success reply
            ' below.
            SubStr = submitDataWithStrResp(Xml, UseURL, USF, LocalErr)

            ' For update records nothing else happens: a failure is not queued and Succ stays
            ' False whatever the server answered.
            If Not IsUpd Then
                ' The reply is compared case-insensitively here, so "Success" or "success" both
                ' count, unlike submitData, which needs exactly "Submitted".
                If UCase(SubStr) = "SUCCESS" Then
                    Succ = True
                Else
                    Dim FStrm As FileStream
                    FStrm = Nothing
                    Dim tries As Integer
                    tries = 0
                    ' This repeats GetFileStream's retry scheme of up to 20 tries with pauses of 1
                    ' to 20 ms, but opens with the default sharing mode rather than an exclusive
                    ' lock.
                    Do Until FStrm IsNot Nothing
                        Try
                            FStrm = New FileStream(FPath, FileMode.Append, FileAccess.Write)
                        Catch ex As Exception
                            FStrm = Nothing
                            Randomize()
                            Threading.Thread.Sleep(Int(Rnd() * 20) + 1)
                            tries += 1
                            If tries >= 20 Then
                                Exit Do
                            End If
                        End Try
                    Loop
                    ' If every try failed the record is dropped without notice; otherwise it is
                    ' appended as-is, without the VELROLIX wrapper or StringEnc used in the
                    ' default mode.
                    If Not FStrm Is Nothing Then
                        Dim StrFile As New StreamWriter(FStrm)
                        StrFile.Write(Xml)
                        StrFile.Close()
                        FStrm.Close()
                    End If
                End If
            End If
        Else
            ' The default mode posts to the LicTest URL itself, not to a page under BaseURL.
            Dim LicURL As String
            LicURL = LicTestURL(xmlPath)
            Dim FXml As String
            ' Each record is wrapped in its own VELROLIX element after encoding, so the queue file
            ' becomes a plain concatenation of such elements.
            FXml = "<VELROLIX>" & EncryptFunctions.StringEnc(Xml) & "</VELROLIX>"
            AppendToPayload(FPath, FXml)
            ' The result reflects the whole queue, including records left by earlier failed calls;
            ' a True here means every queued record was accepted.
            Succ = SubmitPayload(LicURL, FPath, USF)
        End If
        Return Succ
    End Function

    ''' <summary>
    ''' submits payload
    ''' </summary>
    ''' <param name="url">URL</param>
    ''' <param name="Pth">path to payload file</param>
    ''' <param name="USF">user save file</param>
    ''' <returns>true if payload submitted</returns>
    Protected Shared Function SubmitPayload(ByVal url As String, ByVal Pth As String,
                                            ByVal USF As String) As Boolean
        Dim Suc As Boolean
        Suc = False
        Dim Data As String
        Data = ""
        Dim FStrm As FileStream
        Dim rdr As StreamReader
        Dim wtr As StreamWriter
        FStrm = Nothing
        rdr = Nothing
        wtr = Nothing
        Try
            ' The file is opened ReadWrite with FileShare.None, and the lock is held across the
            ' HTTP post, so no other appender can add a record between the read and the truncate
            ' below.
            FStrm = GetFileStream(Pth, False)
            rdr = New StreamReader(FStrm)
            Data = rdr.ReadToEnd()

            ' An empty queue sends nothing and returns False.
            If Data <> "" Then
                ' Queued records are joined with no separator; each one arrives already wrapped in
                ' its own VELROLIX element from SubmitXML.
                If submitData("<Root><Payload>" & Data & "</Payload></Root>", url, USF) Then
                    Suc = True
                    ' The queue is emptied only after the server answers "Submitted"; any other
                    ' reply leaves every record in place for the next call.
                    FStrm.SetLength(0)
                    wtr = New StreamWriter(FStrm)
                    wtr.Write("")
                End If
            End If
            ' Closing the writer also closes FStrm; the later explicit Close on an already closed
            ' stream does nothing more.
            If Not (wtr Is Nothing) Then
                wtr.Close()
                wtr = Nothing
            End If
            rdr.Close()
            rdr = Nothing
            FStrm.Close()
            FStrm = Nothing
        Catch ex As Exception
            If Not (wtr Is Nothing) Then
                wtr.Close()
                wtr = Nothing
            End If
            If Not (rdr Is Nothing) Then
                rdr.Close()
                rdr = Nothing
            End If
            If Not (FStrm Is Nothing) Then
                FStrm.Close()
                FStrm = Nothing
            End If
        End Try
        Return Suc
    End Function
    ''' <summary>
    ''' appends data to given file
    ''' </summary>
    ''' <param name="Pth">file path</param>
    ''' <param name="Dta">data</param>
    Protected Shared Sub AppendToPayload(ByVal Pth As String, ByVal Dta As String)
        Dim FStrm As FileStream
        Dim wtr As StreamWriter
        FStrm = Nothing
        wtr = Nothing
        Try
            ' Append mode always writes at the end of the file, so concurrent callers each add
            ' whole records after one another, one holder at a time.
            FStrm = GetFileStream(Pth, True)
            wtr = New StreamWriter(FStrm)
            wtr.Write(Dta)
            wtr.Close()
            wtr = Nothing
            FStrm.Close()
            FStrm = Nothing
        Catch ex As Exception
            If Not (wtr Is Nothing) Then
                wtr.Close()
                wtr = Nothing
            End If
            If Not (FStrm Is Nothing) Then
                FStrm.Close()
                FStrm = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' gets a file stream but will pause if already gone
    ''' </summary>
    ''' <param name="Pth">file path</param>
    ''' <param name="IsAppend">true if file appending to</param>
    ''' <returns>Filestream</returns>
    Protected Shared Function GetFileStream(ByVal Pth As String,
                                            Optional ByVal IsAppend As Boolean = False) As FileStream
        Dim Failed As Boolean
        Dim FStrm As FileStream
        Dim FMd As FileMode
        Dim FAc As FileAccess
        Failed = False
        FStrm = Nothing
        Dim tries As Integer
        tries = 0
        ' Up to 20 attempts with random 1 to 20 ms pauses while another process or thread holds
        ' the file; if all fail, Nothing is returned.
        Do Until Failed
            Try
                ' OpenOrCreate lets SubmitPayload open a queue file that does not exist yet, in
                ' which case it reads "" and sends nothing.
                FMd = FileMode.OpenOrCreate
                If IsAppend Then FMd = FileMode.Append
                FAc = FileAccess.ReadWrite
                ' FileMode.Append is rejected together with read access, so append opens must ask
                ' for Write only.
                If IsAppend Then FAc = FileAccess.Write
                ' FileShare.None makes each open exclusive, so a second opener in this or another
                ' process fails and enters the retry path.
                FStrm = New FileStream(Pth, FMd, FAc, FileShare.None)
                Failed = True
            Catch ex As Exception
                FStrm = Nothing
                Randomize()
                Threading.Thread.Sleep(Int(Rnd() * 20) + 1)
                tries += 1
                If tries >= 20 Then
                    Exit Do
                End If
            End Try
        Loop
        Return FStrm
    End Function

    ''' <summary>
    ''' submits data to given URL
    ''' </summary>
    ''' <param name="Dta">data to send</param>
    ''' <param name="URL">URL</param>
    ''' <param name="USF">user save file</param>
    ''' <returns>true if data successfully submitted</returns>
    Protected Shared Function submitData(ByVal Dta As String, ByVal URL As String, ByVal USF As String) As Boolean
        Dim Suc As Boolean
        Dim LocalErr As Boolean
        Suc = False
        LocalErr = False
        ' Only an exact, case-sensitive "Submitted" counts; "" from a failed request or any other
        ' text gives False.
        If submitDataWithStrResp(Dta, URL, USF, LocalErr) = "Submitted" Then Suc = True
        Return Suc
    End Function
    Protected Shared Function submitDataWithStrResp(ByVal Dta As String, ByVal URL As String,
                                                    ByVal USF As String, ByRef ErrOcc As Boolean) As String
        Dim Res As String
        Res = ""
        ' This is a process-wide setting, so it also changes every later HttpWebRequest in the
        ' application, not only this one.
        ServicePointManager.Expect100Continue = False
        Dim RqWH As HttpWebRequest
        Dim Resp As HttpWebResponse
        Dim RqWStr As StreamWriter
        Dim RSp As StreamReader
        RqWH = CType(WebRequest.Create(URL), HttpWebRequest)
        RqWH.Method = "POST"
        RqWH.ContentType = "application/xml"
        ' The USF path selects how the proxy is chosen: no proxy, the machine setting, or an
        ' application-stored address; any other value leaves the request's default proxy in place.
        Select Case Settings.ProxyOption(USF)
            Case Settings.ProxyOptions.NoProxy
                RqWH.Proxy = Nothing
            Case Settings.ProxyOptions.DefaultProxy
                Dim PxSetting As String
                PxSetting = Settings.PCProxy
                RqWH.Proxy = New WebProxy(PxSetting)
            Case Settings.ProxyOptions.ApplicationStored
                Dim APxSetting As String
                APxSetting = Settings.AppPCProxy(USF)
                RqWH.Proxy = New WebProxy(APxSetting)
        End Select
        Resp = Nothing
        RqWStr = Nothing
        ' Writing the body and reading the response both sit inside the Try, so any network or
        ' HTTP error leaves Resp as Nothing and the function returns "".
        Try
            RqWStr = New StreamWriter(RqWH.GetRequestStream)
            RqWStr.Write(Dta)
            RqWStr.Close()
            RqWStr = Nothing
            Resp = CType(RqWH.GetResponse, HttpWebResponse)
        Catch WEx As WebException
            If Not (RqWStr Is Nothing) Then
                RqWStr.Close()
                RqWStr = Nothing
            End If
            ' Error replies such as HTTP 500 carry a response that must be closed to release the
            ' connection; their body is not returned.
            If WEx.Response IsNot Nothing Then
                WEx.Response.Close()
            End If
        Catch ex As Exception
            If Not (RqWStr Is Nothing) Then
                RqWStr.Close()
                RqWStr = Nothing
            End If
        End Try
        ' The whole response body is returned untrimmed, so callers compare it with exact strings
        ' such as "Submitted" or "NOPROC".
        If Resp IsNot Nothing Then
            RSp = New StreamReader(Resp.GetResponseStream)
            Res = RSp.ReadToEnd
            RSp.Close()
        End If
        Return Res
    End Function

    Public Shared Function BuildXML(ByVal AppName As String, ByVal AppVers As String,
                                    ByVal SubType As String, ByVal AppRef As String,
                                    ByVal LicNo As String, ByVal SerNo As String,
                                    ByVal TON As String, ByVal TOR As String,
                                    ByVal RC As String, ByVal W1C As String,
                                    ByVal W2C As String, ByVal W4C As String,
                                    ByVal M1C As String, ByVal M6C As String,
                                    ByVal M3C As String, ByVal MAC As String,
                                    ByVal IOC As String, ByVal IRC As String,
                                    ByVal TestInLive As Boolean, ByVal ServerStatus As String,
                                    ByVal Succ As Boolean, ByVal Status As String, ByVal CorrID As String,
                                    ByVal PinNo As String, ByVal ErrMsg As String) As String
        ' InnerText escapes markup characters in every value, so free text in ErrMsg or Status
        ' cannot break the element structure.
        Dim XD As New XmlDocument
        Dim XD2 As New XmlDocument
        Dim E As XmlElement
        Dim SuccStr As String
        E = AppendRNode(XD, "SubStat", "")
        AppendNode(E, "AppName", AppName)
        AppendNode(E, "AppVers", AppVers)
        AppendNode(E, "Type", SubType)
        AppendNode(E, "LicNo", LicNo)
        AppendNode(E, "SerNo", SerNo)
        AppendNode(E, "AppRef", AppRef)
        AppendNode(E, "PIN", PinNo)
        AppendNode(E, "TaxOffRef", TOR)
        AppendNode(E, "TaxOffNumber", TON)
        AppendNode(E, "RecordCount", RC)
        AppendNode(E, "W1Count", W1C)
        AppendNode(E, "W2Count", W2C)
        AppendNode(E, "W4Count", W4C)
        AppendNode(E, "M1Count", M1C)
        AppendNode(E, "M3Count", M3C)
        AppendNode(E, "M6Count", M6C)
        AppendNode(E, "MACount", MAC)
        AppendNode(E, "IOCount", IOC)
        AppendNode(E, "IRCount", IRC)
        SuccStr = ""
        If Succ Then
            SuccStr = "yes"
        Else
            SuccStr = "no"
        End If
        AppendNode(E, "Success", SuccStr)
        ' The zzz specifier appends the local UTC offset with a colon, such as "+01:00", after
        ' four fractional-second digits.
        AppendNode(E, "Time", Format(Date.Now, "yyyy-MM-dd HH:mm:ss.ffffzzz"))
        AppendNode(E, "CorrelationID", CorrID)
        AppendNode(E, "Status", Status)
        AppendNode(E, "ErrMsg", ErrMsg)
        If TestInLive Then
            AppendNode(E, "TestInLive", "Yes")
        Else
            AppendNode(E, "TestInLive", "No")
        End If
        ' Only the exact string "1" gives "Yes"; "", "0" or " 1" all give "No".
        If ServerStatus = "1" Then
            AppendNode(E, "TestServer", "Yes")
        Else
            AppendNode(E, "TestServer", "No")
        End If
        ' The document has no XML declaration, so the string can be concatenated into a larger
        ' document or the queue without one being nested inside.
        Return XD.OuterXml
    End Function
    Public Shared Function BuildUpdXML(ByVal AppRef As String,
                                       ByVal LicNo As String, ByVal SerNo As String,
                                       ByVal Status As String, ByVal CorrID As String,
                                       ByVal PinNo As String, ByVal ErrMsg As String) As String
        Dim XD As New XmlDocument
        Dim E As XmlElement
        ' UpdStat records go through SubmitXML with IsUpd set, and in old mode they are sent to
        ' updstats.aspx.
        E = AppendRNode(XD, "UpdStat", "")
        AppendNode(E, "AppRef", AppRef)
        AppendNode(E, "PIN", PinNo)
        AppendNode(E, "LicNo", LicNo)
        AppendNode(E, "SerNo", SerNo)
        AppendNode(E, "CorrelationID", CorrID)
        AppendNode(E, "Status", Status)
        AppendNode(E, "ErrMsg", ErrMsg)
        Return XD.OuterXml
    End Function
    Protected Shared Function BuildSTXML(ByVal AppVers As String, ByVal LicNo As String, ByVal FLicNo As String, ByVal SerNo As String, ByVal Data() As SubStats, ByVal PinNo As String) As String
        Dim R As XmlDocument = New XmlDocument
        Dim Ele As XmlElement
        Dim Ele2 As XmlElement
        Dim Ele3 As XmlElement
        ' Licence details sit directly under Root, and each SubStats entry adds one TaxData
        ' element under Data.
        Ele = AppendRNode(R, "Root", "")
        Ele2 = AppendNode(Ele, "App", "")
        AppendNode(Ele2, "Vers", AppVers)
        AppendNode(Ele, "Pin", PinNo)
        AppendNode(Ele, "Serial", SerNo)
        AppendNode(Ele, "Licence", LicNo)
        AppendNode(Ele, "FullLicence", FLicNo)
        Ele3 = AppendNode(Ele, "Data", "")
        ' A Nothing array yields an empty Data element; a non-empty array is walked from 0 to its
        ' upper bound.
        If Data IsNot Nothing Then
            For ctr As Long = 0 To UBound(Data)
                Ele2 = AppendNode(Ele3, "TaxData", "")
                AppendNode(Ele2, "TaxOffNo", Data(ctr).OffNo)
                AppendNode(Ele2, "TaxOffRef", Data(ctr).OffRef)
                AppendNode(Ele2, "NoRecs", Data(ctr).Recs)
                AppendNode(Ele, "ErrMsg", Data(ctr).ErrMsg)
                ' Headers is written only when it is non-empty, while ErrMsg is written for every
                ' entry, even when it is empty.
                If Data(ctr).Headers <> "" Then
                    AppendNode(Ele, "Headers", Data(ctr).Headers)
                End If
            Next
        End If
        Return R.OuterXml
    End Function
    Protected Shared Function AppendNode(ByRef E As XmlElement, ByRef N As String, ByRef T As String) As XmlElement
        Dim R As XmlElement
        ' The element must be created from the parent's own document, or AppendChild would throw
        ' because the node belongs to another document; the new child is returned so that callers
        ' can nest under it.
        R = E.OwnerDocument.CreateElement(N)
        R.InnerText = T
        E.AppendChild(R)
        Return R
    End Function
    Protected Shared Function AppendRNode(ByRef E As XmlDocument, ByRef N As String, ByRef T As String) As XmlElement
        Dim R As XmlElement
        ' A document accepts a single root element, so calling this twice on the same XmlDocument
        ' throws.
        R = E.CreateElement(N)
        E.AppendChild(R)
        R.InnerText = T
        Return R
    End Function

    Protected Shared Function ReadNode(ByVal Doc As XmlDocument, ByVal pth As String) As String
        Dim SNode As XmlNode
        Dim sVal As String
        sVal = ""
        ' A document with no root gives "", as does a path that matches nothing; if several nodes
        ' match, only the first is read.
        If Not (Doc.DocumentElement Is Nothing) Then
            SNode = Doc.DocumentElement.SelectSingleNode(pth)
            If Not SNode Is Nothing Then
                sVal = SNode.InnerText
            End If
            SNode = Nothing
        End If
        Doc = Nothing
        Return sVal
    End Function
    Protected Shared ReadOnly Property DllPath() As String
        Get
            Dim APth As String
            APth = Assembly.GetExecutingAssembly.Location
            APth = IO.Path.GetFullPath(APth)
            Dim Ind As Integer
            ' The text from the last backslash onward is removed, so "\d\a.dll" gives "\d", with
            ' no trailing separator.
            Ind = InStrRev(APth, "\")
            If Ind > 0 Then
                APth = Mid(APth, 1, Ind - 1)
            End If
            Return APth
        End Get
    End Property
    ''' <summary>
    ''' performs submission test
    ''' </summary>
    ''' <param name="AppDataPath">application data path</param>
    ''' <param name="APP_REF">app reference</param>
    ''' <param name="Data">data to submit</param>
    ''' <returns>return result if xml built</returns>
    Public Shared Function PeformTest(ByVal AppDataPath As String, ByVal APP_REF As String, ByVal Data() As SubStats) As Boolean
        Dim xmlPath As String
        Dim USF As String
        Dim FPath As String
        Dim LocalErr As Boolean
        Dim PeformXmlSuccess As Boolean
        ' For a data path "D" this gives "D\Settings\xml\", which is also where the Settings.xml
        ' holding the server URLs is read from.
        xmlPath = xmlPathForDP(AppDataPath)
        USF = UserSettingsFile(AppDataPath)
        FPath = xmlPath & "submissions"
        LocalErr = False
        PeformXmlSuccess = True
        Dim pinNo As String
        pinNo = ""
        Dim Vers As String
        Vers = My.Application.Info.Version.ToString
        Dim Licence As New cLicence
        Dim Serial As String
        Dim LicCode As String
        Dim FullLicCode As String
        Serial = ""
        LicCode = ""
        FullLicCode = ""
        Licence.SerialRegPath = APP_REF
        Licence.AppPath = My.Application.Info.DirectoryPath
        Licence.AppRef = ""
        Licence.Version = Vers
        LicCode = Licence.ReadLicenceFile
        ' With no licence code, the serial, PIN and full key stay "" and are sent as empty
        ' elements.
        If LicCode <> "" Then
            Serial = Licence.ReadSerialNo
            pinNo = Licence.PinNo
            FullLicCode = Licence.ReadFullLicKey
        End If
        Dim TestURL As String
        TestURL = SubTestURL(xmlPath)
        Dim SubStr As String
        ' LocalErr is passed by reference and checked below, so a True value skips all handling of
        ' the reply.
        SubStr = submitDataWithStrResp(BuildSTXML(Vers, LicCode, FullLicCode, Serial, Data, pinNo), TestURL, USF, LocalErr)
        If Not LocalErr Then
            If SubStr <> "" Then
                ' An empty reply (request failed) or "NOPROC" both leave the result True, so only
                ' a server-reported error blocks the caller.
                If SubStr <> "NOPROC" Then
                    Try
                        Dim XD As New XmlDocument
                        XD.XmlResolver = Nothing
                        ' Resolution is disabled before parsing because the reply text comes from
                        ' the network.
                        XD.LoadXml(SubStr)
                        Dim XNode As XmlElement
                        XNode = XD.SelectSingleNode("/Root/App/Error")
                        If Not XNode Is Nothing Then
                            Dim Err As String
                            Err = Trim(XNode.InnerText)
                            If Err <> "" Then
                                ' A non-empty, trimmed Error under Root/App is shown to the user
                                ' and turns the result False.
                                MsgBox(Err, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "   Submission Limits Reached")
                                PeformXmlSuccess = False
                            End If
                        End If
                    Catch ex As Exception
                        ' A reply that is not valid XML only shows the parse message; the result
                        ' stays True.
                        MsgBox(ex.Message)
                    End Try
                End If
            End If
        End If
        Return PeformXmlSuccess
    End Function

    ''' <summary>
    ''' gets app settings path for full data path - could be uncoupled app
    ''' </summary>
    ''' <param name="AppDataPath">app data path</param>
    ''' <remarks>allows for an uncoupled app</remarks>
    Protected Shared ReadOnly Property AppSettingsPath(ByVal AppDataPath As String) As String
        Get
            ' Assigning to the property name sets its return value; "D" gives "D\Settings", which
            ' never ends in a separator.
            AppSettingsPath = AppDataPath & "\Settings"
        End Get
    End Property
    ''' <summary>
    ''' gets xml path for dataset - create path if required
    ''' </summary>
    ''' <param name="AppDataPath">app data path</param>
    Protected Shared ReadOnly Property xmlPathForDP(ByVal AppDataPath As String) As String
        Get
            Dim DPth As String
            DPth = AppSettingsPath(AppDataPath)
            ' AppSettingsPath always ends in "Settings", so this check always adds the backslash.
            If Right(DPth, 1) <> "\" Then
                DPth = DPth & "\"
            End If
            DPth = DPth & "xml\"
            Return DPth
        End Get
    End Property
    ''' <summary>
    ''' returns user settings file
    ''' </summary>
    ''' <param name="AppDataPath">app data path</param>
    Protected Shared ReadOnly Property UserSettingsFile(ByVal AppDataPath As String) As String
        Get
            ' The result, such as "D\Settings\xml\UserSettings.xml", is the USF that selects the
            ' proxy option in submitDataWithStrResp.
            Return xmlPathForDP(AppDataPath) & "UserSettings.xml"
        End Get
    End Property
End Class
