''' <summary>
''' Encrypts a statistics record before it is queued for the vendor's server, which holds the same
''' password (VELROLIXDataClasses.Encryptor: AES with a key derived from the password).
''' </summary>
Friend Module EncryptFunctions
    Private Const Stats_PWD As String = "<STATS_PASSWORD>"

    Public Function StringEnc(ByVal S As String) As String
        Return New VELROLIXDataClasses.Encryptor().EncryptString(S, Stats_PWD)
    End Function
End Module
