Imports System.Linq.Enumerable
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml

Namespace Common.Encryption

    ''' <summary>
    ''' Verifies the XML signature on a licence against a fixed RSA public key, reporting every
    ''' failure as False rather than throwing.
    ''' </summary>
    Public Class LicenceSignatureChecker
        Implements ISignatureChecker

#Region "Private Readonly Fields"

        ''' <summary>
        ''' Tag text as it appears in stored licence XML. Each occurrence is swapped for
        ''' _encryptedDisplayTag before verifying, because the signature is checked over the
        ''' document in that form.
        ''' </summary>
        Private ReadOnly _activationDisplayTag As String
        Private ReadOnly _encryptedDisplayTag As String
        Private ReadOnly _signaturePublicKey As String

#End Region

#Region "Constructor"

        Public Sub New(ByVal activationDisplayTag As String,
                       ByVal encryptedDisplayTag As String,
                       ByVal signaturePublicKey As String)

            ' Nothing gives ArgumentNullException while empty or whitespace gives
            ' ArgumentOutOfRangeException, so callers can tell the two apart.
            If (activationDisplayTag Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(activationDisplayTag))
            If (encryptedDisplayTag Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(encryptedDisplayTag))
            If (signaturePublicKey Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(signaturePublicKey))

            If String.IsNullOrWhiteSpace(activationDisplayTag) Then _
                Throw New ArgumentOutOfRangeException(NameOf(activationDisplayTag))

            If String.IsNullOrWhiteSpace(encryptedDisplayTag) Then _
                Throw New ArgumentOutOfRangeException(NameOf(encryptedDisplayTag))

            If String.IsNullOrWhiteSpace(signaturePublicKey) Then _
                Throw New ArgumentOutOfRangeException(NameOf(signaturePublicKey))


            _activationDisplayTag = activationDisplayTag
            _encryptedDisplayTag = encryptedDisplayTag
            _signaturePublicKey = signaturePublicKey

        End Sub

#End Region

#Region "Public Methods"

        Public Function CheckSignature(ByVal xmlStr As String) As Boolean Implements ISignatureChecker.CheckSignature

            Try

                Dim modifiedXmlStr As String = xmlStr
                ' String.Replace changes every occurrence: opening and closing tags alike, and
                ' also any other text that matches.
                modifiedXmlStr = modifiedXmlStr.Replace(_activationDisplayTag, _encryptedDisplayTag)

                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(modifiedXmlStr)

                Return CheckSignature(xmlDoc)

            Catch ex As Exception
                ' Malformed XML after the swap ends up here as False, as does any failure inside
                ' the overload below.
                Return False
            End Try

        End Function

        Public Function CheckSignature(ByVal xmlDoc As XmlDocument) As Boolean Implements ISignatureChecker.CheckSignature

            Try

                ' The 2048-bit key generated here is discarded when FromXmlString loads the
                ' configured public key. PersistKeyInCsp False keeps it out of any key container.
                Using rsa As New RSACryptoServiceProvider(2048)

                    rsa.FromXmlString(_signaturePublicKey)
                    rsa.PersistKeyInCsp = False
                    Dim signedDoc As New SignedXml(xmlDoc)

                    Dim nodeList As XmlNodeList = xmlDoc.GetElementsByTagName("Signature")
                    ' Only the first Signature element is used. With none, nodeList(0) is Nothing,
                    ' LoadXml throws and the Catch returns False.
                    signedDoc.LoadXml(DirectCast(nodeList(0), XmlElement))

                    ' Verifies with the supplied key only, so any key carried in the signature's
                    ' KeyInfo is ignored.
                    Return signedDoc.CheckSignature(rsa)

                End Using

            Catch
                Return False
            End Try

        End Function

#End Region

    End Class

End Namespace
