''' <summary>
''' Lets the user pick one of the open documents; Key is the picked document's key, or "" when
''' none was picked.
''' </summary>
Public Class SelectFile
    Inherits Form

    Private WithEvents lvFiles As New ListView
    Private WithEvents OKBtn As New Button
    Private CancelBtn As New Button

    Public Sub New()
        Text = "Select File"
        ClientSize = New Size(520, 260)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        lvFiles.SetBounds(8, 8, 504, 210)
        lvFiles.View = View.Details
        lvFiles.FullRowSelect = True
        lvFiles.MultiSelect = False
        ' The selection stays highlighted while focus is on the buttons, so the user can see which
        ' row OK will return.
        lvFiles.HideSelection = False
        lvFiles.Columns.Add("File", 380)
        lvFiles.Columns.Add("Status", 100)
        OKBtn.SetBounds(356, 226, 75, 25)
        OKBtn.Text = "OK"
        OKBtn.DialogResult = DialogResult.OK
        CancelBtn.SetBounds(437, 226, 75, 25)
        CancelBtn.Text = "Cancel"
        CancelBtn.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {lvFiles, OKBtn, CancelBtn})
        AcceptButton = OKBtn
        CancelButton = CancelBtn
    End Sub

    Public Sub Add(ByVal Key As String, ByVal File As String, ByVal Status As RefsCol.Ref.DocStatus)
        Dim Itm As ListViewItem = lvFiles.Items.Add(File)
        Itm.Name = Key
        ' Status appears as its enum member name, and the key is kept in the item's Name so that
        ' Key can read it back.
        Itm.SubItems.Add(Status.ToString())
    End Sub

    Public ReadOnly Property Key() As String
        Get
            ' MultiSelect is off, so at most one item is selected; with none, the caller gets "".
            If lvFiles.SelectedItems.Count = 0 Then Return ""
            Return lvFiles.SelectedItems(0).Name
        End Get
    End Property

    Private Sub lvFiles_DoubleClick(sender As Object, e As EventArgs) Handles lvFiles.DoubleClick
        ' Double-clicking closes the dialog through OKBtn's DialogResult, just as clicking OK
        ' does. Key still gives "" if nothing is selected.
        OKBtn.PerformClick()
    End Sub

End Class
