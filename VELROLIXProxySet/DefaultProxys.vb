''' <summary>
''' The proxy this computer is set to use: the Internet Settings ProxyServer when ProxyEnable is
''' on, else the http_proxy environment variable (where Mono takes the system proxy from).
''' </summary>
Public Module DefaultProxys

    Public Function GetProxyServerName() As String
        Dim S As String = PCProxyAddress()
        If InStrRev(S, ":") > 0 Then S = Left(S, InStrRev(S, ":") - 1)
        Return S
    End Function

    ''' <summary>
    ''' 80 when the setting names no port, "" when no proxy is set.
    ''' </summary>
    Public Function GetProxyServerPort() As String
        Dim S As String = PCProxyAddress()
        If InStrRev(S, ":") > 0 Then Return Mid(S, InStrRev(S, ":") + 1)
        Return IIf(S = "", "", "80")
    End Function

    ''' <summary>
    ''' "server:port" of the http proxy; a per-scheme list ("http=a:1;https=b:2") gives its http
    ''' entry, or "" when it has none.
    ''' </summary>
    Private Function PCProxyAddress() As String
        Dim S As String = ""
        Using K As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings")
            If K IsNot Nothing AndAlso CInt(K.GetValue("ProxyEnable", 0)) = 1 Then S = CStr(K.GetValue("ProxyServer", ""))
        End Using
        If S = "" Then S = Environment.GetEnvironmentVariable("http_proxy") & ""
        For Each P As String In Split(S, ";")
            If P.StartsWith("http=", StringComparison.OrdinalIgnoreCase) Then S = Mid(P, 6)
        Next
        If InStr(S, "=") > 0 Then S = ""
        If InStr(S, "://") > 0 Then S = Mid(S, InStr(S, "://") + 3)
        If InStr(S, "@") > 0 Then S = Mid(S, InStrRev(S, "@") + 1)
        Return S.TrimEnd("/"c)
    End Function

End Module
