Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Lets the user pair the sheet's headings that matched no field (lstH, each carrying its SCols
''' index as item data) with the importer's fields (lvPairings: item Tag the DCols index,
''' sub-item 1 the paired heading with its SCols index as Tag, -1 when unpaired). OK hands the
''' pairings to Ref.GetResData.
''' </summary>
Public Class frmColHdrs
    Public IsOK As Boolean = False
    Public Ref As _IImport

    Private Sub PairBtn_Click(sender As Object, e As EventArgs) Handles PairBtn.Click, lstH.DoubleClick
        If lvPairings.SelectedItems.Count = 0 OrElse lstH.SelectedIndex < 0 Then Exit Sub
        Dim LI As ListViewItem = lvPairings.SelectedItems(0)
        Unpair(LI)
        LI.SubItems(1).Text = lstH.Text
        LI.SubItems(1).Tag = CStr(GetItemData(lstH, lstH.SelectedIndex))
        lstH.Items.RemoveAt(lstH.SelectedIndex)
    End Sub

    Private Sub ClearBtn_Click(sender As Object, e As EventArgs) Handles ClearBtn.Click
        If lvPairings.SelectedItems.Count > 0 Then Unpair(lvPairings.SelectedItems(0))
    End Sub

    ' A paired heading goes back to the list of unpaired headings.
    Private Sub Unpair(LI As ListViewItem)
        If LI.SubItems(1).Text = "" Then Exit Sub
        Dim I As Integer = lstH.Items.Add(LI.SubItems(1).Text)
        SetItemData(lstH, I, CInt(Val(LI.SubItems(1).Tag)))
        LI.SubItems(1).Text = ""
        LI.SubItems(1).Tag = "-1"
    End Sub

    Private Sub OKBtn_Click(sender As Object, e As EventArgs) Handles OKBtn.Click
        Ref.GetResData(lvPairings)
        IsOK = True
        Close()
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As EventArgs) Handles CancelBtn.Click
        IsOK = False
        Close()
    End Sub

End Class
