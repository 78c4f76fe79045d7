''' <summary>
''' What the payroll import keeps between openings of its menu: the program's settings it works
''' with, the file chosen and, once validated, the importer holding its rows.
''' </summary>
Public Class RefsCol
    Public AppSettingsPath As String
    Public UserSettingsFile As String
    Public AdvSetting As VELROLIXAdvancedSettings.AdvSettings
    Public PAYROLLFolder As String
    Public DataCon As AlveNia.DataConnection
    Public xmlPath As String
    Public AppRef As String
    Public File As String = ""
    Public Importer As cPRImport

    Public Sub New(ByVal fAppSettingsPath As String, ByVal fUserSettingsFile As String, ByVal fAdvSetting As VELROLIXAdvancedSettings.AdvSettings, ByVal fPAYROLLFolder As String, ByVal fDataCon As AlveNia.DataConnection, ByVal fxmlPath As String, ByVal fAppRef As String)
        AppSettingsPath = fAppSettingsPath
        UserSettingsFile = fUserSettingsFile
        AdvSetting = fAdvSetting
        PAYROLLFolder = fPAYROLLFolder
        DataCon = fDataCon
        xmlPath = fxmlPath
        AppRef = fAppRef
    End Sub

    Public Sub OpenDoc(ByVal F As String)
        File = F
        Importer = Nothing
    End Sub

    ''' <summary>Reads and checks the chosen file; True when its rows are ready to import.</summary>
    Public Function Validate(ByVal PB As ProgressBar, ByVal Lbl As Label) As Boolean
        Importer = Nothing
        If File = "" Then
            MsgBox("Please import a file first.", MsgBoxStyle.Exclamation, "   Validate")
            Return False
        End If
        Dim Imp As New cPRImport(AdvSetting, DataCon)
        Imp.PB = PB
        Imp.Lbl = Lbl
        If Imp.ProcessSheet(File, File.EndsWith(".csv", StringComparison.OrdinalIgnoreCase)) Then Importer = Imp
        Return Importer IsNot Nothing
    End Function

    ''' <summary>Imports the validated rows; True when payrolls were saved.</summary>
    Public Function ImportData() As Boolean
        If Importer Is Nothing Then
            MsgBox("Please validate the file first.", MsgBoxStyle.Exclamation, "   Import Payrolls")
            Return False
        End If
        If Not Importer.ImportData() Then Return False
        Importer = Nothing
        Return True
    End Function

End Class
