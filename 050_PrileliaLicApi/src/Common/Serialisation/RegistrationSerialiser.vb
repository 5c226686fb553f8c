Imports Prilelia.Lic.Api.Common.Encryption
Imports Prilelia.Licence.Online.Types
Imports System.Xml

Namespace Common.Serialisation

    ''' <summary>
    ''' Produces registration XML by serialising the DTO, encrypting its root element, then renaming
    ''' the encrypted element's tag to the registration tag. LicenceDeserialiser reverses this
    ''' renaming for activations.
    ''' </summary>
    Public Class RegistrationSerialiser
        Implements ISerialise(Of RegistrationDto)

        Private ReadOnly _registrationDisplayTag As String
        Private ReadOnly _encryptedDisplayTag As String
        Private ReadOnly _serialiser As ISerialise(Of RegistrationDto)
        Private ReadOnly _encryptor As IEncryptor

        Public Sub New(ByVal registrationDisplayTag As String,
                       ByVal encryptedDisplayTag As String,
                       ByVal serialiser As ISerialise(Of RegistrationDto),
                       ByVal encryptor As IEncryptor)

            ' Blank tags are reported as ArgumentNullException, the same as Nothing.
            If (String.IsNullOrWhiteSpace(registrationDisplayTag)) Then _
                Throw New ArgumentNullException(NameOf(registrationDisplayTag))
            If (String.IsNullOrWhiteSpace(encryptedDisplayTag)) Then _
                Throw New ArgumentNullException(NameOf(encryptedDisplayTag))
            If (serialiser Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(serialiser))
            If encryptor Is Nothing Then _
                Throw New ArgumentNullException(NameOf(encryptor))

            _registrationDisplayTag = registrationDisplayTag
            _encryptedDisplayTag = encryptedDisplayTag
            _serialiser = serialiser
            _encryptor = encryptor

        End Sub

        Public Function Serialise(ByVal item As RegistrationDto) As String Implements ISerialise(Of RegistrationDto).Serialise

            Dim registrationXml As String = _serialiser.Serialise(item)

            ' The whole serialised document becomes the root element that the encryptor replaces,
            ' so nothing of the DTO is left in clear text.
            Dim xmlDoc As New XmlDocument() With {.InnerXml = registrationXml}
            _encryptor.Encrypt(xmlDoc)

            ' Replace touches every match in the text: both tags of the encrypted element and any
            ' other text equal to the encrypted tag. A reader must swap the names back before
            ' Decrypt can find the element.
            Return xmlDoc.OuterXml.Replace(_encryptedDisplayTag, _registrationDisplayTag)

        End Function

    End Class

End Namespace
