' Lets the user pick a default import file type (XLS, XML or CSV) and a CSV date format. Load
' copies Properties.DefaultIFT into the radio buttons and AdvSetting.DateFormat into the text box,
' so AdvSetting must be assigned before the form loads. Radio changes write the file type back at
' once. The date format is written back only when the form closes with a valid pattern.
Imports System.Text.RegularExpressions

Public Class EYUIEFileSet
    Public AdvSetting As VELROLIXAdvancedSettings.AdvSettings

    Private Sub EYUIEFileSet_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim valid As Boolean = False

        If Not ValidDateString(DateFormat.Text) Then
            MsgBox("Please enter a valid CSV Date format.  e.g. DD/MM/YYYY, YYYY-MM-DD or DD.MM.YYYY", MsgBoxStyle.Information, "   Invalid Option")
            DateFormat.Focus()
        Else
            valid = True
        End If

        If valid Then
            AdvSetting.DateFormat = DateFormat.Text
        Else
            ' Cancelling keeps the form open, so every close path, CloseBtn included, is blocked
            ' until the format passes.
            e.Cancel = True
        End If
    End Sub

    Private Sub EYUIEFileSet_Load(sender As Object, e As EventArgs) Handles Me.Load
        Select Case UCase(Properties.DefaultIFT)
            Case "XML"
                optXML.Checked = True
            Case "CSV"
                optCSV.Checked = True
            Case Else
                ' An empty or unrecognised stored value falls back to XLS.
                optXLS.Checked = True
        End Select

        DateFormat.Text = AdvSetting.DateFormat
    End Sub

    Private Sub optXLS_CheckedChanged(sender As Object, e As EventArgs) Handles optXML.CheckedChanged,
optCSV.CheckedChanged,
optXLS.CheckedChanged
        Dim rb As RadioButton

        rb = sender

        ' The handler runs for both the button being cleared and the one being set, so this check
        ' acts only on the newly checked one.
        If rb.Checked Then
            If optXLS.Checked Then
                Properties.DefaultIFT = "XLS"
            Else
                If optXML.Checked Then
                    Properties.DefaultIFT = "XML"
                Else
                    If optCSV.Checked Then Properties.DefaultIFT = "CSV"
                End If

            End If
        End If
    End Sub

    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Function ValidDateString(s As String) As Boolean
        Dim s1 As String
        ValidDateString = False

        If s <> "" Then
            s1 = UCase(s)
            ValidDateString = True

            ' The checks ignore case. Paired with single DD, MM and YYYY matches, they require the
            ' letters to appear as adjacent runs. For example, "dd.mm.yyyy" passes, while "D/M/YY"
            ' and "DMDM" fail.
            If Regex.Matches(s1, "D").Count <> 2 Then ValidDateString = False
            If Regex.Matches(s1, "M").Count <> 2 Then ValidDateString = False
            If Regex.Matches(s1, "Y").Count <> 4 Then ValidDateString = False
            If Regex.Matches(s1, "DD").Count <> 1 Then ValidDateString = False
            If Regex.Matches(s1, "MM").Count <> 1 Then ValidDateString = False
            If Regex.Matches(s1, "YYYY").Count <> 1 Then ValidDateString = False
        Else
            ValidDateString = False
        End If

    End Function

End Class
