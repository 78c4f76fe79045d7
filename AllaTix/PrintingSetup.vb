''' <summary>
''' The printing options the print jobs read from UserSettings.xml: P45 stationery and its print
''' offset, the full P60, and (payroll products) printing payslips or P60s as one document. Each
''' option is stored as soon as it changes.
''' </summary>
Public Class PrintingSetup

    ''' <summary>
    ''' True only while Load copies the stored values into the controls. Those assignments raise the
    ''' Changed events, and this flag stops Option_Changed from writing the same values straight
    ''' back to the file.
    ''' </summary>
    Private Loading As Boolean

    Private Sub PrintingSetup_Load(sender As Object, e As EventArgs) Handles Me.Load
        Loading = True
        ' Only a stored "1" checks a box. Any other value, including "" for an absent node or
        ' file, leaves it unchecked.
        chkPrePrintedP45.Checked = (Properties.UserSetting("HSDRTI/PrintSettings/PrePrintedP45") = "1")
        chkFullP60.Checked = (Properties.UserSetting("HSDRTI/PrintSettings/FullP60Print") = "1")
        chkPSASD.Checked = (Properties.UserSetting("HSDRTI/PrintSettings/PaySlipsAsSingleDoc") = "1")
        chkPP60ASD.Checked = (Properties.UserSetting("HSDRTI/PrintSettings/P60sAsSingleDoc") = "1")
        ' The "0" prefix lets an absent offset read as zero: "" becomes "0" and gives 0, and a
        ' stored "3" becomes "03" and gives 3. NumericUpDown.Value rejects numbers outside the
        ' control's Minimum to Maximum range.
        nudX.Value = CDec("0" & Properties.UserSetting("HSDRTI/Offsets/P45/X"))
        nudY.Value = CDec("0" & Properties.UserSetting("HSDRTI/Offsets/P45/Y"))
        Loading = False
    End Sub

    Private Sub Option_Changed(sender As Object, e As EventArgs) Handles chkPrePrintedP45.CheckedChanged,
        chkFullP60.CheckedChanged, chkPSASD.CheckedChanged, chkPP60ASD.CheckedChanged, nudX.ValueChanged, nudY.ValueChanged
        If Loading Then Exit Sub
        Select Case True
            ' Unchecking stores "" rather than "0". This matches Load, where only "1" counts as
            ' checked. Each case writes through UserSetting, so each change loads and saves
            ' UserSettings.xml once.
            Case sender Is chkPrePrintedP45 : Properties.UserSetting("HSDRTI/PrintSettings/PrePrintedP45") = IIf(chkPrePrintedP45.Checked, "1", "")
            Case sender Is chkFullP60 : Properties.UserSetting("HSDRTI/PrintSettings/FullP60Print") = IIf(chkFullP60.Checked, "1", "")
            Case sender Is chkPSASD : Properties.UserSetting("HSDRTI/PrintSettings/PaySlipsAsSingleDoc") = IIf(chkPSASD.Checked, "1", "")
            Case sender Is chkPP60ASD : Properties.UserSetting("HSDRTI/PrintSettings/P60sAsSingleDoc") = IIf(chkPP60ASD.Checked, "1", "")
            ' CStr formats the decimal with the current culture, and Load reads it back with CDec
            ' in the same culture.
            Case sender Is nudX : Properties.UserSetting("HSDRTI/Offsets/P45/X") = CStr(nudX.Value)
            Case sender Is nudY : Properties.UserSetting("HSDRTI/Offsets/P45/Y") = CStr(nudY.Value)
        End Select
    End Sub

    Private Sub CloseBtn_Click(sender As Object, e As EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub
End Class
