Imports IxneTo
Imports BraroLix
Imports System.IO
Imports System.Windows.Forms
Imports System.Environment
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic

''' <summary>
''' The module's public fields are shared state, so SetDetails must run before GetLic, IsLicensed or
''' GetVersionNumber, because those read the ProductName, AppRef and APP_REF values it assigns.
''' </summary>
Module Licensing

    Public PinNo As String
    Public LicNo As String
    Public SerNo As String
    Public ProgramLicensed As Boolean
    Public AppTypeRef As String
    Public ProductName As String


    Public Const INS_REF As String = "SOFTWARE\SettingVELROLIX"
    ''' <summary>
    ''' This is not a constant because SetDetails overwrites it for EXPBEN. GetLic passes it as the
    ''' registry path for the serial, so it must hold the right key before any licence object is
    ''' built.
    ''' </summary>
    Public APP_REF As String = "SOFTWARE\Valvatec Software\RTISub"


    ''' <summary>
    ''' ElreVex (008) calls this without T: the expenses and benefits product, EXPBEN, whose licence
    ''' is kept under its own key.
    ''' </summary>
    Public Sub SetDetails(Optional ByVal T As String = "EXPBEN")
        ' UCase makes the match case-insensitive. An unrecognised code throws before any
        ' assignment, so the fields keep whatever an earlier call set.
        Select Case UCase(T)
            Case "P", "PRO", "RTIPRO"
                ProductName = "RTI Submission"
                AppRef = "RTIPRO1"
                AppName = "RTI Pro"
                AppTypeRef = "PRO"
            Case "L", "LITE", "RTILITE"
                ProductName = "RTI Submission"
                AppRef = "RTILITE1"
                AppName = "RTI Lite"
                AppTypeRef = "LITE"
            Case "" 'Unlicensed
                ProductName = "RTI Submission"
                AppRef = "RTISUB"
                AppName = "RTI Submission"
                AppTypeRef = ""
            Case "EXPBEN"
                ProductName = "Expenses and Benefits Submissions"
                AppRef = "EXPBEN"
                AppName = "Expenses and Benefits Submissions"
                AppTypeRef = ""
                ' Only this branch changes APP_REF and no branch restores it, so calling with
                ' EXPBEN and then PRO keeps the ElreVex key.
                APP_REF = "SOFTWARE\Valvatec Software\ElreVex"
            Case Else
                Throw New Exception("Invalid Application")
        End Select
    End Sub

    Public AppRef As String
    Public AppName As String

    Public Sub RefreshExpDateFromServer()
        GetLic.RefreshExpiryDate()
    End Sub


    ''' <summary>
    ''' LicNo, SerNo and both flags are reset first while PinNo is left as it was, so every failure
    ''' path returns False with empty numbers. Each failed check, unlicensed result or exception
    ''' shows the about dialog modally.
    ''' </summary>
    Public Function IsLicensed() As Boolean

        LicNo = ""
        SerNo = ""
        IsLicensed = False
        ProgramLicensed = False
        Try
            Dim Lic As IxneTo.cLicence
            Lic = GetLic()
            If Lic.CheckLicence() Then
                ' Licensed state comes from the licence object's own ProgramLicensed flag, not
                ' from CheckLicence's return value, which only decides whether the flag is read at
                ' all.
                IsLicensed = Lic.ProgramLicensed
                ProgramLicensed = Lic.ProgramLicensed


                If IsLicensed Then
                    PinNo = Lic.PinNo
                    LicNo = InsertDashes(Lic.LicenseNumber)
                    SerNo = InsertDashes(Lic.SerialNumber)
                Else
                    LicNo = ""
                    SerNo = ""
                    aboutVELROLIX.ShowDialog()
                    
                End If
            Else
                aboutVELROLIX.ShowDialog()
                
            End If
            Lic = Nothing
        Catch ex As Exception
            aboutVELROLIX.ShowDialog()
        End Try
    End Function
		
	
	
    ''' <summary>
    ''' Splits S into five-character groups joined by dashes. For example, "ABCDE12345XY" gives
    ''' "ABCDE", then "ABCDE-12345", then "ABCDE-12345-XY", and an empty input returns an empty
    ''' string.
    ''' </summary>
    Private Function InsertDashes(ByVal S As String) As String
        Dim Ans As String = ""
        With S
            Dim i As Long = 1
            Do While i <= Len(S)
                If Not Ans = "" Then
                    Ans = Ans & "-"
                End If
                Ans = Ans & Mid(S, i, 5)
                i = i + 5
            Loop
        End With
        Return Ans
    End Function
	
    ''' <summary>
    ''' Builds a new licence object on every call from the module's current fields. All RTI variants
    ''' share the RTISUB app reference, while EXPBEN keeps its own.
    ''' </summary>
    Private Function GetLic() As IxneTo.cLicence
        Dim L As New IxneTo.cLicence
        L.SerialRegPath = APP_REF
        L.AppPath = Application.StartupPath
        L.PinName = ProductName
        L.AppRef = If(AppRef = "EXPBEN", AppRef, "RTISUB")
        L.AppName = ProductName
        L.Version = "1"
        L.FullVersion = GetVersionNumber()
        L.IsUserNoReq = False

        ' The payload file is attached only when it exists. Main.xmlPath is concatenated without a
        ' separator, so it must already end with one.
        If My.Computer.FileSystem.FileExists(Main.xmlPath & "submissions") Then
            L.PayloadFilePath = Main.xmlPath & "submissions"
        End If

        Return L
    End Function


    Public Sub KillLic()
        Dim L As IxneTo.cLicence
        L = GetLic()
        ' Only LicNo is cleared here, so SerNo, PinNo and ProgramLicensed keep their values until
        ' IsLicensed runs again.
        LicNo = ""
        L.ResetLicence()
    End Sub


    Public Sub DelLic()
        Dim lic As IxneTo.cLicence
        lic = GetLic()
        LicNo = ""
        lic.KillLicenceFile()
    End Sub

    Public Function CheckTest() As Boolean
        ' Starts as True and is set back to True when the check throws, so only an explicit False
        ' result shows the warning and reports failure.
        CheckTest = True
        Try
            CheckTest = GetLic().PerformCheckTest()
            If Not CheckTest Then
                MsgBox("The License could not be validated.", MsgBoxStyle.Exclamation, "License Validation")
            End If
        Catch ex As Exception
            CheckTest = True
        End Try
    End Function

    Public Function GetVersionNumber() As String
        GetVersionNumber = "99.99.99.99"
        Dim Path As String = My.Application.Info.DirectoryPath

        ' Adds a trailing separator so the executable name appends as a file inside the folder,
        ' not onto the folder name.
        If Not Path.EndsWith("\") Then Path &= "\"

        Path &= If(AppRef = "EXPBEN", "ElreVex.exe", "RTISub.exe")


        If My.Computer.FileSystem.FileExists(Path) Then
            Dim FileVersionInfo As System.Diagnostics.FileVersionInfo
            FileVersionInfo = FileVersionInfo.GetVersionInfo(Path)
            GetVersionNumber = FileVersionInfo.ProductMajorPart & "." & FileVersionInfo.ProductMinorPart & "." & FileVersionInfo.ProductBuildPart & "." & FileVersionInfo.ProductPrivatePart

        End If

    End Function

End Module
