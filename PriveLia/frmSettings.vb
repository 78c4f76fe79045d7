' Settings window whose buttons close it or open the proxy settings dialog with the user settings
' file path.
Imports VELROLIXProxySet

Public Class frmSettings
    Protected Locs As Locations
    Public Sub New()

        Locs = New Locations
        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Me.Close()

    End Sub

    Private Sub ProxyBtn_Click(sender As Object, e As EventArgs) Handles ProxyBtn.Click
        ' UserSettingsFile is "" when that file is missing, so the dialog receives an empty path
        ' then.
        VELROLIXProxySet.Settings.Showsettings(Locs.UserSettingsFile)
    End Sub
End Class
