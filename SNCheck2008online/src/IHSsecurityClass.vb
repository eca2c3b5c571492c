Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts one line of text with a key: AES-256 with a random IV, sealed with an HMAC-SHA256, and
''' written as Base64 so it fits between config tags and in a registry setting.
''' </summary>
Public Class IHSsecurityClass

    Public Function Encrypt(ByVal sText As String, ByVal sKey As String) As String
        If sText = "" Then Return ""
        Using aes As Aes = Aes.Create()
            aes.Key = DeriveKey("enc", sKey)
            aes.GenerateIV()
            Dim plain As Byte() = Encoding.UTF8.GetBytes(sText)
            Dim cipher As Byte() = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)
            Dim body As Byte() = aes.IV.Concat(cipher).ToArray()
            Using mac As New HMACSHA256(DeriveKey("mac", sKey))
                Return Convert.ToBase64String(body.Concat(mac.ComputeHash(body)).ToArray())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Gives back what Encrypt made with the same key; "" for ""; "ERR" for anything else.
    ''' </summary>
    Public Function Decrypt(ByVal sText As String, ByVal sKey As String) As String
        If sText = "" Then Return ""
        Try
            Dim all As Byte() = Convert.FromBase64String(sText)
            If all.Length < 16 + 16 + 32 Then Return "ERR"
            Dim body As Byte() = all.Take(all.Length - 32).ToArray()
            Using mac As New HMACSHA256(DeriveKey("mac", sKey))
                If Not mac.ComputeHash(body).SequenceEqual(all.Skip(body.Length)) Then Return "ERR"
            End Using
            Using aes As Aes = Aes.Create()
                aes.Key = DeriveKey("enc", sKey)
                aes.IV = body.Take(16).ToArray()
                Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(body, 16, body.Length - 16))
            End Using
        Catch ex As FormatException
            Return "ERR"
        Catch ex As CryptographicException
            Return "ERR"
        End Try
    End Function

    Private Function DeriveKey(ByVal sPurpose As String, ByVal sKey As String) As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(sPurpose & ":" & sKey))
        End Using
    End Function
End Class
