''' <summary>
''' A database the Converter cannot upgrade; BeginDBOnly shows its message as "Invalid Version".
''' </summary>
Public Class InvalidVersion
    Inherits Exception
End Class
