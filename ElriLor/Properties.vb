' Holds the program's global state and its settings accessors. The public fields hold paths,
' folders, product details and the tax-year context, and many properties depend on them. Every
' settings, rates or regular-expression property finds its XML file under AppDataPath, loads that
' file again on each access and reads one node by XPath. An absent file or node gives an empty
' string or zero. Setters load the file, use GetNode to create any missing elements on the path,
' write the text and save, so the file must already exist. AppDataPath must be assigned before any
' file-based property is read.
Imports System.Windows.Forms
Imports System.Xml
Imports VELROLIXDataClasses
Imports HmrcRtiXml
Imports DorveTor


Module Properties
    ''' <summary>
    ''' Base folder for every settings file path (AppSettingsPath, xmlPath and the file names built
    ''' on them), so it must be set before any XML-backed property is used.
    ''' </summary>
    Public AppDataPath As String
    Public APP_REF As String
    Public IsVista As Boolean
    Public SubTyp As String
    Public EASFolder As String
    Public EPSFolder As String
    Public EYUFolder As String
    Public FPSFolder As String
    Public NVRFolder As String
    Public NESTAEFolder As String
    Public EXBFolder As String
    Public PRODNM As String
    Public PRODVER As String
    ''' <summary>
    ''' When set, EPSNS picks the 2013 StartDate node for tax years below 2015 instead of deciding
    ''' from CurrentTaxYearStartDate and the current clock.
    ''' </summary>
    Public SetYearFlag As Boolean
    ''' <summary>
    ''' Read by FPSNS, EPSNS, EASNS and NVRNS to choose between the plain namespace node and the one
    ''' keyed by a StartDate attribute.
    ''' </summary>
    Public CurrentTaxYearStartDate As Date
    Public Function PerformTest(AppDataPath As String, TON() As String, TOR() As String, Optional NoRecs() As Long = Nothing) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns "" when the array is Nothing or the index is past its upper bound; a negative index
    ''' is not caught and raises an index exception.
    ''' </summary>
    Private Function GetItemFromArr(A() As String, i As Long) As String
        If A Is Nothing OrElse i > UBound(A) Then
            GetItemFromArr = ""
        Else
            GetItemFromArr = A(i)
        End If
    End Function


    ''' <summary>
    ''' Long overload of the same bounds-checked read, returning 0 instead of "" when the item is
    ''' out of range or the array is Nothing.
    ''' </summary>
    Private Function GetItemFromArr(A() As Long, i As Long) As Long
        If A Is Nothing OrElse i > UBound(A) Then
            GetItemFromArr = 0
        Else
            GetItemFromArr = A(i)
        End If
    End Function
    Public Function GetAttrib(ByRef Node As XmlNode, ByRef N As String) As String
        GetAttrib = ""
        Dim An As XmlAttribute
        An = Node.SelectSingleNode(N)
        If An IsNot Nothing Then GetAttrib = An.Value
    End Function

    ''' <summary>
    ''' Scans the ALAllowance nodes in document order and returns the first one whose
    ''' StartDate..EndDate range contains Dt, or 0 if none matches or the rates file is absent.
    ''' </summary>
    Public ReadOnly Property ALAllowance(Dt As Date) As Decimal
        Get
            ALAllowance = 0
            Try
                ' Dir with the Hidden flag also finds hidden files, so the rates file is read even
                ' when it is marked hidden.
                If Dir(RatesFile, FileAttribute.Hidden) <> "" Then
                    Dim xDoc As New XmlDocument
                    xDoc.Load(RatesFile)
                    Dim nsmgr As New XmlNamespaceManager(xDoc.NameTable)
                    ' XPath needs a prefix for namespaced elements, so the rates elements must
                    ' carry the "TaxRates.xsd" namespace URI or the query returns nothing.
                    nsmgr.AddNamespace("n", "TaxRates.xsd")

                    Dim Nalist As XmlNodeList = xDoc.SelectNodes("n:VELROLIXTaxRates/n:Rates/n:ALAllowance", nsmgr)
                    Dim StartDate As String
                    Dim EndDate As String
                    Dim InRange As Boolean
                    For I As Integer = 0 To Nalist.Count - 1
                        StartDate = GetAttrib(Nalist.Item(I), "@StartDate")
                        EndDate = GetAttrib(Nalist.Item(I), "@EndDate")
                        InRange = True
                        ' A missing or unparseable bound leaves that side open; for example, a
                        ' node with no EndDate and a StartDate before Dt counts as in range, so
                        ' overlapping nodes resolve to whichever comes first.
                        If IsDate(StartDate) AndAlso CDate(StartDate) > Dt Then InRange = False
                        If InRange AndAlso IsDate(EndDate) AndAlso CDate(EndDate) < Dt Then InRange = False
                        If InRange Then
                            ALAllowance = CDecS(Nalist.Item(I).InnerText)
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Errors are shown to the user instead of raised, and the property then returns
                ' whatever value it held at that point, which is 0 unless a match was already
                ' assigned.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Error Getting Annual Levy Allowance")
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Uses the same first-match date-range lookup as ALAllowance but over the ALPercent nodes, and
    ''' returns a fraction instead of the stored percentage.
    ''' </summary>
    Public ReadOnly Property ALPercent(Dt As Date) As Decimal
        Get
            ALPercent = 0
            Try
                If Dir(RatesFile, FileAttribute.Hidden) <> "" Then
                    Dim xDoc As New XmlDocument
                    xDoc.Load(RatesFile)
                    Dim nsmgr As New XmlNamespaceManager(xDoc.NameTable)
                    nsmgr.AddNamespace("n", "TaxRates.xsd")

                    Dim Nalist As XmlNodeList = xDoc.SelectNodes("n:VELROLIXTaxRates/n:Rates/n:ALPercent", nsmgr)
                    Dim StartDate As String
                    Dim EndDate As String
                    Dim InRange As Boolean
                    For I As Integer = 0 To Nalist.Count - 1
                        StartDate = GetAttrib(Nalist.Item(I), "@StartDate")
                        EndDate = GetAttrib(Nalist.Item(I), "@EndDate")
                        InRange = True
                        If IsDate(StartDate) AndAlso CDate(StartDate) > Dt Then InRange = False
                        If InRange AndAlso IsDate(EndDate) AndAlso CDate(EndDate) < Dt Then InRange = False
                        If InRange Then
                            ALPercent = CDecS(Nalist.Item(I).InnerText)
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Error Getting Apprentice Levy Percentage")
            End Try
            ' Runs after the Try block, so the stored percentage always leaves as a fraction: a
            ' node holding 0.5 yields 0.005, and a failed or empty lookup still yields 0.
            ALPercent = ALPercent / 100
        End Get
    End Property

#Region "Global Settings"

    Public ReadOnly Property AppSettingsPath As String
        Get
            AppSettingsPath = AppDataPath & "\Settings"
        End Get
    End Property

    Public ReadOnly Property xmlPath As String
        Get
            xmlPath = AppSettingsPath
            ' The separator is added only when it is missing, so for an AppDataPath of "X" the
            ' result is "X\Settings\xml\".
            If Right(xmlPath, 1) <> "\" Then xmlPath = xmlPath & "\"
            xmlPath = xmlPath & "xml\"
        End Get
    End Property
    Public ReadOnly Property UserSettingsFile As String
        Get
            UserSettingsFile = xmlPath & "UserSettings.xml"
        End Get
    End Property

    Public ReadOnly Property SettingsFile As String
        Get
            SettingsFile = xmlPath & "Settings.xml"
        End Get
    End Property

    Public ReadOnly Property RatesFile As String
        Get
            RatesFile = xmlPath & "TaxRates.xml"
        End Get
    End Property

    Public ReadOnly Property RegExpFile As String
        Get
            RegExpFile = xmlPath & "RegExps.xml"
        End Get
    End Property

    Public Property DecompressEXB As String
        Get
            DecompressEXB = UserSettings("HSDRTI/DecompressEXB")
            ' Normalises the stored flag: "" or "0" becomes "", and any other text becomes "1".
            ' The setter below stores the same normalised form.
            If DecompressEXB = "" Or DecompressEXB = "0" Then DecompressEXB = "" Else DecompressEXB = "1"
        End Get
        Set(value As String)
            Dim V As String = IIf(value = "" Or value = "0", "", "1")
            UserSettings("HSDRTI/DecompressEXB") = V
        End Set
    End Property

    Public ReadOnly Property VENDORID As String
        Get
            VENDORID = Settings("HSDRTI/ProductDetails/VendorID")
        End Get
    End Property

    ''' <summary>
    ''' Uses the same ""/"1" normalisation as DecompressEXB. SubServer compares this value with "1"
    ''' to choose the test server.
    ''' </summary>
    Public Property SERVSTAT As String
        Get
            SERVSTAT = UserSettings("HSDRTI/TestSettings/ServerStatus")
            If SERVSTAT = "" Or SERVSTAT = "0" Then SERVSTAT = "" Else SERVSTAT = "1"
        End Get
        Set(value As String)
            Dim V As String = IIf(value = "" Or value = "0", "", "1")
            UserSettings("HSDRTI/TestSettings/ServerStatus") = V
        End Set
    End Property

    Public Property TESTINLIVE As String
        Get
            TESTINLIVE = UserSettings("HSDRTI/TestSettings/TestInLive")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/TestSettings/TestInLive") = value
        End Set
    End Property

    Public ReadOnly Property TIMESTAMP As String
        Get
            TIMESTAMP = UserSettings("HSDRTI/TestSettings/TimeStamp")
        End Get
    End Property

    ''' <summary>
    ''' Maps a tax-year end to a StartDate-keyed FPS node one calendar year earlier, for example
    ''' 2024 to the 2023 key. Every year from 2026 up shares the newest key, and years below 2015
    ''' fall back to CurrentTaxYearStartDate.
    ''' </summary>
    Public ReadOnly Property FPSNS(fUseTaxYearEnd As Integer) As String
        Get
            If fUseTaxYearEnd >= 2026 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2025-04-06']")
            ElseIf fUseTaxYearEnd >= 2025 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2024-04-06']")
            ElseIf fUseTaxYearEnd >= 2024 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2023-04-06']")
            ElseIf fUseTaxYearEnd >= 2023 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2022-04-06']")
            ElseIf fUseTaxYearEnd >= 2022 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2021-04-06']")
            ElseIf fUseTaxYearEnd >= 2021 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2020-04-06']")
            ElseIf fUseTaxYearEnd >= 2020 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2019-04-06']")
            ElseIf fUseTaxYearEnd >= 2019 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2018-04-06']")
            ElseIf fUseTaxYearEnd >= 2018 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2017-04-06']")
            ElseIf fUseTaxYearEnd >= 2017 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2016-04-06']")
            ElseIf fUseTaxYearEnd = 2016 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2015-04-06']")
            ElseIf fUseTaxYearEnd = 2015 Then
                FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2014-04-06']")
            Else
                ' Reached only for year ends below 2015; the choice then depends on the shared
                ' tax-year start date, not on the argument.
                Select Case CurrentTaxYearStartDate
                    Case <= #4/5/2013#
                        FPSNS = Settings("HSDRTI/NamesSpaces/FPS")
                    Case >= #4/6/2013#
                        FPSNS = Settings("HSDRTI/NamesSpaces/FPS[@StartDate='2013-04-06']")
                    Case Else
                        FPSNS = Settings("HSDRTI/NamesSpaces/FPS")
                End Select
            End If

        End Get
    End Property

    ''' <summary>
    ''' The setting is read as megabytes and converted to bytes: "2" gives 2 * 1024 * 1024 =
    ''' 2097152. A missing or non-numeric setting gives 0.
    ''' </summary>
    Public ReadOnly Property MaxFileSize As Long
        Get
            MaxFileSize = Val(Settings("HSDRTI/Filesize/Max")) * 1024 * 1024
        End Get
    End Property

    ''' <summary>
    ''' Has no year argument; the choice rests only on CurrentTaxYearStartDate, with the plain node
    ''' up to the cutoff and the StartDate-keyed node after it.
    ''' </summary>
    Public ReadOnly Property EASNS As String
        Get
            Select Case CurrentTaxYearStartDate
                Case <= #4/5/2013#
                    EASNS = Settings("HSDRTI/NamesSpaces/EAS")
                Case >= #4/6/2013#
                    EASNS = Settings("HSDRTI/NamesSpaces/EAS[@StartDate='2013-04-06']")
                Case Else
                    EASNS = Settings("HSDRTI/NamesSpaces/EAS")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Follows the same one-year-earlier key mapping as FPSNS; here 2016 is matched with &gt;=
    ''' rather than =, which gives the same result because the larger years are tested first.
    ''' </summary>
    Public ReadOnly Property EPSNS(UseTaxYearEnd As Integer) As String
        Get
            If UseTaxYearEnd >= 2026 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2025-04-06']")
            ElseIf UseTaxYearEnd >= 2025 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2024-04-06']")
            ElseIf UseTaxYearEnd >= 2024 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2023-04-06']")
            ElseIf UseTaxYearEnd >= 2023 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2022-04-06']")
            ElseIf UseTaxYearEnd >= 2022 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2021-04-06']")
            ElseIf UseTaxYearEnd >= 2021 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2020-04-06']")
            ElseIf UseTaxYearEnd >= 2020 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2019-04-06']")
            ElseIf UseTaxYearEnd >= 2019 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2018-04-06']")
            ElseIf UseTaxYearEnd >= 2018 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2017-04-06']")
            ElseIf UseTaxYearEnd >= 2017 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2016-04-06']")
            ElseIf UseTaxYearEnd >= 2016 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2015-04-06']")
            ElseIf UseTaxYearEnd >= 2015 Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2014-04-06']")
            ElseIf SetYearFlag Then
                EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2013-04-06']")
            Else
                Select Case CurrentTaxYearStartDate
                    Case <= #4/5/2013#
                        EPSNS = Settings("HSDRTI/NamesSpaces/EPS")
                    Case >= #4/6/2013#
                        ' Also depends on the system clock: before the cutoff it keeps the plain
                        ' EPS node even for a later tax-year start.
                        If Now < #5/6/2013# Then
                            EPSNS = Settings("HSDRTI/NamesSpaces/EPS")
                        Else
                            EPSNS = Settings("HSDRTI/NamesSpaces/EPS[@StartDate='2013-04-06']")
                        End If

                    Case Else
                        EPSNS = Settings("HSDRTI/NamesSpaces/EPS")
                End Select
            End If

        End Get
    End Property


    Public ReadOnly Property NVRNS As String
        Get
            Select Case CurrentTaxYearStartDate
                Case <= #4/5/2013#
                    NVRNS = Settings("HSDRTI/NamesSpaces/NVR")
                Case >= #4/6/2013#
                    NVRNS = Settings("HSDRTI/NamesSpaces/NVR[@StartDate='2013-04-06']")
                Case Else
                    NVRNS = Settings("HSDRTI/NamesSpaces/NVR")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Chooses by exact year: 2013 and below use the plain node, 2014 to 2019 each have their own
    ''' key, and every year from 2020 up shares the 2020 key. For example, Yr 2023 reads the 2020
    ''' node.
    ''' </summary>
    Public ReadOnly Property EYUNS(Yr As Integer) As String
        Get
            EYUNS = ""
            Select Case Yr
                Case Is <= 2013
                    EYUNS = Settings("HSDRTI/NamesSpaces/EYU")
                Case 2014
                    EYUNS = Settings("HSDRTI/NamesSpaces/EYU[@StartDate='2014-04-06']")
                Case 2015
                    EYUNS = Settings("HSDRTI/NamesSpaces/EYU[@StartDate='2015-04-06']")
                Case 2016
                    EYUNS = Settings("HSDRTI/NamesSpaces/EYU[@StartDate='2016-04-06']")
                Case 2017
                    EYUNS = Settings("HSDRTI/NamesSpaces/EYU[@StartDate='2017-04-06']")
                Case 2018
                    EYUNS = Settings("HSDRTI/NamesSpaces/EYU[@StartDate='2018-04-06']")
                Case 2019
                    EYUNS = Settings("HSDRTI/NamesSpaces/EYU[@StartDate='2019-04-06']")
                Case Is >= 2020
                    EYUNS = Settings("HSDRTI/NamesSpaces/EYU[@StartDate='2020-04-06']")
            End Select
        End Get
    End Property

    Public ReadOnly Property EXBNS As String
        Get
            EXBNS = Settings("HSDRTI/NamesSpaces/EXB")
        End Get
    End Property

    ''' <summary>
    ''' The test server address is returned only when the normalised SERVSTAT equals "1"; an empty
    ''' or missing status selects the main server.
    ''' </summary>
    Public ReadOnly Property SubServer As String
        Get
            If SERVSTAT = "1" Then
                SubServer = Settings("HSDRTI/Servers/Test")
            Else
                SubServer = Settings("HSDRTI/Servers/Main")
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter stores "1" for True and "" for False, while SToB interprets the stored text on
    ''' read.
    ''' </summary>
    Public Property SkipValidation As Boolean
        Get
            SkipValidation = SToB(UserSettings("HSDRTI/SkipValidation"))
        End Get
        Set(value As Boolean)
            UserSettings("HSDRTI/SkipValidation") = IIf(value = True, "1", "")
        End Set
    End Property
#End Region

#Region "UserSettings (XML File)"
    'UserSettings Set and Get
    Private Property Settings(ByVal N As String) As String 'Declare Property Name
        Get
            ' The Settings file is loaded again on every read; N is an absolute XPath from the
            ' document root, and a missing file or node gives "".
            Settings = ""
            ' Dir with the Hidden flag also finds the file when it is marked hidden; the
            ' UserSettings getters use Normal instead, so they skip hidden files.
            If Dir(SettingsFile, FileAttribute.Hidden) <> "" Then
                Dim xDoc As New XmlDocument
                xDoc.Load(SettingsFile)
                Dim NI As XmlNode
                NI = xDoc.SelectSingleNode(N)
                If NI IsNot Nothing Then Settings = NI.InnerText
                NI = Nothing
            End If
        End Get
        Set(ByVal Value As String)
            ' No existence check is made here, so writing needs an existing, well-formed Settings
            ' file; GetNode creates any missing elements on the path before the save.
            Dim xDoc As New XmlDocument
            xDoc.Load(SettingsFile)
            GetNode(xDoc, N).InnerText = Value
            xDoc.Save(SettingsFile)
            xDoc = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes a node in an arbitrary file USF instead of the fixed user settings file;
    ''' DefCSVSetting reaches per-file split settings through it.
    ''' </summary>
    Private Property UserSettings(ByVal USF As String, ByVal N As String) As String 'Declare Property Name
        Get
            UserSettings = ""
            If Dir(USF, FileAttribute.Normal) <> "" Then
                Dim xDoc As New XmlDocument
                xDoc.Load(USF)
                Dim NI As XmlNode
                NI = xDoc.SelectSingleNode(N)
                If NI IsNot Nothing Then UserSettings = NI.InnerText
                NI = Nothing
            End If
        End Get
        Set(ByVal Value As String)
            Dim xDoc As New XmlDocument
            xDoc.Load(USF)
            GetNode(xDoc, N).InnerText = Value
            xDoc.Save(USF)
            xDoc = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Used by most user-facing flags. Each read reloads UserSettingsFile, and each write reloads,
    ''' edits and saves it, so values written elsewhere are seen at once.
    ''' </summary>
    Private Property UserSettings(ByVal N As String) As String 'Declare Property Name
        Get
            UserSettings = ""
            If Dir(UserSettingsFile, FileAttribute.Normal) <> "" Then
                Dim xDoc As New XmlDocument
                xDoc.Load(UserSettingsFile)
                Dim NI As XmlNode
                NI = xDoc.SelectSingleNode(N)
                If NI IsNot Nothing Then UserSettings = NI.InnerText
                NI = Nothing
            End If
        End Get
        Set(ByVal Value As String)
            Dim xDoc As New XmlDocument
            xDoc.Load(UserSettingsFile)
            GetNode(xDoc, N).InnerText = Value
            xDoc.Save(UserSettingsFile)
            xDoc = Nothing
        End Set
    End Property
#End Region

#Region "Regular Expressions"
    Public ReadOnly Property RE_NINO() As String
        Get
            RE_NINO = RegExps("RegExps/NINO")
        End Get
    End Property

    ''' <summary>
    ''' Selects the tax-code pattern for a tax-year end; the node name can lag the year, for example
    ''' 2019 reads TaxCode2018 and 2016 or 2017 read TaxCode2015.
    ''' </summary>
    Public ReadOnly Property RE_TaxCode(UseTaxYearEnd As Integer) As String
        Get
            If UseTaxYearEnd >= 2025 Then
                RE_TaxCode = RegExps("RegExps/TaxCode2025")
            ElseIf UseTaxYearEnd >= 2020 Then
                RE_TaxCode = RegExps("RegExps/TaxCode2020")
            ElseIf UseTaxYearEnd >= 2018 Then
                RE_TaxCode = RegExps("RegExps/TaxCode2018")
            ElseIf UseTaxYearEnd >= 2016 Then
                RE_TaxCode = RegExps("RegExps/TaxCode2015")
            ElseIf UseTaxYearEnd = 2015 Then
                RE_TaxCode = RegExps("RegExps/TaxCode2014")
            Else
                RE_TaxCode = RegExps("RegExps/TaxCode")
            End If
        End Get
    End Property

    Public ReadOnly Property RE_PCString() As String
        Get
            RE_PCString = RegExps("RegExps/PCString")
        End Get
    End Property

    Public ReadOnly Property RE_WeekNo() As String
        Get
            RE_WeekNo = RegExps("RegExps/WeekNo")
        End Get
    End Property

    Public ReadOnly Property RE_MonthNo() As String
        Get
            RE_MonthNo = RegExps("RegExps/MonthNo")
        End Get
    End Property

    Public ReadOnly Property RE_PerCov() As String
        Get
            RE_PerCov = RegExps("RegExps/PerCov")
        End Get
    End Property

    ''' <summary>
    ''' Year-end bands: 2025 and up read NILetters2024, 2023 to 2024 read NILetters2022, 2017 to
    ''' 2022 read NILetters2016, 2016 reads NILetters2015, and anything lower reads the plain node.
    ''' </summary>
    Public ReadOnly Property RE_NILetters(UseTaxYearEnd As Integer) As String
        Get
            If UseTaxYearEnd >= 2025 Then
                RE_NILetters = RegExps("RegExps/NILetters2024")
            ElseIf UseTaxYearEnd >= 2023 Then
                RE_NILetters = RegExps("RegExps/NILetters2022")
            ElseIf UseTaxYearEnd >= 2017 Then
                RE_NILetters = RegExps("RegExps/NILetters2016")
            ElseIf UseTaxYearEnd = 2016 Then
                RE_NILetters = RegExps("RegExps/NILetters2015")
            Else
                RE_NILetters = RegExps("RegExps/NILetters")
            End If
        End Get
    End Property

    Public ReadOnly Property RE_ECON() As String
        Get
            RE_ECON = RegExps("RegExps/ECON")
        End Get
    End Property

    Public ReadOnly Property RE_SCON() As String
        Get
            RE_SCON = RegExps("RegExps/SCON")
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Shared lookup behind every RE_ property: it reloads the regular-expression file on each call
    ''' and returns "" if the file or the node is missing.
    ''' </summary>
    Private ReadOnly Property RegExps(ByVal N As String) As String 'Declare Property Name
        Get
            RegExps = ""
            If Dir(RegExpFile, FileAttribute.Normal) <> "" Then
                Dim xDoc As New XmlDocument
                xDoc.Load(RegExpFile)
                Dim NI As XmlNode
                NI = xDoc.SelectSingleNode(N)
                If NI IsNot Nothing Then RegExps = NI.InnerText
                NI = Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property XMLComsFldr(Typ As String) As String
        Get
            XMLComsFldr = ""
        End Get
    End Property


    ''' <summary>
    ''' Returns the element at path N and creates any missing segments along the way, so setters can
    ''' write to paths that are not yet in the file.
    ''' </summary>
    Private Function GetNode(ByRef Doc As XmlDocument, ByRef N As String) As XmlElement

        Dim xEl As XmlElement = Nothing
        Dim xPEl As XmlElement = Nothing

        ' The result is held as an XmlElement, so N must select an element; a path that selects an
        ' attribute or text node cannot be used here.
        xEl = Doc.SelectSingleNode(N)
        If xEl Is Nothing Then
            ' Each "/" segment is a plain element name handed to CreateElement, so a segment with
            ' a predicate (such as [@StartDate='...']) cannot be created.
            Dim NE() As String = Split(N, "/")
            Dim ni As Integer
            For ni = 0 To UBound(NE)
                ' The first segment is looked up at document level. If the root is absent it is
                ' appended as the document element, which fails when a root with another name
                ' already exists.
                If xPEl Is Nothing Then
                    xEl = Doc.SelectSingleNode(NE(ni))
                    If xEl Is Nothing Then
                        xEl = Doc.CreateElement(NE(ni))
                        Doc.AppendChild(xEl)
                    End If
                Else
                    xEl = xPEl.SelectSingleNode(NE(ni))
                    If xEl Is Nothing Then
                        xEl = Doc.CreateElement(NE(ni))
                        xPEl.AppendChild(xEl)
                    End If
                End If
                ' The element just found or created becomes the parent for the next segment; for
                ' "A/B/C" with only A present, B is created under A, then C under B.
                xPEl = xEl
            Next ni
            xPEl = Nothing
        End If
        GetNode = xEl
    End Function

    Public Property CheckIncludeCol As String
        Get
            CheckIncludeCol = "HS Include"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Header comparison form: uppercased with spaces removed, so "HS Include" becomes "HSINCLUDE";
    ''' UBACSHashCol and UBACSHashCol2 follow the same rule.
    ''' </summary>
    Public ReadOnly Property UCheckIncludeCol As String
        Get
            UCheckIncludeCol = UCase(Replace(CheckIncludeCol, " ", ""))
        End Get
    End Property

    Public Property BACSHashCol As String
        Get
            BACSHashCol = "BACS Hash"
        End Get
        Set(value As String)

        End Set
    End Property

    Public ReadOnly Property UBACSHashCol As String
        Get
            UBACSHashCol = UCase(Replace(BACSHashCol, " ", ""))
        End Get
    End Property

    Public Property BACSHashCol2 As String
        Get
            BACSHashCol2 = "Bacs Hash For RTI"
        End Get
        Set(value As String)

        End Set
    End Property

    Public ReadOnly Property UBACSHashCol2 As String
        Get
            UBACSHashCol2 = UCase(Replace(BACSHashCol2, " ", ""))
        End Get
    End Property

    ''' <summary>
    ''' Prefixes N with "HSDRTI/SplitFiles/" inside the given file, so N "Delimiter" reads or writes
    ''' HSDRTI/SplitFiles/Delimiter in USF.
    ''' </summary>
    Public Property DefCSVSetting(USF As String, ByVal N As String) As String 'Declare Property Name
        Get
            DefCSVSetting = UserSettings(USF, "HSDRTI/SplitFiles/" & N)
        End Get
        Set(ByVal Value As String)
            UserSettings(USF, "HSDRTI/SplitFiles/" & N) = Value
        End Set
    End Property

    Public Property SplitFiles As Boolean
        Get
            SplitFiles = SToB(UserSettings("HSDRTI/SplitFiles/CanSplit"))
        End Get
        Set(value As Boolean)
            UserSettings("HSDRTI/SplitFiles/CanSplit") = IIf(value, "1", "0")
        End Set
    End Property

    ''' <summary>
    ''' Val of a missing or non-numeric setting gives 0.
    ''' </summary>
    Public Property RecordsPerFile As Integer
        Get
            RecordsPerFile = Val(UserSettings("HSDRTI/SplitFiles/RecordsPerFile"))
        End Get
        Set(value As Integer)
            ' Negative values are stored as 0, so -5 is saved as 0 and reads back as 0.
            UserSettings("HSDRTI/SplitFiles/RecordsPerFile") = IIf(value < 0, 0, value)
        End Set
    End Property

    ''' <summary>
    ''' Read from the Settings file rather than from user settings; a missing value gives 0.
    ''' </summary>
    Public ReadOnly Property ForceSplit As Integer
        Get
            ForceSplit = Val(Settings("HSDRTI/ForceSplit"))
        End Get
    End Property

    Public Property UsePAYERefFromSS As Boolean
        Get
            UsePAYERefFromSS = SToB(UserSettings("HSDRTI/SplitFiles/UsePAYERefFromSS"))
        End Get
        Set(value As Boolean)
            UserSettings("HSDRTI/SplitFiles/UsePAYERefFromSS") = IIf(value, "1", "0")
        End Set
    End Property

    Public Property IgnoreFormat As Boolean
        Get
            IgnoreFormat = SToB(UserSettings("HSDRTI/IgnoreFormat"))
        End Get
        Set(value As Boolean)
            UserSettings("HSDRTI/IgnoreFormat") = IIf(value, "1", "0")
        End Set
    End Property

    Public Property NoFPSAddress As Boolean
        Get
            NoFPSAddress = SToB(UserSettings("HSDRTI/NoFPSAddress"))
        End Get
        Set(value As Boolean)
            UserSettings("HSDRTI/NoFPSAddress") = IIf(value, "1", "0")
        End Set
    End Property
End Module
