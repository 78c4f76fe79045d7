Imports System.Xml

''' <summary>
''' The proxy settings form. The choice is kept in the user settings file under
''' HSDRTI/Proxy (Option, Server, Port), where the web calls read it through the Shared members.
''' </summary>
Public Class Settings

    ''' <summary>
    ''' Stored in the Option element as its number; the form treats any stored value other than 1 or
    ''' 2 as NoProxy.
    ''' </summary>
    Public Enum ProxyOptions
        NoProxy = 0
        DefaultProxy = 1
        ApplicationStored = 2
    End Enum

    ''' <summary>
    ''' Path of the user settings file, set by ShowSettings before the dialog opens so that
    ''' Settings_Load and SaveBtn_Click can pass it to the Shared properties.
    ''' </summary>
    Private USF As String

    ''' <summary>
    ''' Opens the form for the given UserSettings.xml; the file must exist.
    ''' </summary>
    Public Shared Sub ShowSettings(ByVal UserSettingsFile As String)
        ' The form must only open on an existing file, because the UserSetting setter loads the
        ' file without checking for it, while the getter returns "" for a missing file.
        If UserSettingsFile = "" OrElse Not IO.File.Exists(UserSettingsFile) Then
            MsgBox("The user settings file was not found.", MsgBoxStyle.Exclamation, "   Proxy Settings")
            Exit Sub
        End If
        Dim Fm As New Settings
        ' This must be set before ShowDialog, because the Load handler reads the settings through
        ' it.
        Fm.USF = UserSettingsFile
        Fm.ShowDialog()
        ' ShowDialog does not dispose a form it shows, so the form is disposed here once the
        ' dialog returns.
        Fm.Dispose()
    End Sub

    ''' <summary>
    ''' NoProxy when nothing is stored or the file is absent.
    ''' </summary>
    Public Shared Property ProxyOption(ByVal USF As String) As ProxyOptions
        Get
            ' Val of the stored text: a missing element gives "", which is 0 and so NoProxy, and
            ' "2" gives ApplicationStored.
            Return CType(Val(UserSetting(USF, "Option")), ProxyOptions)
        End Get
        Set(Value As ProxyOptions)
            ' Written as the number's text, so ApplicationStored is stored as "2".
            UserSetting(USF, "Option") = CStr(CInt(Value))
        End Set
    End Property

    Public Shared Property ProxyServer(ByVal USF As String) As String
        Get
            Return UserSetting(USF, "Server")
        End Get
        Set(Value As String)
            UserSetting(USF, "Server") = Value
        End Set
    End Property

    Public Shared Property ProxyPort(ByVal USF As String) As String
        Get
            Return UserSetting(USF, "Port")
        End Get
        Set(Value As String)
            UserSetting(USF, "Port") = Value
        End Set
    End Property

    ''' <summary>
    ''' The stored proxy as "server:port", the form New WebProxy(address) takes.
    ''' </summary>
    Public Shared ReadOnly Property AppPCProxy(ByVal USF As String) As String
        Get
            ' Server "proxy1" and port "8080" give "proxy1:8080"; with nothing stored the result
            ' is ":".
            Return ProxyServer(USF) & ":" & ProxyPort(USF)
        End Get
    End Property

    ''' <summary>
    ''' This computer's proxy as "server:port".
    ''' </summary>
    Public Shared ReadOnly Property PCProxy() As String
        Get
            ' With no proxy set, both parts are "" and the result is ":", which is why callers
            ' test GetProxyServerName first.
            Return DefaultProxys.GetProxyServerName & ":" & DefaultProxys.GetProxyServerPort
        End Get
    End Property

    ''' <summary>
    ''' Each read or write loads the whole file again, and each write saves it. Paths are taken
    ''' relative to the root element, so the root's name is never checked.
    ''' </summary>
    Private Shared Property UserSetting(ByVal USF As String, ByVal N As String) As String
        Get
            Dim Result As String = ""
            If USF <> "" AndAlso IO.File.Exists(USF) Then
                Dim Doc As New XmlDocument
                Doc.Load(USF)
                Dim Nd As XmlNode = Doc.DocumentElement.SelectSingleNode("Proxy/" & N)
                If Nd IsNot Nothing Then Result = Nd.InnerText
            End If
            Return Result
        End Get
        Set(Value As String)
            Dim Doc As New XmlDocument
            Doc.Load(USF)
            Dim Nd As XmlNode = Doc.DocumentElement
            ' Each level that is missing is created. On a file with no Proxy element, writing
            ' "Port" appends Proxy under the root and then Port under Proxy.
            For Each Nm As String In {"Proxy", N}
                If Nd.SelectSingleNode(Nm) Is Nothing Then Nd.AppendChild(Doc.CreateElement(Nm))
                Nd = Nd.SelectSingleNode(Nm)
            Next
            Nd.InnerText = Value
            Doc.Save(USF)
        End Set
    End Property

    Private Sub Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Case Else covers 0 (nothing stored) and any unknown number.
        Select Case ProxyOption(USF)
            Case ProxyOptions.DefaultProxy : DefProxyRb.Checked = True
            Case ProxyOptions.ApplicationStored : UseSetRb.Checked = True
            Case Else : NoProxyRb.Checked = True
        End Select
        ServerTxt.Text = ProxyServer(USF)
        PortTxt.Text = ProxyPort(USF)
        ' The label shows "(none set)" instead of a bare ":".
        PCProxyLbl.Text = IIf(DefaultProxys.GetProxyServerName = "", "(none set)", PCProxy)
    End Sub

    ''' <summary>
    ''' The chosen proxy, or "" with a message when the choice cannot be used.
    ''' </summary>
    Private Function ChosenProxy() As String
        ' R stays "" for NoProxy as well as for an unusable choice, so callers check NoProxyRb to
        ' tell the two apart.
        Dim R As String = ""
        If DefProxyRb.Checked Then
            If DefaultProxys.GetProxyServerName = "" Then
                MsgBox("This computer has no proxy set.", MsgBoxStyle.Exclamation, "   Proxy Settings")
            Else
                R = PCProxy
            End If
        ElseIf UseSetRb.Checked Then
            ' The server must not be blank and the port must be 1 to 65535: "8080" passes, while
            ' "0", "70000" and "abc" show the message.
            If Trim(ServerTxt.Text) = "" OrElse Not IsNumeric(PortTxt.Text) OrElse Val(PortTxt.Text) < 1 OrElse Val(PortTxt.Text) > 65535 Then
                MsgBox("Enter the proxy server and a port from 1 to 65535.", MsgBoxStyle.Exclamation, "   Proxy Settings")
            Else
                R = Trim(ServerTxt.Text) & ":" & Trim(PortTxt.Text)
            End If
        End If
        Return R
    End Function

    Private Sub SaveBtn_Click(sender As Object, e As EventArgs) Handles SaveBtn.Click
        ' ChosenProxy has already shown the reason, so an unusable choice just leaves the form
        ' open.
        If Not NoProxyRb.Checked AndAlso ChosenProxy() = "" Then Exit Sub
        ProxyOption(USF) = IIf(UseSetRb.Checked, ProxyOptions.ApplicationStored, IIf(DefProxyRb.Checked, ProxyOptions.DefaultProxy, ProxyOptions.NoProxy))
        ' Server and Port are saved whatever the option, so they reappear if the stored option is
        ' chosen again later.
        ProxyServer(USF) = Trim(ServerTxt.Text)
        ProxyPort(USF) = Trim(PortTxt.Text)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Tries the licence test address of the Settings.xml beside the user settings file through
    ''' the proxy chosen on the form (not yet saved).
    ''' </summary>
    Private Sub TestBtn_Click(sender As Object, e As EventArgs) Handles TestBtn.Click
        Dim Px As String = ChosenProxy()
        If Not NoProxyRb.Checked AndAlso Px = "" Then Exit Sub
        ' The folder of USF keeps its trailing separator, so "C:\App\xml\UserSettings.xml" gives
        ' "C:\App\xml\Settings.xml". With no separator the prefix is empty and only "Settings.xml"
        ' remains.
        Dim SF As String = Mid(USF, 1, Math.Max(InStrRev(USF, "\"), InStrRev(USF, "/"))) & "Settings.xml"
        Dim Addr As String = ""
        If IO.File.Exists(SF) Then
            Dim Doc As New XmlDocument
            Doc.Load(SF)
            Dim Nd As XmlNode = Doc.DocumentElement.SelectSingleNode("Servers/LicTest")
            If Nd IsNot Nothing Then Addr = Nd.InnerText
        End If
        If Addr = "" Then
            MsgBox("No server address found in " & SF, MsgBoxStyle.Exclamation, "   Proxy Test")
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The result is converted to HttpWebRequest, so an address that is not http or https
            ' fails here and is reported by the general Catch.
            Dim Rq As Net.HttpWebRequest = Net.WebRequest.Create(Addr)
            Rq.Timeout = 15000
            ' Setting Proxy to Nothing makes the request connect directly rather than use the
            ' system proxy.
            Rq.Proxy = If(Px = "", Nothing, New Net.WebProxy(Px))
            Rq.GetResponse().Close()
            MsgBox("Connected to " & Addr, MsgBoxStyle.Information, "   Proxy Test")
        Catch Ex As Net.WebException When Ex.Response IsNot Nothing
            MsgBox("Connected to " & Addr & vbCrLf & "The server answered: " & Ex.Message, MsgBoxStyle.Information, "   Proxy Test")
        Catch Ex As Exception
            MsgBox("Could not connect to " & Addr & vbCrLf & Ex.Message, MsgBoxStyle.Exclamation, "   Proxy Test")
        End Try
        ' Both Catch blocks handle their exception, so every path reaches this reset.
        Me.Cursor = Cursors.Default
    End Sub

End Class
