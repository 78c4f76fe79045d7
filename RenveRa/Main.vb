Imports System.Environment
Imports BraroLix
Imports System.Windows.Forms

Module Main

    ''' <summary>
    ''' Joins the common application data folder, the company name and the product name. The result
    ''' has no trailing backslash, which AppSettingsPath relies on when it appends "\Settings".
    ''' </summary>
    Public ReadOnly Property AppDataPath As String
        Get
            AppDataPath = GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            If Not AppDataPath.EndsWith("\") Then AppDataPath &= "\"
            AppDataPath &= My.Application.Info.CompanyName
            AppDataPath &= "\" & ProductName
        End Get

    End Property

    Public ReadOnly Property AppSettingsPath As String
        Get
            AppSettingsPath = AppDataPath & "\Settings"

        End Get
    End Property

    ''' <summary>
    ''' Always ends in "\xml\", so UserSettingsFile and SettingsFile just append a file name.
    ''' </summary>
    Public ReadOnly Property xmlPath As String
        Get
            xmlPath = AppSettingsPath
            If Microsoft.VisualBasic.Right(xmlPath, 1) <> "\" Then
                xmlPath &= "\"
            End If
            xmlPath &= "xml\"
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

End Module
