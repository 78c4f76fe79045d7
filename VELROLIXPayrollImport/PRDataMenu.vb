''' <summary>
''' The payroll import menu: choose a spreadsheet or CSV file, validate it, import its payrolls.
''' RefreshList tells the opener that payrolls were imported.
''' </summary>
Public Class PRDataMenu
    Inherits Form

    ''' <summary>
    ''' Must be set before the form is shown, since the Shown handler and every button read it.
    ''' </summary>
    Public Refs As RefsCol
    ''' <summary>
    ''' Once set it is never reset, so a later failed or declined import still leaves it True.
    ''' </summary>
    Public RefreshList As Boolean = False
    Public WithEvents PRExsDocBtn As Button
    Public WithEvents PRValidateBtn As Button
    Public WithEvents PRImportBtn As Button
    Public WithEvents CloseBtn As Button
    Public ProgressBar1 As ProgressBar
    Public Label1 As Label
    Public PRCDGOpen As OpenFileDialog

    Public Sub New()
        ' Buttons stack 34 pixels apart at x 60 and 180 wide, centred in the 300-wide client area,
        ' with the label and progress bar below them.
        PRExsDocBtn = NewButton("Import File", 12)
        PRValidateBtn = NewButton("Validate", 46)
        PRImportBtn = NewButton("Import Payrolls", 80)
        CloseBtn = NewButton("Close", 114)
        Label1 = New Label With {.Location = New Point(12, 150), .Size = New Size(276, 17)}
        ProgressBar1 = New ProgressBar With {.Location = New Point(12, 170), .Size = New Size(276, 16)}
        PRCDGOpen = New OpenFileDialog With {.Filter = "Spreadsheets and CSV files (*.xls;*.xlsx;*.csv)|*.xls;*.xlsx;*.csv", .CheckFileExists = True}
        Controls.AddRange(New Control() {Label1, ProgressBar1})
        ClientSize = New Size(300, 198)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "   Import Payrolls"
    End Sub

    ''' <summary>
    ''' Adds the button to Controls itself, so only the label and bar go through AddRange.
    ''' </summary>
    Private Function NewButton(ByVal T As String, ByVal Y As Integer) As Button
        Dim B As New Button With {.Text = T, .Location = New Point(60, Y), .Size = New Size(180, 28)}
        Controls.Add(B)
        Return B
    End Function

    Private Sub PRDataMenu_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Refs keeps File between openings, so a file chosen earlier is shown again.
        If Refs.File <> "" Then Label1.Text = IO.Path.GetFileName(Refs.File)
    End Sub

    Private Sub PRExsDocBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PRExsDocBtn.Click
        If Refs.PAYROLLFolder <> "" Then PRCDGOpen.InitialDirectory = Refs.PAYROLLFolder
        If PRCDGOpen.ShowDialog(Me) = DialogResult.OK Then
            ' OpenDoc drops any validated importer, so a newly chosen file must be validated
            ' before import.
            Refs.OpenDoc(PRCDGOpen.FileName)
            Label1.Text = IO.Path.GetFileName(PRCDGOpen.FileName)
        End If
    End Sub

    Private Sub PRValidateBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PRValidateBtn.Click
        Cursor = Cursors.WaitCursor
        ' Validate shows its own messages when it fails, so the label changes only on success; RC
        ' is the number of rows kept.
        If Refs.Validate(ProgressBar1, Label1) Then Label1.Text = Refs.Importer.RC & " payrolls are ready to import."
        Cursor = Cursors.Default
    End Sub

    Private Sub PRImportBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PRImportBtn.Click
        If Refs.ImportData() Then
            RefreshList = True
            Label1.Text = "Import complete."
        End If
        ' Runs whether or not the import went ahead, including when the user declined it.
        ProgressBar1.Value = ProgressBar1.Minimum
    End Sub

    Private Sub CloseBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseBtn.Click
        Close()
    End Sub

End Class
