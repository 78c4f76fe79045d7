' Brings a payroll Jet (.mdb) database up to the latest schema version, finding the file through
' an XML user settings file under the DataFiles folder. Begin, BeginDBOnly and BeginPayrollOnly
' all run ConvertDBOnly and turn any exception into a message box and a False result.
' ConvertDBOnly reads the payroll location (standard or alternative) from the settings. It resets
' an alternative entry that has no path, and then calls UpgradeDB. UpgradeDB opens the database,
' reads the stored version, runs each VersNtoN+1 step in turn from that version, and writes the
' final number back. DataFiles must be set before any Begin call, Password goes into every
' connection string, and the shared SS splash form reports progress.
Imports System.Data.OleDb
Imports System.Xml

Public Class Converter
    Public VersionUpgrade As Integer
    Protected m_Password As String
    ''' <summary>
    ''' Progress form, created on demand by ShowPB or ResetPB and cleared by ClosePB; while it is
    ''' Nothing, IncPB does nothing.
    ''' </summary>
    Protected SS As SplashScreen1
    Protected m_TestMode As Boolean
    Protected m_DataFiles As String

    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property

    Public Property DataFiles() As String
        Get
            Return m_DataFiles
        End Get
        Set(ByVal value As String)
            m_DataFiles = value
        End Set
    End Property

    Public Property TestMode() As Boolean
        Get
            Return m_TestMode
        End Get
        Set(ByVal value As Boolean)
            m_TestMode = value
        End Set
    End Property

    ''' <summary>
    ''' Adds a backslash only when DataFiles is non-empty and lacks one, e.g. "C:\Data" gives
    ''' "C:\Data\Settings\xml\UserSettings.xml"; an empty DataFiles gives the relative path
    ''' "Settings\xml\UserSettings.xml".
    ''' </summary>
    Protected ReadOnly Property UserSettingsFile() As String
        Get
            Dim Pth As String = m_DataFiles
            If Pth <> "" And Not Pth.EndsWith("\") Then Pth &= "\"
            Pth &= "Settings\xml\UserSettings.xml"
            UserSettingsFile = Pth
        End Get
    End Property

    ''' <summary>
    ''' Same joining rule as UserSettingsFile; this is the database used when the settings choose
    ''' the standard location.
    ''' </summary>
    Protected ReadOnly Property DefaultDB() As String
        Get
            Dim Pth As String = m_DataFiles
            If Pth <> "" And Not Pth.EndsWith("\") Then Pth &= "\"
            Pth &= "Settings\Database\Payrolls.mdb"
            DefaultDB = Pth
        End Get
    End Property

    ''' <summary>
    ''' Template database that UpgradeDB copies when the target file does not exist yet.
    ''' </summary>
    Protected ReadOnly Property BlankDB() As String
        Get
            Dim Pth As String = m_DataFiles
            If Pth <> "" And Not Pth.EndsWith("\") Then Pth &= "\"
            Pth &= "Settings\Database\Blank Payrolls.mdb"
            BlankDB = Pth
        End Get
    End Property

    ''' <summary>
    ''' Uses the HSDRTI/Folders/DOCS setting when present, else DataFiles\UserDocs, and always
    ''' returns the path with a trailing backslash so callers can append a name directly.
    ''' </summary>
    Protected ReadOnly Property DocsFolder() As String
        Get
            Dim Pth As String = m_DataFiles
            If Pth <> "" And Not Pth.EndsWith("\") Then Pth &= "\"

            Dim P As String = UserSetting("HSDRTI/Folders/DOCS")
            If P = "" Then P = Pth & "UserDocs"
            If Right(P, 1) <> "\" Then P &= "\"
            DocsFolder = P
        End Get
    End Property

    ''' <summary>
    ''' Reading this property creates the folder when it is missing, so it has a side effect on
    ''' disk.
    ''' </summary>
    Protected ReadOnly Property SubHistFolder() As String
        Get
            Dim P As String = DocsFolder & "Submission History"
            If Not My.Computer.FileSystem.DirectoryExists(P) Then My.Computer.FileSystem.CreateDirectory(P)
            SubHistFolder = P & "\"
        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me("xpath") also reads a setting; the XML file is loaded again on every
    ''' call, and XmlDocument.Load throws if the file is missing.
    ''' </summary>
    Protected Default ReadOnly Property UserSetting(ByVal P As String) As String
        Get
            Dim Doc As New XmlDocument
            Doc.Load(UserSettingsFile)
            Dim Nd As XmlNode = Doc.SelectSingleNode(P)
            Dim V As String = ""
            If Nd IsNot Nothing Then
                ' An XPath ending in "@name" selects an attribute, whose text is in Value;
                ' elements give InnerText, and a missing node gives "".
                If Nd.NodeType = XmlNodeType.Attribute Then
                    V = Nd.Value
                Else
                    V = Nd.InnerText
                End If
            End If
            UserSetting = V
        End Get
    End Property

    ''' <summary>
    ''' Path of SubData.xml inside the submission history folder, which is created on first access
    ''' through SubHistFolder.
    ''' </summary>
    Protected ReadOnly Property DataFile() As String
        Get
            DataFile = SubHistFolder & "SubData.xml"
        End Get
    End Property

    ''' <summary>
    ''' Both outputs start as "Std" and "", and they keep those values when the settings file or the
    ''' Payroll node is missing; Dir returns "" for a file that does not exist.
    ''' </summary>
    Protected Sub GetAltPayRollLoc(ByRef Type As String, ByRef P As String)
        Type = "Std"
        P = ""
        If Dir(UserSettingsFile) <> "" Then
            Dim Doc As New XmlDocument
            Doc.Load(UserSettingsFile)
            Dim Nd As XmlNode = Doc.SelectSingleNode("HSDRTI/Locations/Payroll")
            If Nd IsNot Nothing Then
                Dim Att As XmlNode = Nd.SelectSingleNode("@Type")
                If Att IsNot Nothing Then
                    ' Case-insensitive: "a", "Alt" or "ALTERNATIVE" map to "Alt"; any other value
                    ' maps to "Std", and a missing attribute leaves the default "Std".
                    Select Case UCase(Att.Value)
                        Case "A", "ALT", "ALTERNATIVE"
                            Type = "Alt"
                        Case Else
                            Type = "Std"
                    End Select
                End If
                ' The path is read whatever the type, so a standard entry can still carry an old
                ' alternative path.
                P = Nd.InnerText
                Att = Nothing
            End If
            Nd = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Creates the Payroll element and its Type attribute when absent, overwrites both and saves;
    ''' the settings file must already exist, because Load throws otherwise. The ByRef arguments are
    ''' not changed.
    ''' </summary>
    Protected Sub SetAltPayRollLoc(ByRef Type As String, ByRef P As String)
        Dim Doc As New XmlDocument
        Doc.Load(UserSettingsFile)
        Dim Nd As XmlNode
        Nd = GetNode(Doc, "HSDRTI/Locations/Payroll")
        Dim Att As XmlNode = GetAttribute(Nd, "@Type")
        Nd.InnerText = P
        Att.Value = Type
        Doc.Save(UserSettingsFile)
        Nd = Nothing
        Doc = Nothing
    End Sub

    Protected Function GetAttribute(ByVal Nd As XmlNode, ByVal N As String) As XmlNode
        Dim Att As XmlAttribute = Nd.SelectSingleNode(N)
        If Att Is Nothing Then
            Att = Nd.OwnerDocument.CreateAttribute(N.Replace("@", ""))
            Nd.Attributes.Append(Att)
        End If
        Return Att
    End Function

    ''' <summary>
    ''' The full path is tried first; only when it is missing does the loop walk each segment,
    ''' reusing nodes that exist and creating the rest. E.g. "HSDRTI/Locations/Payroll" with only
    ''' HSDRTI present finds HSDRTI, then creates Locations under it and Payroll under that.
    ''' </summary>
    Protected Function GetNode(ByRef Doc As XmlDocument, ByRef N As String) As XmlElement
        'This presumes that the last element of N is an element not an attribute
        'Elements in N can be separated by the forward slash.
        Dim Nd As XmlElement = Nothing
        Dim PNd As XmlElement = Nothing
        Nd = Doc.SelectSingleNode(N)
        If Nd Is Nothing Then
            'go in from the start
            Dim S() As String
            S = Split(N, "/")
            Dim I As Integer
            For I = 0 To UBound(S)
                If PNd Is Nothing Then
                    ' The first segment is looked up and appended at document level, so it has to
                    ' be the root element's name.
                    Nd = Doc.SelectSingleNode(S(I))
                    If Nd Is Nothing Then
                        Nd = Doc.CreateElement(S(I))
                        Doc.AppendChild(Nd)
                    End If
                Else
                    Nd = PNd.SelectSingleNode(S(I))
                    If Nd Is Nothing Then
                        Nd = Doc.CreateElement(S(I))
                        PNd.AppendChild(Nd)
                    End If
                End If
                PNd = Nd
            Next I
            PNd = Nothing
        End If
        GetNode = Nd
    End Function

    ''' <summary>
    ''' Returns the InnerText of the first node matching N, or "" when nothing matches.
    ''' </summary>
    Protected Function GetValue(ByRef D As XmlDocument, ByRef N As String) As String
        Dim V As String
        Dim Nd As XmlNode
        Nd = D.SelectSingleNode(N)
        V = ""
        If Nd IsNot Nothing Then
            V = Nd.InnerText
        End If
        Nd = Nothing
        GetValue = V
    End Function

    ''' <summary>
    ''' "Std" selects DefaultDB and every other type uses the stored path as given; the
    ''' parameterless UpgradeDB uses this.
    ''' </summary>
    Protected ReadOnly Property PayrollsFile() As String
        Get
            Dim PFile As String
            'Get location of Current Payrolls File
            Dim T As String = ""
            Dim P As String = ""
            GetAltPayRollLoc(T, P)

            'Determine location of Payrolls file
            Select Case UCase(T)
                Case "STD"
                    PFile = DefaultDB
                Case Else
                    PFile = P
            End Select
            PayrollsFile = PFile
        End Get
    End Property

    Public Sub New()
        m_Password = ""
        m_DataFiles = ""
        m_TestMode = False
    End Sub

    ''' <summary>
    ''' Nothing is validated here; ConvertDBOnly rejects an empty DataFiles when the conversion
    ''' runs.
    ''' </summary>
    Public Sub New(ByVal f_DataFiles As String, ByVal f_TestMode As Boolean, ByVal f_password As String)
        m_DataFiles = f_DataFiles
        m_TestMode = f_TestMode
        m_Password = f_password
    End Sub

    ''' <summary>
    ''' Returns True only when ConvertDBOnly finishes without throwing. InvalidVersion messages are
    ''' shown under their own title, and any other error is reported rather than rethrown.
    ''' </summary>
    Public Function BeginDBOnly() As Boolean
        Dim R As Boolean = False
        Try
            ConvertDBOnly()
            R = True
        Catch Ex As InvalidVersion
            MsgBox(Ex.Message, MsgBoxStyle.Exclamation, "Invalid Version")
            R = False
        Catch Ex As Exception
            Dim S As String = Ex.Message
            Select Case UCase(S)
                ' Case-insensitive match on the provider's read-only message, which is swapped for
                ' a hint about write access to the data file.
                Case UCase("operation must use an updateable query.")
                    S = "Please make sure that you have write access to your data file."
            End Select
            MsgBox(S, MsgBoxStyle.Exclamation, "Error Upgrading Datafile")
            R = False
        End Try
        BeginDBOnly = R
    End Function

    ''' <summary>
    ''' Begin and BeginPayrollOnly both delegate to BeginDBOnly, so they behave the same.
    ''' </summary>
    Public Function Begin() As Boolean
        Begin = BeginDBOnly()
    End Function

    ''' <summary>
    ''' Requires DataFiles and an existing settings file; both checks throw before any database is
    ''' touched.
    ''' </summary>
    Protected Sub ConvertDBOnly()
        If m_DataFiles = "" Then Throw New System.Exception("The data files location has not been set.")
        If Not My.Computer.FileSystem.FileExists(UserSettingsFile) Then Throw New System.Exception("The Users Settings File is missing.")

        'Get location of Current Payrolls File
        Dim T As String = ""
        Dim P As String = ""
        GetAltPayRollLoc(T, P)
        ' An alternative type with a blank or whitespace-only path is saved back as "Std" and the
        ' standard database is upgraded instead, so later runs agree with the settings file.
        If UCase(T) <> "STD" And Trim(P) = "" Then
            'Reset to Standard
            Dim T1 As String = "Std"
            SetAltPayRollLoc(T1, P)
            T = "Std"
        End If

        ' GetAltPayRollLoc only returns "Std" or "Alt", so one of the two branches always runs.
        Select Case UCase(T)
            Case "STD"
                'Do work on DefaultDB
                UpgradeDB(DefaultDB)
            Case "ALT"
                'Do work on P
                UpgradeDB(P)
        End Select
    End Sub

    Public Function BeginPayrollOnly() As Boolean
        BeginPayrollOnly = BeginDBOnly()

    End Function

    ''' <summary>
    ''' MAX over the Version table's Number column; an empty table or a Null maximum gives 0 through
    ''' GetLong.
    ''' </summary>
    Protected Function GetVersion(ByVal Con As OleDbConnection) As Long
        Dim V As Long = 0
        Dim DR As OleDbDataReader
        DR = GetRecordset(Con, "SELECT MAX(Number) AS Vers FROM Version;")
        If DR.Read Then
            V = GetLong(DR, "Vers")
        End If
        DR.Close()
        GetVersion = V
    End Function

    ''' <summary>
    ''' Updates every row of Version, and with an empty table nothing is stored. OleDb fills "?" by
    ''' position, so the name "Vers" is only a label.
    ''' </summary>
    Protected Sub SetVersion(ByVal Con As OleDbConnection, ByVal v As Long)
        Dim Cmd As OleDbCommand
        Cmd = GetCommand(Con, "UPDATE Version SET [Number]=?;", "Vers", v)
        Cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Payroll row count, used only to widen the progress bar for the per-row work in Vers14to15.
    ''' </summary>
    Protected Function GetNoPR(ByVal Con As OleDbConnection) As Long
        Dim V As Long = 0
        Dim DR As OleDbDataReader
        DR = GetRecordset(Con, "SELECT COUNT(*) As NoPR FROM Payrolls")
        If DR.Read Then
            V = GetLong(DR, "NoPR")
        End If
        DR.Close()
        GetNoPR = V
    End Function

    ''' <summary>
    ''' Uses the Jet 4.0 provider and adds the password only when one is set. SE adds "Share
    ''' Exclusive" mode, which the password change in Vers7to8 needs.
    ''' </summary>
    Protected Function BuildConStr(ByVal pth As String, ByVal SE As Boolean) As String
        Dim B As New OleDbConnectionStringBuilder
        B.DataSource = pth
        B.Provider = "Microsoft.Jet.Oledb.4.0"
        If m_Password <> "" Then
            B.Item("Jet OLEDB:Database Password") = m_Password
        End If
        If SE Then
            B.Item("Mode") = "Share Exclusive"
        End If
        BuildConStr = B.ConnectionString
    End Function

    Protected Function GetCommand(ByVal Con As OleDbConnection, ByVal Q As String, ByVal ParamArray P() As Object) As OleDbCommand
        'Paramters are stored in pairs, ie Param name followed by Param Value
        GetCommand = GetCommandA(Con, Q, P)
    End Function

    ''' <summary>
    ''' Walks P two items at a time; a trailing name without a value is skipped by the I &lt; UB
    ''' test, e.g. {"a", 1, "b"} adds only a=1. OleDb binds parameters by position, so pairs must
    ''' follow the placeholder order in Q.
    ''' </summary>
    Protected Function GetCommandA(ByVal Con As OleDbConnection, ByVal Q As String, ByVal P() As Object) As OleDbCommand
        Dim Cmd As New OleDbCommand(Q, Con)
        If P IsNot Nothing AndAlso UBound(P) >= 0 Then
            Dim I As Integer
            Dim UB As Integer = UBound(P)
            For I = 0 To UB Step 2
                If I < UB Then
                    Cmd.Parameters.AddWithValue(CStr(P(I)), P(I + 1))
                End If
            Next
        End If
        GetCommandA = Cmd
    End Function

    ''' <summary>
    ''' Returns an open reader; the caller has to close it, as GetVersion and GetNoPR do.
    ''' </summary>
    Protected Function GetRecordset(ByVal Con As OleDbConnection, ByVal Q As String, ByVal ParamArray P() As Object) As OleDbDataReader
        GetRecordset = GetCommandA(Con, Q, P).ExecuteReader
    End Function

    ''' <summary>
    ''' GetString, GetBoolean and GetLong share one pattern: an unknown column name throws from
    ''' GetOrdinal, and DBNull gives "", False or 0.
    ''' </summary>
    Protected Function GetString(ByVal DR As OleDbDataReader, ByVal Nm As String) As String
        Dim R As String = ""
        Dim Ord As Integer
        Ord = DR.GetOrdinal(Nm)
        If Not DR.IsDBNull(Ord) Then
            R = CStr(DR.Item(Ord))
        End If
        Return R
    End Function

    Protected Function GetBoolean(ByVal DR As OleDbDataReader, ByVal Nm As String) As Boolean
        Dim R As Boolean = False
        Dim Ord As Integer
        Ord = DR.GetOrdinal(Nm)
        If Not DR.IsDBNull(Ord) Then
            R = DR.GetBoolean(Ord)
        End If
        Return R
    End Function

    Protected Function GetLong(ByVal DR As OleDbDataReader, ByVal Nm As String) As Long
        Dim R As Long = 0
        Dim Ord As Integer
        Ord = DR.GetOrdinal(Nm)
        If Not DR.IsDBNull(Ord) Then
            R = CLng(DR.Item(Ord))
        End If
        Return R
    End Function

    ''' <summary>
    ''' Unlike ExecuteNoErr, any database error reaches the caller.
    ''' </summary>
    Protected Sub Execute(ByVal Con As OleDbConnection, ByVal Q As String, ByVal ParamArray P() As Object)
        Dim Cmd As OleDbCommand
        Cmd = GetCommandA(Con, Q, P)
        Cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Errors are swallowed, so a schema step that meets a column or table that already exists
    ''' still lets the rest of the upgrade go on; DoEvents keeps the splash form painting between
    ''' statements.
    ''' </summary>
    Protected Sub ExecuteNoErr(ByVal Con As OleDbConnection, ByVal Q As String, ByVal ParamArray P() As Object)
        'Same as Execute but fails silently
        Try
            Dim Cmd As OleDbCommand
            Cmd = GetCommandA(Con, Q, P)
            Cmd.ExecuteNonQuery()
        Catch Ex As Exception
        End Try
        Application.DoEvents()
    End Sub

    Protected Sub UpgradeDB()
        UpgradeDB(PayrollsFile)
    End Sub

    ''' <summary>
    ''' Steps run in the order listed, and the new version is stored only after all of them succeed;
    ''' on failure the connection is closed, the exception is rethrown and the stored version stays
    ''' as it was.
    ''' </summary>
    Protected Sub UpgradeDB(ByVal Dest As String)
        Dim Con As OleDbConnection = Nothing
        Try
            ' A missing target is created from the blank template when that exists; otherwise Open
            ' below fails and the error is rethrown.
            If Not My.Computer.FileSystem.FileExists(Dest) Then
                If My.Computer.FileSystem.FileExists(BlankDB) Then
                    My.Computer.FileSystem.CopyFile(BlankDB, Dest)
                End If
            End If
            Con = New OleDbConnection
            Con.ConnectionString = BuildConStr(Dest, False)

            'Open a connection and get the current version
            Con.Open()
            Dim CurVersion As Long = GetVersion(Con)
            Dim NoPR As Integer = 0
            ' Below version 15 the conversion in Vers14to15 will run, and its progress increments
            ' cover ten fixed steps plus one per payroll row, so the bar maximum grows by
            ' Stage15Steps plus the row count.
            If CurVersion < 15 Then
                'need to retrieve no of payroll records
                NoPR = CInt(Constants.Stage15Steps + GetNoPR(Con))
            End If
            ' E.g. CurVersion 14 with 3 payroll rows gives a maximum of MaxconstNoUpdateSteps - 14
            ' + 1 + Stage15Steps + 3.
            ResetPB("Updating Database", CInt((Constants.MaxconstNoUpdateSteps - CurVersion + 1) + NoPR))
            'If a new DB has been created, earlier versions will not be relevant

            If CurVersion = 1 Then
                IncPB("Updating Database", 1)
                Vers1to2(Con)
                CurVersion = 2
            End If

            If CurVersion = 2 Then
                IncPB("Updating Database", 1)
                Vers2to3(Con)
                CurVersion = 3
            End If

            If CurVersion = 3 Then
                IncPB("Updating Database", 1)
                Vers3to4(Con)
                CurVersion = 4
            End If

            If CurVersion = 4 Then
                IncPB("Updating Database", 1)
                Vers4to5(Con)
                CurVersion = 5
            End If

            If CurVersion = 5 Then
                IncPB("Updating Database", 1)
                Vers5to6(Con)
                CurVersion = 6
            End If

            If CurVersion = 6 Then
                IncPB("Updating Database", 1)
                Vers6to7(Con)
                CurVersion = 7
            End If

            If CurVersion = 7 Then
                IncPB("Updating Database", 1)
                ' The file path is passed because this step closes Con and reopens the same file
                ' on a second connection.
                Vers7to8(Con, Dest)
                CurVersion = 8
            End If

            If CurVersion = 8 Then
                IncPB("Updating Database", 1)
                Vers8to9(Con)
                CurVersion = 9
            End If

            If CurVersion = 9 Then
                IncPB("Updating Database", 1)
                Vers9to10(Con)
                CurVersion = 10
            End If

            If CurVersion = 10 Then
                IncPB("Updating Database", 1)
                Vers10to11(Con)
                CurVersion = 11
            End If

            If CurVersion = 11 Then
                IncPB("Updating Database", 1)
                Vers11to12(Con)
                CurVersion = 12
            End If

            If CurVersion = 12 Then
                IncPB("Updating Database", 1)
                Vers12to13(Con)
                CurVersion = 13
            End If

            If CurVersion = 13 Then
                IncPB("Updating Database", 1)
                Vers13to14(Con)
                CurVersion = 14
            End If

            If CurVersion = 14 Then
                IncPB("Updating Database", 1)
                Vers14to15(Con)
                CurVersion = 15
            End If

            If CurVersion = 15 Then
                IncPB("Updating Database", 1)
                Vers15to16(Con)
                CurVersion = 16
            End If

            ' Version 0 from an empty table, or anything above 16, matches no step, and that value
            ' is written back unchanged.
            IncPB("Updating Database", 1)
            SetVersion(Con, CurVersion)

            Con.Close()
        Catch Ex As Exception
            If Con IsNot Nothing Then
                If Con.State <> ConnectionState.Closed Then Con.Close()
                Con = Nothing
            End If
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Each schema step uses ExecuteNoErr, so a column added before makes that single statement
    ''' fail silently and the step can run again.
    ''' </summary>
    Protected Sub Vers1to2(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Employees ADD COLUMN leaveDateSubID LONG;")
        ExecuteNoErr(Con, "ALTER TABLE Employees ADD COLUMN startDateSubID LONG;")
    End Sub

    Protected Sub Vers2to3(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN Ceased BIT;")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN DateCeased DATETIME;")
        ExecuteNoErr(Con, "ALTER TABLE Submissions ADD COLUMN MinDate DATETIME;")
        ExecuteNoErr(Con, "ALTER TABLE Submissions ADD COLUMN MaxDate DATETIME;")
    End Sub

    Protected Sub Vers3to4(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Employees ADD COLUMN PFTDTaxYearEndDate DATETIME;")
        ExecuteNoErr(Con, "ALTER TABLE Employees ADD COLUMN PFTDGross CURRENCY;")
        ExecuteNoErr(Con, "ALTER TABLE Employees ADD COLUMN PFTDTax CURRENCY;")
    End Sub

    Protected Sub Vers4to5(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Employees ADD COLUMN RegTxblAmt CURRENCY;")
        ExecuteNoErr(Con, "ALTER TABLE Employees ADD COLUMN RegNonTxblAmt CURRENCY;")
        ExecuteNoErr(Con, "ALTER TABLE Employees ADD COLUMN RegPaytTyp TEXT(50);")
        ExecuteNoErr(Con, "ALTER TABLE Payments ADD COLUMN PaytTyp TEXT(50);")
        ExecuteNoErr(Con, "ALTER TABLE Payments ADD COLUMN PensionDeathBen BIT;")
        ' FlexiblyAccPensRight is compared with both 1 and True, so either stored form of a set
        ' flag gets "FLEXIDD".
        ExecuteNoErr(Con, "UPDATE employees SET employees.RegPaytTyp = ""FLEXIDD"" WHERE (((employees.FlexiblyAccPensRight)=1)) OR (((employees.FlexiblyAccPensRight)=True));")
        ExecuteNoErr(Con, "UPDATE payments SET payments.PaytTyp = ""FLEXIDD"" WHERE (((payments.FlexiblyAccPensRight)=1)) OR (((payments.FlexiblyAccPensRight)=True));")
        ' Moves positive UCFPLSNonTax amounts into NonTaxOrNICPmt; rows with zero or Null are left
        ' alone.
        ExecuteNoErr(Con, "UPDATE payments SET payments.NonTaxOrNICPmt = [UCFPLSNonTax] WHERE (((payments.UCFPLSNonTax)>0));")
        ' The remaining employees, with the flag 0, False or Null, get "CAPPEDDD", so every
        ' employee ends with a RegPaytTyp.
        ExecuteNoErr(Con, "UPDATE employees SET employees.RegPaytTyp = ""CAPPEDDD"" WHERE (((Employees.FlexiblyAccPensRight)=0 Or (Employees.FlexiblyAccPensRight)=False Or (Employees.FlexiblyAccPensRight) Is Null));")
        ExecuteNoErr(Con, "UPDATE employees SET RegTxblAmt = regPayAmount")
    End Sub

    Protected Sub Vers5to6(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Submissions ADD COLUMN SubToServer BIT")
    End Sub

    Protected Sub Vers6to7(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Payments ADD COLUMN ExtRef TEXT(50);")
    End Sub

    ''' <summary>
    ''' Does nothing when no password is set. Otherwise Con is closed first, because the exclusive
    ''' open below needs to be the only connection, and it is reopened afterwards so that UpgradeDB
    ''' can go on with it.
    ''' </summary>
    Protected Sub Vers7to8(ByVal Con As OleDbConnection, ByVal Dest As String)
        'If we have a password, remove it first as a work around for a MDB Database bug.
        'Will reapply the password later
        If m_Password <> "" Then
            Con.Close()
            Dim C As OleDbConnection = Nothing
            C = New OleDbConnection
            C.ConnectionString = BuildConStr(Dest, True)

            C.Open()
            Try
                Dim Cmd As New OleDbCommand
                Cmd.Connection = C
                ' The password is placed into the SQL text, and the statement runs only over the
                ' exclusive connection C, which Finally closes even when the statement fails.
                Cmd.CommandText = "ALTER DATABASE PASSWORD " & m_Password & " NULL"
                Cmd.ExecuteNonQuery()
            Finally
                C.Close()
            End Try
            Con.Open()
        End If
    End Sub

    Protected Sub Vers8to9(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Submissions ADD COLUMN TestServer BIT")
        ExecuteNoErr(Con, "ALTER TABLE Submissions ADD COLUMN TestInLive BIT")
    End Sub

    Protected Sub Vers9to10(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EAApplicable TEXT(1);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EAClaimed TEXT(1);")
    End Sub

    Protected Sub Vers10to11(ByVal Con As OleDbConnection)
        'add tables
        ExecuteNoErr(Con, "CREATE TABLE NESTContributionSchedules([ContSchedID] COUNTER PRIMARY KEY, [NESTEmployerID] LONG, [NESTGroupID] LONG, [NESTPaymentSourceID] LONG, [EPED] DATE, [Status] TEXT(50), [TotalAmount] CURRENCY, [ContRef] TEXT(100))")
        ExecuteNoErr(Con, "CREATE TABLE NESTEmployers([NESTEmployerID] COUNTER PRIMARY KEY, [NESTEmployerReferenceNumber] TEXT(12), [OrganizationName] TEXT(50), [EmployerStatus] TEXT(50), [NESTUserID] TEXT(255), [NESTPassword] TEXT(255), [PAYEOffNo] TEXT(50), [PAYEOffRef] TEXT(50))")
        ExecuteNoErr(Con, "CREATE TABLE NESTRecord([nrID] COUNTER PRIMARY KEY, [subID] LONG, [Surname] TEXT(50), [NINO] TEXT(50), [PenEarn] CURRENCY, [EmpCont] CURRENCY, [MbrCont] CURRENCY, [UniqueID] TEXT(50))")
        ExecuteNoErr(Con, "CREATE TABLE NESTSubmission([nsID] COUNTER PRIMARY KEY, [employerID] LONG, [subType] TEXT(50), [subDate] DATE, [IsSubmitted] BIT)")
    End Sub

    Protected Sub Vers11to12(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE NESTContributionSchedules ADD COLUMN EPSD DATETIME;")
        ExecuteNoErr(Con, "ALTER TABLE NESTContributionSchedules ADD COLUMN DueDate DATETIME;")
        ExecuteNoErr(Con, "ALTER TABLE NESTContributionSchedules ADD COLUMN PaymentSource TEXT(50);")
        ExecuteNoErr(Con, "ALTER TABLE NESTContributionSchedules ADD COLUMN Frequency TEXT(50);")
    End Sub

    Protected Sub Vers12to13(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Submissions ADD COLUMN doNotRequestResp BIT")
    End Sub

    Protected Sub Vers13to14(ByVal Con As OleDbConnection)
        ExecuteNoErr(Con, "ALTER TABLE Version ADD COLUMN SubmissionArchiveDate DATETIME;")
        ' Mirrors the Submissions columns added in earlier steps (MinDate, MaxDate, SubToServer,
        ' TestServer, TestInLive, doNotRequestResp) next to the base submission fields, with subID
        ' as a plain LONG key instead of a COUNTER.
        ExecuteNoErr(Con, "CREATE TABLE ArcSubmissions([subID] LONG PRIMARY KEY, [SubmissionType] TEXT(50), [SenderID] TEXT(50), [TimeStamp] DATETIME, [xmlFile] MEMO, [IRmark] TEXT(255), [Status] TEXT(50), [ClassString] TEXT(50), [documentRef] TEXT(50), [CorrelationID] TEXT(255), [RecFile] MEMO, [ErrorFile] MEMO, [MinDate] DATETIME, [MaxDate] DATETIME, [SubToServer] BIT, [TestServer] BIT, [TestInLive] BIT, [doNotRequestResp] BIT)")
    End Sub

    Protected Sub Vers14to15(ByVal Con As OleDbConnection)
        ' Adds one TEXT(200) Enc column for each of the 19 plain Payrolls fields copied below; the
        ' IncPB calls between groups of five advance the extra progress counted in UpgradeDB.
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncTaxRef TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncSelfAssUnTaxRef TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncCorpTaxRef TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncContactTtl TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncContactFore1 TEXT(200);")
        IncPB("Updating Database", 1)
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncContactFore2 TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncContactSur TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EnccontactTelNo TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncempName TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncempAddress1 TEXT(200);")
        IncPB("Updating Database", 1)
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncempAddress2 TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncempAddress3 TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncempAddress4 TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncempPostcode TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncAdd1 TEXT(200);")
        IncPB("Updating Database", 1)
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncAdd2 TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncAdd3 TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncAdd4 TEXT(200);")
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ADD COLUMN EncPostcode TEXT(200);")
        IncPB("Updating Database", 1)

        Dim PDR As OleDbDataReader = Nothing
        Dim Enc As New VELROLIXDataClasses.Encryptor
        Try
            ' Reads every payroll row with all 19 plain fields plus payrollID.
            PDR = GetRecordset(Con, "SELECT payrollID, TaxRef, SelfAssUnTaxRef, CorpTaxRef, ContactTtl, ContactFore1, ContactFore2, ContactSur, contactTelNo, empName, empAddress1, empAddress2, empAddress3, empAddress4, empPostcode, Add1, Add2, Add3, Add4, Postcode FROM Payrolls")
            IncPB("Updating Database", 1)
            Do While PDR.Read
                Dim Qry As String = "UPDATE Payrolls SET "
                ' Per row, Prms starts as Nothing and C at 0; AddToFlds extends the SQL and the
                ' parameter pairs together for each non-empty field.
                Dim Prms() As Object = Nothing
                Dim C As Integer = 0
                Dim ID As Long = GlobalProcs.CLongS("" & PDR.Item("payrollID"))

                ' "" & turns a Null field into an empty string, and AddToFlds skips empty values,
                ' so Null fields leave their Enc column Null.
                AddToFlds(Enc, Qry, Prms, C, "TaxRef", "" & PDR.Item("TaxRef"))
                AddToFlds(Enc, Qry, Prms, C, "SelfAssUnTaxRef", "" & PDR.Item("SelfAssUnTaxRef"))
                AddToFlds(Enc, Qry, Prms, C, "CorpTaxRef", "" & PDR.Item("CorpTaxRef"))
                AddToFlds(Enc, Qry, Prms, C, "ContactTtl", "" & PDR.Item("ContactTtl"))
                AddToFlds(Enc, Qry, Prms, C, "ContactFore1", "" & PDR.Item("ContactFore1"))
                AddToFlds(Enc, Qry, Prms, C, "ContactFore2", "" & PDR.Item("ContactFore2"))
                AddToFlds(Enc, Qry, Prms, C, "ContactSur", "" & PDR.Item("ContactSur"))
                AddToFlds(Enc, Qry, Prms, C, "contactTelNo", "" & PDR.Item("contactTelNo"))
                AddToFlds(Enc, Qry, Prms, C, "empName", "" & PDR.Item("empName"))
                AddToFlds(Enc, Qry, Prms, C, "empAddress1", "" & PDR.Item("empAddress1"))
                AddToFlds(Enc, Qry, Prms, C, "empAddress2", "" & PDR.Item("empAddress2"))
                AddToFlds(Enc, Qry, Prms, C, "empAddress3", "" & PDR.Item("empAddress3"))
                AddToFlds(Enc, Qry, Prms, C, "empAddress4", "" & PDR.Item("empAddress4"))
                AddToFlds(Enc, Qry, Prms, C, "empPostcode", "" & PDR.Item("empPostcode"))
                AddToFlds(Enc, Qry, Prms, C, "Add1", "" & PDR.Item("Add1"))
                AddToFlds(Enc, Qry, Prms, C, "Add2", "" & PDR.Item("Add2"))
                AddToFlds(Enc, Qry, Prms, C, "Add3", "" & PDR.Item("Add3"))
                AddToFlds(Enc, Qry, Prms, C, "Add4", "" & PDR.Item("Add4"))
                AddToFlds(Enc, Qry, Prms, C, "Postcode", "" & PDR.Item("Postcode"))

                ' A row with every field empty gets no UPDATE. The numeric ID is placed straight
                ' into the WHERE clause, while the field values travel as parameters.
                If C > 0 Then
                    Qry &= " WHERE PayrollID=" & ID
                    Execute(Con, Qry, Prms)
                End If
                IncPB("Updating Database", 1)
            Loop
            ' Closed before the drops below, which alter the table this reader was reading.
            PDR.Close()
            IncPB("Updating Database", 1)

            ' The plain columns are dropped only after every row has been copied. DeleteField
            ' uses Execute, so a missing column throws and the remaining drops are skipped.
            ' Any failure in this block is rethrown, so UpgradeDB keeps the old version and the
            ' step runs again on the next start.
            DeleteField(Con, "Payrolls", "TaxRef")
            DeleteField(Con, "Payrolls", "SelfAssUnTaxRef")
            DeleteField(Con, "Payrolls", "CorpTaxRef")
            DeleteField(Con, "Payrolls", "ContactTtl")
            DeleteField(Con, "Payrolls", "ContactFore1")
            IncPB("Updating Database", 1)
            DeleteField(Con, "Payrolls", "ContactFore2")
            DeleteField(Con, "Payrolls", "ContactSur")
            DeleteField(Con, "Payrolls", "contactTelNo")
            DeleteField(Con, "Payrolls", "empName")
            DeleteField(Con, "Payrolls", "empAddress1")
            IncPB("Updating Database", 1)
            DeleteField(Con, "Payrolls", "empAddress2")
            DeleteField(Con, "Payrolls", "empAddress3")
            DeleteField(Con, "Payrolls", "empAddress4")
            DeleteField(Con, "Payrolls", "empPostcode")
            DeleteField(Con, "Payrolls", "Add1")
            IncPB("Updating Database", 1)
            DeleteField(Con, "Payrolls", "Add2")
            DeleteField(Con, "Payrolls", "Add3")
            DeleteField(Con, "Payrolls", "Add4")
            DeleteField(Con, "Payrolls", "Postcode")
            ' ECON is dropped with the other fields but was never copied to an Enc column.
            DeleteField(Con, "Payrolls", "ECON")
            IncPB("Updating Database", 1)

        Catch Ex As Exception
            ' Throw without an argument rethrows the same exception to UpgradeDB after the reader
            ' is closed.
            If PDR IsNot Nothing Then PDR.Close()
            Throw
        End Try

    End Sub

    Protected Sub Vers15to16(ByVal Con As OleDbConnection)
        ' Changes the type of EncSenderPassword to MEMO; if that column is absent the error is
        ' ignored.
        ExecuteNoErr(Con, "ALTER TABLE Payrolls ALTER COLUMN EncSenderPassword MEMO;")
    End Sub

    Private Sub DeleteField(ByVal Con As OleDbConnection, ByVal Tbl As String, ByVal Fld As String)
        ' The restriction array is catalog, schema, index name, type, table, so this finds an
        ' index on Tbl whose name equals the field name.
        Dim Ind As DataTable = Con.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, New Object() {Nothing, Nothing, Fld, Nothing, Tbl})
        Dim IsIndex As Boolean = False
        Dim Q As String
        For Each IRw As DataRow In Ind.Select()
            IsIndex = True
        Next
        ' Jet refuses to drop a column that is part of an index, so a matching index is dropped
        ' first; both statements use Execute, so failures propagate.
        If IsIndex Then
            Q = "DROP INDEX " & Fld & " ON " & Tbl
            Execute(Con, Q)
        End If

        Q = "ALTER TABLE " & Tbl & " DROP COLUMN " & Fld
        Execute(Con, Q)

    End Sub

    ''' <summary>
    ''' Empty values are skipped. Otherwise "EncNm=[PRM_EncNm]" is appended, with a comma before
    ''' every field after the first, and C counts the fields added.
    ''' </summary>
    Private Sub AddToFlds(ByVal Enc As VELROLIXDataClasses.Encryptor, ByRef Qry As String, ByRef Prms() As Object, ByRef C As Integer, ByVal Nm As String, ByVal Val As String)
        If Val <> "" Then
            Qry &= GlobalProcs.IIf((C > 0), ", ", "") & "Enc" & Nm & "=[PRM_Enc" & Nm & "]"
            C += 1

            ' Prms grows by two slots per field: first call NI=1, giving slots 0..1; next call
            ' NI=3, giving slots 2..3. With TaxRef and Add1 set, Prms becomes {"PRM_EncTaxRef",
            ' enc1, "PRM_EncAdd1", enc2}, in the same order as the placeholders, which OleDb needs
            ' for positional binding.
            Dim NI As Integer = 1
            If Prms IsNot Nothing Then NI = UBound(Prms) + 2
            ReDim Preserve Prms(NI)
            '(param name)
            Prms(NI - 1) = "PRM_Enc" & Nm
            ' The value is stored encrypted by Enc.EncryptString.
            Prms(NI) = Enc.EncryptString(Val, "ENCRYPTION_KEY_PLACEHOLDER") '(param value) encrypted
        End If
    End Sub

    ''' <summary>
    ''' Creates the form when needed, prefixes the label with "Converting File", and keeps the
    ''' maximum at least 1 so that zero or negative counts are allowed; unlike ResetPB, this also
    ''' shows the form.
    ''' </summary>
    Protected Sub ShowPB(ByVal M As String, ByVal I As Integer)
        If SS Is Nothing Then SS = New SplashScreen1()
        SS.Cursor = Cursors.WaitCursor
        SS.Label1.Text = "Converting File" & vbNewLine & M
        If I > 0 Then SS.ProgressBar1.Maximum = I Else SS.ProgressBar1.Maximum = 1
        SS.ProgressBar1.Value = 0
        Application.DoEvents()
        SS.Show()
    End Sub

    ''' <summary>
    ''' Resets label and bar on the existing or a new form but does not call Show, so a form created
    ''' here stays hidden unless ShowPB shows it.
    ''' </summary>
    Protected Sub ResetPB(ByVal M As String, ByVal I As Integer)
        If SS Is Nothing Then SS = New SplashScreen1()
        SS.Cursor = Cursors.WaitCursor
        SS.Label1.Text = M
        If I > 0 Then SS.ProgressBar1.Maximum = I Else SS.ProgressBar1.Maximum = 1
        SS.ProgressBar1.Value = 0
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Hands the step to the form's own IncPB and is a no-op before any form exists.
    ''' </summary>
    Protected Sub IncPB(ByVal M As String, ByVal I As Integer)
        If SS IsNot Nothing Then SS.IncPB(M, I)
    End Sub

    ''' <summary>
    ''' Clears SS so that the next ShowPB or ResetPB builds a fresh form.
    ''' </summary>
    Protected Sub ClosePB()
        If SS IsNot Nothing Then
            SS.Cursor = Cursors.Default
            SS.Close()
        End If
        SS = Nothing
    End Sub

#Region " Supporting Classes "
    ''' <summary>
    ''' Holds a submission's identifiers and file names, all as strings.
    ''' </summary>
    Protected Class Submission
        Public SubID As String
        Public Type As String
        Public TimeStamp As String
        Public FileName As String
        Public RecFileName As String
    End Class

    ''' <summary>
    ''' Holds one value, TYED, as a string.
    ''' </summary>
    Protected Class YearEnds
        Public TYED As String
    End Class

#End Region
End Class
