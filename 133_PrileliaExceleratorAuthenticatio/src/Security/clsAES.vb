Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' AES encryption of the credentials the log-in sends to the central server, which decrypts them
''' with the same key. The key text is turned into a 256-bit key (SHA-256); each result carries
''' its own random IV in front of the cipher text, all in Base64.
''' </summary>
Public Class clsAES

    Public Property Key As String

    Private Function KeyBytes() As Byte()
        Using sha = SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(If(Key, String.Empty)))
        End Using
    End Function

    Public Function StringEncrypt(text As String) As String
        Using aes = System.Security.Cryptography.Aes.Create()
            aes.Key = KeyBytes()
            aes.GenerateIV()
            Using output = New MemoryStream()
                output.Write(aes.IV, 0, aes.IV.Length)
                Using cs = New CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write)
                    Dim data = Encoding.UTF8.GetBytes(If(text, String.Empty))
                    cs.Write(data, 0, data.Length)
                End Using
                Return Convert.ToBase64String(output.ToArray())
            End Using
        End Using
    End Function

    Public Function StringDecrypt(text As String) As String
        Dim data = Convert.FromBase64String(text)
        Using aes = System.Security.Cryptography.Aes.Create()
            aes.Key = KeyBytes()
            Dim iv(aes.BlockSize \ 8 - 1) As Byte
            Array.Copy(data, iv, iv.Length)
            aes.IV = iv
            Using input = New MemoryStream(data, iv.Length, data.Length - iv.Length)
                Using cs = New CryptoStream(input, aes.CreateDecryptor(), CryptoStreamMode.Read)
                    Using reader = New StreamReader(cs, Encoding.UTF8)
                        Return reader.ReadToEnd()
                    End Using
                End Using
            End Using
        End Using
    End Function

End Class
