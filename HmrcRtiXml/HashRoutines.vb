' Turns strings into digests. MD5Hash lowercases the text before hashing and returns Base64, while
' SHA256Hash hashes the text exactly as given and returns lowercase hex.
Imports System.Security.Cryptography
Imports System.Text

Module HashRoutines
#Region "hash routines"
    Public Function MD5Hash(S As String) As String
        Dim h As String
        h = ""
        Using theMD5 As MD5 = MD5.Create()
            Dim cs As String
            ' Lowercasing first means "ABC" and "abc" give the same Base64 string.
            cs = LCase(S)
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(cs)
            Dim hash As Byte() = theMD5.ComputeHash(bytes)
            h = Convert.ToBase64String(hash)
        End Using
        Return h
    End Function
    Public Function SHA256Hash(ClearString As String) As String
        Dim uEncode As New System.Text.UTF8Encoding()
        Dim bytClearString() As Byte = uEncode.GetBytes(ClearString)
        Dim sha As New System.Security.Cryptography.SHA256Managed()
        Dim hash() As Byte = sha.ComputeHash(bytClearString)
        Dim builder As New StringBuilder()
        Dim i As Integer
        For i = 0 To hash.Length - 1
            ' "x2" gives two lowercase hex digits per byte, so the 32-byte digest becomes 64
            ' characters.
            builder.Append(hash(i).ToString("x2"))
        Next

        Return builder.ToString()
    End Function
#End Region

End Module
