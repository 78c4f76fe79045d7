''' <summary>
''' What the programs' Tools menus call to restore a backup: the restore form for AppName, whose
''' Browse starts in the backup folder.
''' </summary>
Public Class cRestore
    Protected m_AppName As String

    Public Sub New(ByVal AppName As String)
        m_AppName = AppName
    End Sub

    ''' <summary>
    ''' True when a restore took place; RestoredDb tells the caller that the database was restored,
    ''' so that it reconnects and upgrades it.
    ''' </summary>
    Public Function Restore(ByRef RestoredDb As Boolean, ByVal BackUpFolder As String) As Boolean
        Dim F As New frmMain
        F.AppName = m_AppName
        F.DefaultPath = BackUpFolder
        F.ShowDialog()
        RestoredDb = F.RestoredDatabase
        Return F.RestoreOccurred
    End Function
End Class
