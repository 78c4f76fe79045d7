''' <summary>
''' The licence store: one XML file, Licence.xml, in the folder that SerialRegPath names under the
''' common application data folder, so every program of the product that uses the same
''' SerialRegPath reads the same licence. License values and Settings (add-in settings apart) are
''' kept by name, without regard to case.
''' </summary>
Public Class FileLicense

    Private Doc As Xml.XmlDocument
    Private m_SerialRegPath As String = ""

    Public Property AppRef As String = ""
    Public Property IsAPI As Boolean
    Public Property IsAddIn As Boolean

    Public Sub New()
        UpdateLic()
    End Sub

    ''' <summary>
    ''' Setting it loads the licence kept under the new path.
    ''' </summary>
    Public Property SerialRegPath As String
        Get
            Return m_SerialRegPath
        End Get
        Set(value As String)
            m_SerialRegPath = value
            UpdateLic()
        End Set
    End Property

    ''' <summary>
    ''' Root element of the server settings file.
    ''' </summary>
    Public ReadOnly Property RtName As String
        Get
            Return "HSDRTI"
        End Get
    End Property

    ''' <summary>
    ''' Settings.xml beside the usersettings.xml that cLicence.UserSettingsFile names for the same
    ''' application reference.
    ''' </summary>
    Public ReadOnly Property URL_SettingsFile(ByVal Ref As String) As String
        Get
            Dim P As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            If Not P.EndsWith("\") Then P &= "\"
            Select Case UCase(Ref)
                Case "RTISUB", "RTIPRO1", "RTILITE1"
                    P &= My.Application.Info.CompanyName & "\RTI Submission"
                Case Else
                    P = My.Application.Info.DirectoryPath
                    If P.EndsWith("\") Then P = Mid(P, 1, Len(P) - 1)
            End Select
            Return P & "\Settings\xml\Settings.xml"
        End Get
    End Property

    ''' <summary>
    ''' The folders of SerialRegPath with this system's separator, so that every file call sees the
    ''' same path.
    ''' </summary>
    Private ReadOnly Property LicFolder As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Replace(m_SerialRegPath, "\", IO.Path.DirectorySeparatorChar))
        End Get
    End Property

    Private ReadOnly Property LicFile As String
        Get
            Return IO.Path.Combine(LicFolder, "Licence.xml")
        End Get
    End Property

    ''' <summary>
    ''' Reloads the licence file, so changes made since by another program or another FileLicense
    ''' are seen; every write reloads first and saves at once.
    ''' </summary>
    Public Sub UpdateLic()
        Doc = New Xml.XmlDocument
        If m_SerialRegPath <> "" AndAlso My.Computer.FileSystem.FileExists(LicFile) Then Doc.Load(LicFile)
    End Sub

    Public Property License(ByVal Name As String, Optional ByVal DefVal As String = "") As String
        Get
            Return Value("License", Name, DefVal)
        End Get
        Set(value As String)
            UpdateLic()
            Me.Value("License", Name, "") = value
            Save()
        End Set
    End Property

    Public Property Setting(ByVal Name As String, ByVal AddIn As Boolean, Optional ByVal DefVal As String = "") As String
        Get
            Return Value(IIf(AddIn, "AddInSettings", "Settings"), Name, DefVal)
        End Get
        Set(value As String)
            UpdateLic()
            Me.Value(IIf(AddIn, "AddInSettings", "Settings"), Name, "") = value
            Save()
        End Set
    End Property

    ''' <summary>
    ''' Stores the values given; an empty one leaves the stored value as it is, except that the
    ''' expiry date is stored with its HasGotExpDate flag whenever that flag is given.
    ''' </summary>
    Public Sub WriteLicenseDetails(ByVal FullLicenseKey As String, ByVal LicenseKey As String, ByVal serialNo As String, ByVal usrNo As String,
                                   ByVal CurrExpDate As String, ByVal HasGotExpDate As String, ByVal HasCopied As String, ByVal PinNo As String)
        UpdateLic()
        If FullLicenseKey <> "" Then Value("License", "FullLicenseKey", "") = FullLicenseKey
        If LicenseKey <> "" Then Value("License", "LicenseKey", "") = LicenseKey
        If serialNo <> "" Then Value("License", "serialNo", "") = serialNo
        If usrNo <> "" Then Value("License", "usrNo", "") = usrNo
        If HasGotExpDate <> "" Then
            Value("License", "CurrExpDate", "") = CurrExpDate
            Value("License", "HasGotExpDate", "") = HasGotExpDate
        End If
        If HasCopied <> "" Then Value("License", "HasCopied", "") = HasCopied
        If PinNo <> "" Then Value("License", "PinNo", "") = PinNo
        Save()
    End Sub

    ''' <summary>
    ''' Removes every licence value; the settings (run and install dates) stay.
    ''' </summary>
    Public Sub ClearLicenseDetails()
        UpdateLic()
        Dim N As Xml.XmlNode = Doc.SelectSingleNode("Licence/License")
        If N IsNot Nothing Then
            N.ParentNode.RemoveChild(N)
            Save()
        End If
    End Sub

    Private Property Value(ByVal Sect As String, ByVal Name As String, ByVal DefVal As String) As String
        Get
            Dim N As Xml.XmlNode = Doc.SelectSingleNode("Licence/" & Sect & "/Value[@Name='" & LCase(Name) & "']")
            If N Is Nothing Then Return DefVal
            Return N.InnerText
        End Get
        Set(v As String)
            Dim N As Xml.XmlElement = Doc.SelectSingleNode("Licence/" & Sect & "/Value[@Name='" & LCase(Name) & "']")
            If N Is Nothing Then
                N = Doc.CreateElement("Value")
                N.SetAttribute("Name", LCase(Name))
                GetNode(Doc, "Licence/" & Sect).AppendChild(N)
            End If
            N.InnerText = v
        End Set
    End Property

    Private Sub Save()
        My.Computer.FileSystem.CreateDirectory(LicFolder)
        Doc.Save(LicFile)
    End Sub

End Class
