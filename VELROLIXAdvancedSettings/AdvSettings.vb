''' <summary>
''' The advanced settings of a program, kept in its user settings file under
''' HSDRTI/AdvancedSettings. Every read and write goes to the file, so two programs sharing
''' the file see each other's changes.
''' </summary>
Public Class AdvSettings

    Private m_AppRef As String
    ''' <summary>
    ''' Path of the XML file that every read and write goes to; when it is empty or the file is
    ''' missing, the getters return "" and each property falls back to its default.
    ''' </summary>
    Private m_UserSettingsFile As String
    Private m_PayrollsFile As String
    Private m_TestMode As Boolean
    ' The pass phrase the stored credentials are encrypted with.
    Private Const EncPwd As String = "VELROLIXAdvancedSettings"

    ''' <summary>
    ''' Only stores the values; the settings file is not opened until a property is read or set.
    ''' </summary>
    Public Sub New(ByVal AppRef As String, ByVal UserSettingsFile As String, ByVal PayrollsFile As String, ByVal TestMode As Boolean)
        m_AppRef = AppRef
        m_UserSettingsFile = UserSettingsFile
        m_PayrollsFile = PayrollsFile
        m_TestMode = TestMode
    End Sub

    Public ReadOnly Property AppRef() As String
        Get
            Return m_AppRef
        End Get
    End Property

    Private Property Setting(ByVal N As String) As String
        Get
            ' The getter guards against an empty path and a missing file, but the setter does not,
            ' so a setter needs an existing, well-formed file.
            If m_UserSettingsFile = "" OrElse Not IO.File.Exists(m_UserSettingsFile) Then Return ""
            Dim Doc As New XmlDocument
            Doc.Load(m_UserSettingsFile)
            ' The XPath is rooted at HSDRTI, so N may hold a longer path, including "..", which
            ' XPath resolves.
            Dim Nd As XmlNode = Doc.SelectSingleNode("HSDRTI/AdvancedSettings/" & N)
            If Nd Is Nothing Then Return ""
            Return Nd.InnerText
        End Get
        Set(ByVal Value As String)
            ' The file is loaded anew and saved on each set, so setting several properties reads
            ' and rewrites the whole file each time.
            Dim Doc As New XmlDocument
            Doc.Load(m_UserSettingsFile)
            Dim Nd As XmlNode = Doc.DocumentElement
            ' N is walked one step at a time from the root element. Each missing element is
            ' created, so a setting can be written the first time; for example, N = "CalcNI" gives
            ' AdvancedSettings, then CalcNI.
            For Each P As String In ("AdvancedSettings/" & N).Split("/"c)
                Dim C As XmlNode = Nd.SelectSingleNode(P)
                ' A ".." step selects the parent, which always exists, so it never reaches
                ' CreateElement; only plain names get created.
                If C Is Nothing Then C = Nd.AppendChild(Doc.CreateElement(P))
                Nd = C
            Next
            Nd.InnerText = Value
            Doc.Save(m_UserSettingsFile)
        End Set
    End Property

    Private Property Flag(ByVal N As String) As Boolean
        Get
            ' Only "1" counts as set; "", "0", a missing element or any other text reads as False.
            Return Setting(N) = "1"
        End Get
        Set(ByVal Value As Boolean)
            ' False is stored as an empty element rather than by removing it, which Flag's getter
            ' also reads as False.
            Setting(N) = IIf(Value, "1", "")
        End Set
    End Property

    Public Property AllowSubmissionWithOutSenderDetails() As Boolean
        Get
            ' These defaults are the reverse of Flag's: anything but "0", including a missing
            ' element or file, reads as True. The setter therefore writes "0" explicitly, because
            ' "" would read back as True.
            Return Setting("AllowSubmissionWithOutSenderDetails") <> "0"
        End Get
        Set(ByVal Value As Boolean)
            Setting("AllowSubmissionWithOutSenderDetails") = IIf(Value, "1", "0")
        End Set
    End Property

    Public Property AutoProcess() As Boolean
        Get
            Return Flag("AutoProcess")
        End Get
        Set(ByVal Value As Boolean)
            Flag("AutoProcess") = Value
        End Set
    End Property

    Public Property CalcPAYE() As Boolean
        Get
            Return Flag("CalcPAYE")
        End Get
        Set(ByVal Value As Boolean)
            Flag("CalcPAYE") = Value
        End Set
    End Property

    Public Property CalcNI() As Boolean
        Get
            Return Flag("CalcNI")
        End Get
        Set(ByVal Value As Boolean)
            Flag("CalcNI") = Value
        End Set
    End Property

    Public Property CalcStdtLn() As Boolean
        Get
            Return Flag("CalcStdtLn")
        End Get
        Set(ByVal Value As Boolean)
            Flag("CalcStdtLn") = Value
        End Set
    End Property

    Public Property CalcDEA() As Boolean
        Get
            Return Flag("CalcDEA")
        End Get
        Set(ByVal Value As Boolean)
            Flag("CalcDEA") = Value
        End Set
    End Property

    Public Property ReqSenderID() As Boolean
        Get
            Return Setting("ReqSenderID") <> "0"
        End Get
        Set(ByVal Value As Boolean)
            Setting("ReqSenderID") = IIf(Value, "1", "0")
        End Set
    End Property

    Public Property ReqSenderPassword() As Boolean
        Get
            Return Setting("ReqSenderPassword") <> "0"
        End Get
        Set(ByVal Value As Boolean)
            Setting("ReqSenderPassword") = IIf(Value, "1", "0")
        End Set
    End Property

    Public Property PromptForNESTDetails() As Boolean
        Get
            Return Flag("PromptForNESTDetails")
        End Get
        Set(ByVal Value As Boolean)
            Flag("PromptForNESTDetails") = Value
        End Set
    End Property

    ''' <summary>Kept where the importers and the program's Properties read it: HSDRTI/SplitFiles.</summary>
    Public Property UsePAYERefFromSS() As Boolean
        Get
            ' With the HSDRTI prefix, this reads
            ' HSDRTI/AdvancedSettings/../SplitFiles/UsePAYERefFromSS, which is
            ' HSDRTI/SplitFiles/UsePAYERefFromSS.
            Return Flag("../SplitFiles/UsePAYERefFromSS")
        End Get
        Set(ByVal Value As Boolean)
            ' The setter's walk goes AdvancedSettings, then "..", back to the root, then
            ' SplitFiles, then UsePAYERefFromSS, creating AdvancedSettings and SplitFiles under
            ' the root if absent.
            Flag("../SplitFiles/UsePAYERefFromSS") = Value
        End Set
    End Property

    Public Property IgnoreFormat() As Boolean
        Get
            Return Flag("IgnoreFormat")
        End Get
        Set(ByVal Value As Boolean)
            Flag("IgnoreFormat") = Value
        End Set
    End Property

    Public Property GenBACSRes() As Boolean
        Get
            Return Flag("GenBACSRes")
        End Get
        Set(ByVal Value As Boolean)
            Flag("GenBACSRes") = Value
        End Set
    End Property

    Public Property SplitFiles() As Boolean
        Get
            Return Flag("SplitFiles")
        End Get
        Set(ByVal Value As Boolean)
            Flag("SplitFiles") = Value
        End Set
    End Property

    ''' <summary>"C" sends batch submissions compressed.</summary>
    Public Property BSSubType() As String
        Get
            Return Setting("BSSubType")
        End Get
        Set(ByVal Value As String)
            Setting("BSSubType") = Value
        End Set
    End Property

    ''' <summary>The layout of dates in CSV files, e.g. DD/MM/YYYY.</summary>
    Public Property DateFormat() As String
        Get
            Dim S As String = Setting("DateFormat")
            ' A missing or empty value falls back to DD/MM/YYYY; writing "" makes the default
            ' return.
            If S = "" Then S = "DD/MM/YYYY"
            Return S
        End Get
        Set(ByVal Value As String)
            Setting("DateFormat") = Value
        End Set
    End Property

    Public Property NoRecPerBatch() As Integer
        Get
            Dim S As String = Setting("NoRecPerBatch")
            ' "" or non-numeric text gives 0. Numeric text goes through CInt, so "25" gives 25 and
            ' "2.5" rounds to the even 2.
            If Not IsNumeric(S) Then Return 0
            Return CInt(S)
        End Get
        Set(ByVal Value As Integer)
            Setting("NoRecPerBatch") = CStr(Value)
        End Set
    End Property

    ''' <summary>Sender credentials that override each payroll's own; kept encrypted.</summary>
    Public Property SenderID() As String
        Get
            ' An unset credential stays "" because StringDec skips decryption for empty input.
            Return StringDec(Setting("SenderID"))
        End Get
        Set(ByVal Value As String)
            Setting("SenderID") = StringEnc(Value)
        End Set
    End Property

    Public Property SenderPassword() As String
        Get
            Return StringDec(Setting("SenderPassword"))
        End Get
        Set(ByVal Value As String)
            Setting("SenderPassword") = StringEnc(Value)
        End Set
    End Property

    Public Property NESTSenderID() As String
        Get
            Return StringDec(Setting("NESTSenderID"))
        End Get
        Set(ByVal Value As String)
            Setting("NESTSenderID") = StringEnc(Value)
        End Set
    End Property

    Public Property NESTSenderPassword() As String
        Get
            Return StringDec(Setting("NESTSenderPassword"))
        End Get
        Set(ByVal Value As String)
            Setting("NESTSenderPassword") = StringEnc(Value)
        End Set
    End Property

    ''' <summary>The administrator password; empty when none is set.</summary>
    <ComponentModel.PasswordPropertyText(True)>
    Public Property AdminPassword() As String
        Get
            ' Shown masked in the settings grid because of the PasswordPropertyText attribute.
            Return StringDec(Setting("AdminPassword"))
        End Get
        Set(ByVal Value As String)
            Setting("AdminPassword") = StringEnc(Value)
        End Set
    End Property

    Public Function StringEnc(ByVal S As String) As String
        ' Empty text maps to empty without calling the encryptor, so "" stays the marker for "not
        ' set" in the file.
        If S = "" Then Return ""
        Return New VELROLIXDataClasses.Encryptor().EncryptString(S, EncPwd)
    End Function

    Public Function StringDec(ByVal S As String) As String
        If S = "" Then Return ""
        ' Values can only be decrypted with the same EncPwd they were encrypted with.
        Return New VELROLIXDataClasses.Encryptor().DecryptString(S, EncPwd)
    End Function

    ''' <summary>
    ''' True when no administrator password is set, or when the user types it.
    ''' </summary>
    Public Function AllowAdminAccess() As Boolean
        Dim Pwd As String = AdminPassword
        If Pwd = "" Then Return True
        ' Cancelling the box returns "", which can never match here because an empty password
        ' already returned True.
        If InputBox("Enter the administrator password", "Administrator Access") = Pwd Then Return True
        MsgBox("The password is not correct.", MsgBoxStyle.Exclamation, "Administrator Access")
        Return False
    End Function

    ''' <summary>Shows the settings in a grid whose edits are written straight to the file.</summary>
    Public Sub DisplaySettingsScreen()
        Using F As New Form, G As New PropertyGrid
            F.Text = "Advanced Settings"
            F.Size = New Size(480, 520)
            F.StartPosition = FormStartPosition.CenterScreen
            G.Dock = DockStyle.Fill
            G.ToolbarVisible = False
            ' The grid lists this object's public properties; the private Setting and Flag do not
            ' appear, and AppRef shows read-only. Each edit runs the property's setter, which
            ' saves the file at once.
            G.SelectedObject = Me
            F.Controls.Add(G)
            ' Shown modally; Using disposes the form and the grid when it closes.
            F.ShowDialog()
        End Using
    End Sub

End Class
