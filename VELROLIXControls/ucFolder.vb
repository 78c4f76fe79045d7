''' <summary>
''' A folder box with a browse button. Folder and SetPath only show a path; a folder picked with
''' the button, or set by SetFolder, raises FolderChanged so the form can store it.
''' </summary>
Public Class ucFolder
    Inherits UserControl

    Public Event FolderChanged(Sender As Object, e As EventArgs)

    Private WithEvents txtFolder As New TextBox
    Private WithEvents BrowseBtn As New Button

    ''' <summary>
    ''' The box and its button sit on the control's bottom edge, under any caption the form puts above.
    ''' </summary>
    Public Sub New()
        Dim Row As New Panel With {.Dock = DockStyle.Bottom, .Height = 22}
        BrowseBtn.Text = "..."
        BrowseBtn.Width = 30
        BrowseBtn.Dock = DockStyle.Right
        txtFolder.ReadOnly = True
        txtFolder.Dock = DockStyle.Fill
        Row.Controls.Add(txtFolder)
        Row.Controls.Add(BrowseBtn)
        Controls.Add(Row)
        Height = 24
    End Sub

    Public Property Folder As String
        Get
            Return txtFolder.Text
        End Get
        Set(value As String)
            txtFolder.Text = value
        End Set
    End Property

    Public Sub SetPath(P As String)
        Folder = P
    End Sub

    ''' <summary>
    ''' The folder Root\SubFolder, created when it does not exist yet.
    ''' </summary>
    Public Sub SetFolder(Root As String, SubFolder As String)
        Dim P As String = Root & IIf(Root.EndsWith("\"), "", "\") & SubFolder
        If Not My.Computer.FileSystem.DirectoryExists(P) Then My.Computer.FileSystem.CreateDirectory(P)
        Folder = P
        RaiseEvent FolderChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub BrowseBtn_Click(sender As Object, e As EventArgs) Handles BrowseBtn.Click
        Using D As New FolderBrowserDialog
            D.SelectedPath = Folder
            If D.ShowDialog(Me) = DialogResult.OK AndAlso D.SelectedPath <> Folder Then
                Folder = D.SelectedPath
                RaiseEvent FolderChanged(Me, EventArgs.Empty)
            End If
        End Using
    End Sub
End Class
