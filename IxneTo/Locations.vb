''' <summary>
''' The server sets built into the product: secure is the current set, Legacy the set for systems
''' that cannot reach it (Windows XP). Here both name the vendor-server stand-ins on this machine,
''' the same addresses the shipped Settings.xml holds; the products share them.
''' </summary>
Public Class Locations

    Public Class ServerSet
        Public Stat As String
        Public UpdStat As String
        Public License As String
        Public Revoke As String
        Public Test As String
    End Class

    Public ReadOnly secure As ServerSet
    Public ReadOnly Legacy As ServerSet

    Public Sub New(ByVal AppName As String)
        secure = New ServerSet With {.Stat = "http://127.0.0.1:8733/stats.aspx", .UpdStat = "http://127.0.0.1:8733/updstats.aspx",
            .License = "http://127.0.0.1:8732/license.aspx", .Revoke = "http://127.0.0.1:8732/revoke.aspx", .Test = "http://127.0.0.1:8732/lictest.aspx"}
        Legacy = secure
    End Sub

End Class
