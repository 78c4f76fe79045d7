Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the credentials and details that are stored in the database: AES-256 (CBC) and an
''' HMAC-SHA256 over the result, both keyed from the password by PBKDF2 (Rfc2898DeriveBytes) with a
''' fresh salt each time, so the same text encrypts differently on every call. The stored text is
''' Base64 of salt, IV, cipher text and HMAC. An empty string stays empty both ways.
''' </summary>
Public Class Encryptor

    Private Const SaltLen As Integer = 16
    Private Const IVLen As Integer = 16
    Private Const MacLen As Integer = 32
    Private Const Iterations As Integer = 10000

    Public Function EncryptString(ByVal Text As String, ByVal Password As String) As String
        If Text = "" Then Return ""
        Dim Salt(SaltLen - 1) As Byte
        Using R As RandomNumberGenerator = RandomNumberGenerator.Create()
            R.GetBytes(Salt)
        End Using
        Dim AesKey As Byte() = Nothing, MacKey As Byte() = Nothing
        DeriveKeys(Password, Salt, AesKey, MacKey)
        Using A As Aes = Aes.Create()
            A.Key = AesKey
            A.GenerateIV()
            Using MS As New MemoryStream()
                MS.Write(Salt, 0, SaltLen)
                MS.Write(A.IV, 0, IVLen)
                Using E As ICryptoTransform = A.CreateEncryptor()
                    Dim P As Byte() = Encoding.UTF8.GetBytes(Text)
                    Dim C As Byte() = E.TransformFinalBlock(P, 0, P.Length)
                    MS.Write(C, 0, C.Length)
                End Using
                Using H As New HMACSHA256(MacKey)
                    Dim Mac As Byte() = H.ComputeHash(MS.ToArray())
                    MS.Write(Mac, 0, MacLen)
                End Using
                Return Convert.ToBase64String(MS.ToArray())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Text that EncryptString did not make with the same password throws: FormatException when it
    ''' is not Base64, CryptographicException otherwise.
    ''' </summary>
    Public Function DecryptString(ByVal Text As String, ByVal Password As String) As String
        If Text = "" Then Return ""
        Dim B As Byte() = Convert.FromBase64String(Text)
        Dim CLen As Integer = B.Length - SaltLen - IVLen - MacLen
        If CLen <= 0 Then Throw New CryptographicException("The encrypted text is too short.")
        Dim Salt(SaltLen - 1) As Byte, IV(IVLen - 1) As Byte
        Array.Copy(B, 0, Salt, 0, SaltLen)
        Array.Copy(B, SaltLen, IV, 0, IVLen)
        Dim AesKey As Byte() = Nothing, MacKey As Byte() = Nothing
        DeriveKeys(Password, Salt, AesKey, MacKey)
        Using H As New HMACSHA256(MacKey)
            Dim Mac As Byte() = H.ComputeHash(B, 0, B.Length - MacLen)
            Dim Diff As Integer = 0
            For i As Integer = 0 To MacLen - 1
                Diff = Diff Or (Mac(i) Xor B(B.Length - MacLen + i))
            Next
            If Diff <> 0 Then Throw New CryptographicException("Wrong password, or the encrypted text was changed.")
        End Using
        Using A As Aes = Aes.Create()
            A.Key = AesKey
            A.IV = IV
            Using D As ICryptoTransform = A.CreateDecryptor()
                Return Encoding.UTF8.GetString(D.TransformFinalBlock(B, SaltLen + IVLen, CLen))
            End Using
        End Using
    End Function

    Private Shared Sub DeriveKeys(ByVal Password As String, ByVal Salt As Byte(), ByRef AesKey As Byte(), ByRef MacKey As Byte())
        Using K As New Rfc2898DeriveBytes(If(Password, ""), Salt, Iterations)
            AesKey = K.GetBytes(32)
            MacKey = K.GetBytes(32)
        End Using
    End Sub

End Class
