' Reads and writes application settings in an XML file by XPath, exposes server and batch settings
' built on them, and parses the XML response and error files that come back after a submission.
' GetSubmitDetails hands a setup-details request to an external submitter, passing ProcessNESTFile
' and ProcessExceptions as callbacks, so those two are the entry points for returned files.
' ProcessNESTFile stores schedule data or a status through its own data connection. The
' ProcessExceptions overloads turn error and receipt records into ListViewItem rows. Each parser
' first registers the root element's prefixed namespace declarations, because its XPaths depend on
' those prefixes. The contribution and enrolment receipt readers also open the shared
' My.Application.DataCon connection around their per-record lookups.
Imports System.Xml

Module NESTMods
    ''' <summary>
    ''' Type codes compared against the Typ argument of ProcessNESTFile and the ProcessExceptions
    ''' overloads to choose a branch. GetSubmitDetails also passes NEST_GetSetupDetails to the
    ''' submitter as the request type.
    ''' </summary>
    Public Const NEST_UpdateContSchedule As String = "NstUpdCnts"
    Public Const NEST_GetSetupDetails As String = "NstReqStpD"
    Public Const NEST_ApprovePayment As String = "NstApprPyt"
    Public Const NEST_EnrolWrkr As String = "NstEnrlWrk"
    ''' <summary>
    ''' Schedule status strings. ProcessNESTFile saves new contribution schedules with NEST_STAT_AA
    ''' and sets NEST_STAT_AP when a payment-approval file is processed.
    ''' </summary>
    Public Const NEST_STAT_AA As String = "AWAITING_APPROVAL"
    Public Const NEST_STAT_AP As String = "APPROVED"
    Public Const NEST_STAT_ER As String = "ERROR"

#Region "NEST Settings"

    '<Xml Access>
    Public Property Settings(ByVal N As String) As String
        Get
            ' N is an XPath from the document node, such as "HSDRTI/NEST/NESTBatchSize". When the
            ' settings file or the node is absent, the getter returns "" rather than failing, so
            ' callers cannot tell a missing setting from an empty one.
            Dim XmlDoc As New System.Xml.XmlDocument
            Dim Node As System.Xml.XmlNode
            Settings = ""
            ' Because Dir is given FileAttribute.Hidden, it also matches a hidden settings file.
            ' An empty result means no file was found, and the property keeps the "" assigned just
            ' above.
            If Dir(Properties.SettingsFile, FileAttribute.Hidden) = "" Then Exit Property
            XmlDoc.Load(Properties.SettingsFile)
            Node = XmlDoc.SelectSingleNode(N)
            ' InnerText joins all descendant text, so pointing N at a parent element returns its
            ' children's text run together.
            If Not Node Is Nothing Then Settings = Node.InnerText
            Node = Nothing
        End Get
        Set(ByVal Value As String)
            ' The setter loads the existing file, so that file must already exist; otherwise Load
            ' raises an exception and nothing is written. GetNode creates any elements missing
            ' from the path before the value is stored, and the whole document is saved back to
            ' the same file.
            Dim XmlDoc As New System.Xml.XmlDocument

            XmlDoc.Load(Properties.SettingsFile)
            GetNode(XmlDoc, N).InnerText = Value
            XmlDoc.Save(Properties.SettingsFile)
            XmlDoc = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Returns the element at path N, creating each missing step. The direct lookup is tried first.
    ''' When it fails, N is split on "/" and walked one name at a time, with XP holding the element
    ''' found or created in the previous step. Example: for "HSDRTI/NEST/NESTBatchSize" with HSDRTI
    ''' present but NEST absent, HSDRTI is found, NEST is created under it, and NESTBatchSize is
    ''' created under NEST and returned.
    ''' </summary>
    Private Function GetNode(ByRef Doc As XmlDocument, ByRef N As String) As System.Xml.XmlElement
        Dim I As Integer
        Dim X As XmlElement = Nothing
        Dim XP As XmlElement = Nothing
        Dim NS() As String

        X = Doc.SelectSingleNode(N)
        If X Is Nothing Then
            ' Splitting on "/" requires N to be a plain element path. Predicates, attributes or a
            ' leading "/" would produce steps that are not valid element names for CreateElement.
            NS = Split(N, "/")
            For I = 0 To UBound(NS)
                If XP Is Nothing Then
                    ' The first step is looked up from the document and, if missing, appended
                    ' directly to the document as a top-level element. Later steps are looked up
                    ' and appended under the previous element.
                    X = Doc.SelectSingleNode(NS(I))
                    If X Is Nothing Then
                        X = Doc.CreateElement(NS(I))
                        Doc.AppendChild(X)
                    End If
                Else
                    X = XP.SelectSingleNode(NS(I))
                    If X Is Nothing Then
                        X = Doc.CreateElement(NS(I))
                        XP.AppendChild(X)
                    End If
                End If
                XP = X
            Next
            XP = Nothing
        End If
        ' X is the last element found or created; the setter writes its InnerText.
        GetNode = X
    End Function

    '</XmlAccess>
