Imports System.Text.RegularExpressions

''' <summary>
''' Checks used by the EYU wizard steps: keystroke filters for their text boxes and the field
''' rules, which are those the EYU import applies to the same fields (cEYUImport.6).
''' </summary>
Module WizardValidation

    ''' <summary>
    ''' Amounts may carry thousands separators, as CFSDec writes them. A minus sign is a number only
    ''' when AllowNeg is set.
    ''' </summary>
    Public Function IsNumber(ByVal S As String, Optional ByVal AllowNeg As Boolean = False) As Boolean
        If S = "" OrElse Not IsNumeric(S) Then Return False
        Return AllowNeg OrElse CDec(S) >= 0
    End Function

    Private Sub KeepKey(ByVal e As KeyPressEventArgs, ByVal Allowed As String)
        If Char.IsControl(e.KeyChar) Then Exit Sub
        If InStr(Allowed, e.KeyChar, CompareMethod.Text) = 0 Then e.Handled = True
    End Sub

    Public Sub ValidateAmountTB(ByVal TB As TextBox, ByVal e As KeyPressEventArgs)
        KeepKey(e, "0123456789.,-")
        If e.KeyChar = "."c AndAlso InStr(TB.Text, ".") > 0 AndAlso InStr(TB.SelectedText, ".") = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' FORE and SUR take the letters, spaces, hyphens and apostrophes of a name, INIT letters and
    ''' spaces.
    ''' </summary>
    Public Sub ValidateTB(ByVal TB As TextBox, ByVal e As KeyPressEventArgs, ByVal Typ As String)
        Const Letters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ "
        If UCase(Typ) = "INIT" Then
            KeepKey(e, Letters)
        Else
            KeepKey(e, Letters & "-'")
        End If
    End Sub

    Public Sub ValidateNINOTB(ByVal TB As TextBox, ByVal e As KeyPressEventArgs)
        KeepKey(e, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789 ")
        If Char.IsLetter(e.KeyChar) Then e.KeyChar = Char.ToUpper(e.KeyChar)
    End Sub

    Public Sub WizValidateDate(ByVal TB As TextBox, ByVal e As KeyPressEventArgs)
        KeepKey(e, "0123456789/-.")
    End Sub

    ''' <summary>
    ''' Spaces are ignored and letters taken as capitals, as the employee NINO is processed.
    ''' </summary>
    Public Function WizValidNINO(ByVal S As String) As Boolean
        Dim N As String = UCase(Replace(S, " ", ""))
        If Regex.IsMatch(N, "^[A-Z]{2}[0-9]{6}$") Then N = N & " "
        Return Validation.ValidNINO(N)
    End Function

    Private Function Blank(ByVal S As String, ByVal AllowBlank As Boolean) As Boolean
        Return AllowBlank AndAlso S = ""
    End Function

    Public Function ValidTitle(ByVal S As String, ByVal AllowBlank As Boolean) As Boolean
        Return Blank(S, AllowBlank) OrElse Validation.ValidString(S, 1, 35, "H", "^[A-Za-z].*$")
    End Function

    Public Function ValidFore(ByVal S As String, ByVal AllowBlank As Boolean) As Boolean
        Return Blank(S, AllowBlank) OrElse Validation.ValidString(S, 1, 35, "D", "^[A-Za-z].*$")
    End Function

    Public Function ValidInit(ByVal S As String, ByVal AllowBlank As Boolean) As Boolean
        Return Blank(S, AllowBlank) OrElse Validation.ValidString(S, 1, 5, "", "^[A-Za-z][A-Za-z ]*$")
    End Function

    Public Function ValidSur(ByVal S As String, ByVal AllowBlank As Boolean) As Boolean
        Return Blank(S, AllowBlank) OrElse Validation.ValidString(S, 1, 35, "D", "^[A-Za-z].*$")
    End Function

    Public Function ValidWorksNo(ByVal S As String) As Boolean
        Return Validation.ValidString(S, 0, 35, "G", "^[^ ].*$")
    End Function

    Public Function ValidPPNo(ByVal S As String) As Boolean
        Return Validation.ValidString(S, 0, 35, "G", "^.*$")
    End Function

    Public Function ValidAdd(ByVal S As String) As Boolean
        Return Validation.ValidString(S, 0, 35, "G", "^[A-Za-z0-9].*$")
    End Function

    Public Function ValidPC(ByVal S As String) As Boolean
        Return Validation.ValidString(S, 0, 10, "B", "^[^ ].*$")
    End Function

    Public Function ValidCountry(ByVal S As String) As Boolean
        Return Validation.ValidString(S, 0, 35, "G", "^[A-Za-z].*$")
    End Function

End Module
