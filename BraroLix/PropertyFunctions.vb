' Holds shared application state and reads and writes settings kept as XML text under an HSDRTI
' root element. Most accessors go through the private UserSettings property. It reloads the user
' settings file on every read, and on every write it loads the file, finds or creates the element
' for an XPath with GetNode, then saves. Typed wrappers (flags, folders, test switches) store
' booleans as "1"/"" or "1"/"0", and folders without a trailing backslash. UserSettingsFile must
' be set before any setting is touched. The folder helpers feed NextFileName, which picks unused
' dated output names.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports VELROLIXDataClasses

Module PropertyFunctions

#Region "Contants and delagates"
    Public Delegate Sub NoPSub()
    Public Delegate Sub AddStringToLst(n As String, NewRec As Boolean)

#Region ""
    Public Const RecordLength As Integer = 512
    Public Const ProductName As String = "RTI Submission"
    Public Const AppRef As String = "RTIPRO1"
    Public Const AppName As String = "RTI Pro"
    Public Const AppTypeRef As String = "PRO"
    Public Const SetYearFlag As Boolean = False


#End Region

    Const NestPWD As String = "<NEST_PASSWORD>"
    Public Const DBPassword As String = "<DB_PASSWORD>"

    ''' <summary>
    ''' Product type codes that IsVista compares with the value returned by GetProductInfo; TestMode
    ''' also uses OS_STARTER as a character position.
    ''' </summary>
    Const OS_STARTER = 11
    Const OS_HBASIC = 2
    Const OS_HBASICN = 5
    Const OS_HPREM = 3
    Const OS_HPREMN = 26
    Const OS_BUSI = 6
    Const OS_BUSIN = 16
    Const OS_ENT = 4
    Const OS_ENTN = 27
    Const OS_ULTIMATE = 1
    Const OS_ULTIMATEN = 28

    ''' <summary>
    ''' XPath strings into the settings document, all rooted at HSDRTI/AutoFolder/, for use with
    ''' String_Setting and Boolean_Setting.
    ''' </summary>
    Public Const AUTO_XPATH = "HSDRTI/AutoFolder/"
    Public Const MON_FLDR = AUTO_XPATH & "Folder/Processing"
    Public Const EXC_FLDR = AUTO_XPATH & "Folder/Processed"
    Public Const PROC_ENAB = AUTO_XPATH & "Enabled"
    Public Const MERGE_FPS = AUTO_XPATH & "Merge/FPS"
    Public Const MERGE_EPS = AUTO_XPATH & "Merge/EPS"
    Public Const EMAIL_COMP = AUTO_XPATH & "Email/Complete"
    Public Const EMAIL_COMP_ADDRESS = AUTO_XPATH & "Email/CompleteAddress"
    Public Const EMAIL_FAIL = AUTO_XPATH & "Email/Fail"
    Public Const EMAIL_FAIL_ADDRESS = AUTO_XPATH & "Email/FailAddress"
    Public Const EMAIL_FROM_ADDR = AUTO_XPATH & "Email/FromAddress"
    Public Const EMAIL_FROM_NAME = AUTO_XPATH & "Email/FromName"
    Public Const EMAIL_SERVER = AUTO_XPATH & "Email/Server"
    Public Const EMAIL_PORT = AUTO_XPATH & "Email/Port"
    Public Const QUIT_MISSING_PAYROLL = AUTO_XPATH & "Quit/MissingPayroll"
    Public Const QUIT_VALIDATION = AUTO_XPATH & "Quit/Validation"
    Public Const QUIT_SUBMISSION = AUTO_XPATH & "Quit/Submission"
    Public Const PAYROLL_FLDR = "Payroll"
    Public Const RootPath_AutoFolder_Settings = AUTO_XPATH
    Public Const RootPath_AutoFolder_Settings__Folder = AUTO_XPATH & "Folder/"
    Public Const RootPath_AutoFolder_Settings__Merge = AUTO_XPATH & "Merge/"
    Public Const RootPath_AutoFolder_Settings__Email = AUTO_XPATH & "Email/"
    Public Const RootPath_AutoFolder_Settings__Quit = AUTO_XPATH & "Quit/"

    Public CurrentTaxYearStartDate As Date

    Private Declare Function GetProductInfo Lib "kernel32" (ByVal dwOSMajorVersion As Integer, ByVal dwOSMinorVersion As Integer, ByVal dwSpMajorVersion As Integer, ByVal dwSpMinorVersion As Integer, ByRef pdwReturnedProductType As Integer) As Long

    Private m_UserSettingsFile As String
    Public Property UserSettingsFile As String
        Get
            Return m_UserSettingsFile
        End Get
        Set(value As String)
            m_UserSettingsFile = value
        End Set
    End Property
    Private m_SettingsFile As String
    Public Property SettingsFile As String
        Get
            Return m_SettingsFile
        End Get
        Set(value As String)
            m_SettingsFile = value
        End Set
    End Property
    Private m_XMLPath As String
    Public Property XMLPath As String
        Get
            Return m_XMLPath
        End Get
        Set(value As String)
            m_XMLPath = value
        End Set
    End Property
    Private m_AppSettingsPath As String
    Public Property AppSettingsPath() As String
        Get
            Return m_AppSettingsPath
        End Get
        Set(ByVal Value As String)
            m_AppSettingsPath = Value
        End Set
    End Property
    Private m_AppDataPath As String
    Public Property AppDataPath() As String
        Get
            Return m_AppDataPath
        End Get
        Set(ByVal Value As String)
            m_AppDataPath = Value
        End Set
    End Property

    Private m_SerNo As String
    Public Property SerNo As String
        Get
            Return m_SerNo
        End Get
        Set(ByVal Value As String)
            m_SerNo = Value
        End Set
    End Property
    Private m_LicNo As String
    Public Property LicNo As String
        Get
            Return m_LicNo
        End Get
        Set(value As String)
            m_LicNo = value
        End Set
    End Property

    Private m_PinNo As String
    Public Property PinNo As String
        Get
            Return m_PinNo
        End Get
        Set(value As String)
            m_PinNo = value
        End Set
    End Property
    Public ReadOnly Property TestMode As Boolean
        Get
            ' Dashes are removed from LicNo, then the five characters from position 11 are read,
            ' and TestMode is True when they begin with "9". For example "ABCDE-FGHIJ-9KLMN"
            ' becomes "ABCDEFGHIJ9KLMN", whose eleventh character is "9", so the result is True.
            ' LicNo must be set first, because calling Replace on Nothing throws.
            Return (Mid(LicNo.Replace("-", ""), OS_STARTER, 5).StartsWith("9"))
        End Get
    End Property
    Private m_APP_REF As String
    Public Property APP_REF As String
        Get
            Return m_APP_REF
        End Get
        Set(value As String)
            m_APP_REF = value
        End Set
    End Property

