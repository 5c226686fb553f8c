Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Security

    ''' <summary>
    ''' Encrypts a string with DES under a key phrase: the cipher's key and IV are the
    ''' two halves of the phrase's MD5 hash, and the encrypted text is Base64.
    ''' </summary>
    Public Class clsDES

        Public Sub New()
        End Sub

        Public Sub New(key As String)
            Me.Key = key
        End Sub

        Public Property Key As String

        Private Function CreateDES() As DESCryptoServiceProvider
            Using md5Hash = MD5.Create()
                Dim hash = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(If(Key, String.Empty)))
                Return New DESCryptoServiceProvider With {.Key = hash.Take(8).ToArray(), .IV = hash.Skip(8).ToArray()}
            End Using
        End Function

        Public Function StringEncrypt(value As String) As String
            Try
                Using des = CreateDES(), output As New MemoryStream()
                    Using stream As New CryptoStream(output, des.CreateEncryptor(), CryptoStreamMode.Write)
                        Dim bytes = Encoding.UTF8.GetBytes(If(value, String.Empty))
                        stream.Write(bytes, 0, bytes.Length)
                    End Using
                    Return Convert.ToBase64String(output.ToArray())
                End Using
            Catch ex As CryptographicException
                Throw New EncryptionException(ex.Message)
            End Try
        End Function
    End Class

End Namespace
