''' <summary>
''' Lets the user pick a worksheet. ListBox1 holds ListBoxItems whose Tag is the sheet's 1-based
''' position; SheetIndex is the picked sheet's position, or 0 when none was picked.
''' </summary>
Public Class SelectWorkSheet
    Inherits Form

    Public WithEvents ListBox1 As New ListBox
    Private WithEvents OKBtn As New Button
    Private CancelBtn As New Button

    Public Sub New()
        Text = "Select Worksheet"
        ClientSize = New Size(300, 260)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ListBox1.SetBounds(8, 8, 284, 210)
        OKBtn.SetBounds(136, 226, 75, 25)
        OKBtn.Text = "OK"
        OKBtn.DialogResult = DialogResult.OK
        CancelBtn.SetBounds(217, 226, 75, 25)
        CancelBtn.Text = "Cancel"
        CancelBtn.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {ListBox1, OKBtn, CancelBtn})
        AcceptButton = OKBtn
        CancelButton = CancelBtn
    End Sub

    Public ReadOnly Property SheetIndex() As Integer
        Get
            Dim Itm As ListBoxItem = TryCast(ListBox1.SelectedItem, ListBoxItem)
            If Itm Is Nothing Then Return 0
            Return CInt(Itm.Tag)
        End Get
    End Property

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        OKBtn.PerformClick()
    End Sub

End Class
