Imports VELROLIXProxySet
Imports Xunit

Public Class ProxySettingsTests

    Private Shared Function NewUserSettingsFile() As String
        Dim F As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(F, "<?xml version=""1.0"" encoding=""utf-8""?><HSDRTI><Locations><Payroll Type=""Std"" /></Locations></HSDRTI>")
        Return F
    End Function

    ' What the form's Save writes is what the web calls read back from the user settings file.
    <Fact>
    Public Sub StoredProxyRoundTripsThroughUserSettings()
        Dim USF As String = NewUserSettingsFile()
        Assert.Equal(Settings.ProxyOptions.NoProxy, Settings.ProxyOption(USF))

        Settings.ProxyOption(USF) = Settings.ProxyOptions.ApplicationStored
        Settings.ProxyServer(USF) = "proxy.lan"
        Settings.ProxyPort(USF) = "3128"

        Assert.Equal(Settings.ProxyOptions.ApplicationStored, Settings.ProxyOption(USF))
        Assert.Equal("proxy.lan", Settings.ProxyServer(USF))
        Assert.Equal("3128", Settings.ProxyPort(USF))
        Dim Px As New Net.WebProxy(Settings.AppPCProxy(USF))
        Assert.Equal(New Uri("http://proxy.lan:3128/"), Px.Address)
        ' the rest of the user settings is kept
        Dim Doc As New Xml.XmlDocument
        Doc.Load(USF)
        Assert.NotNull(Doc.SelectSingleNode("HSDRTI/Locations/Payroll[@Type='Std']"))
        IO.File.Delete(USF)
    End Sub

    ' This computer's proxy: a URL with credentials, or a per-scheme list, gives the http server and port.
    <Fact>
    Public Sub ComputerProxyIsReadFromItsSetting()
        Dim Was As String = Environment.GetEnvironmentVariable("http_proxy")
        Try
            Environment.SetEnvironmentVariable("http_proxy", "http://user:pw@px.local:8080/")
            Assert.Equal("px.local", DefaultProxys.GetProxyServerName)
            Assert.Equal("8080", DefaultProxys.GetProxyServerPort)
            Environment.SetEnvironmentVariable("http_proxy", "ftp=f.local:21;http=h.local:81;https=s.local:443")
            Assert.Equal("h.local:81", Settings.PCProxy)
        Finally
            Environment.SetEnvironmentVariable("http_proxy", Was)
        End Try
    End Sub

End Class
