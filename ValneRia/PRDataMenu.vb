''' <summary>
''' Import of NEST employers: pick a spreadsheet or CSV file, validate it, then import it.
''' RefreshList tells the caller that employers were saved.
''' </summary>
Public Class PRDataMenu
    ''' <summary>
    ''' Must be set before the form loads, as the Load handler reads it at once.
    ''' </summary>
    Public Refs As RefsCol
    ''' <summary>
    ''' Turns True only after ImportData reports success, and never goes back to False.
    ''' </summary>
    Public RefreshList As Boolean = False

    Private Sub PRDataMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ShowState()
    End Sub

    Private Sub ShowState()
        FileBox.Text = Refs.File
        ' Validating needs a chosen file, and importing needs Refs to report that the file was
        ' validated.
        ValidateBtn.Enabled = Refs.File <> ""
        ImportBtn.Enabled = Refs.Validated
    End Sub

    Private Sub OpenBtn_Click(sender As Object, e As EventArgs) Handles OpenBtn.Click
        Dim CDG As New OpenFileDialog
        CDG.Filter = "Spreadsheets (*.xls;*.xlsx)|*.xls;*.xlsx|CSV files (*.csv)|*.csv"
        CDG.InitialDirectory = Refs.Folder
        If CDG.ShowDialog(Me) = DialogResult.OK Then Refs.OpenDoc(CDG.FileName)
        ' Runs after a cancelled dialog too, leaving the shown state as it was.
        ShowState()
    End Sub

    Private Sub ValidateBtn_Click(sender As Object, e As EventArgs) Handles ValidateBtn.Click
        Try
            If Refs.Validate(PB, Lbl) Then MsgBox("The selected document has been validated successfully", MsgBoxStyle.Information, "   Validate Data")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "   Validate Data")
        End Try
        ' Clears the progress text whether validation succeeded, failed or threw.
        Lbl.Text = ""
        ShowState()
    End Sub

    Private Sub ImportBtn_Click(sender As Object, e As EventArgs) Handles ImportBtn.Click
        If Refs.ImportData() Then
            RefreshList = True
            ' Resets Refs after a saved import; ShowState then sets the buttons from what Refs
            ' reports.
            Refs.OpenDoc("")
        End If
        ShowState()
    End Sub

    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Close()
    End Sub
End Class
