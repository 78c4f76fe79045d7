Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the credentials and details that are stored in the database. AES-256 in CBC mode with a
''' key derived from the password by PBKDF2 (Rfc2898DeriveBytes); a fresh salt and IV each time, so
''' the same text encrypts differently on every call. The result is Base64 of salt, IV and cipher
''' text. An empty string stays empty both ways.
''' </summary>
Public Class Encryptor

    Private Const SaltLen As Integer = 16
    Private Const IVLen As Integer = 16
    Private Const Iterations As Integer = 10000

    Public Function EncryptString(ByVal Text As String, ByVal Password As String) As String
        If Text = "" Then Return ""
        Dim Salt(SaltLen - 1) As Byte
        Using R As RandomNumberGenerator = RandomNumberGenerator.Create()
            R.GetBytes(Salt)
        End Using
        Using A As Aes = NewAes(Password, Salt)
            A.GenerateIV()
            Using MS As New MemoryStream()
                MS.Write(Salt, 0, Salt.Length)
                MS.Write(A.IV, 0, A.IV.Length)
                Using CS As New CryptoStream(MS, A.CreateEncryptor(), CryptoStreamMode.Write)
                    Dim B As Byte() = Encoding.UTF8.GetBytes(Text)
                    CS.Write(B, 0, B.Length)
                    CS.FlushFinalBlock()
                    Return Convert.ToBase64String(MS.ToArray())
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Text that was not made by EncryptString with the same password throws (FormatException or
    ''' CryptographicException).
    ''' </summary>
    Public Function DecryptString(ByVal Text As String, ByVal Password As String) As String
        If Text = "" Then Return ""
        Dim B As Byte() = Convert.FromBase64String(Text)
        If B.Length < SaltLen + IVLen Then Throw New CryptographicException("The encrypted text is too short.")
        Dim Salt(SaltLen - 1) As Byte, IV(IVLen - 1) As Byte
        Array.Copy(B, 0, Salt, 0, SaltLen)
        Array.Copy(B, SaltLen, IV, 0, IVLen)
        Using A As Aes = NewAes(Password, Salt)
            A.IV = IV
            Using D As ICryptoTransform = A.CreateDecryptor()
                Dim P As Byte() = D.TransformFinalBlock(B, SaltLen + IVLen, B.Length - SaltLen - IVLen)
                Return Encoding.UTF8.GetString(P)
            End Using
        End Using
    End Function

    Private Shared Function NewAes(ByVal Password As String, ByVal Salt As Byte()) As Aes
        Dim A As Aes = Aes.Create()
        A.Mode = CipherMode.CBC
        A.Padding = PaddingMode.PKCS7
        Using K As New Rfc2898DeriveBytes(If(Password, ""), Salt, Iterations)
            A.Key = K.GetBytes(32)
        End Using
        Return A
    End Function

End Class
