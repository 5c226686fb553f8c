Imports Prilelia.Lic.Api.Common.Encryption
Imports Prilelia.Licence.Online.Types
Imports System.Xml

Namespace Common.Serialisation

    ''' <summary>
    ''' Turns stored licence XML into an ActivationDto by restoring the encrypted tag name,
    ''' decrypting, then handing the plain XML to the inner deserialiser. RegistrationSerialiser
    ''' performs the reverse steps for registrations.
    ''' </summary>
    Public Class LicenceDeserialiser
        Implements IDeserialise(Of ActivationDto)

        Private ReadOnly _activationDisplayTag As String
        Private ReadOnly _encryptedDisplayTag As String
        Private ReadOnly _deserialiser As IDeserialise(Of ActivationDto)
        Private ReadOnly _encryptor As IEncryptor

        Public Sub New(ByVal activationDisplayTag As String,
                       ByVal encryptedDisplayTag As String,
                       ByVal deserialiser As IDeserialise(Of ActivationDto),
                       ByVal encryptor As IEncryptor)

            ' Blank tags are reported as ArgumentNullException, the same as Nothing.
            If (String.IsNullOrWhiteSpace(activationDisplayTag)) Then _
                Throw New ArgumentNullException(NameOf(activationDisplayTag))
            If (String.IsNullOrWhiteSpace(encryptedDisplayTag)) Then _
                Throw New ArgumentNullException(NameOf(encryptedDisplayTag))
            If (deserialiser Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(deserialiser))
            If encryptor Is Nothing Then _
                Throw New ArgumentNullException(NameOf(encryptor))

            _activationDisplayTag = activationDisplayTag
            _encryptedDisplayTag = encryptedDisplayTag
            _deserialiser = deserialiser
            _encryptor = encryptor

        End Sub

        Public Function Deserialise(ByVal str As String) As ActivationDto Implements IDeserialise(Of ActivationDto).Deserialise

            If (String.IsNullOrWhiteSpace(str)) Then Throw New ArgumentNullException(NameOf(str))

            ' Decrypt looks for an element named EncryptedData, so this swap must bring that name
            ' back. Every occurrence in the text is replaced.
            str = str.Replace(_activationDisplayTag, _encryptedDisplayTag)
            ' Setting InnerXml parses the text, so malformed XML throws here before decryption.
            Dim xmlDoc As New XmlDocument() With {.InnerXml = str}
            ' Decrypt replaces the encrypted element in place, so OuterXml below is the plain XML.
            _encryptor.Decrypt(xmlDoc)

            Return _deserialiser.Deserialise(xmlDoc.OuterXml)

        End Function

    End Class

End Namespace