#End Region

#Region "Enums"
#End Region

#Region "Server Settings"

    ''' <summary>
    ''' These server settings are read through Settings, and each returns "" when the settings file
    ''' or its node is missing.
    ''' </summary>
    Public ReadOnly Property NESTBatchSize() As String
        Get
            Return Settings("HSDRTI/NEST/NESTBatchSize")
        End Get
    End Property

    Public ReadOnly Property NESTSERVER() As String
        Get
            ' A SERVSTAT of "1" selects the test server entry; any other value, including "",
            ' selects the main entry. GetSubmitDetails passes the same test to the submitter as a
            ' Boolean.
            If SERVSTAT = "1" Then
                Return Settings("HSDRTI/Servers/NESTTEST")
            Else
                Return Settings("HSDRTI/Servers/NESTMAIN")
            End If
        End Get
    End Property

    ''' <summary>
    ''' The remaining entries sit under HSDRTI/Servers beside the server addresses and are read the
    ''' same way. GetSubmitDetails passes NESTUReqSetUpDets alongside NESTSERVER.
    ''' </summary>
    Public ReadOnly Property NESTUpdConts() As String
        Get
            Return Settings("HSDRTI/Servers/UpdConts")
        End Get
    End Property

    Public ReadOnly Property NESTEnrolWorkers() As String
        Get
            Return Settings("HSDRTI/Servers/EnrolWorkers")
        End Get
    End Property

    Public ReadOnly Property NESTUReqSetUpDets() As String
        Get
            Return Settings("HSDRTI/Servers/ReqSetUpDets")
        End Get
    End Property



    Public ReadOnly Property NESTApprovePayment() As String
        Get
            Return Settings("HSDRTI/Servers/ApprovePayment")
        End Get
    End Property


#End Region

