''' <summary>
''' The NEST employer document the import menu works on: the file picked, its importer once
''' validated, and the settings the importer is made with.
''' </summary>
Public Class RefsCol
    Public AppSettingsPath As String
    Public UserSettingsFile As String
    Public AdvSettings As VELROLIXAdvancedSettings.AdvSettings
    Public Folder As String
    Public DataCon As AlveNia.DataConnection
    Public xmlPath As String
    Public AppRef As String
    Public File As String = ""
    Public Validated As Boolean = False
    Private Importer As cNestImport

    Public Sub New(ByVal fAppSettingsPath As String, ByVal fUserSettingsFile As String, ByVal fAdvSettings As VELROLIXAdvancedSettings.AdvSettings, ByVal fFolder As String, ByVal fDataCon As AlveNia.DataConnection, ByVal fxmlPath As String, ByVal fAppRef As String)
        AppSettingsPath = fAppSettingsPath
        UserSettingsFile = fUserSettingsFile
        AdvSettings = fAdvSettings
        Folder = fFolder
        DataCon = fDataCon
        xmlPath = fxmlPath
        AppRef = fAppRef
    End Sub

    Public ReadOnly Property IsCSV As Boolean
        Get
            Return LCase(System.IO.Path.GetExtension(File)) = ".csv"
        End Get
    End Property

    Public Sub OpenDoc(ByVal F As String)
        File = F
        Validated = False
        Importer = Nothing
    End Sub

    ''' <summary>Reads and checks the file; True when every row may be imported.</summary>
    Public Function Validate(ByVal PB As ProgressBar, ByVal Lbl As Label) As Boolean
        Importer = New cNestImport(AdvSettings, DataCon, xmlPath, AppRef, Folder)
        Importer.PB = PB
        Importer.Lbl = Lbl
        Importer.Sheet = 1
        Importer.CSV_Delimeter = ","
        Importer.CSV_IncHdrs = True
        If AdvSettings IsNot Nothing Then Importer.CSV_DateForm = AdvSettings.DateFormat
        Validated = Importer.ProcessSheet(File, IsCSV)
        Return Validated
    End Function

    ''' <summary>Saves the validated rows as NEST employers; True when they were saved.</summary>
    Public Function ImportData() As Boolean
        If Not Validated Then Return False
        Return Importer.ImportData()
    End Function
End Class
