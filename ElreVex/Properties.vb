' Resolves the program's folder and file paths and reads and writes single settings by XPath in
' three XML files: Settings.xml for product and server details, UserSettings.xml for user choices,
' and RegExps.xml for validation patterns. Each getter loads its file again and returns the node's
' InnerText, or "" when the file or node is missing, so nothing is cached. Each setter loads the
' file, creates any missing element chain through GetNode, and saves at once. Many Boolean getters
' write back the text they just read, so reading one also creates its node and saves the file. The
' NextFileName family builds dated file names with a sequence number, found by scanning existing
' files with Dir.
Imports System.Xml
Imports VELROLIXDataClasses

Module Properties

    Public Const DBPassword As String = "<DB_PASSWORD>"
    Private Const NestPWD As String = "<NEST_PASSWORD>"

    ''' <summary>
    ''' Product-type codes that IsVista accepts from GetProductInfo; any other reported value makes
    ''' IsVista false.
    ''' </summary>
    Private Const OS_STARTER As Integer = 11
    Private Const OS_HBASIC As Integer = 2
    Private Const OS_HBASICN As Integer = 5
    Private Const OS_HPREM As Integer = 3
    Private Const OS_HPREMN As Integer = 26
    Private Const OS_BUSI As Integer = 6
    Private Const OS_BUSIN As Integer = 16
    Private Const OS_ENT As Integer = 4
    Private Const OS_ENTN As Integer = 27
    Private Const OS_ULTIMATE As Integer = 1
    Private Const OS_ULTIMATEN As Integer = 28

    ''' <summary>
    ''' Module-level field, so every caller shares one instance.
    ''' </summary>
    Public EYUWizard As ElriLor.EYUWizard

    ''' <summary>
    ''' The product type comes back through the ByRef last argument, and IsVista compares only that
    ''' value.
    ''' </summary>
    Private Declare Function GetProductInfo Lib "kernel32" (ByVal dwOSMajorVersion As Integer, ByVal dwOSMinorVersion As Integer, ByVal dwSpMajorVersion As Integer, ByVal dwSpMinorVersion As Integer, ByRef pdwReturnedProductType As Integer) As Long

    ''' <summary>
    ''' A missing setting gives 100. Otherwise the text must be numeric: "-50" becomes 50 through
    ''' Math.Abs, "abc" becomes 0, and "12.5" becomes 12 because CInt rounds half to even.
    ''' </summary>
    Public ReadOnly Property NoRecsPerBatch() As Integer
        Get
            Dim Result As Integer
            Dim S As String = Settings("HSDRTI/NoRecsPerBatch")
            If S = "" Then
                Result = 100
            Else
                Dim N As Integer = 0
                If IsNumeric(S) Then
                    N = Math.Abs(CInt(S))
                End If
                ' After Math.Abs only zero can reach this test, so the batch size stays 0 for a
                ' zero or non-numeric setting.
                If N <= 0 Then
                    N = 0
                End If
                Result = N
            End If
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Builds "&lt;common application data&gt;\&lt;company&gt;\&lt;product&gt;" with no trailing
    ''' backslash; callers that add a file or folder name must add the separator.
    ''' </summary>
    Public ReadOnly Property AppDataPath() As String
        Get
            Dim P As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            ' GetFolderPath may or may not end in a backslash, so one is added only when it is
            ' absent, to avoid a doubled separator.
            If Not P.EndsWith("\") Then
                P &= "\"
            End If
            P &= My.Application.Info.CompanyName
            P = P & "\" & Licensing.ProductName
            Return P
        End Get
    End Property

    ''' <summary>
    ''' Has no trailing backslash; xmlPath and DBPath add one before they append their own
    ''' subfolder.
    ''' </summary>
    Public ReadOnly Property AppSettingsPath() As String
        Get
            Return AppDataPath & "\Settings"
        End Get
    End Property

    Private ReadOnly Property ComputerName() As String
        Get
            Return SystemInformation.ComputerName
        End Get
    End Property

    Private ReadOnly Property UserName() As String
        Get
            Return SystemInformation.UserName
        End Get
    End Property

    ''' <summary>
    ''' Returned with a trailing backslash, so a file name can be appended directly.
    ''' </summary>
    Public ReadOnly Property AppPath() As String
        Get
            Dim P As String = My.Application.Info.DirectoryPath
            If Right(P, 1) <> "\" Then
                P &= "\"
            End If
            Return P
        End Get
    End Property

    ''' <summary>
    ''' Returns "&lt;AppSettingsPath&gt;\xml\"; the trailing backslash lets SettingsFile,
    ''' UserSettingsFile and RegExpFile append a bare file name.
    ''' </summary>
    Public ReadOnly Property xmlPath() As String
        Get
            Dim P As String = AppSettingsPath
            If Right(P, 1) <> "\" Then
                P &= "\"
            End If
            Return P & "xml\"
        End Get
    End Property

    ''' <summary>
    ''' Returns "&lt;AppSettingsPath&gt;\Database\", ending in a backslash like xmlPath.
    ''' </summary>
    Public ReadOnly Property DBPath() As String
        Get
            Dim P As String = AppSettingsPath
            If Right(P, 1) <> "\" Then
                P &= "\"
            End If
            Return P & "Database\"
        End Get
    End Property

    Public ReadOnly Property UserSettingsFile() As String
        Get
            Return xmlPath & "UserSettings.xml"
        End Get
    End Property

    Public ReadOnly Property SettingsFile() As String
        Get
            Return xmlPath & "Settings.xml"
        End Get
    End Property

    ''' <summary>
    ''' The alternative path is used only when GetAltPayRollLoc reports type "Alt" and a non-empty
    ''' path. A stored path with type "Std", or type "Alt" with an empty path, both fall back to
    ''' StdPayrollsFile.
    ''' </summary>
    Public ReadOnly Property PayrollsFile() As String
        Get
            Dim Result As String
            Dim LocType As String = ""
            Dim LocPath As String = ""
            GetAltPayRollLoc(LocType, LocPath)
            If LocPath = "" Or LocType = "Std" Then
                Result = StdPayrollsFile
            Else
                Result = LocPath
            End If
            Return Result
        End Get
    End Property

    Public ReadOnly Property StdPayrollsFile() As String
        Get
            Return DBPath & "Payrolls.mdb"
        End Get
    End Property

    ''' <summary>
    ''' Both ByRef outputs are reset to "Std" and "" first, so a missing UserSettings.xml or a
    ''' missing Payroll node returns those defaults. When the node exists its text is returned even
    ''' when the type is Std, and PayrollsFile then ignores it.
    ''' </summary>
    Public Sub GetAltPayRollLoc(ByRef [Type] As String, ByRef P As String)
        [Type] = "Std"
        P = ""
        ' Dir returns "" when no file matches, and that is the existence test; the file is loaded
        ' only when it is present.
        If Dir(UserSettingsFile, FileAttribute.Normal) <> "" Then
            Dim Doc As New XmlDocument
            Doc.Load(UserSettingsFile)
            Dim Nd As XmlNode = Doc.SelectSingleNode("HSDRTI/Locations/Payroll")
            If Nd IsNot Nothing Then
                Dim Attr As XmlNode = Nd.SelectSingleNode("@Type")
                If Attr IsNot Nothing Then
                    ' Upper-casing makes the match case-insensitive, so "alt", "A" and
                    ' "Alternative" all select "Alt". Any other value, including an empty
                    ' attribute, selects "Std". A missing attribute leaves the "Std" default.
                    Dim V As String = UCase(Attr.Value)
                    If V = "A" OrElse V = "ALT" OrElse V = "ALTERNATIVE" Then
                        [Type] = "Alt"
                    Else
                        [Type] = "Std"
                    End If
                End If
                P = Nd.InnerText
                Attr = Nothing
            End If
            Nd = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Doc.Load needs UserSettings.xml to exist already, while the Payroll element and its Type
    ''' attribute are created when missing. Type is stored verbatim. Passing "Alt" or "Std" reads
    ''' back the same way, but any other text reads back as "Std" in GetAltPayRollLoc. The ByRef
    ''' parameters are not changed.
    ''' </summary>
    Public Sub SetAltPayRollLoc(ByRef [Type] As String, ByRef P As String)
        Dim Doc As New XmlDocument
        Doc.Load(UserSettingsFile)
        Dim Attr As XmlNode
        Dim NodePath As String = "HSDRTI/Locations/Payroll"
        Dim Nd As XmlElement = GetNode(Doc, NodePath)
        ' The "@Type" form is needed because GetAttribute both selects with it and strips the "@"
        ' to name a new attribute.
        Attr = GetAttribute(Nd, "@Type")
        Nd.InnerText = P
        Attr.Value = [Type]
        Doc.Save(UserSettingsFile)
        Attr = Nothing
        Doc = Nothing
    End Sub

    Public ReadOnly Property RegExpFile() As String
        Get
            Return xmlPath & "RegExps.xml"
        End Get
    End Property

    ''' <summary>
    ''' True only when PayrollsFile exists and loads as XML whose root Payrolls element has at least
    ''' one Payroll child. Passing FileAttribute.Hidden to Dir matches hidden files as well as
    ''' normal ones.
    ''' </summary>
    Public ReadOnly Property HasPayrolls() As Boolean
        Get
            Dim Result As Boolean = False
            If Dir(PayrollsFile, FileAttribute.Hidden) <> "" Then
                Dim Doc As New XmlDocument
                Doc.Load(PayrollsFile)
                Dim Nd As XmlNode = Doc.SelectSingleNode("Payrolls")
                If Nd IsNot Nothing AndAlso Nd.SelectNodes("Payroll").Count > 0 Then
                    Result = True
                End If
                Nd = Nothing
            End If
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' This and the other &lt;Typ&gt;Folder properties are thin wrappers over Folder, so each
    ''' stores under HSDRTI/Folders/&lt;TYP&gt; with the same backslash handling.
    ''' </summary>
    Public Property DOCSFolder() As String
        Get
            Return Folder("DOCS")
        End Get
        Set(value As String)
            Folder("DOCS") = value
        End Set
    End Property

    ''' <summary>
    ''' Stored under Locations/Backup rather than Folders, and given a fixed default when unset.
    ''' Unlike Folder, it never returns "".
    ''' </summary>
    Public Property BackUpFolder() As String
        Get
            Dim Result As String
            Dim Fldr As String = UserSettings("HSDRTI/Locations/Backup")
            If Fldr <> "" Then
                ' The outer IIf test is always true inside this branch; the effect is to append a
                ' backslash only when the stored text does not already end in one.
                Result = Fldr & GlobalProcs.IIf(Fldr <> "", GlobalProcs.IIf(Right(Fldr, 1) = "\", "", "\"), "")
            Else
                Result = "C:\RTI Backup\"
            End If
            Return Result
        End Get
        Set(value As String)
            ' Values ending in a backslash lose it: "D:\Backups\" is stored as "D:\Backups" and
            ' read back with the backslash, and "C:\" is stored as "C:". An empty value ends in no
            ' backslash, so it is stored as "" and never reaches Left with a negative length.
            If Right(value, 1) <> "\" And Not value Like "[A-Za-z]:\" Then
                UserSettings("HSDRTI/Locations/Backup") = value
                Exit Property
            End If
            UserSettings("HSDRTI/Locations/Backup") = Left(value, Len(value) - 1)
        End Set
    End Property

    Public Property EXBFolder() As String
        Get
            Return Folder("EXB")
        End Get
        Set(value As String)
            Folder("EXB") = value
        End Set
    End Property

    Public Property EYUFolder() As String
        Get
            Return Folder("EYU")
        End Get
        Set(value As String)
            Folder("EYU") = value
        End Set
    End Property

    Public Property FPSFolder() As String
        Get
            Return Folder("FPS")
        End Get
        Set(value As String)
            Folder("FPS") = value
        End Set
    End Property

    Public Property EASFolder() As String
        Get
            Return Folder("EAS")
        End Get
        Set(value As String)
            Folder("EAS") = value
        End Set
    End Property

    Public Property EPSFolder() As String
        Get
            Return Folder("EPS")
        End Get
        Set(value As String)
            Folder("EPS") = value
        End Set
    End Property

    Public Property NESTAEFolder() As String
        Get
            Return Folder("NESTAE")
        End Get
        Set(value As String)
            Folder("NESTAE") = value
        End Set
    End Property

    Public Property NVRFolder() As String
        Get
            Return Folder("NVR")
        End Get
        Set(value As String)
            Folder("NVR") = value
        End Set
    End Property

    Public Property RTINOTFolder() As String
        Get
            Return Folder("RTINOT")
        End Get
        Set(value As String)
            Folder("RTINOT") = value
        End Set
    End Property

    Public Property P9NOTFolder() As String
        Get
            Return Folder("P9NOT")
        End Get
        Set(value As String)
            Folder("P9NOT") = value
        End Set
    End Property

    Public Property P6NOTFolder() As String
        Get
            Return Folder("P6NOT")
        End Get
        Set(value As String)
            Folder("P6NOT") = value
        End Set
    End Property

    Public Property SL1NOTFolder() As String
        Get
            Return Folder("SL1NOT")
        End Get
        Set(value As String)
            Folder("SL1NOT") = value
        End Set
    End Property

    Public Property SL2NOTFolder() As String
        Get
            Return Folder("SL2NOT")
        End Get
        Set(value As String)
            Folder("SL2NOT") = value
        End Set
    End Property

    Public Property ARNOTFolder() As String
        Get
            Return Folder("ARNOT")
        End Get
        Set(value As String)
            Folder("ARNOT") = value
        End Set
    End Property

    Public Property NOTNOTFolder() As String
        Get
            Return Folder("NOTNOT")
        End Get
        Set(value As String)
            Folder("NOTNOT") = value
        End Set
    End Property

    ''' <summary>
    ''' Appends "NOT" and upper-cases, so NOTFolder("p9") reads the same setting as P9NOTFolder.
    ''' </summary>
    Public ReadOnly Property NOTFolder(Typ As String) As String
        Get
            Return Folder(UCase(Typ & "NOT"))
        End Get
    End Property

    Public Property P45Folder() As String
        Get
            Return Folder("P45")
        End Get
        Set(value As String)
            Folder("P45") = value
        End Set
    End Property

    Public Property P60Folder() As String
        Get
            Return Folder("P60")
        End Get
        Set(value As String)
            Folder("P60") = value
        End Set
    End Property

    Public Property PAYROLLFolder() As String
        Get
            Return Folder("PAYROLL")
        End Get
        Set(value As String)
            Folder("PAYROLL") = value
        End Set
    End Property

    ''' <summary>
    ''' The setting key is HSDRTI/Folders/ with the type in upper case, so Typ is case-insensitive.
    ''' An unset folder returns "", and a set one always ends in a backslash. For example, setting
    ''' "c:\out\" stores "c:\out" and reads back "c:\out\".
    ''' </summary>
    Public Property Folder(Typ As String) As String
        Get
            Dim Fldr As String = UserSettings("HSDRTI/Folders/" & UCase(Typ))
            Return Fldr & GlobalProcs.IIf(Fldr <> "", GlobalProcs.IIf(Right(Fldr, 1) = "\", "", "\"), "")
        End Get
        Set(Value As String)
            ' Only a trailing backslash is removed before storing, which keeps the stored form
            ' consistent whatever the caller passes; an empty Value takes the first branch and is
            ' stored as "".
            If Right(Value, 1) <> "\" And Not Value Like "[A-Za-z]:\" Then
                UserSettings("HSDRTI/Folders/" & UCase(Typ)) = Value
                Exit Property
            End If
            UserSettings("HSDRTI/Folders/" & UCase(Typ)) = Left(Value, Len(Value) - 1)
        End Set
    End Property

    ''' <summary>
    ''' Same storage and backslash rules as Folder, but under HSDRTI/Locations/ instead of
    ''' HSDRTI/Folders/.
    ''' </summary>
    Public Property Location(Typ As String) As String
        Get
            Dim Loc As String = UserSettings("HSDRTI/Locations/" & UCase(Typ))
            Return Loc & GlobalProcs.IIf(Loc <> "", GlobalProcs.IIf(Right(Loc, 1) = "\", "", "\"), "")
        End Get
        Set(Value As String)
            If Right(Value, 1) <> "\" And Not Value Like "[A-Za-z]:\" Then
                UserSettings("HSDRTI/Locations/" & UCase(Typ)) = Value
                Exit Property
            End If
            UserSettings("HSDRTI/Locations/" & UCase(Typ)) = Left(Value, Len(Value) - 1)
        End Set
    End Property

    Public ReadOnly Property VENDORID() As String
        Get
            Return Settings("HSDRTI/ProductDetails/VendorID")
        End Get
    End Property

    Public ReadOnly Property PRODNM() As String
        Get
            Return Licensing.AppName
        End Get
    End Property

    Public ReadOnly Property PRODVER() As String
        Get
            Return My.Application.Info.Version.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Normalised to "" or "1" both ways: "" and "0" mean off, and any other text, such as "yes",
    ''' reads and stores as "1".
    ''' </summary>
    Public Property GenBacsString() As String
        Get
            Dim S As String = UserSettings("HSDRTI/TestSettings/GenBacsString")
            If S = "" Or S = "0" Then
                S = ""
            Else
                S = "1"
            End If
            Return S
        End Get
        Set(value As String)
            Dim S As String = GlobalProcs.IIf(value = "" Or value = "0", "", "1")
            UserSettings("HSDRTI/TestSettings/GenBacsString") = S
        End Set
    End Property

    ''' <summary>
    ''' The text just read is written back, which goes through GetNode and Doc.Save. Reading
    ''' therefore creates a missing element and rewrites UserSettings.xml. When the file is missing,
    ''' the getter returns "" but the write-back's Doc.Load raises an exception. SkipValidation,
    ''' FPSExceptionsToFile, AutoProcess, PrePrintedP45, SplitFiles, UsePAYERefFromSS and
    ''' FullP60Print follow the same pattern.
    ''' </summary>
    Public Property PRINTPAYSLIPSASSINLGEDOCUMENT() As Boolean
        Get
            Dim S As String = UserSettings("HSDRTI/PrintSettings/PaySlipsAsSingleDoc")
            Dim Result As Boolean = RTI.SToB(S)
            UserSettings("HSDRTI/PrintSettings/PaySlipsAsSingleDoc") = S
            Return Result
        End Get
        Set(value As Boolean)
            Dim S As String = GlobalProcs.IIf(value, "1", "")
            UserSettings("HSDRTI/PrintSettings/PaySlipsAsSingleDoc") = S
        End Set
    End Property

    ''' <summary>
    ''' Uses the same ""/"1" normalisation as GenBacsString. SubServer switches to the test server
    ''' only when this returns "1".
    ''' </summary>
    Public Property SERVSTAT() As String
        Get
            Dim S As String = UserSettings("HSDRTI/TestSettings/ServerStatus")
            If S = "" Or S = "0" Then
                S = ""
            Else
                S = "1"
            End If
            Return S
        End Get
        Set(value As String)
            Dim S As String = GlobalProcs.IIf(value = "" Or value = "0", "", "1")
            UserSettings("HSDRTI/TestSettings/ServerStatus") = S
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned verbatim, with no normalisation, unlike the other TestSettings flags.
    ''' </summary>
    Public Property TESTINLIVE() As String
        Get
            Return UserSettings("HSDRTI/TestSettings/TestInLive")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/TestSettings/TestInLive") = value
        End Set
    End Property

    Public ReadOnly Property TIMESTAMP() As String
        Get
            Return UserSettings("HSDRTI/TestSettings/TimeStamp")
        End Get
    End Property

    ''' <summary>
    ''' The setting is taken in megabytes and converted to bytes: "2.5" gives 2.5 × 1048576 =
    ''' 2621440. Val returns 0 for a missing or non-numeric value, so the limit is then 0.
    ''' </summary>
    Public ReadOnly Property MaxFileSize() As Long
        Get
            Return CLng(Val(Settings("HSDRTI/Filesize/Max")) * 1024.0 * 1024.0)
        End Get
    End Property

    ''' <summary>
    ''' Reads the server address from Settings.xml, choosing the Test or Main node according to the
    ''' user's SERVSTAT flag.
    ''' </summary>
    Public ReadOnly Property SubServer() As String
        Get
            Dim Result As String
            If SERVSTAT = "1" Then
                Result = Settings("HSDRTI/Servers/Test")
            Else
                Result = Settings("HSDRTI/Servers/Main")
            End If
            Return Result
        End Get
    End Property

    Public ReadOnly Property StatServer() As String
        Get
            Return Settings("HSDRTI/Servers/Stat")
        End Get
    End Property

    Public ReadOnly Property UpdStatServer() As String
        Get
            Return Settings("HSDRTI/Servers/UpdStat")
        End Get
    End Property

    Public Property SkipValidation() As Boolean
        Get
            Dim S As String = UserSettings("HSDRTI/SkipValidation")
            Dim Result As Boolean = RTI.SToB(S)
            UserSettings("HSDRTI/SkipValidation") = S
            Return Result
        End Get
        Set(value As Boolean)
            Dim S As String = GlobalProcs.IIf(value, "1", "")
            UserSettings("HSDRTI/SkipValidation") = S
        End Set
    End Property

    Public Property FPSExceptionsToFile() As Boolean
        Get
            Dim S As String = UserSettings("HSDRTI/FPSExceptionsToFile")
            Dim Result As Boolean = RTI.SToB(S)
            UserSettings("HSDRTI/FPSExceptionsToFile") = S
            Return Result
        End Get
        Set(value As Boolean)
            Dim S As String = GlobalProcs.IIf(value, "1", "")
            UserSettings("HSDRTI/FPSExceptionsToFile") = S
        End Set
    End Property

    Public Property AutoProcess() As Boolean
        Get
            Dim S As String = UserSettings("HSDRTI/AutoProcess")
            Dim Result As Boolean = RTI.SToB(S)
            UserSettings("HSDRTI/AutoProcess") = S
            Return Result
        End Get
        Set(value As Boolean)
            Dim S As String = GlobalProcs.IIf(value, "1", "")
            UserSettings("HSDRTI/AutoProcess") = S
        End Set
    End Property

    Public Property FPSExceptionsFldr() As String
        Get
            Return UserSettings("HSDRTI/FPSExceptionsFldr")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/FPSExceptionsFldr") = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as the integer's string form; the getter turns the stored text back into an integer
    ''' through Converters.CDecI.
    ''' </summary>
    Public Property Defaults() As Integer
        Get
            Return Converters.CDecI(UserSettings("HSDRTI/Defaults"))
        End Get
        Set(value As Integer)
            UserSettings("HSDRTI/Defaults") = CStr(value)
        End Set
    End Property

    Public Property PrePrintedP45() As Boolean
        Get
            Dim S As String = UserSettings("HSDRTI/PrintSettings/PrePrintedP45")
            Dim Result As Boolean = RTI.SToB(S)
            UserSettings("HSDRTI/PrintSettings/PrePrintedP45") = S
            Return Result
        End Get
        Set(value As Boolean)
            Dim S As String = GlobalProcs.IIf(value, "1", "")
            UserSettings("HSDRTI/PrintSettings/PrePrintedP45") = S
        End Set
    End Property

    ''' <summary>
    ''' Each typed offset is stored under HSDRTI/Offsets/&lt;TYP&gt;/X. An unset value reads as 0.
    ''' Otherwise CDec parses the text with the current culture and raises an exception when the
    ''' text is not numeric.
    ''' </summary>
    Public Property XOffSet(Typ As String) As Decimal
        Get
            Dim Result As Decimal
            Dim S As String = UserSettings("HSDRTI/Offsets/" & UCase(Typ) & "/X")
            If S = "" Then
                Result = 0
            Else
                Result = CDec(S)
            End If
            Return Result
        End Get
        Set(Value As Decimal)
            UserSettings("HSDRTI/Offsets/" & UCase(Typ) & "/X") = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' Mirrors XOffSet but uses the /Y node.
    ''' </summary>
    Public Property YOffSet(Typ As String) As Decimal
        Get
            Dim Result As Decimal
            Dim S As String = UserSettings("HSDRTI/Offsets/" & UCase(Typ) & "/Y")
            If S = "" Then
                Result = 0
            Else
                Result = CDec(S)
            End If
            Return Result
        End Get
        Set(Value As Decimal)
            UserSettings("HSDRTI/Offsets/" & UCase(Typ) & "/Y") = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' N is an XPath from the document root, such as "HSDRTI/Servers/Main". The getter reloads
    ''' Settings.xml on each call and returns "" when the file or node is absent. The setter
    ''' requires the file to exist, creates missing elements and saves at once.
    ''' </summary>
    Private Property Settings(N As String) As String
        Get
            Dim Result As String = ""
            If Dir(SettingsFile, FileAttribute.Hidden) <> "" Then
                Dim Doc As New XmlDocument
                Doc.Load(SettingsFile)
                Dim Nd As XmlNode = Doc.SelectSingleNode(N)
                If Nd IsNot Nothing Then
                    Result = Nd.InnerText
                End If
                Nd = Nothing
            End If
            Return Result
        End Get
        Set(Value As String)
            Dim Doc As New XmlDocument
            Doc.Load(SettingsFile)
            GetNode(Doc, N).InnerText = Value
            Doc.Save(SettingsFile)
            Doc = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Same contract as Settings, but for UserSettings.xml. The existence check passes
    ''' FileAttribute.Normal, whereas Settings passes Hidden.
    ''' </summary>
    Private Property UserSettings(N As String) As String
        Get
            Dim Result As String = ""
            If Dir(UserSettingsFile, FileAttribute.Normal) <> "" Then
                Dim Doc As New XmlDocument
                Doc.Load(UserSettingsFile)
                Dim Nd As XmlNode = Doc.SelectSingleNode(N)
                If Nd IsNot Nothing Then
                    Result = Nd.InnerText
                End If
                Nd = Nothing
            End If
            Return Result
        End Get
        Set(Value As String)
            Dim Doc As New XmlDocument
            Doc.Load(UserSettingsFile)
            GetNode(Doc, N).InnerText = Value
            Doc.Save(UserSettingsFile)
            Doc = Nothing
        End Set
    End Property

    Public ReadOnly Property RE_NINO() As String
        Get
            Return RegExps("RegExps/NINO")
        End Get
    End Property

    ''' <summary>
    ''' Chooses between two stored patterns, the TaxCode2014 node when Use1415 is set and the
    ''' TaxCode node otherwise; a missing node yields an empty pattern.
    ''' </summary>
    Public ReadOnly Property RE_TaxCode(Use1415 As Boolean) As String
        Get
            Dim Result As String
            If Use1415 Then
                Result = RegExps("RegExps/TaxCode2014")
            Else
                Result = RegExps("RegExps/TaxCode")
            End If
            Return Result
        End Get
    End Property

    Public ReadOnly Property RE_String() As String
        Get
            Return RegExps("RegExps/String")
        End Get
    End Property

    Public ReadOnly Property RE_ANString() As String
        Get
            Return RegExps("RegExps/ANString")
        End Get
    End Property

    Public ReadOnly Property RE_PCString() As String
        Get
            Return RegExps("RegExps/PCString")
        End Get
    End Property

    Public ReadOnly Property RE_InitString() As String
        Get
            Return RegExps("RegExps/InitString")
        End Get
    End Property

    ''' <summary>
    ''' Returns a fixed empty string and does not read RegExps.xml.
    ''' </summary>
    Public ReadOnly Property RE_StdString() As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property RE_WeekNo() As String
        Get
            Return RegExps("RegExps/WeekNo")
        End Get
    End Property

    Public ReadOnly Property RE_MonthNo() As String
        Get
            Return RegExps("RegExps/MonthNo")
        End Get
    End Property

    Public ReadOnly Property RE_PerCov() As String
        Get
            Return RegExps("RegExps/PerCov")
        End Get
    End Property

    Public ReadOnly Property RE_NILetters() As String
        Get
            Return RegExps("RegExps/NILetters")
        End Get
    End Property

    Public ReadOnly Property RE_ECON() As String
        Get
            Return RegExps("RegExps/ECON")
        End Get
    End Property

    Public ReadOnly Property RE_SCON() As String
        Get
            Return RegExps("RegExps/SCON")
        End Get
    End Property

    ''' <summary>
    ''' Read-only lookup. A missing RegExps.xml or node gives "", so callers must handle an empty
    ''' pattern.
    ''' </summary>
    Private ReadOnly Property RegExps(N As String) As String
        Get
            Dim Result As String = ""
            If Dir(RegExpFile, FileAttribute.Normal) <> "" Then
                Dim Doc As New XmlDocument
                Doc.Load(RegExpFile)
                Dim Nd As XmlNode = Doc.SelectSingleNode(N)
                If Nd IsNot Nothing Then
                    Result = Nd.InnerText
                End If
                Nd = Nothing
            End If
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Builds "&lt;Typ&gt;-&lt;PN&gt;-yyyyMMdd" in Folder(Typ) and returns the full path, with the
    ''' bare name also passed back through FN. If no file matches the base name plus ".xml*", the
    ''' plain ".xml" name is used. Otherwise the highest existing "-NNN" suffix is incremented: when
    ''' only the base file exists the result ends "-001.xml", and when "-002.xml" also exists it
    ''' ends "-003.xml". An unset folder leaves Fldr "", so Dir searches the current directory.
    ''' </summary>
    Public Function NextFileName(Typ As String, PN As String, Optional ByRef FN As String = "") As String
        FN = Typ & "-" & PN & "-" & Format(Today, "yyyyMMdd")
        Dim Found As String
        Dim Fldr As String = Folder(Typ)
        ' The trailing wildcard also matches longer extensions, so any file starting with the base
        ' name plus ".xml" counts as taken.
        If Dir(Fldr & FN & ".xml*", FileAttribute.Normal) = "" Then
            FN = FN & ".xml"
        Else
            Dim Num As String
            Dim Pos As Integer
            Dim MaxNo As Integer = 0
            Found = Dir(Fldr & FN & "-*.xml*", FileAttribute.Normal)
            Do While Found <> ""
                ' The suffix is read after the last hyphen, so hyphens inside Typ or PN do not
                ' disturb it.
                Pos = InStrRev(Found, "-")
                Num = Mid(Found, Pos + 1)
                ' Drops the last four characters, a dot and three-letter extension, leaving the
                ' sequence digits such as "002".
                Num = Left(Num, Len(Num) - 4)
                ' Val reads leading digits and gives 0 for anything else, so files whose tail is
                ' not a number never raise MaxNo.
                If Val(Num) > MaxNo Then
                    MaxNo = CInt(Val(Num))
                End If
                Found = Dir()
            Loop
            FN = FN & "-" & Format(MaxNo + 1, "000") & ".xml"
        End If
        Return Fldr & FN
    End Function

    ''' <summary>
    ''' Like NextFileName, but the folder and extension come from the caller, and ext is given
    ''' without its dot. When PR is empty the name has no PR segment, as in
    ''' "&lt;Typ&gt;-yyyyMMdd.&lt;ext&gt;". A backslash is added to a non-empty folder. The first
    ''' test looks for the exact name, with no wildcard.
    ''' </summary>
    Public Function NextFileNameA(Fldr As String, Typ As String, PR As String, ext As String, Optional ByRef FN As String = "") As String
        If PR <> "" Then
            FN = Typ & "-" & PR & "-" & Format(Today, "yyyyMMdd")
        Else
            FN = Typ & "-" & Format(Today, "yyyyMMdd")
        End If
        Dim Found As String
        Dim Dest As String = Fldr
        If Dest <> "" AndAlso Not Dest.EndsWith("\") Then
            Dest &= "\"
        End If
        If Dir(Dest & FN & "." & ext, FileAttribute.Normal) = "" Then
            FN = FN & "." & ext
        Else
            Dim Num As String
            Dim Pos As Integer
            Dim MaxNo As Integer = 0
            Found = Dir(Dest & FN & "-*." & ext, FileAttribute.Normal)
            Do While Found <> ""
                Pos = InStrRev(Found, "-")
                Num = Mid(Found, Pos + 1)
                ' Four characters are removed, which matches a dot plus a three-letter ext such as
                ' xml or xls.
                Num = Left(Num, Len(Num) - 4)
                If Val(Num) > MaxNo Then
                    MaxNo = CInt(Val(Num))
                End If
                Found = Dir()
            Loop
            FN = FN & "-" & Format(MaxNo + 1, "000") & "." & ext
        End If
        Return Dest & FN
    End Function

    ''' <summary>
    ''' Spreadsheet variant with no PN segment. It uses Folder(Typ) and the same "-NNN" sequencing,
    ''' fixed to ".xls".
    ''' </summary>
    Public Function NextDSSFileName(Typ As String, Optional ByRef FN As String = "") As String
        FN = Typ & "-" & Format(Today, "yyyyMMdd")
        Dim Found As String
        Dim Fldr As String = Folder(Typ)
        If Dir(Fldr & FN & ".xls", FileAttribute.Normal) = "" Then
            FN = FN & ".xls"
        Else
            Dim Num As String
            Dim Pos As Integer
            Dim MaxNo As Integer = 0
            Found = Dir(Fldr & FN & "-*.xls", FileAttribute.Normal)
            Do While Found <> ""
                Pos = InStrRev(Found, "-")
                Num = Mid(Found, Pos + 1)
                Num = Left(Num, Len(Num) - 4)
                If Val(Num) > MaxNo Then
                    MaxNo = CInt(Val(Num))
                End If
                Found = Dir()
            Loop
            FN = FN & "-" & Format(MaxNo + 1, "000") & ".xls"
        End If
        Return Fldr & FN
    End Function

    ''' <summary>
    ''' fldr is used exactly as given, with no separator added, so the caller must pass it with a
    ''' trailing backslash; otherwise the name is joined onto the folder's last segment.
    ''' </summary>
    Public Function NextPreFSSFileName(Typ As String, fldr As String, Optional ByRef FN As String = "") As String
        FN = Typ & "-" & Format(Today, "yyyyMMdd")
        Dim Found As String
        Dim Dest As String = fldr
        If Dir(Dest & FN & ".xls", FileAttribute.Normal) = "" Then
            FN = FN & ".xls"
        Else
            Dim Num As String
            Dim Pos As Integer
            Dim MaxNo As Integer = 0
            Found = Dir(Dest & FN & "-*.xls", FileAttribute.Normal)
            Do While Found <> ""
                Pos = InStrRev(Found, "-")
                Num = Mid(Found, Pos + 1)
                Num = Left(Num, Len(Num) - 4)
                If Val(Num) > MaxNo Then
                    MaxNo = CInt(Val(Num))
                End If
                Found = Dir()
            Loop
            FN = FN & "-" & Format(MaxNo + 1, "000") & ".xls"
        End If
        Return Dest & FN
    End Function

    ''' <summary>
    ''' Follows the same naming and sequencing rule as NextDSSFileName.
    ''' </summary>
    Public Function NextSSFileName(Typ As String, Optional ByRef FN As String = "") As String
        FN = Typ & "-" & Format(Today, "yyyyMMdd")
        Dim Found As String
        Dim Fldr As String = Folder(Typ)
        If Dir(Fldr & FN & ".xls", FileAttribute.Normal) = "" Then
            FN = FN & ".xls"
        Else
            Dim Num As String
            Dim Pos As Integer
            Dim MaxNo As Integer = 0
            Found = Dir(Fldr & FN & "-*.xls", FileAttribute.Normal)
            Do While Found <> ""
                Pos = InStrRev(Found, "-")
                Num = Mid(Found, Pos + 1)
                Num = Left(Num, Len(Num) - 4)
                If Val(Num) > MaxNo Then
                    MaxNo = CInt(Val(Num))
                End If
                Found = Dir()
            Loop
            FN = FN & "-" & Format(MaxNo + 1, "000") & ".xls"
        End If
        Return Fldr & FN
    End Function

    Public Property PGL1NOTFolder() As String
        Get
            Return Folder("PGL1NOT")
        End Get
        Set(value As String)
            Folder("PGL1NOT") = value
        End Set
    End Property

    Public Property PGL2NOTFolder() As String
        Get
            Return Folder("PGL2NOT")
        End Get
        Set(value As String)
            Folder("PGL2NOT") = value
        End Set
    End Property

    ''' <summary>
    ''' Stored through Location, so the key is HSDRTI/Locations/TEMPLATES and the read value ends in
    ''' a backslash when set.
    ''' </summary>
    Public Property TemplateFldr() As String
        Get
            Return Location("Templates")
        End Get
        Set(value As String)
            Location("Templates") = value
        End Set
    End Property

    ''' <summary>
    ''' The default import file type: XLS, CSV or XML.
    ''' </summary>
    Public Property DefaultIFT() As String
        Get
            Return UserSettings("HSDRTI/DefaultIFT")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/DefaultIFT") = value
        End Set
    End Property

    ''' <summary>
    ''' The edition the program was installed as: P (PRO) or L (LITE).
    ''' </summary>
    Public ReadOnly Property LicAppTyp() As String
        Get
            Return Settings("HSDRTI/ProductDetails/LicAppTyp")
        End Get
    End Property

    ''' <summary>
    ''' Expenses and benefits files are named like the others, in the EXB folder.
    ''' </summary>
    Public Function NextFileNameEXB(Typ As String, PN As String, Optional ByRef FN As String = "") As String
        ' Unlike NextFileName, an empty PN drops that segment from the name, and the existence
        ' check matches only the exact ".xml" name.
        Return NextFileNameA(EXBFolder, Typ, PN, "xml", FN)
    End Function

    ''' <summary>
    ''' A new spreadsheet name "&lt;Typ&gt;-yyyyMMdd.xls" in the folder given.
    ''' </summary>
    Public Function NextSSFileNameInSpecFldr(Typ As String, Fldr As String, Optional ByRef FN As String = "") As String
        ' When that name is already taken, NextFileNameA adds the next "-NNN" suffix; it also
        ' appends a backslash to Fldr if one is missing.
        Return NextFileNameA(Fldr, Typ, "", "xls", FN)
    End Function

    ''' <summary>
    ''' Returns "" for every Typ.
    ''' </summary>
    Public ReadOnly Property XMLComsFldr(Typ As String) As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Returns "&lt;Folder(Typ)&gt;ComsFldr", or "&lt;application directory&gt;\ComsFldr" when Typ
    ''' is empty, with no trailing backslash, and creates the folder on first use. If Typ names an
    ''' unset folder, Fldr starts as "" and becomes "\ComsFldr" at the root of the current drive.
    ''' </summary>
    Public ReadOnly Property ComsFldr(Optional Typ As String = "") As String
        Get
            Dim Fldr As String
            If Typ <> "" Then
                Fldr = Folder(Typ)
            Else
                Fldr = My.Application.Info.DirectoryPath
            End If
            If Right(Fldr, 1) <> "\" Then
                Fldr &= "\"
            End If
            Fldr &= "ComsFldr"
            ' Passing FileAttribute.Directory makes Dir match a directory. MkDir creates only the
            ' last level, so the parent folder must already exist.
            If Dir(Fldr, FileAttribute.Directory) = "" Then
                MkDir(Fldr)
            End If
            Return Fldr
        End Get
    End Property

    Private Function GetAttribute(Nd As XmlNode, N As String) As XmlNode
        Dim Attr As XmlAttribute = CType(Nd.SelectSingleNode(N), XmlAttribute)
        If Attr Is Nothing Then
            Attr = Nd.OwnerDocument.CreateAttribute(N.Replace("@", ""))
            Nd.Attributes.Append(Attr)
        End If
        Return Attr
    End Function

    ''' <summary>
    ''' Returns the element at path N, creating every missing element along it. For
    ''' "HSDRTI/Folders/FPS" when only HSDRTI/Folders exists, the first two segments are found and
    ''' FPS is created under Folders. N must be plain element names joined by "/", because each
    ''' segment is walked separately. If the document already has a root with a different name,
    ''' appending a second root raises an exception.
    ''' </summary>
    Private Function GetNode(ByRef Doc As XmlDocument, ByRef N As String) As XmlElement
        Dim Nd As XmlElement = Nothing
        Dim Parent As XmlElement = Nothing
        Nd = CType(Doc.SelectSingleNode(N), XmlElement)
        If Nd Is Nothing Then
            Dim I As Integer
            Dim Parts() As String = Split(N, "/")
            For I = 0 To UBound(Parts)
                If Parent Is Nothing Then
                    ' With no parent yet, the first segment is looked up from the document node,
                    ' which matches the root element by name.
                    Nd = CType(Doc.SelectSingleNode(Parts(I)), XmlElement)
                    If Nd Is Nothing Then
                        Nd = Doc.CreateElement(Parts(I))
                        Doc.AppendChild(Nd)
                    End If
                Else
                    Nd = CType(Parent.SelectSingleNode(Parts(I)), XmlElement)
                    If Nd Is Nothing Then
                        Nd = Doc.CreateElement(Parts(I))
                        Parent.AppendChild(Nd)
                    End If
                End If
                ' Each found or created element becomes the parent for the next segment, so the
                ' loop ends holding the deepest element.
                Parent = Nd
            Next
            Parent = Nothing
        End If
        Return Nd
    End Function

    ''' <summary>
    ''' Same lookup as the private getters, but on a document the caller has already loaded; a
    ''' missing node gives "".
    ''' </summary>
    Public Function GetValue(ByRef D As XmlDocument, ByRef N As String) As String
        Dim Result As String
        Dim Nd As XmlNode = D.SelectSingleNode(N)
        Result = ""
        If Nd IsNot Nothing Then
            Result = Nd.InnerText
        End If
        Nd = Nothing
        Return Result
    End Function

    ''' <summary>
    ''' Always returns "HS Include"; the setter ignores its value.
    ''' </summary>
    Public Property CheckIncludeCol() As String
        Get
            Return "HS Include"
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Strips spaces and upper-cases the column name, giving "HSINCLUDE".
    ''' </summary>
    Public ReadOnly Property UCheckIncludeCol() As String
        Get
            Return UCase(Replace(CheckIncludeCol, " ", ""))
        End Get
    End Property

    Public Property SplitFiles() As Boolean
        Get
            Dim S As String = UserSettings("HSDRTI/SplitFiles/CanSplit")
            Dim Result As Boolean = RTI.SToB(S)
            UserSettings("HSDRTI/SplitFiles/CanSplit") = S
            Return Result
        End Get
        Set(value As Boolean)
            ' Stores "1" or "0", whereas most other Boolean setters here store "1" or "".
            UserSettings("HSDRTI/SplitFiles/CanSplit") = GlobalProcs.IIf(value, "1", "0")
        End Set
    End Property

    Public Property RecordsPerFile() As Integer
        Get
            ' Val gives 0 for missing text. CInt rounds, so "12.7" stored by hand reads as 13.
            Return CInt(Val(UserSettings("HSDRTI/SplitFiles/RecordsPerFile")))
        End Get
        Set(value As Integer)
            ' Negative values are clamped to 0 before being stored as text.
            UserSettings("HSDRTI/SplitFiles/RecordsPerFile") = CStr(GlobalProcs.IIf(value < 0, 0D, CDec(value)))
        End Set
    End Property

    Public Property MaximumExceptions() As ULong
        Get
            Return cuLngs(UserSettings("HSDRTI/MaximumExceptions"))
        End Get
        Set(value As ULong)
            UserSettings("HSDRTI/MaximumExceptions") = CStr(value)
        End Set
    End Property

    Public Property TimeOut() As String
        Get
            Return UserSettings("HSDRTI/Timeout")
        End Get
        Set(value As String)
            ' The value is normalised through Converters.CDecI before storing, while the getter
            ' returns the stored text unchanged.
            UserSettings("HSDRTI/Timeout") = CStr(Converters.CDecI(value))
        End Set
    End Property

    ''' <summary>
    ''' Non-numeric text gives 0. Numeric text that CULng cannot convert, such as a negative number,
    ''' raises an exception that is caught, so that also gives 0. Fractions round half to even, so
    ''' "12.5" gives 12.
    ''' </summary>
    Private Function cuLngs(S As String) As ULong
        Try
            If IsNumeric(S) Then
                Return CULng(S)
            End If
        Catch ex As Exception
        End Try
        Return 0UL
    End Function

    Public Property UsePAYERefFromSS() As Boolean
        Get
            Dim S As String = UserSettings("HSDRTI/SplitFiles/UsePAYERefFromSS")
            Dim Result As Boolean = RTI.SToB(S)
            UserSettings("HSDRTI/SplitFiles/UsePAYERefFromSS") = S
            Return Result
        End Get
        Set(value As Boolean)
            UserSettings("HSDRTI/SplitFiles/UsePAYERefFromSS") = GlobalProcs.IIf(value, "1", "0")
        End Set
    End Property

    ''' <summary>
    ''' True only on a Win32NT platform reporting OS version 6.0 and only when GetProductInfo
    ''' returns one of the listed product-type codes; every other case gives False.
    ''' </summary>
    Public ReadOnly Property IsVista() As Boolean
        Get
            Dim ProductType As Long
            Dim Result As Boolean
            If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major = 6 AndAlso Environment.OSVersion.Version.Minor = 0 Then
                GetProductInfo(6, 0, 0, 0, ProductType)
                Select Case ProductType
                    Case OS_STARTER, OS_HBASIC, OS_HBASICN, OS_HPREM, OS_HPREMN, OS_BUSI, OS_BUSIN, OS_ENT, OS_ENTN, OS_ULTIMATE, OS_ULTIMATEN
                        Result = True
                    Case Else
                        Result = False
                End Select
            Else
                Result = False
            End If
            Return Result
        End Get
    End Property

    Public ReadOnly Property SubTyp() As String
        Get
            Return My.Application.AdvSetting.BSSubType
        End Get
    End Property

    ''' <summary>
    ''' The FileLocs settings are stored verbatim, without the trailing-backslash handling that
    ''' Folder and Location apply.
    ''' </summary>
    Public Property FPSDefLoc() As String
        Get
            Return UserSettings("HSDRTI/FileLocs/FPS")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/FileLocs/FPS") = value
        End Set
    End Property

    Public Property EPSDefLoc() As String
        Get
            Return UserSettings("HSDRTI/FileLocs/EPS")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/FileLocs/EPS") = value
        End Set
    End Property

    Public Property NVRDefLoc() As String
        Get
            Return UserSettings("HSDRTI/FileLocs/NVR")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/FileLocs/NVR") = value
        End Set
    End Property

    Public Property PAYROLLDefLoc() As String
        Get
            Return UserSettings("HSDRTI/FileLocs/PAYROLL")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/FileLocs/PAYROLL") = value
        End Set
    End Property

    Public Property NOTDefLoc() As String
        Get
            Return UserSettings("HSDRTI/FileLocs/NOT")
        End Get
        Set(value As String)
            UserSettings("HSDRTI/FileLocs/NOT") = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike PaySlipsAsSingleDoc, this getter does not write the value back, so reading it neither
    ''' creates the node nor saves the file.
    ''' </summary>
    Public Property P60sAsSingleDoc() As Boolean
        Get
            Return RTI.SToB(UserSettings("HSDRTI/PrintSettings/P60sAsSingleDoc"))
        End Get
        Set(value As Boolean)
            UserSettings("HSDRTI/PrintSettings/P60sAsSingleDoc") = GlobalProcs.IIf(value, "1", "")
        End Set
    End Property

    Public Property FullP60Print() As Boolean
        Get
            Dim S As String = UserSettings("HSDRTI/PrintSettings/FullP60Print")
            Dim Result As Boolean = RTI.SToB(S)
            UserSettings("HSDRTI/PrintSettings/FullP60Print") = S
            Return Result
        End Get
        Set(value As Boolean)
            Dim S As String = GlobalProcs.IIf(value, "1", "")
            UserSettings("HSDRTI/PrintSettings/FullP60Print") = S
        End Set
    End Property

End Module