#Region "Processing"

    ''' <summary>
    ''' Callback for a returned response file. Typ picks the parser, file is the response path, and
    ''' OwnerID identifies the record whose status changes on approval. Any failure, from loading
    ''' the XML to the database calls, is shown in a message box instead of being raised to the
    ''' caller.
    ''' </summary>
    Public Sub ProcessNESTFile(ByVal Typ As String, ByVal file As String, ByVal OwnerID As Long)
        Try
            Select Case Typ
                Case NEST_UpdateContSchedule
                    Dim SchRef As String = ""
                    Dim EmpRef As String = ""
                    ' Assigning Nothing to a Decimal gives 0, so Amt stays 0 until the parsed
                    ' total is assigned.
                    Dim Amt As Decimal = Nothing
                    ' Every schedule saved here starts as awaiting approval; the approval branch
                    ' below later moves it to NEST_STAT_AP.
                    Dim Stat As String = NEST_STAT_AA
                    Dim EPED As String = ""
                    Dim EPSD As String = ""
                    Dim DueDate As String = ""
                    Dim PaymentSource As String = ""
                    Dim Freq As String = ""
                    ' Fills the locals from the response. The arguments are positional, so SchRef
                    ' receives the schedule reference through the ContRef parameter. Fields
                    ' missing from the file arrive as "".
                    GetUpdateContVals(file, EmpRef, SchRef, Amt, EPED, EPSD, DueDate, PaymentSource, Freq)
                    ' This branch uses a new connection to the payrolls file rather than
                    ' My.Application.DataCon. The connection is opened before the save and closed
                    ' after it.
                    Dim DCon As New AlveNia.DataConnection(Properties.PayrollsFile, "<payroll-db-key>")
                    DCon.OpenNestDBCon()
                    DCon.SaveNESTContSchedule(EmpRef, SchRef, Amt, Stat, EPED, EPSD, DueDate, PaymentSource, Freq)
                    DCon.CloseNestDBCon()
                Case NEST_GetSetupDetails

                Case NEST_ApprovePayment
                    Dim ContRef As String = ""
                    ' The approval response is parsed for its schedule reference, while the status
                    ' update below is keyed on OwnerID.
                    GetApprPaytVals(file, ContRef)
                    Dim DCon As New AlveNia.DataConnection(Properties.PayrollsFile, "<payroll-db-key>")
                    DCon.OpenNestDBCon()
                    DCon.NESTSetSchedstat(OwnerID, NEST_STAT_AP)
                    DCon.CloseNestDBCon()
            End Select

        Catch Ex As Exception
            MsgBox(Ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
        End Try
    End Sub


    ''' <summary>
    ''' Loads an update-contributions response and copies its header fields and total into the ByRef
    ''' arguments. Each XPath starts at the root element name and uses the ucp, emp, sch, pms and
    ''' grp prefixes. The response must therefore declare those exact prefixes on its root element
    ''' for a field to be found.
    ''' </summary>
    Private Sub GetUpdateContVals(ByVal File As String, ByRef EmpRef As String, ByRef ContRef As String, ByRef Amt As Decimal, ByRef EPED As String,
                                  ByRef EPSD As String, ByRef DueDate As String, ByRef PaymentSource As String, ByRef Frequency As String)
        Dim XDoc As New XmlDocument
        Dim NS As XmlNamespaceManager
        Dim Att As XmlAttribute

        XDoc.Load(File)
        NS = New XmlNamespaceManager(XDoc.NameTable)
        ' Registers each prefixed namespace declaration on the root element, such as xmlns:ucp,
        ' under its own prefix. A default declaration (xmlns="...") has an empty prefix and is
        ' skipped, and declarations on inner elements are not read.
        For Each Att In XDoc.DocumentElement.Attributes
            If Att.Prefix = "xmlns" Then
                If Not NS.HasNamespace(Att.LocalName) Then
                    NS.AddNamespace(Att.LocalName, Att.Value)
                End If
            End If
        Next

        EmpRef = GetValue(XDoc, "ucp:UpdateContributionsResponse/ucp:Header/ucp:Employer/emp:NESTEmployerReferenceNumber", NS)
        ContRef = GetValue(XDoc, "ucp:UpdateContributionsResponse/ucp:Header/ucp:Schedule/sch:ScheduleRefNumber", NS)
        ' CDecS converts the total's text into Amt. This element is read from the AmountAndCounts
        ' section rather than from the Header.
        Amt = CDecS(GetValue(XDoc, "ucp:UpdateContributionsResponse/ucp:AmountAndCounts/ucp:TotalAmountPayable", NS))
        EPED = GetValue(XDoc, "ucp:UpdateContributionsResponse/ucp:Header/ucp:Schedule/sch:EarningsPeriodEndDate", NS)
        EPSD = GetValue(XDoc, "ucp:UpdateContributionsResponse/ucp:Header/ucp:Schedule/sch:EarningsPeriodStartDate", NS)
        DueDate = GetValue(XDoc, "ucp:UpdateContributionsResponse/ucp:Header/ucp:Schedule/sch:DueDate", NS)
        PaymentSource = GetValue(XDoc, "ucp:UpdateContributionsResponse/ucp:Header/ucp:PaymentSource/pms:PaymentSourceName", NS)
        Frequency = GetValue(XDoc, "ucp:UpdateContributionsResponse/ucp:Header/ucp:Frequency/grp:PaymentFrequency", NS)
    End Sub

    ''' <summary>
    ''' Uses the same namespace setup as GetUpdateContVals, but reads just the schedule reference,
    ''' from a document whose root is app:ApproverForPayments.
    ''' </summary>
    Private Sub GetApprPaytVals(ByVal File As String, ByRef ContRef As String)
        Dim XDoc As New XmlDocument
        Dim NS As XmlNamespaceManager
        Dim Att As XmlAttribute

        XDoc.Load(File)
        NS = New XmlNamespaceManager(XDoc.NameTable)
        For Each Att In XDoc.DocumentElement.Attributes
            If Att.Prefix = "xmlns" Then
                If Not NS.HasNamespace(Att.LocalName) Then
                    NS.AddNamespace(Att.LocalName, Att.Value)
                End If
            End If
        Next

        ContRef = GetValue(XDoc, "app:ApproverForPayments/app:Header/app:Schedule/sch:ScheduleRefNumber", NS)
    End Sub

    Private Function GetValue(ByRef D As XmlNode, ByRef N As String, ByVal NMS As XmlNamespaceManager) As String
        Dim X As XmlNode = D.SelectSingleNode(N, NMS)

        GetValue = ""
        If Not X Is Nothing Then GetValue = X.InnerText
        X = Nothing
    End Function

    ''' <summary>
    ''' Document overload used by the header readers. An XmlDocument argument binds here as the more
    ''' specific type. Paths are evaluated from the document node, so they start with the root
    ''' element's name.
    ''' </summary>
    Private Function GetValue(ByRef D As XmlDocument, ByRef N As String, ByVal NMS As XmlNamespaceManager) As String
        Dim X As XmlNode = D.SelectSingleNode(N, NMS)

        GetValue = ""
        If Not X Is Nothing Then GetValue = X.InnerText
        X = Nothing
    End Function


#End Region

#Region "Submission"
    ''' <summary>
    ''' Sends a setup-details request for employer reference ER through the submitter. The
    ''' credentials are wrapped in one-element arrays because the submitter takes arrays, and
    ''' OwnerIDS holds a single 0. Keys and Lst are passed as Nothing.
    ''' </summary>
    Public Sub GetSubmitDetails(ByVal frm As Form, ByVal ER As String, ByVal NESTUserID As String, ByVal NESTPassword As String, ByVal EName As String)
        Dim UserIDs() As String = {NESTUserID}
        Dim PWs() As String = {NESTPassword}
        Dim Keys() As String = Nothing
        Dim OwnerIDS(0) As Long
        Dim Lst As List(Of ListViewItem) = Nothing

        ' ProcessNESTFile and ProcessExceptions are passed as delegates, so returned files reach
        ' this module through them. SERVSTAT = "1" is passed as a Boolean.
        VELROLIXSubmitter.cNESTSubmit.fSubmitRequest(NESTSERVER, NESTUReqSetUpDets, ER, UserIDs, PWs,
                                        PRODNM, PRODVER, Licensing.LicNo, Licensing.SerNo, Licensing.AppRef, SERVSTAT = "1", StatServer, xmlPath,
                                        Keys, NEST_GetSetupDetails, NESTAEFolder, AddressOf ProcessNESTFile, AddressOf ProcessExceptions, OwnerIDS, EName, Lst, UserSettingsFile)

    End Sub

    Public Function ProcessExceptions(ByVal Typ As String, ByVal subID() As Long, ByVal RespFile() As String, ByVal ErrFile() As String,
        ByVal OwnerID() As Long, ByVal EmpName() As String, ByVal EmpRef() As String, ByVal Key As String) As List(Of ListViewItem)
        Dim LIst As New List(Of ListViewItem)
        Try
            Dim ErrUB As Integer = -1
            Dim RespUB As Integer = -1
            Dim MaxUB As Integer = -1
            Dim I As Integer

            ' A Nothing array counts as upper bound -1. With both arrays Nothing, MaxUB is -1 and
            ' the loop body never runs.
            If Not ErrFile Is Nothing Then ErrUB = UBound(ErrFile)
            If Not RespFile Is Nothing Then RespUB = UBound(RespFile)

            ' MaxUB takes the larger bound so that indices up to the longer array are visited.
            ' Example: three error files (bound 2) and one response file (bound 0) give MaxUB 2,
            ' and for I = 1 and 2 the I <= RespUB checks skip the response side.
            If ErrUB > RespUB Then
                MaxUB = ErrUB
            Else
                MaxUB = RespUB
            End If

            Select Case Typ
                ' Approval files are read without opening the shared connection, since
                ' ProcessAPRReceiptFile makes no lookups. A path that does not exist is skipped by
                ' FileExists.
                Case NEST_ApprovePayment
                    For I = 0 To MaxUB
                        If My.Computer.FileSystem.FileExists(ErrFile(I)) Then
                            ProcessErrorFile(LIst, ErrFile(I), EmpName(I), EmpRef(I), Key)
                        End If
                        If My.Computer.FileSystem.FileExists(RespFile(I)) Then
                            ProcessAPRReceiptFile(LIst, RespFile(I), EmpName(I), EmpRef(I), Key)
                        End If
                    Next
                Case Else
                    ' The shared connection is opened once around the whole batch. The receipt
                    ' readers called below also open and close it around their own lookups.
                    My.Application.DataCon.OpenNestDBCon()
                    For I = 0 To MaxUB
                        Select Case Typ
                            Case NEST_UpdateContSchedule
                                If I <= ErrUB Then
                                    If My.Computer.FileSystem.FileExists(ErrFile(I)) Then
                                        ProcessErrorFile(LIst, ErrFile(I), EmpName(I), EmpRef(I), Key)
                                    End If
                                End If
                                If I <= RespUB Then
                                    If My.Computer.FileSystem.FileExists(RespFile(I)) Then
                                        ProcessUCRReceiptFileNoConn(LIst, RespFile(I), subID(I), EmpName(I), EmpRef(I), Key)
                                    End If
                                End If
                            Case NEST_GetSetupDetails

                            Case NEST_EnrolWrkr
                                If I <= ErrUB Then
                                    If My.Computer.FileSystem.FileExists(ErrFile(I)) Then
                                        ProcessErrorFile(LIst, ErrFile(I), EmpName(I), EmpRef(I), Key)
                                    End If
                                End If
                                If I <= RespUB Then
                                    If My.Computer.FileSystem.FileExists(RespFile(I)) Then
                                        ProcessEWReceiptFileNoConn(LIst, RespFile(I), subID(I), EmpName(I), EmpRef(I), Key)
                                    End If
                                End If
                        End Select
                    Next
                    My.Application.DataCon.CloseNestDBCon()
            End Select


        Catch Ex As Exception
            ' Closes the connection only in the branch that opened it; the approval branch never
            ' opened one.
            If Typ <> NEST_ApprovePayment Then My.Application.DataCon.CloseNestDBCon()
            MsgBox(Ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
        End Try
        Return LIst
    End Function

    ''' <summary>
    ''' Single-submission overload that returns a new list. It calls the receipt readers that manage
    ''' the shared connection themselves, since no connection is opened here. An exception is shown
    ''' in a message box, and the rows gathered so far are returned.
    ''' </summary>
    Public Function ProcessExceptions(ByVal Typ As String, ByVal subID As Long, ByVal RespFile As String, ByVal ErrFile As String,
                                               ByVal OwnerID As Long, ByVal EmpName As String, ByVal EmpRef As String, ByVal Key As String) As List(Of ListViewItem)
        Dim LIst As New List(Of ListViewItem)
        Try
            Select Case Typ
                Case NEST_UpdateContSchedule
                    If My.Computer.FileSystem.FileExists(ErrFile) Then
                        ProcessErrorFile(LIst, ErrFile, EmpName, EmpRef, Key)
                    End If
                    If My.Computer.FileSystem.FileExists(RespFile) Then
                        ProcessUCRReceiptFile(LIst, RespFile, subID, EmpName, EmpRef, Key)
                    End If
                Case NEST_GetSetupDetails

                Case NEST_EnrolWrkr
                    If My.Computer.FileSystem.FileExists(ErrFile) Then
                        ProcessErrorFile(LIst, ErrFile, EmpName, EmpRef, Key)
                    End If
                    If My.Computer.FileSystem.FileExists(RespFile) Then
                        ProcessEWReceiptFile(LIst, RespFile, subID, EmpName, EmpRef, Key)
                    End If
                Case NEST_ApprovePayment
                    If My.Computer.FileSystem.FileExists(ErrFile) Then
                        ProcessErrorFile(LIst, ErrFile, EmpName, EmpRef, Key)
                    End If
                    If My.Computer.FileSystem.FileExists(RespFile) Then
                        ProcessAPRReceiptFile(LIst, RespFile, EmpName, EmpRef, Key)
                    End If
                Case Else
                    'Error or Receipt
            End Select


        Catch Ex As Exception
            MsgBox(Ex.Message, MsgBoxStyle.Exclamation, "   Error Occurred")
        End Try
        Return LIst
    End Function

    ''' <summary>
    ''' Same dispatch as the overload above, but it appends to the caller's list, so rows from
    ''' several submissions can be gathered in one list. Its error message adds the stack trace
    ''' under a separator line.
    ''' </summary>
    Public Sub ProcessExceptions(ByRef lst As List(Of ListViewItem), ByVal Typ As String, ByVal subID As Long, ByVal RespFile As String, ByVal ErrFile As String,
                                               ByVal OwnerID As Long, ByVal EmpName As String, ByVal EmpRef As String, ByVal Key As String)

        Try
            Select Case Typ
                Case NEST_UpdateContSchedule
                    If My.Computer.FileSystem.FileExists(ErrFile) Then
                        ProcessErrorFile(lst, ErrFile, EmpName, EmpRef, Key)
                    End If
                    If My.Computer.FileSystem.FileExists(RespFile) Then
                        ProcessUCRReceiptFile(lst, RespFile, subID, EmpName, EmpRef, Key)
                    End If
                Case NEST_GetSetupDetails

                Case NEST_EnrolWrkr
                    If My.Computer.FileSystem.FileExists(ErrFile) Then
                        ProcessErrorFile(lst, ErrFile, EmpName, EmpRef, Key)
                    End If
                    If My.Computer.FileSystem.FileExists(RespFile) Then
                        ProcessEWReceiptFile(lst, RespFile, subID, EmpName, EmpRef, Key)
                    End If
                Case NEST_ApprovePayment
                    If My.Computer.FileSystem.FileExists(ErrFile) Then
                        ProcessErrorFile(lst, ErrFile, EmpName, EmpRef, Key)
                    End If
                    If My.Computer.FileSystem.FileExists(RespFile) Then
                        ProcessAPRReceiptFile(lst, RespFile, EmpName, EmpRef, Key)
                    End If
                Case Else
                    'Error or Receipt
            End Select


        Catch Ex As Exception
            MsgBox(Ex.Message & vbCr & "-----------------" & vbCr & Ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one update-contributions receipt and adds one row per message record. Each record's
    ''' UniqueRecordIdentifier attribute is looked up with SubID through GetNestRecord to supply the
    ''' event ID and type columns. Exceptions are swallowed after CloseNestDBCon, so rows added
    ''' before a failure stay in lst.
    ''' </summary>
    Private Sub ProcessUCRReceiptFileNoConn(ByRef lst As List(Of ListViewItem), ByVal RecFile As String, ByVal SubID As Long, ByVal EmpName As String, ByVal EmpRef As String, ByVal Key As String)
        Try

            Dim XDoc As New XmlDocument
            Dim NS As XmlNamespaceManager
            Dim RecNodes As XmlNodeList
            Dim I As Integer
            Dim Att As XmlAttribute

            XDoc.Load(RecFile)
            NS = New XmlNamespaceManager(XDoc.NameTable)
            For Each Att In XDoc.DocumentElement.Attributes
                If Att.Prefix = "xmlns" Then
                    If Not NS.HasNamespace(Att.LocalName) Then
                        NS.AddNamespace(Att.LocalName, Att.Value)
                    End If
                End If
            Next

            ' Records are matched as msg:Record under ucp:Messages, so the receipt must declare
            ' the ucp and msg prefixes on its root element.
            RecNodes = XDoc.SelectNodes("ucp:UpdateContributionsResponse/ucp:Messages/msg:Record", NS)
            My.Application.DataCon.OpenNestDBCon()
            For I = 0 To RecNodes.Count - 1
                Dim UnID, ECode, EMess, EventID, Etyp As String
                Dim Itm As ListViewItem
                UnID = GetValue(RecNodes(I), "@UniqueRecordIdentifier", NS)
                ECode = GetValue(RecNodes(I), "msg:Error/msg:ErrorCode", NS)
                EMess = GetValue(RecNodes(I), "msg:Error/msg:ErrorMessage", NS)
                ' EventID and Etyp start as "", so the row shows blank columns unless
                ' GetNestRecord supplies values.
                EventID = ""
                Etyp = ""
                My.Application.DataCon.GetNestRecord(SubID, UnID, EventID, Etyp)
                ' Row layout shared by every row builder in this module. Text is the employer name
                ' and Tag carries Key, followed by sub-items for employer reference, event ID,
                ' event type and the combined error text.
                Itm = New ListViewItem
                Itm.Text = EmpName
                Itm.Tag = Key
                Itm.SubItems.Add(EmpRef)
                Itm.SubItems.Add(EventID)
                Itm.SubItems.Add(Etyp)
                ' Because GetValue returns "" for each missing part, a record with no Error child
                ' yields ": ". With code 123 and message Invalid, the column reads "123: Invalid".
                Itm.SubItems.Add(ECode & ": " & EMess)
                lst.Add(Itm)
            Next
            My.Application.DataCon.CloseNestDBCon()


            XDoc = Nothing

        Catch Ex As Exception
            My.Application.DataCon.CloseNestDBCon()
        End Try

    End Sub

    ''' <summary>
    ''' Enrolment counterpart of ProcessUCRReceiptFileNoConn, with identical record handling and row
    ''' layout. Records are selected under ewp:EnrolWorkersResponse, so the ewp and msg prefixes
    ''' must be declared on the receipt's root.
    ''' </summary>
    Private Sub ProcessEWReceiptFileNoConn(ByRef lst As List(Of ListViewItem), ByVal RecFile As String, ByVal SubID As Long, ByVal EmpName As String, ByVal EmpRef As String, ByVal Key As String)
        Try

            Dim XDoc As New XmlDocument
            Dim NS As XmlNamespaceManager
            Dim RecNodes As XmlNodeList
            Dim I As Integer
            Dim Att As XmlAttribute

            XDoc.Load(RecFile)
            NS = New XmlNamespaceManager(XDoc.NameTable)
            For Each Att In XDoc.DocumentElement.Attributes
                If Att.Prefix = "xmlns" Then
                    If Not NS.HasNamespace(Att.LocalName) Then
                        NS.AddNamespace(Att.LocalName, Att.Value)
                    End If
                End If
            Next

            RecNodes = XDoc.SelectNodes("ewp:EnrolWorkersResponse/ewp:Messages/msg:Record", NS)
            My.Application.DataCon.OpenNestDBCon()
            For I = 0 To RecNodes.Count - 1
                Dim UnID, ECode, EMess, EventID, Etyp As String
                Dim Itm As ListViewItem
                UnID = GetValue(RecNodes(I), "@UniqueRecordIdentifier", NS)
                ECode = GetValue(RecNodes(I), "msg:Error/msg:ErrorCode", NS)
                EMess = GetValue(RecNodes(I), "msg:Error/msg:ErrorMessage", NS)
                EventID = ""
                Etyp = ""
                My.Application.DataCon.GetNestRecord(SubID, UnID, EventID, Etyp)
                Itm = New ListViewItem
                Itm.Text = EmpName
                Itm.Tag = Key
                Itm.SubItems.Add(EmpRef)
                Itm.SubItems.Add(EventID)
                Itm.SubItems.Add(Etyp)
                Itm.SubItems.Add(ECode & ": " & EMess)
                lst.Add(Itm)
            Next
            My.Application.DataCon.CloseNestDBCon()


            XDoc = Nothing

        Catch Ex As Exception
            My.Application.DataCon.CloseNestDBCon()
        End Try

    End Sub

    ''' <summary>
    ''' Turns an error response into rows with blank event ID and type columns; no record identifier
    ''' is read and no database lookup happens. The XPaths use ns0 and ns1, so the error file must
    ''' declare those exact prefixes on its root element. Any exception is ignored, and the rows
    ''' already added are kept.
    ''' </summary>
    Private Sub ProcessErrorFile(ByRef lst As List(Of ListViewItem), ByVal ErrFile As String, ByVal EmpName As String, ByVal EmpRef As String, ByVal Key As String)
        Try
            Dim XDoc As New XmlDocument
            Dim NS As XmlNamespaceManager
            Dim RecNodes As XmlNodeList
            Dim I As Integer
            Dim Att As XmlAttribute

            XDoc.Load(ErrFile)
            NS = New XmlNamespaceManager(XDoc.NameTable)
            For Each Att In XDoc.DocumentElement.Attributes
                If Att.Prefix = "xmlns" Then
                    If Not NS.HasNamespace(Att.LocalName) Then
                        NS.AddNamespace(Att.LocalName, Att.Value)
                    End If
                End If
            Next

            RecNodes = XDoc.SelectNodes("ns0:ErrorResponse/ns0:Messages/ns1:Record", NS)
            For I = 0 To RecNodes.Count - 1
                Dim ECode, EMess As String
                Dim Itm As ListViewItem
                ECode = GetValue(RecNodes(I), "ns1:Error/ns1:ErrorCode", NS)
                EMess = GetValue(RecNodes(I), "ns1:Error/ns1:ErrorMessage", NS)
                Itm = New ListViewItem
                Itm.Text = EmpName
                Itm.Tag = Key
                Itm.SubItems.Add(EmpRef)
                Itm.SubItems.Add("")
                Itm.SubItems.Add("")
                Itm.SubItems.Add(ECode & ": " & EMess)
                lst.Add(Itm)
            Next

            XDoc = Nothing

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same processing as ProcessUCRReceiptFileNoConn. This variant is called from the
    ''' single-submission ProcessExceptions overloads, which open no connection of their own.
    ''' </summary>
    Private Sub ProcessUCRReceiptFile(ByRef lst As List(Of ListViewItem), ByVal RecFile As String, ByVal SubID As Long, ByVal EmpName As String, ByVal EmpRef As String, ByVal Key As String)
        Try

            Dim XDoc As New XmlDocument
            Dim NS As XmlNamespaceManager
            Dim RecNodes As XmlNodeList
            Dim I As Integer
            Dim Att As XmlAttribute

            XDoc.Load(RecFile)
            NS = New XmlNamespaceManager(XDoc.NameTable)
            For Each Att In XDoc.DocumentElement.Attributes
                If Att.Prefix = "xmlns" Then
                    If Not NS.HasNamespace(Att.LocalName) Then
                        NS.AddNamespace(Att.LocalName, Att.Value)
                    End If
                End If
            Next

            RecNodes = XDoc.SelectNodes("ucp:UpdateContributionsResponse/ucp:Messages/msg:Record", NS)
            ' The connection is opened before the loop because each record needs a GetNestRecord
            ' lookup, and it is closed after the loop. The Catch also calls CloseNestDBCon, so a
            ' failure inside the loop still reaches a close.
            My.Application.DataCon.OpenNestDBCon()
            For I = 0 To RecNodes.Count - 1
                Dim UnID, ECode, EMess, EventID, Etyp As String
                Dim Itm As ListViewItem
                UnID = GetValue(RecNodes(I), "@UniqueRecordIdentifier", NS)
                ECode = GetValue(RecNodes(I), "msg:Error/msg:ErrorCode", NS)
                EMess = GetValue(RecNodes(I), "msg:Error/msg:ErrorMessage", NS)
                EventID = ""
                Etyp = ""
                My.Application.DataCon.GetNestRecord(SubID, UnID, EventID, Etyp)
                Itm = New ListViewItem
                Itm.Text = EmpName
                Itm.Tag = Key
                Itm.SubItems.Add(EmpRef)
                Itm.SubItems.Add(EventID)
                Itm.SubItems.Add(Etyp)
                Itm.SubItems.Add(ECode & ": " & EMess)
                lst.Add(Itm)
            Next
            My.Application.DataCon.CloseNestDBCon()


            XDoc = Nothing

        Catch Ex As Exception
            My.Application.DataCon.CloseNestDBCon()
        End Try

    End Sub

    ''' <summary>
    ''' Enrolment counterpart of ProcessUCRReceiptFile, called from the single-submission overloads.
    ''' It selects records under ewp:EnrolWorkersResponse and looks each one up with GetNestRecord.
    ''' </summary>
    Private Sub ProcessEWReceiptFile(ByRef lst As List(Of ListViewItem), ByVal RecFile As String, ByVal SubID As Long, ByVal EmpName As String, ByVal EmpRef As String, ByVal Key As String)
        Try

            Dim XDoc As New XmlDocument
            Dim NS As XmlNamespaceManager
            Dim RecNodes As XmlNodeList
            Dim I As Integer
            Dim Att As XmlAttribute

            XDoc.Load(RecFile)
            NS = New XmlNamespaceManager(XDoc.NameTable)
            For Each Att In XDoc.DocumentElement.Attributes
                If Att.Prefix = "xmlns" Then
                    If Not NS.HasNamespace(Att.LocalName) Then
                        NS.AddNamespace(Att.LocalName, Att.Value)
                    End If
                End If
            Next

            RecNodes = XDoc.SelectNodes("ewp:EnrolWorkersResponse/ewp:Messages/msg:Record", NS)
            My.Application.DataCon.OpenNestDBCon()
            For I = 0 To RecNodes.Count - 1
                Dim UnID, ECode, EMess, EventID, Etyp As String
                Dim Itm As ListViewItem
                UnID = GetValue(RecNodes(I), "@UniqueRecordIdentifier", NS)
                ECode = GetValue(RecNodes(I), "msg:Error/msg:ErrorCode", NS)
                EMess = GetValue(RecNodes(I), "msg:Error/msg:ErrorMessage", NS)
                EventID = ""
                Etyp = ""
                My.Application.DataCon.GetNestRecord(SubID, UnID, EventID, Etyp)
                Itm = New ListViewItem
                Itm.Text = EmpName
                Itm.Tag = Key
                Itm.SubItems.Add(EmpRef)
                Itm.SubItems.Add(EventID)
                Itm.SubItems.Add(Etyp)
                Itm.SubItems.Add(ECode & ": " & EMess)
                lst.Add(Itm)
            Next
            XDoc = Nothing
            My.Application.DataCon.CloseNestDBCon()


        Catch Ex As Exception
            My.Application.DataCon.CloseNestDBCon()
        End Try

    End Sub

    ''' <summary>
    ''' Reads an approval receipt selected under app:ApproveForPaymentResponse and adds one row per
    ''' message record, with blank event columns. No lookup is made, so no connection is opened.
    ''' Exceptions are ignored, and rows already added stay in lst.
    ''' </summary>
    Private Sub ProcessAPRReceiptFile(ByRef lst As List(Of ListViewItem), ByVal RecFile As String, ByVal EmpName As String, ByVal EmpRef As String, ByVal Key As String)
        Try

            Dim XDoc As New XmlDocument
            Dim NS As XmlNamespaceManager
            Dim RecNodes As XmlNodeList
            Dim I As Integer
            Dim Att As XmlAttribute

            XDoc.Load(RecFile)
            NS = New XmlNamespaceManager(XDoc.NameTable)
            For Each Att In XDoc.DocumentElement.Attributes
                If Att.Prefix = "xmlns" Then
                    If Not NS.HasNamespace(Att.LocalName) Then
                        NS.AddNamespace(Att.LocalName, Att.Value)
                    End If
                End If
            Next

            RecNodes = XDoc.SelectNodes("app:ApproveForPaymentResponse/app:Messages/msg:Record", NS)
            For I = 0 To RecNodes.Count - 1
                Dim ECode, EMess As String
                Dim Itm As ListViewItem
                ECode = GetValue(RecNodes(I), "msg:Error/msg:ErrorCode", NS)
                EMess = GetValue(RecNodes(I), "msg:Error/msg:ErrorMessage", NS)
                Itm = New ListViewItem
                Itm.Text = EmpName
                Itm.Tag = Key
                Itm.SubItems.Add(EmpRef)
                Itm.SubItems.Add("")
                Itm.SubItems.Add("")
                Itm.SubItems.Add(ECode & ": " & EMess)
                lst.Add(Itm)
            Next

            XDoc = Nothing

        Catch Ex As Exception
        End Try
    End Sub

#End Region


End Module
