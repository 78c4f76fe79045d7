''' <summary>
''' The folder picker behind frmMain's Browse button: the system's folder dialog, opened at the
''' path SetPath gives, with a New Folder button unless NewFolderBtn is hidden.
''' </summary>
Public Class frmFoldSel
    Implements IDisposable
    Friend NewFolderBtn As New Button
    Protected m_Dialog As New FolderBrowserDialog
    Protected m_IsOK As Boolean = False

    Public ReadOnly Property IsOK As Boolean
        Get
            Return m_IsOK
        End Get
    End Property

    Public Sub SetPath(ByVal P As String)
        m_Dialog.SelectedPath = P
    End Sub

    Public Function Path() As String
        Return m_Dialog.SelectedPath
    End Function

    Public Sub ShowDialog()
        m_Dialog.ShowNewFolderButton = NewFolderBtn.Visible
        m_IsOK = (m_Dialog.ShowDialog() = DialogResult.OK)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Dialog.Dispose()
        NewFolderBtn.Dispose()
    End Sub
End Class
