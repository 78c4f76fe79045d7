''' <summary>
''' The settings the settings forms edit, kept where the programs read them: folders and options in
''' UserSettings.xml, server addresses and namespaces in Settings.xml, both under the program's
''' AppDataPath, which the calling program hands over (frmSetup.AppDataPath) with its AppRef.
''' </summary>
Module Properties

    Private m_AppDataPath As String = ""
    Private m_AppRef As String = ""

    Public Property AppDataPath As String
        Get
            Return m_AppDataPath
        End Get
        Set(value As String)
            m_AppDataPath = value
        End Set
    End Property

    Public Property AppRef As String
        Get
            Return m_AppRef
        End Get
        Set(value As String)
            m_AppRef = value
        End Set
    End Property

    Private ReadOnly Property SettingsPath As String
        Get
            ' A backslash is added only when AppDataPath lacks one, so "C:\Data" and "C:\Data\"
            ' both give "C:\Data\Settings\". All the file paths below are built from this.
            Return AppDataPath & IIf(AppDataPath.EndsWith("\"), "", "\") & "Settings\"
        End Get
    End Property

    Public ReadOnly Property UserSettingsFile As String
        Get
            Return SettingsPath & "xml\UserSettings.xml"
        End Get
    End Property

    Private ReadOnly Property SettingsFile As String
        Get
            Return SettingsPath & "xml\Settings.xml"
        End Get
    End Property

    Public ReadOnly Property StdPayrollsFile As String
        Get
            Return SettingsPath & "Database\Payrolls.mdb"
        End Get
    End Property

    Public ReadOnly Property LicTestServer As String
        Get
            ' Nothing is cached. Every read of this or the other XmlSetting-backed properties
            ' loads the file again, so a value changed on disk is seen on the next read.
            Return XmlSetting(SettingsFile, "HSDRTI/Servers/LicTest")
        End Get
    End Property

    ''' <summary>
    ''' The EXB schema namespace the EXB builder reads from Settings.xml.
    ''' </summary>
    Public Property EXBNS As String
        Get
            Return XmlSetting(SettingsFile, "HSDRTI/NamesSpaces/EXB")
        End Get
        Set(value As String)
            XmlSetting(SettingsFile, "HSDRTI/NamesSpaces/EXB") = value
        End Set
    End Property

    ''' <summary>
    ''' "1" or "".
    ''' </summary>
    Public Property DecompressEXB As String
        Get
            ' The value is normalised, so a stored "true" or "0" reads as "", and only "1" reads
            ' as "1".
            Return IIf(UserSetting("HSDRTI/DecompressEXB") = "1", "1", "")
        End Get
        Set(value As String)
            UserSetting("HSDRTI/DecompressEXB") = IIf(value = "1", "1", "")
        End Set
    End Property

    ''' <summary>
    ''' The default import file type: XLS, CSV or XML.
    ''' </summary>
    Public Property DefaultIFT As String
        Get
            Return UserSetting("HSDRTI/DefaultIFT")
        End Get
        Set(value As String)
            UserSetting("HSDRTI/DefaultIFT") = value
        End Set
    End Property

    Public Property TemplateFldr As String
        Get
            ' Location keeps Typ's case, while Folder upper-cases it. XML names are
            ' case-sensitive, so this reads the node named exactly "TEMPLATES" under Locations.
            Return Location("TEMPLATES")
        End Get
        Set(value As String)
            Location("TEMPLATES") = value
        End Set
    End Property

    Public Property BackUpFolder As String
        Get
            Dim F As String = Location("Backup")
            ' WithSlash leaves "" unchanged, so the default applies only when no Backup location
            ' is stored. The default is returned but never written to the file.
            Return IIf(F = "", "C:\RTI Backup\", F)
        End Get
        Set(value As String)
            Location("Backup") = value
        End Set
    End Property

    ''' <summary>
    ''' Both outputs are reset first, so a missing file or a missing Payroll node yields "Std" and
    ''' "".
    ''' </summary>
    Public Sub GetAltPayRollLoc(ByRef [Type] As String, ByRef P As String)
        [Type] = "Std" : P = ""
        ' LoadXml gives an empty document for a missing file, and SelectSingleNode then returns
        ' Nothing.
        Dim Nd As Xml.XmlNode = LoadXml(UserSettingsFile).SelectSingleNode("HSDRTI/Locations/Payroll")
        If Nd IsNot Nothing Then
            ' The attribute is read through XmlSetting, which loads the file a second time. The
            ' match ignores case through UCase, and any other value, or no attribute at all,
            ' leaves "Std".
            Select Case UCase(XmlSetting(UserSettingsFile, "HSDRTI/Locations/Payroll/@Type"))
                Case "A", "ALT", "ALTERNATIVE" : [Type] = "Alt"
            End Select
            ' An element's InnerText covers only its child text, so the Type attribute does not
            ' end up in P.
            P = Nd.InnerText
        End If
    End Sub

    Public Sub SetAltPayRollLoc(ByVal [Type] As String, ByVal P As String)
        ' Each UserSetting write loads and saves the file on its own. Type is stored as given, and
        ' GetAltPayRollLoc later treats "A", "ALT" or "ALTERNATIVE", in any case, as "Alt".
        UserSetting("HSDRTI/Locations/Payroll") = P
        UserSetting("HSDRTI/Locations/Payroll/@Type") = [Type]
    End Sub

#Region "Folders"
    Public Property DOCSFolder As String
        Get
            ' Every folder property goes through Folder, which adds a trailing backslash when read
            ' and removes it when stored.
            Return Folder("DOCS")
        End Get
        Set(value As String)
            Folder("DOCS") = value
        End Set
    End Property

    Public Property EASFolder As String
        Get
            Return Folder("EAS")
        End Get
        Set(value As String)
            Folder("EAS") = value
        End Set
    End Property

    Public Property FPSFolder As String
        Get
            Return Folder("FPS")
        End Get
        Set(value As String)
            Folder("FPS") = value
        End Set
    End Property

    Public Property EPSFolder As String
        Get
            Return Folder("EPS")
        End Get
        Set(value As String)
            Folder("EPS") = value
        End Set
    End Property

    Public Property NVRFolder As String
        Get
            Return Folder("NVR")
        End Get
        Set(value As String)
            Folder("NVR") = value
        End Set
    End Property

    Public Property EYUFolder As String
        Get
            Return Folder("EYU")
        End Get
        Set(value As String)
            Folder("EYU") = value
        End Set
    End Property

    Public Property EXBFolder As String
        Get
            Return Folder("EXB")
        End Get
        Set(value As String)
            Folder("EXB") = value
        End Set
    End Property

    Public Property RTINOTFolder As String
        Get
            Return Folder("RTINOT")
        End Get
        Set(value As String)
            Folder("RTINOT") = value
        End Set
    End Property

    Public Property P9NOTFolder As String
        Get
            Return Folder("P9NOT")
        End Get
        Set(value As String)
            Folder("P9NOT") = value
        End Set
    End Property

    Public Property P6NOTFolder As String
        Get
            Return Folder("P6NOT")
        End Get
        Set(value As String)
            Folder("P6NOT") = value
        End Set
    End Property

    Public Property SL1NOTFolder As String
        Get
            Return Folder("SL1NOT")
        End Get
        Set(value As String)
            Folder("SL1NOT") = value
        End Set
    End Property

    Public Property SL2NOTFolder As String
        Get
            Return Folder("SL2NOT")
        End Get
        Set(value As String)
            Folder("SL2NOT") = value
        End Set
    End Property

    Public Property PGL1NOTFolder As String
        Get
            Return Folder("PGL1NOT")
        End Get
        Set(value As String)
            Folder("PGL1NOT") = value
        End Set
    End Property

    Public Property PGL2NOTFolder As String
        Get
            Return Folder("PGL2NOT")
        End Get
        Set(value As String)
            Folder("PGL2NOT") = value
        End Set
    End Property

    ''' <summary>
    ''' This has no setter. The value comes only from whatever UserSettings.xml already holds.
    ''' </summary>
    Public ReadOnly Property ARNOTFolder As String
        Get
            Return Folder("ARNOT")
        End Get
    End Property

    Public ReadOnly Property NOTNOTFolder As String
        Get
            Return Folder("NOTNOT")
        End Get
    End Property

    Public Property P45Folder As String
        Get
            Return Folder("P45")
        End Get
        Set(value As String)
            Folder("P45") = value
        End Set
    End Property

    Public Property P60Folder As String
        Get
            Return Folder("P60")
        End Get
        Set(value As String)
            Folder("P60") = value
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

    Public Property NESTAEFolder As String
        Get
            Return Folder("NESTAE")
        End Get
        Set(value As String)
            Folder("NESTAE") = value
        End Set
    End Property

    Public Property FPSExceptionsFldr As String
        Get
            ' This bypasses Folder, so no backslash is added or removed: the text is stored and
            ' returned as given.
            Return UserSetting("HSDRTI/FPSExceptionsFldr")
        End Get
        Set(value As String)
            UserSetting("HSDRTI/FPSExceptionsFldr") = value
        End Set
    End Property

    ''' <summary>
    ''' Where the open dialogs of each import start (FPS, EPS, NVR, PAYROLL, NOT).
    ''' </summary>
    Private Property DefLoc(Typ As String) As String
        Get
            ' Typ is upper-cased, so "fps" and "FPS" address the same node. Unlike Folder,
            ' trailing backslashes are left as they are.
            Return UserSetting("HSDRTI/FileLocs/" & UCase(Typ))
        End Get
        Set(value As String)
            UserSetting("HSDRTI/FileLocs/" & UCase(Typ)) = value
        End Set
    End Property

    Public Property FPSDefLoc As String
        Get
            Return DefLoc("FPS")
        End Get
        Set(value As String)
            DefLoc("FPS") = value
        End Set
    End Property

    Public Property EPSDefLoc As String
        Get
            Return DefLoc("EPS")
        End Get
        Set(value As String)
            DefLoc("EPS") = value
        End Set
    End Property

    Public Property NVRDefLoc As String
        Get
            Return DefLoc("NVR")
        End Get
        Set(value As String)
            DefLoc("NVR") = value
        End Set
    End Property

    Public Property PAYROLLDefLoc As String
        Get
            Return DefLoc("PAYROLL")
        End Get
        Set(value As String)
            DefLoc("PAYROLL") = value
        End Set
    End Property

    Public Property NOTDefLoc As String
        Get
            Return DefLoc("NOT")
        End Get
        Set(value As String)
            DefLoc("NOT") = value
        End Set
    End Property

    ''' <summary>
    ''' Read with a trailing "\", stored without one (a drive root such as "C:\" keeps it).
    ''' </summary>
    Private Property Folder(Typ As String) As String
        Get
            ' For example, a stored "D:\Out" reads as "D:\Out\", and setting "D:\Out\" stores
            ' "D:\Out".
            Return WithSlash(UserSetting("HSDRTI/Folders/" & UCase(Typ)))
        End Get
        Set(value As String)
            UserSetting("HSDRTI/Folders/" & UCase(Typ)) = NoSlash(value)
        End Set
    End Property

    Private Property Location(Typ As String) As String
        Get
            ' Unlike Folder, Typ is used with its case unchanged, so "Backup" and "BACKUP" would
            ' be different nodes.
            Return WithSlash(UserSetting("HSDRTI/Locations/" & Typ))
        End Get
        Set(value As String)
            UserSetting("HSDRTI/Locations/" & Typ) = NoSlash(value)
        End Set
    End Property

    Private Function WithSlash(F As String) As String
        ' An empty value stays empty, so callers such as BackUpFolder can still tell that nothing
        ' is set.
        Return F & IIf(F = "" OrElse F.EndsWith("\"), "", "\")
    End Function

    Private Function NoSlash(F As String) As String
        ' Like matches only a whole drive root, a letter then a colon and a backslash. "C:\"
        ' therefore keeps its backslash, while "C:\Out\" becomes "C:\Out".
        Return IIf(F.EndsWith("\") AndAlso Not F Like "[A-Za-z]:\", Left(F, Len(F) - 1), F)
    End Function
#End Region

#Region "Settings files"
    ''' <summary>
    ''' A value of UserSettings.xml; PrintingSetup keeps its options here too.
    ''' </summary>
    Public Property UserSetting(N As String) As String
        Get
            ' N is an XPath from the document, such as "HSDRTI/Folders/DOCS", or
            ' "HSDRTI/Locations/Payroll/@Type" for an attribute.
            Return XmlSetting(UserSettingsFile, N)
        End Get
        Set(value As String)
            XmlSetting(UserSettingsFile, N) = value
        End Set
    End Property

    Private Function LoadXml(F As String) As Xml.XmlDocument
        Dim Doc As New Xml.XmlDocument
        ' A missing file yields an empty document, so every lookup returns Nothing instead of
        ' failing. A file that exists but holds malformed XML still throws from Load.
        If My.Computer.FileSystem.FileExists(F) Then Doc.Load(F)
        Return Doc
    End Function

    ''' <summary>
    ''' "" when the file or the node is absent. Setting creates the missing elements (and a last
    ''' "@name" part as an attribute); the file must exist.
    ''' </summary>
    Private Property XmlSetting(F As String, N As String) As String
        Get
            Dim Nd As Xml.XmlNode = LoadXml(F).SelectSingleNode(N)
            ' For an element this is the joined text of all its descendants. For an attribute it
            ' is the attribute's value.
            Return IIf(Nd Is Nothing, "", Nd?.InnerText)
        End Get
        Set(value As String)
            Dim Doc As New Xml.XmlDocument
            Doc.Load(F)
            Dim Nd As Xml.XmlNode = Doc
            ' The path is walked one part at a time from the document, reusing existing nodes. For
            ' "HSDRTI/Locations/Payroll/@Type" with only HSDRTI present, this creates Locations,
            ' then Payroll, then the Type attribute on Payroll.
            For Each P As String In Split(N, "/")
                ' A plain name selects the first matching child only, so when a name repeats, the
                ' first node is the one updated.
                Dim C As Xml.XmlNode = Nd.SelectSingleNode(P)
                If C Is Nothing AndAlso P.StartsWith("@") Then
                    C = Nd.Attributes.Append(Doc.CreateAttribute(Mid(P, 2)))
                ElseIf C Is Nothing Then
                    ' At the top level this appends a root element. A document can hold only one
                    ' root, so N's first part must name the existing root when the file already
                    ' has one.
                    C = Nd.AppendChild(Doc.CreateElement(P))
                End If
                Nd = C
            Next
            ' Setting InnerText replaces all of an element's children with a single text node, but
            ' keeps its attributes. For an attribute it sets the value.
            Nd.InnerText = value
            ' The whole document is written back over F on every set, including any elements the
            ' walk created.
            Doc.Save(F)
        End Set
    End Property
#End Region

End Module
