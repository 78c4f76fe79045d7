Imports System.Net
Imports System.Collections.Specialized

''' <summary>
''' The calls to the licence server. Each posts the licence details as a form (Action says which
''' call) to the address given, through the proxy chosen in the user settings file, and reads the
''' answer: "OK" followed by its values one a line, or "ERR", an error number and the reason.
''' Anything else, or no answer, is a failure.
''' </summary>
Module WebLice

    ''' <summary>
    ''' The periodic licence test. On success NextTestDt receives the new full licence number and
    ''' ExpDate the expiry date.
    ''' </summary>
    Public Function fOnline_Test(ByVal Lbl As Object, ByVal serNo As String, ByVal LicNo As String, ByVal FullLicNo As String, ByVal AppRef As String,
                                 ByVal Pin As String, ByVal URL As String, ByRef NextTestDt As String, ByRef ErrMsg As String, ByRef ErrNo As Long,
                                 ByVal PayLoad As String, ByVal Vers As String, ByRef ExpDate As String, ByVal USF As String) As Boolean
        Dim Ans() As String = Post(Lbl, URL, USF, ErrMsg, ErrNo, "Test", serNo, LicNo, FullLicNo, AppRef, Pin, Vers, "PayLoad", PayLoad)
        If Ans Is Nothing OrElse Ans.Length < 2 OrElse Ans(1) = "" Then Return False
        NextTestDt = Ans(1)
        If Ans.Length > 2 Then ExpDate = Ans(2)
        Return True
    End Function

    ''' <summary>
    ''' Asks the server for the licence's expiry date.
    ''' </summary>
    Public Function Online_ExpDate(ByVal Lbl As Object, ByVal serNo As String, ByVal LicNo As String, ByVal FullLicNo As String, ByVal AppRef As String,
                                   ByVal Pin As String, ByVal URL As String, ByRef NextTestDt As String, ByRef ErrMsg As String, ByRef ErrNo As Long,
                                   ByVal Vers As String, ByRef ExpDate As String, ByVal USF As String) As Boolean
        Dim Ans() As String = Post(Lbl, URL, USF, ErrMsg, ErrNo, "ExpDate", serNo, LicNo, FullLicNo, AppRef, Pin, Vers)
        If Ans Is Nothing OrElse Ans.Length < 2 OrElse Not IsDate(Ans(1)) Then Return False
        ExpDate = Ans(1)
        Return True
    End Function

    ''' <summary>
    ''' Releases the licence on the server with the revoke code; the server's reason for a refusal
    ''' is shown in MsgTxt (a text box or label), when one is given.
    ''' </summary>
    Public Function Online_Revoke(ByVal MsgTxt As Object, ByVal SN As String, ByVal PN As String, ByVal LicNo As String, ByVal AppRef As String,
                                  ByVal RevCode As String, ByVal URL As String, ByVal Vers As String, ByVal USF As String) As Boolean
        Dim ErrMsg As String = ""
        Dim ErrNo As Long = 0
        Dim Ans() As String = Post(MsgTxt, URL, USF, ErrMsg, ErrNo, "Revoke", SN, LicNo, "", AppRef, PN, Vers, "RevCode", RevCode)
        If Ans Is Nothing Then
            If MsgTxt IsNot Nothing Then MsgTxt.Text = ErrMsg
            Return False
        End If
        If MsgTxt IsNot Nothing Then MsgTxt.Text = "The licence has been revoked."
        Return True
    End Function

    ''' <summary>
    ''' Returns the answer's lines when it starts with "OK", else Nothing with ErrNo and ErrMsg set.
    ''' Extra holds further field names and values in pairs.
    ''' </summary>
    Private Function Post(ByVal Lbl As Object, ByVal URL As String, ByVal USF As String, ByRef ErrMsg As String, ByRef ErrNo As Long,
                          ByVal Action As String, ByVal serNo As String, ByVal LicNo As String, ByVal FullLicNo As String, ByVal AppRef As String,
                          ByVal Pin As String, ByVal Vers As String, ParamArray Extra() As String) As String()
        Dim F As New NameValueCollection
        F.Add("Action", Action) : F.Add("SerNo", serNo) : F.Add("LicNo", LicNo) : F.Add("FullLicNo", FullLicNo)
        F.Add("AppRef", AppRef) : F.Add("Pin", Pin) : F.Add("Version", Vers)
        For A As Integer = 0 To UBound(Extra) - 1 Step 2
            F.Add(Extra(A), Extra(A + 1))
        Next A
        If Lbl IsNot Nothing Then Lbl.Text = "Contacting the licence server" : Application.DoEvents()
        Try
            Using W As New WebClient
                Select Case VELROLIXProxySet.Settings.ProxyOption(USF)
                    Case VELROLIXProxySet.Settings.ProxyOptions.NoProxy
                        W.Proxy = Nothing
                    Case VELROLIXProxySet.Settings.ProxyOptions.DefaultProxy
                        W.Proxy = New WebProxy(VELROLIXProxySet.Settings.PCProxy)
                    Case VELROLIXProxySet.Settings.ProxyOptions.ApplicationStored
                        W.Proxy = New WebProxy(VELROLIXProxySet.Settings.AppPCProxy(USF))
                End Select
                Dim Ans() As String = Split(Replace(Text.Encoding.UTF8.GetString(W.UploadValues(URL, "POST", F)), vbCr, ""), vbLf)
                If Ans(0) = "OK" Then Return Ans
                If Ans(0) = "ERR" AndAlso Ans.Length > 2 Then
                    ErrNo = clngS(Ans(1)) : ErrMsg = Ans(2)
                Else
                    ErrNo = -1 : ErrMsg = "The licence server's answer could not be read."
                End If
            End Using
        Catch ex As Exception
            ErrNo = -1 : ErrMsg = ex.Message
        End Try
        Return Nothing
    End Function

End Module
