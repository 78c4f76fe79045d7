Public Module PayrollValidation

    ''' <summary>
    ''' Before a return is made for payroll PRID: the payroll must be on file with the HMRC office
    ''' number and reference and the accounts office reference the return's header carries, and
    ''' with a sender ID and password where ReqSndrID and ReqPwd ask for them. What is missing is
    ''' shown to the user (under Caption when one is given) and False returned.
    ''' </summary>
    Public Function ValidatePayroll(DataCon As AlveNia.DataConnection, PRID As Long, ReqSndrID As Boolean, ReqPwd As Boolean, Caption As String) As Boolean
        Dim PR = DataCon.GetPayroll(PRID)
        Dim Msg As New Text.StringBuilder
        If PR Is Nothing OrElse PR.ID <> PRID Then
            Msg.AppendLine("The payroll could not be found.")
        Else
            If Trim(PR.HMRCOfficeNo) = "" Then Msg.AppendLine("[HMRC Office Number] is missing.")
            If Trim(PR.HMRCOfficeRef) = "" Then Msg.AppendLine("[HMRC Office Reference] is missing.")
            If Trim(PR.TaxRef) = "" Then Msg.AppendLine("[Accounts Office Reference] is missing.")
            If ReqSndrID AndAlso Trim(PR.SenderID) = "" Then Msg.AppendLine("[Sender ID] is missing.")
            If ReqPwd AndAlso Trim(PR.SenderPassword) = "" Then Msg.AppendLine("[Sender Password] is missing.")
        End If
        If Msg.Length = 0 Then Return True
        MsgBox("The payroll's details are incomplete:" & vbCrLf & vbCrLf & Msg.ToString(), MsgBoxStyle.Exclamation, If(Caption <> "", Caption, "   Payroll Details"))
        Return False
    End Function

End Module
