' Produces the registration code for a standard licence. The current standard registration record
' is fetched from its store, wrapped as the StandardRegistration of a RegistrationDto, and turned
' into a string by the injected serialiser. The asynchronous method awaits only the store;
' serialisation then runs synchronously.
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Standard
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Common.Serialisation

Namespace NonEnterprise.Standard.Storage

    Public Class StandardRegCodeStore : Implements IGetStore(Of String)

        Private ReadOnly _regEncryptor As ISerialise(Of RegistrationDto)
        Private ReadOnly _regStore As IGetStore(Of StandardRegistrationDto)


        Public Sub New(ByVal regEncryptor As ISerialise(Of RegistrationDto),
                       ByVal regStore As IGetStore(Of StandardRegistrationDto))
            If regEncryptor Is Nothing Then Throw New ArgumentNullException("regEncryptor")
            If regStore Is Nothing Then Throw New ArgumentNullException("regStore")
            _regEncryptor = regEncryptor
            _regStore = regStore
        End Sub


        Public Function GetItem() As String Implements IGetStore(Of String).GetItem

            Dim regDto = _regStore.GetItem()

            ' Only StandardRegistration is set on the wrapper, so its other members keep their
            ' defaults.
            Return _regEncryptor.Serialise(New RegistrationDto() With {.StandardRegistration = regDto})

        End Function


        Public Async Function GetItemAsync() As Task(Of String) Implements IGetStore(Of String).GetItemAsync

            Dim regDto = Await _regStore.GetItemAsync()

            Return _regEncryptor.Serialise(New RegistrationDto() With {.StandardRegistration = regDto})

        End Function


    End Class

End Namespace
