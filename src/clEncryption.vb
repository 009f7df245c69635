Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric encryption of setting values. The Key text is stretched into an AES key and an
''' HMAC key; the result is Base64 text holding the salt, IV, ciphertext and MAC, so it can
''' stand in an XML file.
''' </summary>
Public Class clEncryption
    Private Const SaltSize As Integer = 16
    Private Const IVSize As Integer = 16
    Private Const MacSize As Integer = 32

    Public Function uEncryptString(ByVal Value As String, ByVal Key As String) As String
        Dim Salt(SaltSize - 1) As Byte
        Using oRng As RandomNumberGenerator = RandomNumberGenerator.Create()
            oRng.GetBytes(Salt)
        End Using

        Dim Keys() As Byte = DeriveKeys(Key, Salt)
        Using oAes As Aes = Aes.Create(), oMac As New HMACSHA256(Keys.Skip(32).ToArray())
            oAes.Key = Keys.Take(32).ToArray()
            oAes.GenerateIV()
            Dim Plain() As Byte = Encoding.UTF8.GetBytes(Value)
            Dim Cipher() As Byte = oAes.CreateEncryptor().TransformFinalBlock(Plain, 0, Plain.Length)

            Dim Body() As Byte = Salt.Concat(oAes.IV).Concat(Cipher).ToArray()
            Return Convert.ToBase64String(Body.Concat(oMac.ComputeHash(Body)).ToArray())
        End Using
    End Function

    ''' <summary>
    ''' Throws a CryptographicException when the value was encrypted under another key or was
    ''' changed, and a FormatException when it is not Base64 text at all.
    ''' </summary>
    Public Function uDecryptString(ByVal Value As String, ByVal Key As String) As String
        Dim Data() As Byte = Convert.FromBase64String(Value)
        If Data.Length < SaltSize + IVSize + 16 + MacSize Then
            Throw New CryptographicException("The value is not an encrypted setting.")
        End If

        Dim Body() As Byte = Data.Take(Data.Length - MacSize).ToArray()
        Dim Keys() As Byte = DeriveKeys(Key, Data.Take(SaltSize).ToArray())
        Using oAes As Aes = Aes.Create(), oMac As New HMACSHA256(Keys.Skip(32).ToArray())
            If Not oMac.ComputeHash(Body).SequenceEqual(Data.Skip(Body.Length)) Then
                Throw New CryptographicException("The value was not encrypted with this key.")
            End If

            oAes.Key = Keys.Take(32).ToArray()
            oAes.IV = Body.Skip(SaltSize).Take(IVSize).ToArray()
            Dim Cipher() As Byte = Body.Skip(SaltSize + IVSize).ToArray()
            Return Encoding.UTF8.GetString(oAes.CreateDecryptor().TransformFinalBlock(Cipher, 0, Cipher.Length))
        End Using
    End Function

    Private Function DeriveKeys(ByVal Key As String, ByVal Salt() As Byte) As Byte()
        Using oDerive As New Rfc2898DeriveBytes(Key, Salt, 1000)
            Return oDerive.GetBytes(64)
        End Using
    End Function
End Class
