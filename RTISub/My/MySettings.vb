Namespace My

    ''' <summary>
    ''' My.Settings of RTISub and ElreVex. Every value lives where the Properties module keeps it
    ''' (Settings.xml and UserSettings.xml under the common application data folder), so the
    ''' libraries that read those files see the same values as the program.
    ''' </summary>
    Friend NotInheritable Class MySettings

        ''' <summary>
        ''' This property has no setter, so code that reaches it through My.Settings can only read
        ''' it. Each read asks Properties again, because this class keeps no copy of its own.
        ''' </summary>
        Public ReadOnly Property AppDataPath() As String
            Get
                Return Properties.AppDataPath
            End Get
        End Property

        ''' <summary>
        ''' RefsCol builds template paths from this value. It adds a backslash before "Excel
        ''' Templates\" only when the value does not already end with one.
        ''' </summary>
        Public ReadOnly Property AppSettingsPath() As String
            Get
                Return Properties.AppSettingsPath
            End Get
        End Property

        Public ReadOnly Property LicAppTyp() As String
            Get
                Return Properties.LicAppTyp
            End Get
        End Property

        Public ReadOnly Property PayrollsFile() As String
            Get
                Return Properties.PayrollsFile
            End Get
        End Property

        Public ReadOnly Property SettingsFile() As String
            Get
                Return Properties.SettingsFile
            End Get
        End Property

        Public ReadOnly Property UserSettingsFile() As String
            Get
                Return Properties.UserSettingsFile
            End Get
        End Property

        ''' <summary>
        ''' RefsCol appends "TaxRates.xml" to this value with no separator, so the path must keep
        ''' its trailing backslash.
        ''' </summary>
        Public ReadOnly Property xmlPath() As String
            Get
                Return Properties.xmlPath
            End Get
        End Property

        ''' <summary>
        ''' The setter passes the value straight to Properties with no check or conversion, so an
        ''' empty or invalid path is stored exactly as given. The same holds for every settable
        ''' property below.
        ''' </summary>
        Public Property DOCSFolder() As String
            Get
                Return Properties.DOCSFolder
            End Get
            Set(ByVal Value As String)
                Properties.DOCSFolder = Value
            End Set
        End Property

        Public Property DefaultIFT() As String
            Get
                Return Properties.DefaultIFT
            End Get
            Set(ByVal Value As String)
                Properties.DefaultIFT = Value
            End Set
        End Property

        Public Property Defaults() As Integer
            Get
                Return Properties.Defaults
            End Get
            Set(ByVal Value As Integer)
                Properties.Defaults = Value
            End Set
        End Property

        Public Property EASFolder() As String
            Get
                Return Properties.EASFolder
            End Get
            Set(ByVal Value As String)
                Properties.EASFolder = Value
            End Set
        End Property

        Public Property EPSDefLoc() As String
            Get
                Return Properties.EPSDefLoc
            End Get
            Set(ByVal Value As String)
                Properties.EPSDefLoc = Value
            End Set
        End Property

        Public Property EPSFolder() As String
            Get
                Return Properties.EPSFolder
            End Get
            Set(ByVal Value As String)
                Properties.EPSFolder = Value
            End Set
        End Property

        Public Property EXBFolder() As String
            Get
                Return Properties.EXBFolder
            End Get
            Set(ByVal Value As String)
                Properties.EXBFolder = Value
            End Set
        End Property

        ''' <summary>
        ''' The EYU importer and the EYU submission dialog both receive this folder.
        ''' </summary>
        Public Property EYUFolder() As String
            Get
                Return Properties.EYUFolder
            End Get
            Set(ByVal Value As String)
                Properties.EYUFolder = Value
            End Set
        End Property

        Public Property FPSDefLoc() As String
            Get
                Return Properties.FPSDefLoc
            End Get
            Set(ByVal Value As String)
                Properties.FPSDefLoc = Value
            End Set
        End Property

        ''' <summary>
        ''' This flag is copied onto each FPS importer when a document is validated. A change
        ''' therefore affects only documents validated afterwards, and the same applies to
        ''' MaximumExceptions, SplitFiles and FPSFolder.
        ''' </summary>
        Public Property FPSExceptionsToFile() As Boolean
            Get
                Return Properties.FPSExceptionsToFile
            End Get
            Set(ByVal Value As Boolean)
                Properties.FPSExceptionsToFile = Value
            End Set
        End Property

        ''' <summary>
        ''' Both the FPS importer and the FPS submission dialogs receive this folder.
        ''' </summary>
        Public Property FPSFolder() As String
            Get
                Return Properties.FPSFolder
            End Get
            Set(ByVal Value As String)
                Properties.FPSFolder = Value
            End Set
        End Property

        Public Property FullP60Print() As Boolean
            Get
                Return Properties.FullP60Print
            End Get
            Set(ByVal Value As Boolean)
                Properties.FullP60Print = Value
            End Set
        End Property

        ''' <summary>
        ''' This setting is stored as text, not as a Boolean. When an FPS workbook is opened,
        ''' RTI.SToB converts it, and a True result rewrites the BACS random string column on every
        ''' open.
        ''' </summary>
        Public Property GenBacsString() As String
            Get
                Return Properties.GenBacsString
            End Get
            Set(ByVal Value As String)
                Properties.GenBacsString = Value
            End Set
        End Property

        ''' <summary>
        ''' Because the type is ULong, a negative count cannot be held. The value reaches the FPS
        ''' importer as FPS_MaxExc.
        ''' </summary>
        Public Property MaximumExceptions() As ULong
            Get
                Return Properties.MaximumExceptions
            End Get
            Set(ByVal Value As ULong)
                Properties.MaximumExceptions = Value
            End Set
        End Property

        ''' <summary>
        ''' Both NEST importers get this same folder through their shared setup routine.
        ''' </summary>
        Public Property NESTAEFolder() As String
            Get
                Return Properties.NESTAEFolder
            End Get
            Set(ByVal Value As String)
                Properties.NESTAEFolder = Value
            End Set
        End Property

        Public Property NVRFolder() As String
            Get
                Return Properties.NVRFolder
            End Get
            Set(ByVal Value As String)
                Properties.NVRFolder = Value
            End Set
        End Property

        Public Property P45Folder() As String
            Get
                Return Properties.P45Folder
            End Get
            Set(ByVal Value As String)
                Properties.P45Folder = Value
            End Set
        End Property

        Public Property P60Folder() As String
            Get
                Return Properties.P60Folder
            End Get
            Set(ByVal Value As String)
                Properties.P60Folder = Value
            End Set
        End Property

        Public Property P6NOTFolder() As String
            Get
                Return Properties.P6NOTFolder
            End Get
            Set(ByVal Value As String)
                Properties.P6NOTFolder = Value
            End Set
        End Property

        Public Property P9NOTFolder() As String
            Get
                Return Properties.P9NOTFolder
            End Get
            Set(ByVal Value As String)
                Properties.P9NOTFolder = Value
            End Set
        End Property

        Public Property PAYROLLFolder() As String
            Get
                Return Properties.PAYROLLFolder
            End Get
            Set(ByVal Value As String)
                Properties.PAYROLLFolder = Value
            End Set
        End Property

        Public Property PGL1NOTFolder() As String
            Get
                Return Properties.PGL1NOTFolder
            End Get
            Set(ByVal Value As String)
                Properties.PGL1NOTFolder = Value
            End Set
        End Property

        Public Property PGL2NOTFolder() As String
            Get
                Return Properties.PGL2NOTFolder
            End Get
            Set(ByVal Value As String)
                Properties.PGL2NOTFolder = Value
            End Set
        End Property

        Public Property RTINOTFolder() As String
            Get
                Return Properties.RTINOTFolder
            End Get
            Set(ByVal Value As String)
                Properties.RTINOTFolder = Value
            End Set
        End Property

        Public Property RecordsPerFile() As Integer
            Get
                Return Properties.RecordsPerFile
            End Get
            Set(ByVal Value As Integer)
                Properties.RecordsPerFile = Value
            End Set
        End Property

        ''' <summary>
        ''' The NEST submissions test this value for equality with "1". Any other text, including an
        ''' empty string, counts as off.
        ''' </summary>
        Public Property SERVSTAT() As String
            Get
                Return Properties.SERVSTAT
            End Get
            Set(ByVal Value As String)
                Properties.SERVSTAT = Value
            End Set
        End Property

        Public Property SL1NOTFolder() As String
            Get
                Return Properties.SL1NOTFolder
            End Get
            Set(ByVal Value As String)
                Properties.SL1NOTFolder = Value
            End Set
        End Property

        Public Property SL2NOTFolder() As String
            Get
                Return Properties.SL2NOTFolder
            End Get
            Set(ByVal Value As String)
                Properties.SL2NOTFolder = Value
            End Set
        End Property

        ''' <summary>
        ''' The FPS importer receives this value as FPS_SplitFile at validation time.
        ''' </summary>
        Public Property SplitFiles() As Boolean
            Get
                Return Properties.SplitFiles
            End Get
            Set(ByVal Value As Boolean)
                Properties.SplitFiles = Value
            End Set
        End Property

        Public Property TESTINLIVE() As String
            Get
                Return Properties.TESTINLIVE
            End Get
            Set(ByVal Value As String)
                Properties.TESTINLIVE = Value
            End Set
        End Property

        ''' <summary>
        ''' When this is non-empty, new spreadsheets are named and created here instead of in the
        ''' folder for their return type.
        ''' </summary>
        Public Property TemplateFldr() As String
            Get
                Return Properties.TemplateFldr
            End Get
            Set(ByVal Value As String)
                Properties.TemplateFldr = Value
            End Set
        End Property

        Public Property TimeOut() As String
            Get
                Return Properties.TimeOut
            End Get
            Set(ByVal Value As String)
                Properties.TimeOut = Value
            End Set
        End Property

        ''' <summary>
        ''' Validation copies this flag onto the document, and that copy picks the FPS submission
        ''' dialog. Later changes do not affect documents already validated. While the flag is on,
        ''' the FPS importer also gets a filled payroll lookup; otherwise it gets an empty one.
        ''' </summary>
        Public Property UsePAYERefFromSS() As Boolean
            Get
                Return Properties.UsePAYERefFromSS
            End Get
            Set(ByVal Value As Boolean)
                Properties.UsePAYERefFromSS = Value
            End Set
        End Property

    End Class

    Friend Module MySettingsProperty
        ''' <summary>
        ''' The single instance is created once and serves every My.Settings access. MySettings has
        ''' no fields of its own, so sharing it carries no state between callers.
        ''' </summary>
        Private ReadOnly m_Settings As New MySettings

        ''' <summary>
        ''' Visual Basic makes module members reachable through the enclosing namespace, so
        ''' My.Settings resolves to this property.
        ''' </summary>
        Friend ReadOnly Property Settings() As MySettings
            Get
                Return m_Settings
            End Get
        End Property
    End Module

End Namespace
