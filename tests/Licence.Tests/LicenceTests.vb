Imports IxneTo
Imports Xunit

' A fresh licence store per test (its own SerialRegPath), the shipped Settings.xml laid where
' cLicence reads the server addresses, and the licence server stand-in started in this process.
Public Class LicenceTests
    Implements IDisposable

    Private Const AppRef As String = "LICTESTS"
    Private ReadOnly RegPath As String = "LicenceTests-" & Guid.NewGuid.ToString("N")
    Private Shared ServerStarted As Boolean

    Public Sub New()
        If Not ServerStarted Then
            ' A stand-in already listening on the port (started by hand) serves the tests instead.
            Try
                LicenceServer.LicenceServer.Start()
            Catch ex As Exception When TypeOf ex Is Net.Sockets.SocketException OrElse TypeOf ex Is Net.HttpListenerException
            End Try
            ServerStarted = True
        End If
        Dim SF As String = New FileLicense().URL_SettingsFile(AppRef).Replace("\"c, IO.Path.DirectorySeparatorChar)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(SF))
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.xml"), SF, True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim P As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), RegPath)
        If IO.Directory.Exists(P) Then IO.Directory.Delete(P, True)
        If IO.File.Exists(P & "\Licence.xml") Then IO.File.Delete(P & "\Licence.xml")
    End Sub

    Private Function NewLicence() As cLicence
        Return New cLicence With {.SerialRegPath = RegPath, .AppRef = AppRef, .AppName = "RTI Submission", .AppPath = AppDomain.CurrentDomain.BaseDirectory, .Version = "1"}
    End Function

    ' A licence as the licence form stores it: serial, key (PIN at 11-15), full key and last-run code.
    Private Function Store(ByVal Serial As String, ByVal Key As String) As FileLicense
        Dim F As New FileLicense With {.SerialRegPath = RegPath, .AppRef = AppRef}
        F.License("serialNo") = Serial
        F.WriteLicenseDetails(Key & "-ZZZZZZ-" & Mid(Replace(Serial, "-", ""), 21), Key, "", "", "", "", "", Mid(Key, 11, 5))
        F.Setting("LD", False) = "150126"
        Return F
    End Function

    ' No licence: the licence form opens at each check (the user cancels it), the start runs as a
    ' trial that is not licensed, and once the seven days are over the check fails outright.
    <Fact>
    Public Sub NoLicenceIsNotLicensed()
        Dim T As New Timer With {.Interval = 200}
        Dim Shown As Boolean = False
        AddHandler T.Tick, Sub()
                               For Each Fm As Form In Application.OpenForms
                                   If TypeOf Fm Is license Then Shown = True : Fm.Close() : Exit For
                               Next
                           End Sub
        T.Start()
        Dim L As cLicence = NewLicence()
        Assert.True(L.CheckLicence())
        Assert.True(Shown)
        Assert.False(L.ProgramLicensed)
        Assert.StartsWith("Unlicensed Product", L.LicenseNumber)
        Assert.Equal("", L.ReadLicenceFile())

        Dim F As New FileLicense With {.SerialRegPath = RegPath}
        F.Setting("", False) = Format(Now.Date.AddDays(-8), "yyyyMMdd")
        L = NewLicence()
        Assert.False(L.CheckLicence())
        T.Stop()
        Assert.False(L.ProgramLicensed)
        Assert.Equal("Unlicensed Product", L.LicenseNumber)
    End Sub

    ' A key that does not belong to the stored serial is refused offline, before any server call.
    <Fact>
    Public Sub TamperedKeyIsNotLicensed()
        Store("12345-ABCDE-67890-FGHJK-1A2B3C4", "A1B2C3D4E520001F6G7H8J9K0")
        Dim L As cLicence = NewLicence()
        L.CheckLicence()
        Assert.False(L.ProgramLicensed)
        Assert.StartsWith("Unlicensed Product", L.LicenseNumber)
    End Sub

    ' The stand-in refuses the due online test, the expiry date and the revoke; nothing it refused
    ' is stored and the licence stays in place.
    <Fact>
    Public Sub ServerRefusalFailsTheCheck()
        Dim F As FileLicense = Store("12345-ABCDE-67890-FGHJK-1A2B3C4", "A1B2C3D4E520001F6G7H8J9K0")
        Dim FullKey As String = F.License("FullLicenseKey")
        Dim L As cLicence = NewLicence()
        Assert.False(L.PerformCheckTest())
        Assert.True(L.FailedCheckTests)
        F.UpdateLic()
        Assert.Equal(FullKey, F.License("FullLicenseKey"))

        L.RefreshExpiryDate()
        F.UpdateLic()
        Assert.Equal("", F.License("CurrExpDate"))

        Dim Msg As New Label
        L.MsgTxtBox = Msg
        L.LicenseNumber = Replace(L.ReadLicenceFile(), "-", "")
        Assert.False(L.OnlineRevoke(L.ReadSerialNo(), L.PinNo))
        Assert.Contains("not registered", Msg.Text)
        Assert.NotEqual("", L.ReadLicenceFile())
    End Sub

    ' The revoke code 016 shows is made from the stored serial and PIN: five groups of six, and a
    ' different serial or PIN gives a different code.
    <Fact>
    Public Sub RevokeCodeComesFromTheLicence()
        Store("12345-ABCDE-67890-FGHJK-1A2B3C4", "A1B2C3D4E520001F6G7H8J9K0")
        Dim L As cLicence = NewLicence()
        L.ReadLicenceFile()
        Dim Code As String = L.GenerateRevokeCode(L.ReadSerialNo(), L.PinNo)
        Assert.Matches("^([0-9A-Z]{6}-){4}[0-9A-Z]{6}$", Code)
        Assert.Equal(Code, L.GenerateRevokeCode("12345ABCDE67890FGHJK1A2B3C4", "20001"))
        Assert.NotEqual(Code, L.GenerateRevokeCode("12345ABCDE67890FGHJ01A2B3C4", "20001"))
        Assert.NotEqual(Code, L.GenerateRevokeCode("12345ABCDE67890FGHJK1A2B3C4", "20002"))
    End Sub

End Class
