Imports System.IO
Imports System.Xml

''' <summary>
''' A backup as the Tools menu makes it: the user settings, the mappings, the payrolls database
''' and the documents folder, copied into a new folder under the backup folder that the settings
''' name (HSDRTI/Locations/Backup). The names inside are the ones RTIRestore looks for.
''' </summary>
Public Class cBackUp
    Public Property AppDataPath As String = ""
    Public Property UserSettings As String = ""
    Public Property AppName As String = ""

    Protected m_Location As String = ""

    ''' <summary>
    ''' The folder the last BackUpProcess filled.
    ''' </summary>
    Public ReadOnly Property Location As String
        Get
            Return m_Location
        End Get
    End Property

    ''' <summary>
    ''' The folder the next backup goes to: "AppName yyyyMMdd" in the backup folder, with "-001",
    ''' "-002" and so on added for a later backup on the same day.
    ''' </summary>
    Public ReadOnly Property NextLocation As String
        Get
            Dim Fldr As String = Setting("HSDRTI/Locations/Backup")
            ' The folder Properties.BackUpFolder gives when none is set; it stores a drive root as "C:".
            If Fldr = "" Then Fldr = "C:\RTI Backup"
            If Right(Fldr, 1) = ":" Then Fldr &= "\"
            Dim Nm As String = Path.Combine(Fldr, AppName & " " & Format(Today, "yyyyMMdd"))
            Dim Result As String = Nm
            Dim No As Integer = 0
            Do While Directory.Exists(Result)
                No += 1
                Result = Nm & "-" & Format(No, "000")
            Loop
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' False when the settings file or the database can't be copied; the caller tells the user.
    ''' </summary>
    Public Function BackUpProcess() As Boolean
        Try
            Dim Dest As String = NextLocation
            Directory.CreateDirectory(Dest)
            File.Copy(UserSettings, Path.Combine(Dest, "Usersettings.xml"))
            Dim Mappings As String = Path.Combine(Path.GetDirectoryName(UserSettings), "Mappings.xml")
            If File.Exists(Mappings) Then File.Copy(Mappings, Path.Combine(Dest, "Mappings.xml"))
            ' An alternative database keeps its own name, which the backup's settings still give.
            Dim DB As String = Setting("HSDRTI/Locations/Payroll")
            Select Case UCase(Setting("HSDRTI/Locations/Payroll/@Type"))
                Case "A", "ALT", "ALTERNATIVE"
                Case Else
                    DB = ""
            End Select
            If DB = "" Then DB = Path.Combine(AppDataPath, "Settings", "Database", "Payrolls.mdb")
            File.Copy(DB, Path.Combine(Dest, Path.GetFileName(DB)))
            Dim Docs As String = Setting("HSDRTI/Folders/DOCS")
            If Docs = "" Then Docs = Path.Combine(AppDataPath, "UserDocs")
            Directory.CreateDirectory(Path.Combine(Dest, "Documents"))
            If Directory.Exists(Docs) Then My.Computer.FileSystem.CopyDirectory(Docs, Path.Combine(Dest, "Documents"), True)
            m_Location = Dest
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A value of the user settings file; "" when the file or the node is missing.
    ''' </summary>
    Protected Function Setting(ByVal XPath As String) As String
        If Not File.Exists(UserSettings) Then Return ""
        Dim Doc As New XmlDocument
        Doc.Load(UserSettings)
        Dim Nd As XmlNode = Doc.SelectSingleNode(XPath)
        If Nd Is Nothing Then Return ""
        Return Nd.InnerText
    End Function
End Class
