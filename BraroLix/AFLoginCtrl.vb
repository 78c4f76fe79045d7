''' <summary>
''' A login dialog that turns the PIN in txtPIN into a program level. ShowDialog passes the PIN to
''' Users_And_Roles_table.UserUseQuarolioKPIN. It then tests the roles from most to least privileged
''' and keeps the first match in ProgLevel. The message overload only sets lblMsg, then defers to
''' the parameterless overload.
''' </summary>
Public Class AFLoginCtrl
    Public Enum ProgramLevel
        plADMIN = 0
        plPAYROLLOP = 1
        plSUBMITTEROP = 2
        plPREPARER = 3
    End Enum

    Private Progs_Level As ProgramLevel = ProgramLevel.plADMIN

    Public ReadOnly Property ProgLevel As ProgramLevel
        Get
            Return Progs_Level
        End Get
    End Property

    Public ReadOnly Property UserPIN As String
        Get
            Return txtPIN.Text
        End Get
    End Property

    Public ReadOnly Property KeystrokePIN As String
        Get
            Return ctkpin.PIN
        End Get
    End Property

    Private Sub AFLoginCtrl_Load(sender As Object, e As EventArgs) Handles Me.Load
        txtPIN.Focus()
        Me.Focus()
    End Sub

    Public Shadows Function ShowDialog(LoginMsg As String) As Boolean
        lblMsg.Text = LoginMsg

        Return ShowDialog()
    End Function

    Public Shadows Function ShowDialog() As Boolean
        Users_And_Roles_table.UserUseQuarolioKPIN(txtPIN.Text)

        Dim res As Boolean = False
        ' Order matters: a user holding both the admin and preparer roles gets plADMIN. If no role
        ' matches, the result is False and ProgLevel keeps its earlier value, which starts as
        ' plADMIN, so callers must check the result before reading it.
        If UserHasRole(FindRoleInfo(AdminRole)) Then
            Progs_Level = ProgramLevel.plADMIN
            res = True
        ElseIf UserHasRole(FindRoleInfo(PayrollOperatorRole)) Then
            Progs_Level = ProgramLevel.plPAYROLLOP
            res = True
        ElseIf UserHasRole(FindRoleInfo(SubmissionOperatorRole)) Then
            Progs_Level = ProgramLevel.plSUBMITTEROP
            res = True
        ElseIf UserHasRole(FindRoleInfo(PreparerRole)) Then
            Progs_Level = ProgramLevel.plPREPARER
            res = True
        End If
        Return res
    End Function

End Class