#End Region

#Region "Options"
    Public Property Boolean_Setting(nm As String) As Boolean
        Get
            ' Boolean settings share the string store, so any key can be read either way; True is
            ' written as "1" and False as an empty string.
            Return GlobalProcs.SToB(String_Setting(nm, False))
        End Get
        Set(Value As Boolean)
            String_Setting(nm, False) = GlobalProcs.IIf(Value, "1", "")
        End Set
    End Property

    Public Property String_Setting(nm As String, Optional IsDir As Boolean = False) As String
        Get
            Dim res = UserSettings(m_UserSettingsFile, nm)
            ' Only one trailing backslash is removed, and only when the value is longer than three
            ' characters, so a drive root such as "C:\" is kept but "C:\Data\" becomes "C:\Data".
            If IsDir AndAlso res.Length > 3 AndAlso res.EndsWith("\") Then
                res = Mid(res, 1, res.Length - 1)
            End If
            Return res
        End Get
        Set(Value As String)
            Dim v = Value
            If IsDir AndAlso v.Length > 3 AndAlso v.EndsWith("\") Then
                v = Mid(v, 1, v.Length - 1)
            End If
            UserSettings(m_UserSettingsFile, nm) = v
        End Set
    End Property

    ''' <summary>
    ''' Toggle and store Auto process messages
    ''' </summary>
    Public Property AutoProcess() As Boolean
        Get
            ' Stored as "1" or an empty string, in the same format as Boolean_Setting.
            Return GlobalProcs.SToB(UserSettings(m_UserSettingsFile, "HSDRTI/AutoProcess"))
        End Get
        Set(ByVal Value As Boolean)
            UserSettings(m_UserSettingsFile, "HSDRTI/AutoProcess") = GlobalProcs.IIf(Value, "1", "")
        End Set
    End Property
    ''' <summary>
    ''' Toggle and store export excetpions to file
    ''' </summary>
    Public Property ExportExcept() As Boolean
        Get
            Return GlobalProcs.SToB(UserSettings(m_UserSettingsFile, "HSDRTI/FPSExceptionsToFile"))
        End Get
        Set(ByVal Value As Boolean)
            UserSettings(m_UserSettingsFile, "HSDRTI/FPSExceptionsToFile") = GlobalProcs.IIf(Value, "1", "")
        End Set
    End Property
    ''' <summary>
    ''' Reads return an empty string when the file or the node is missing, so an unset setting and a
    ''' blank one look the same. Writes load the file without checking first, so the file must
    ''' already exist and hold a root element.
    ''' </summary>
    Private Property UserSettings(UserSettingsFile As String, N As String) As String
        Get
            Dim res = ""
            If Dir(UserSettingsFile) <> "" Then
                Dim doc As New XmlDocument
                doc.Load(UserSettingsFile)
                Dim n1 = doc.SelectSingleNode(N)
                If Not n1 Is Nothing Then res = n1.InnerText
                n1 = Nothing
            End If
            Return res
        End Get
        Set(Value As String)
            Dim doc As New XmlDocument
            doc.Load(UserSettingsFile)
            ' GetNode creates any missing elements along the path, so writing a new key adds it
            ' rather than failing.
            GetNode(doc, N).InnerText = Value
            doc.Save(UserSettingsFile)
            doc = Nothing
        End Set
    End Property
    ''' <summary>
    ''' Walks the slash-separated path one segment at a time, starting from the document. It reuses
    ''' each element it finds and creates and appends any that are missing. For
    ''' "HSDRTI/Folders/FPS", with HSDRTI and Folders already present, only FPS is created under
    ''' Folders. The first segment is looked up at document level, so it must match the existing
    ''' root element's name; otherwise a second root would be appended, which XmlDocument rejects.
    ''' </summary>
    Private Function GetNode(ByRef Doc As XmlDocument, ByRef N As String) As XmlElement
        Const T As String = "/"

        Dim n0 As XmlElement = Nothing
        Dim npar As XmlElement = Nothing

        '* See if AutoBuilt Node exists
        n0 = Doc.SelectSingleNode(N)
        If n0 Is Nothing Then
            '* Create AutoBuilt Node
            Dim ar = Split(N, T)
            For I = 0 To UBound(ar)
                If npar Is Nothing Then
                    ' With no parent yet, the search runs from the document node, which can only
                    ' find the root element.
                    n0 = Doc.SelectSingleNode(ar(I))
                    If n0 Is Nothing Then
                        n0 = Doc.CreateElement(ar(I))
                        Doc.AppendChild(n0)
                    End If
                Else
                    n0 = npar.SelectSingleNode(ar(I))
                    If n0 Is Nothing Then
                        n0 = Doc.CreateElement(ar(I))
                        npar.AppendChild(n0)
                    End If
                End If
                npar = n0
            Next
            npar = Nothing
        End If
        GetNode = n0
    End Function
    Public Function StripOutNS(File As String) As String
        Dim fs As New FileStream(File, FileMode.Open, FileAccess.Read)
        Dim r As New StreamReader(fs)
        Dim data = r.ReadToEnd()
        r.Close()
        fs.Close()
        ' The prefixed namespace declarations (xmlns:p="...") are removed first, then the default
        ' ones (xmlns="..."), each only when preceded by a space. For example <a xmlns="urn:x"
        ' xmlns:p="urn:y"> becomes <a>, so element names can be selected with plain XPath. Only
        ' the returned text changes; the file on disk is left as it was.
        Return Regex.Replace(Regex.Replace(data, " xmlns:[^=]*=""[^""]*""", ""), " xmlns=""[^""=]*""", "")
    End Function
#End Region

#Region "Application Settings"

    Public ReadOnly Property VENDORID As String
        Get
            ' The vendor ID comes from SettingsFile, not the per-user settings file that the other
            ' accessors use.
            Return UserSettings(SettingsFile, "HSDRTI/ProductDetails/VendorID")
        End Get
    End Property
    Public ReadOnly Property PRODNM As String
        Get
            Return AppName
        End Get
    End Property
    Public ReadOnly Property PRODVER As String
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property
    Public Property SERVSTAT() As String
        Get
            Dim RES As String
            RES = UserSettings(m_UserSettingsFile, "HSDRTI/TestSettings/ServerStatus")
            ' Any stored value other than "" or "0" reads as "1", so callers only ever see "" or
            ' "1".
            If RES = "" Or RES = "0" Then
                RES = ""
            Else
                RES = "1"
            End If
            Return RES
        End Get
        Set(ByVal Value As String)
            UserSettings(m_UserSettingsFile, "HSDRTI/TestSettings/ServerStatus") = GlobalProcs.IIf(Value = "" Or Value = "0", "", "1")
        End Set
    End Property
    Public Property TESTINLIVE() As String
        Get
            ' Stored and returned unchanged; SubStats turns it into a boolean with
            ' GlobalProcs.SToB.
            Return UserSettings(m_UserSettingsFile, "HSDRTI/TestSettings/TestInLive")
        End Get
        Set(ByVal Value As String)
            UserSettings(m_UserSettingsFile, "HSDRTI/TestSettings/TestInLive") = Value
        End Set
    End Property
    Public ReadOnly Property TIMESTAMP() As String
        Get
            Return UserSettings(m_UserSettingsFile, "HSDRTI/TestSettings/TimeStamp")
        End Get
    End Property

    Public Property UsePAYERefFromSS As Boolean
        Get
            Return GlobalProcs.SToB(UserSettings(m_UserSettingsFile, "HSDRTI/SplitFiles/UsePAYERefFromSS"))
        End Get
        Set(value As Boolean)
            ' Unlike the other flags here, False is written as "0", not as an empty string.
            UserSettings(m_UserSettingsFile, "HSDRTI/SplitFiles/UsePAYERefFromSS") = GlobalProcs.IIf(value, "1", "0")
        End Set
    End Property
    Public ReadOnly Property IsVista() As Boolean
        Get
            ' True only on NT version 6.0 with a product type in one of the two case lists. Every
            ' other OS version, and every other product type (including the server types listed
            ' below), gives False.
            If System.Environment.OSVersion.Platform = PlatformID.Win32NT Then
                If System.Environment.OSVersion.Version.Major = 6 Then
                    If System.Environment.OSVersion.Version.Minor = 0 Then
                        '* Win Vista - NOT TESTED
                        Dim ProductType As Long
                        GetProductInfo(6, 0, 0, 0, ProductType)
                        '* PRODUCT_BUSINESS        0x00000006
                        '* PRODUCT_BUSINESS_N      0x00000010
                        '* PRODUCT_CLUSTER_SERVER 0x00000012
                        '* PRODUCT_DATACENTER_SERVER  0x00000008
                        '* PRODUCT_DATACENTER_SERVER_CORE 0x0000000C
                        '* PRODUCT_DATACENTER_SERVER_CORE_V 0x00000027
                        '* PRODUCT_DATACENTER_SERVER_V 0x00000025
                        Select Case ProductType
                            Case OS_ULTIMATE, OS_HBASIC, OS_HPREM, OS_ENT, OS_HBASICN, OS_BUSI, OS_STARTER
                                '* VISTA Starter - HOME Basic - Home Basic N - Home Premium - HOME Premium - N Business - N Business
                                Return True
                            ' This branch returns True as well, so both lists are treated the
                            ' same.
                            Case OS_BUSIN, OS_HPREMN, OS_ENTN, OS_ULTIMATEN
                                '* VISTA Business - Business N - Enterprise - Ultimate - Enterprise N - Ultimate N
                                Return True
                            Case Else
                                Return False
                        End Select
                    End If
                End If
            End If
            Return False
        End Get
    End Property
#End Region

#Region "Files and Folder Names"

    Public ReadOnly Property DBPath As String
        Get
            Dim res = AppSettingsPath
            ' Adds a separator only when one is missing, so "C:\App" and "C:\App\" both give
            ' "C:\App\Database\".
            If Right(res, 1) <> "\" Then res &= "\"
            Return res & "Database\"
        End Get
    End Property

    Public ReadOnly Property PayrollsFile As String
        Get
            Dim ty = "", p = ""
            GetAltPayRollLoc(ty, p)
            ' The alternative path is used only when the type is Alt and the path is non-empty;
            ' otherwise the standard Payrolls.mdb under DBPath is used.
            If p = "" Or ty = "Std" Then
                Return StdPayrollsFile
            Else
                Return p
            End If
        End Get
    End Property
    Public ReadOnly Property StdPayrollsFile As String
        Get
            Return DBPath & "Payrolls.mdb"
        End Get
    End Property
    Public Sub GetAltPayRollLoc(ByRef Type As String, ByRef P As String)
        ' Starts from Std with no path, so a missing file, node or Type attribute all mean the
        ' standard location.
        Type = "Std" : P = ""
        If Dir(UserSettingsFile) <> "" Then
            Dim doc As New XmlDocument
            doc.Load(UserSettingsFile)
            Dim n0 = doc.SelectSingleNode("HSDRTI/Locations/Payroll")
            If Not n0 Is Nothing Then
                Dim n1 = n0.SelectSingleNode("@Type")
                If Not n1 Is Nothing Then
                    ' Matching ignores case: "a", "Alt" and "ALTERNATIVE" all select Alt, and any
                    ' other value selects Std.
                    Select Case UCase(n1.Value)
                        Case "A", "ALT", "ALTERNATIVE" : Type = "Alt"
                        Case Else : Type = "Std"
                    End Select
                End If
                ' The path is returned even when the type is Std; PayrollsFile then ignores it.
                P = n0.InnerText
                n1 = Nothing
            End If
            n0 = Nothing
        End If
    End Sub

    Public Property DOCSFolder As String
        Get
            Return Folder("DOCS")
        End Get
        Set(ByVal Value As String)
            Folder("DOCS") = Value
        End Set
    End Property
    Public Const EYU_FLDR = "EYU"
    Public Property EYUFolder As String
        Get
            Return Folder(EYU_FLDR)
        End Get
        Set(ByVal Value As String)
            Folder(EYU_FLDR) = Value
        End Set
    End Property

    Public Const FPS_FLDR = "FPS"
    Public Property FPSFolder As String
        Get
            Return Folder(FPS_FLDR)
        End Get
        Set(ByVal Value As String)
            Folder(FPS_FLDR) = Value
        End Set
    End Property

    Public Property EASFolder As String
        Get
            Return Folder("EAS")
        End Get
        Set(ByVal Value As String)
            Folder("EAS") = Value
        End Set
    End Property
    Public Const EPS_FLDR = "EPS"
    Public Property EPSFolder As String
        Get
            Return Folder(EPS_FLDR)
        End Get
        Set(ByVal Value As String)
            Folder(EPS_FLDR) = Value
        End Set
    End Property

    Public Property NESTAEFolder As String
        Get
            Return Folder("NESTAE")
        End Get
        Set(value As String)
            Folder("NESTAE") = value
        End Set
    End Property
    Public Const NVR_FLDR = "NVR"
    Public Property NVRFolder As String
        Get
            Return Folder(NVR_FLDR)
        End Get
        Set(ByVal Value As String)
            Folder(NVR_FLDR) = Value
        End Set
    End Property


    Public Property RTINOTFolder As String
        Get
            Return Folder("RTINOT")
        End Get
        Set(ByVal Value As String)
            Folder("RTINOT") = Value
        End Set
    End Property
    Public Property P9NOTFolder As String
        Get
            Return Folder("P9NOT")
        End Get
        Set(ByVal Value As String)
            Folder("P9NOT") = Value
        End Set
    End Property
    Public Property P6NOTFolder As String
        Get
            Return Folder("P6NOT")
        End Get
        Set(ByVal Value As String)
            Folder("P6NOT") = Value
        End Set
    End Property
    Public Property SL1NOTFolder As String
        Get
            Return Folder("SL1NOT")
        End Get
        Set(ByVal Value As String)
            Folder("SL1NOT") = Value
        End Set
    End Property
    Public Property SL2NOTFolder As String
        Get
            Return Folder("SL2NOT")
        End Get
        Set(ByVal Value As String)
            Folder("SL2NOT") = Value
        End Set
    End Property

    Public Property ARNOTFolder As String
        Get
            Return Folder("ARNOT")
        End Get
        Set(ByVal Value As String)
            Folder("ARNOT") = Value
        End Set
    End Property
    Public Property NOTNOTFolder As String
        Get
            Return Folder("NOTNOT")
        End Get
        Set(ByVal Value As String)
            Folder("NOTNOT") = Value
        End Set
    End Property
    Public ReadOnly Property NOTFolder(Typ As String) As String
        Get
            ' Builds the key from the type plus "NOT", so "p9" reads the same P9NOT entry as
            ' P9NOTFolder.
            Return Folder(UCase(Typ & "NOT"))
        End Get
    End Property
    Public Property P45Folder As String
        Get
            Return Folder("P45")
        End Get
        Set(ByVal Value As String)
            Folder("P45") = Value
        End Set
    End Property
    Public Property P60Folder As String
        Get
            Return Folder("P60")
        End Get
        Set(ByVal Value As String)
            Folder("P60") = Value
        End Set
    End Property
    Public Property PAYROLLFolder As String
        Get
            Return Folder("PAYROLL")
        End Get
        Set(value As String)
            Folder("PAYROLL") = value
        End Set
    End Property
    Public Property Folder(Typ As String) As String
        Get
            Dim T As String
            T = UserSettings(m_UserSettingsFile, "HSDRTI/Folders/" & UCase(Typ))
            ' A non-empty value always comes back with exactly one trailing backslash. An unset
            ' folder comes back as "", so a file name joined onto it stays a bare relative name.
            Return T & GlobalProcs.IIf(T <> "", GlobalProcs.IIf(Right(T, 1) = "\", "", "\"), "")
        End Get
        Set(ByVal Value As String)
            ' A value ending in "\" loses that last character, so "D:\Out\" is stored as "D:\Out"
            ' and "D:\" as "D:", which the getter reads back as "D:\". Other values, including an
            ' empty one, are stored as given.
            If Right(Value, 1) <> "\" And Not Value Like "[A-Za-z]:\" Then
                UserSettings(m_UserSettingsFile, "HSDRTI/Folders/" & UCase(Typ)) = Value
            Else
                UserSettings(m_UserSettingsFile, "HSDRTI/Folders/" & UCase(Typ)) = Left(Value, Len(Value) - 1)
            End If
        End Set
    End Property

    Public Function GetCurrentTaxYearStartDate() As Date
        Dim dt As Date = Now.Date
        ' The tax year starts on 6 April. Before that day in calendar year Y, the result is 6
        ' April of Y-1; on or after it, 6 April of Y.
        Dim tyd = New Date(dt.Year, 4, 6)
        If dt < tyd Then
            tyd = tyd.AddYears(-1)
        End If
        Return tyd
    End Function

    Public Function NextFileName(Typ As String, PN As String, Optional ByRef FN As String = "") As String
        Dim Rt As String, f1 As String, RN As Integer, I As Integer, F As String
        ' The base name is Typ-PN-yyyyMMdd for today. FN also returns it to the caller, without
        ' the folder, but with the extension and any sequence suffix that get added.
        FN = Typ & "-" & PN & "-" & Format(Today, "yyyyMMdd")
        Rt = Folder(Typ)
        ' If no file with the base name exists yet, the plain .xml name is used and no sequence
        ' number is added.
        F = Dir(Rt & FN & ".xml*")
        If F = "" Then
            FN = FN & ".xml"
        Else
            RN = 0
            ' Scans the numbered variants, takes the text after the last dash, drops four
            ' characters for ".xml" and keeps the highest value. With FPS-7-date.xml and
            ' FPS-7-date-002.xml present, the next name ends in "-003.xml". With only the base
            ' file present, the next name ends in "-001.xml".
            F = Dir(Rt & FN & "-*.xml*")
            While F <> ""
                I = InStrRev(F, "-")
                f1 = Mid(F, I + 1)
                f1 = Left(f1, Len(f1) - 4)
                If Val(f1) > RN Then RN = Val(f1)
                ' Dir() with no argument continues the previous search, so no other Dir call may
                ' run inside this loop.
                F = Dir()
            End While
            FN = FN & "-" & Format(RN + 1, "000") & ".xml"
        End If
        Return Rt & FN
    End Function
#End Region

End Module
