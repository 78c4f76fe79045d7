Imports System.Xml

''' <summary>
''' The users of the PIN login (AFLoginCtrl) and their roles, kept in UserSettings.xml as
''' HSDRTI/Users/User elements with a PIN attribute and one Role element per role.
''' </summary>
Friend Class Users_And_Roles_table
    ''' <summary>
    ''' The roles of the user found by the last PIN; none when no user has that PIN.
    ''' </summary>
    Friend Shared UserRoles As New List(Of String)

    Public Shared Sub UserUseQuarolioKPIN(PIN As String)
        UserRoles.Clear()
        If PIN = "" OrElse Dir(UserSettingsFile) = "" Then Exit Sub
        Dim doc As New XmlDocument
        doc.Load(UserSettingsFile)
        For Each U As XmlNode In doc.SelectNodes("HSDRTI/Users/User")
            If U.Attributes("PIN") IsNot Nothing AndAlso U.Attributes("PIN").Value = PIN Then
                For Each R As XmlNode In U.SelectNodes("Role")
                    UserRoles.Add(R.InnerText)
                Next
            End If
        Next
    End Sub
End Class

Module UsersAndRoles
    Public Const AdminRole As String = "Admin"
    Public Const PayrollOperatorRole As String = "PayrollOperator"
    Public Const SubmissionOperatorRole As String = "SubmissionOperator"
    Public Const PreparerRole As String = "Preparer"

    ''' <summary>
    ''' The role as the users' entries name it.
    ''' </summary>
    Public Function FindRoleInfo(Role As String) As String
        Return Role
    End Function

    Public Function UserHasRole(RoleInfo As String) As Boolean
        Return Users_And_Roles_table.UserRoles.Contains(RoleInfo)
    End Function
End Module
