''' <summary>
''' Resolves file locations for the application. A product name is read from appName.txt beside the
''' executable. The two settings properties build paths from the machine-wide application data
''' folder, the assembly's company name and that product name. Each settings property returns ""
''' when the product name is empty or the file does not exist, so callers must treat "" as no file.
''' </summary>
Public Class Locations

    Public ReadOnly Property _ProductName() As String
        Get
            Dim Pn As String
            Dim applicationFile As String = My.Application.Info.DirectoryPath
            If Not (applicationFile.EndsWith("\")) Then applicationFile &= "\"
            applicationFile &= "appName.txt"
            ' If appName.txt is missing, the product name is "", so both settings properties
            ' return "".
            If (My.Computer.FileSystem.FileExists(applicationFile)) Then
                Dim PnOrg As String = My.Computer.FileSystem.ReadAllText(applicationFile)
                If PnOrg <> "" Then
                    ' CR, LF and tab are removed everywhere in the text, not only at the ends, so
                    ' "App" + CRLF + "X" becomes "AppX"; a file holding only whitespace yields "".
                    PnOrg = PnOrg.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "").Trim
                End If
                Pn = PnOrg
            Else
                Pn = ""
            End If
            Return Pn
        End Get
    End Property
    Public ReadOnly Property SettingsFile() As String
        Get
            Dim applicationFile As String = ""
            Dim Pn As String = _ProductName

            ' With company C and product P the result is
            ' CommonApplicationData\C\P\Settings\xml\Settings.xml.
            If Pn <> "" Then
                applicationFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                If Not (applicationFile.EndsWith("\")) Then applicationFile &= "\"

                applicationFile &= My.Application.Info.CompanyName
                applicationFile &= "\" & Pn
                If Right(applicationFile, 1) <> "\" Then applicationFile &= "\"
                applicationFile &= "Settings\xml\Settings.xml"
                ' The path is returned only if the file already exists; nothing is created here.
                If Not My.Computer.FileSystem.FileExists(applicationFile) Then applicationFile = ""
            End If
            Return applicationFile
        End Get
    End Property

    Public ReadOnly Property UserSettingsFile() As String
        Get
            Dim applicationFile As String = ""
            Dim Pn As String = _ProductName
            If Pn <> "" Then
                applicationFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                If Not (applicationFile.EndsWith("\")) Then applicationFile &= "\"

                applicationFile &= My.Application.Info.CompanyName
                applicationFile &= "\" & Pn
                If Right(applicationFile, 1) <> "\" Then applicationFile &= "\"
                ' Same layout as SettingsFile; only the file name differs.
                applicationFile &= "Settings\xml\UserSettings.xml"
                If Not My.Computer.FileSystem.FileExists(applicationFile) Then applicationFile = ""
            End If
            Return applicationFile
        End Get
    End Property

End Class
