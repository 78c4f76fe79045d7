''' <summary>
''' A dialog that asks how CSV data is delimited, whether it has a header row and whether values are
''' enclosed in quotes. On load it restores the last choices saved under the USF key through
''' DefCSVSetting. The five delimiter check boxes act like radio buttons, each clearing the others
''' when checked. Next validates the choices, copies them into the read-only properties, sets IsOK,
''' saves them as new defaults and closes. Cancel closes with IsOK still False, so callers should
''' check IsOK before reading the other properties.
''' </summary>
Public Class CSVProps
    Private m_Delimeter As String
    Private m_IncHdrs As Boolean
    Private m_IsOK As Boolean
    Private m_EncInQuotes As Boolean
    ''' <summary>
    ''' Key passed to DefCSVSetting for both loading and saving; assign it before the form loads,
    ''' because Load reads the defaults with it.
    ''' </summary>
    Public USF As String

    ''' <summary>
    ''' Saves the delimiter as the literal character and each flag as "1" or "0". The branches test
    ''' the check boxes in the same order as NextBtn_Click, so the saved delimiter matches the one
    ''' returned.
    ''' </summary>
    Private Sub SaveDefaults()
        If chkComma.Checked Then
            DefCSVSetting(USF, "CSVDel") = ","
        ElseIf chkSemicolon.Checked Then
            DefCSVSetting(USF, "CSVDel") = ";"
        ElseIf chkTab.Checked Then
            DefCSVSetting(USF, "CSVDel") = vbTab
        ElseIf chkSpace.Checked Then
            DefCSVSetting(USF, "CSVDel") = " "
        Else
            DefCSVSetting(USF, "CSVDel") = Del.Text
        End If
        If chkDataIncHdrs.Checked Then
            DefCSVSetting(USF, "CSVIncHdr") = "1"
        Else
            DefCSVSetting(USF, "CSVIncHdr") = "0"
        End If
        If chkDataEnc.Checked Then
            DefCSVSetting(USF, "CSVEnclosed") = "1"
        Else
            DefCSVSetting(USF, "CSVEnclosed") = "0"
        End If
    End Sub

    Private Sub LoadDefaults()
        Dim delimiter As String
        Dim hdr As String
        Dim enc As String

        delimiter = DefCSVSetting(USF, "CSVDel")
        hdr = DefCSVSetting(USF, "CSVIncHdr")
        enc = DefCSVSetting(USF, "CSVEnclosed")
        ' With no saved values the dialog defaults to comma, headers on and quoted values on.
        If delimiter = "" Then delimiter = ","
        If hdr = "" Then hdr = True
        If enc = "" Then enc = True
        ' All five boxes are cleared first so that exactly one is checked after the Select Case.
        chkComma.Checked = False
        chkSemicolon.Checked = False
        chkTab.Checked = False
        chkSpace.Checked = False
        chkOther.Checked = False
        ' Only the first character picks the box, so a saved "|" checks Other while a saved ","
        ' checks Comma.
        Select Case delimiter.Substring(0, 1)
            Case ","
                chkComma.Checked = True
            Case ";"
                chkSemicolon.Checked = True
            Case vbTab
                chkTab.Checked = True
            Case " "
                chkSpace.Checked = True
            Case Else
                chkOther.Checked = True
                ' Unlocks Del before its text is filled with the saved custom delimiter.
                chkOther_CheckedChanged(Nothing, New System.EventArgs)
                Del.Text = delimiter
        End Select
        ' The strings convert to Boolean through VB rules: "1" and "True" give True, "0" gives
        ' False.
        chkDataIncHdrs.Checked = hdr
        chkDataEnc.Checked = enc
    End Sub

    ReadOnly Property Delimeter() As String
        Get
            Return m_Delimeter
        End Get
    End Property

    ReadOnly Property IncHdrs() As Boolean
        Get
            Return m_IncHdrs
        End Get
    End Property

    ReadOnly Property IsOK() As Boolean
        Get
            Return m_IsOK
        End Get
    End Property

    ReadOnly Property EncInQuotes() As Boolean
        Get
            Return m_EncInQuotes
        End Get
    End Property

    ''' <summary>
    ''' Unchecking the current box leaves none checked, which NextBtn_Click then rejects.
    ''' </summary>
    Private Sub chkComma_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkComma.CheckedChanged
        If chkComma.Checked Then
            chkSemicolon.Checked = False
            chkTab.Checked = False
            chkSpace.Checked = False
            chkOther.Checked = False
        End If
    End Sub

    Private Sub chkSemicolon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSemicolon.CheckedChanged
        If chkSemicolon.Checked Then
            chkComma.Checked = False
            chkTab.Checked = False
            chkSpace.Checked = False
            chkOther.Checked = False
        End If
    End Sub

    Private Sub chkTab_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTab.CheckedChanged
        If chkTab.Checked Then
            chkComma.Checked = False
            chkSemicolon.Checked = False
            chkSpace.Checked = False
            chkOther.Checked = False
        End If
    End Sub

    Private Sub chkSpace_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSpace.CheckedChanged
        If chkSpace.Checked Then
            chkComma.Checked = False
            chkSemicolon.Checked = False
            chkTab.Checked = False
            chkOther.Checked = False
        End If
    End Sub

    Private Sub chkOther_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOther.CheckedChanged
        If chkOther.Checked Then
            chkComma.Checked = False
            chkSemicolon.Checked = False
            chkTab.Checked = False
            chkSpace.Checked = False
        End If
        ' Del can be edited only while Other is checked.
        Del.ReadOnly = Not chkOther.Checked
    End Sub

    Private Sub NextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextBtn.Click
        ' Next refuses to continue until a delimiter is chosen, and a custom delimiter must not be
        ' empty.
        If chkComma.Checked = False And chkSemicolon.Checked = False And chkTab.Checked = False And chkOther.Checked = False And chkSpace.Checked = False Then
            MsgBox("Please select a delimiter", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        If chkOther.Checked And Del.Text = "" Then
            MsgBox("Please enter a delimiter", MsgBoxStyle.Exclamation, Me.Text)
            Del.Focus()
            Exit Sub
        End If
        If chkComma.Checked Then
            m_Delimeter = ","
        ElseIf chkSemicolon.Checked Then
            m_Delimeter = ";"
        ElseIf chkTab.Checked Then
            m_Delimeter = vbTab
        ElseIf chkSpace.Checked Then
            m_Delimeter = " "
        Else
            m_Delimeter = Del.Text
        End If
        m_IncHdrs = chkDataIncHdrs.Checked
        m_EncInQuotes = chkDataEnc.Checked
        ' IsOK is set only here, so True means the user confirmed valid settings.
        m_IsOK = True
        SaveDefaults()
        Me.Close()
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        ' Closes without setting IsOK or saving defaults, so the stored settings stay unchanged.
        Me.Close()
    End Sub

    Private Sub CSVProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadDefaults()
    End Sub

    Private Sub chkDataEnc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDataEnc.CheckedChanged
    End Sub
End Class
