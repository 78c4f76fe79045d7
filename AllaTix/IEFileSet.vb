''' <summary>
''' A settings form for import and export file options, working on the AdvSetting object and the
''' stored Properties. Load copies the stored file type, folders and AdvSetting flags into the
''' controls. The file type options and folder pickers write back to Properties as soon as they
''' change. The checkboxes and date format reach AdvSetting only when a close passes validation.
''' AdvSetting must be assigned before the form loads, because Load and EnabControls read it.
''' </summary>
Public Class IEFileSet

    Public AdvSetting As VELROLIXAdvancedSettings.AdvSettings

    ''' <summary>
    ''' Only an AppRef of "RTIPRO1" lets the user change the CSV and XML options, the PAYE ref and
    ''' BACS checkboxes, and the date format. Otherwise the date box becomes read-only and is
    ''' skipped by Tab, while optXLS and chkIDF stay as they are.
    ''' </summary>
    Public Sub EnabControls()
        Dim enable As Boolean
        enable = (AdvSetting.AppRef = "RTIPRO1")
        optCSV.Enabled = enable
        optXML.Enabled = enable
        chkUPR.Enabled = enable
        chkGBS.Enabled = enable
        DateFormat.ReadOnly = Not enable
        DateFormat.TabStop = enable
    End Sub

    Private Sub IEFileSet_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim ok As Boolean
        ok = False
        ' SplitFiles is read from AdvSetting, not from a control on this form, so the user can
        ' clear this conflict here only by unticking chkUPR.
        If chkUPR.Checked And AdvSetting.SplitFiles Then
            MsgBox("The [Split Submission Files] and [Use PAYE Ref from import spreadsheet]" _
                    & " options cannot both be selected.", MsgBoxStyle.Information, "   Invalid Option")
        ElseIf Not ValidDateString(DateFormat.Text) Then
            MsgBox("Please enter a valid CSV Date format.  e.g. DD/MM/YYYY, YYYY-MM-DD or DD.MM.YYYY", _
                   MsgBoxStyle.Information, "   Invalid Option")
            DateFormat.Focus()
        Else
            ok = True
        End If
        ' A failed check cancels the close and writes nothing to AdvSetting, so the form stays
        ' open with the user's edits in place.
        If ok Then
            AdvSetting.UsePAYERefFromSS = chkUPR.Checked
            AdvSetting.IgnoreFormat = chkIDF.Checked
            AdvSetting.GenBACSRes = chkGBS.Checked
            AdvSetting.DateFormat = DateFormat.Text
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub IEFileSet_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim s As String
        ' The comparison ignores case, and any other stored value, including an empty one, selects
        ' XLS.
        Select Case UCase(Properties.DefaultIFT)
            Case "XML"
                optXML.Checked = True
            Case "CSV"
                optCSV.Checked = True
            Case Else
                optXLS.Checked = True
        End Select
        DefFPS.SetPath(Properties.FPSDefLoc)
        DefEPS.SetPath(Properties.EPSDefLoc)
        DefNVR.SetPath(Properties.NVRDefLoc)
        DefPR.SetPath(Properties.PAYROLLDefLoc)
        DefNot.SetPath(Properties.NOTDefLoc)
        ' A missing exceptions folder is derived from FPSFolder. For example, "C:\Sub" or
        ' "C:\Sub\" both become "C:\Sub\Exceptions", with no doubled backslash.
        s = Properties.FPSExceptionsFldr
        If s = "" Then
            s = Properties.FPSFolder
            If Not s.EndsWith("\") Then s = s & "\"
            s = s & "Exceptions"
        End If
        FPSExcFldr.SetPath(s)
        chkUPR.Checked = AdvSetting.UsePAYERefFromSS
        chkIDF.Checked = AdvSetting.IgnoreFormat
        DateFormat.Text = AdvSetting.DateFormat
        chkGBS.Checked = AdvSetting.GenBACSRes
        ' This runs last, so the enabled state applies to controls that already hold the loaded
        ' values.
        EnabControls()
    End Sub

    Private Sub optXLS_CheckedChanged(sender As Object, e As EventArgs) _
        Handles optXLS.CheckedChanged, optCSV.CheckedChanged, optXML.CheckedChanged

        ' The event fires for the option losing its check as well as the one gaining it, so this
        ' test stores DefaultIFT once per switch.
        If CType(sender, RadioButton).Checked Then
            If optXLS.Checked Then
                Properties.DefaultIFT = "XLS"
            ElseIf optXML.Checked Then
                Properties.DefaultIFT = "XML"
            ElseIf optCSV.Checked Then
                Properties.DefaultIFT = "CSV"
            End If
        End If
    End Sub

    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Sub DefFPS_FolderChanged(Sender As Object, e As EventArgs) Handles DefFPS.FolderChanged
        Properties.FPSDefLoc = DefFPS.Folder
    End Sub

    Private Sub DefEPS_FolderChanged(Sender As Object, e As EventArgs) Handles DefEPS.FolderChanged
        Properties.EPSDefLoc = DefEPS.Folder
    End Sub

    Private Sub DefNVR_FolderChanged(Sender As Object, e As EventArgs) Handles DefNVR.FolderChanged
        Properties.NVRDefLoc = DefNVR.Folder
    End Sub

    Private Sub DefPR_FolderChanged(Sender As Object, e As EventArgs) Handles DefPR.FolderChanged
        Properties.PAYROLLDefLoc = DefPR.Folder
    End Sub

    Private Sub DefNot_FolderChanged(Sender As Object, e As EventArgs) Handles DefNot.FolderChanged
        Properties.NOTDefLoc = DefNot.Folder
    End Sub

    Private Sub FPSExcFldr_FolderChanged(Sender As Object, e As EventArgs) Handles FPSExcFldr.FolderChanged
        Properties.FPSExceptionsFldr = FPSExcFldr.Folder
    End Sub

    Private Sub DefFPS_Load(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub DateFormat_TextChanged(sender As System.Object, e As System.EventArgs) _
        Handles DateFormat.TextChanged

    End Sub

    ''' <summary>
    ''' The format is upper-cased and must hold exactly two D, two M and four Y, with each group
    ''' appearing once in a row. Order and separators are free, so "dd.mm.yyyy" and "YYYYMMDD" pass.
    ''' "D/MM/YYYY" fails the D count, and "DD/MM/YY-YY" fails the YYYY run.
    ''' </summary>
    Private Function ValidDateString(s As String) As Boolean
        Dim ok As Boolean
        If s = "" Then
            ok = False
        Else
            s = UCase(s)
            ok = True
            If System.Text.RegularExpressions.Regex.Matches(s, "D").Count <> 2 Then ok = False
            If System.Text.RegularExpressions.Regex.Matches(s, "M").Count <> 2 Then ok = False
            If System.Text.RegularExpressions.Regex.Matches(s, "Y").Count <> 4 Then ok = False
            If System.Text.RegularExpressions.Regex.Matches(s, "DD").Count <> 1 Then ok = False
            If System.Text.RegularExpressions.Regex.Matches(s, "MM").Count <> 1 Then ok = False
            If System.Text.RegularExpressions.Regex.Matches(s, "YYYY").Count <> 1 Then ok = False
        End If
        ValidDateString = ok
    End Function

End Class
