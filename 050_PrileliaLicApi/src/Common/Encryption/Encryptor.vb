Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml

Namespace Common.Encryption

    ''' <summary>
    ''' Encrypts the whole root element of a document in place and decrypts it back, both with one
    ''' shared symmetric key held as Base64 text.
    ''' </summary>
    Public Class Encryptor
        Implements IEncryptor

#Region "Private Readonly Fields"

        ''' <summary>
        ''' Base64 text of the AES key. Its decoded length sets the key size: a 44-character value
        ''' decodes to 32 bytes and selects aes256-cbc in Encrypt.
        ''' </summary>
        Private ReadOnly _encryptionKey As String

#End Region

#Region "Constructor"

        Public Sub New(ByVal encryptionKey As String)

            ' Whitespace-only keys are rejected here, but a value that is not valid Base64 only
            ' fails later, inside Encrypt or Decrypt.
            If (String.IsNullOrWhiteSpace(encryptionKey)) Then _
                Throw New ArgumentNullException(NameOf(encryptionKey))

            _encryptionKey = encryptionKey

        End Sub

#End Region

#Region "Public Methods"

        Public Sub Encrypt(ByRef xmlDoc As XmlDocument) Implements IEncryptor.Encrypt

            Dim rijndaelAlgorithm As New RijndaelManaged() With {.Key = Convert.FromBase64String(_encryptionKey)}
            ' A fresh random IV per call means encrypting the same document twice gives different
            ' cipher text. EncryptedXml stores the IV at the front of the cipher value, which is
            ' why Decrypt never sets one.
            rijndaelAlgorithm.GenerateIV()
            Dim algorithm As SymmetricAlgorithm = rijndaelAlgorithm

            Dim element As XmlElement = xmlDoc.DocumentElement
            If element Is Nothing Then Throw New XmlException("The specified element was not found")

            Dim xmlEncryption As New EncryptedXml()
            ' False encrypts the element itself, tags included, not just its content.
            Dim encryptedElement As Byte() = xmlEncryption.EncryptData(element, algorithm, False)
            Dim encData As New Xml.EncryptedData() With {.Type = "http://www.w3.org/2001/04/xmlenc#Element"}

            Dim encryptionAlgorithm As String = Nothing
            If TypeOf algorithm Is TripleDES Then
                encryptionAlgorithm = "http://www.w3.org/2001/04/xmlenc#tripledes-cbc"
            ElseIf TypeOf algorithm Is DES Then
                encryptionAlgorithm = "http://www.w3.org/2001/04/xmlenc#des-cbc"
            End If
            If TypeOf algorithm Is Rijndael Then
                ' KeySize follows the key length, so a 16-byte key maps to aes128-cbc; any other
                ' size leaves the URI Nothing.
                Select Case algorithm.KeySize
                    Case 128
                        encryptionAlgorithm = "http://www.w3.org/2001/04/xmlenc#aes128-cbc"
                    Case 192
                        encryptionAlgorithm = "http://www.w3.org/2001/04/xmlenc#aes192-cbc"
                    Case 256
                        encryptionAlgorithm = "http://www.w3.org/2001/04/xmlenc#aes256-cbc"
                End Select
            Else
                Throw New CryptographicException("The specified algorithm is not supported for XML Encryption.")
            End If

            encData.EncryptionMethod = New EncryptionMethod(encryptionAlgorithm)
            encData.CipherData.CipherValue = encryptedElement

            ' The root element is swapped for the EncryptedData element, so after this call the
            ' document holds no plain text of the original.
            EncryptedXml.ReplaceElement(element, encData, False)

            ' Clear wipes the key and IV from the algorithm object.
            If Not algorithm Is Nothing Then algorithm.Clear()

        End Sub

        ''' <summary>
        ''' Expects a document produced by Encrypt. The decrypted nodes replace the EncryptedData
        ''' element in the same document.
        ''' </summary>
        Public Sub Decrypt(ByRef xmlDoc As XmlDocument) Implements IEncryptor.Decrypt

            Dim rijndaelAlgorithm As New RijndaelManaged() With {.Key = Convert.FromBase64String(_encryptionKey)}
            Dim algorithm As SymmetricAlgorithm = rijndaelAlgorithm

            ' XmlNodeList returns Nothing for a missing index, so a document without an
            ' EncryptedData element lands on the exception below rather than on an index error.
            Dim encryptedElement As XmlElement = TryCast(xmlDoc.GetElementsByTagName("EncryptedData")(0), XmlElement)

            If encryptedElement Is Nothing Then Throw New XmlException("The EncryptedData element was not found.")

            Dim encData As New Xml.EncryptedData()
            encData.LoadXml(encryptedElement)

            Dim xmlEncryption As New EncryptedXml
            ' The IV is read from the front of the cipher value, so only the key has to match the
            ' one used by Encrypt.
            Dim rgbOutput As Byte() = xmlEncryption.DecryptData(encData, algorithm)
            xmlEncryption.ReplaceData(encryptedElement, rgbOutput)

        End Sub

#End Region

    End Class

End Namespace
