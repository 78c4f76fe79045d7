Public Module Constants

    ' This relates to the DWP service user (ID number) assigned to the user at provisioning.
    ' It consists of the letter A followed by the ISV ID.
    ' Any numbers which are not three digits long should be padded with leading zeros to become three - digit long e.g. 5 becomes 005, 53 becomes 053.
    '
    ' The leading "A" should always be in upper case letters.

    Public Const OffRef As String = "<OFFICE_REF>"
    Public Const OffNo As String = "<OFFICE_NO>"
    Public Const sID As String = "<SERVICE_USER_ID>"

    ''' <summary>
    ''' These are compile-time constants and are copied into any assembly using them, so changing
    ''' them needs that assembly rebuilt.
    ''' </summary>
    Public Const SPWD As String = "<SERVICE_PASSWORD>"
    Public Const Enc_PWD As String = "<ENCRYPTION_PASSWORD>"

End Module
