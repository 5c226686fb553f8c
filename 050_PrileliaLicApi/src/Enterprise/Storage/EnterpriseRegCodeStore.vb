' Produces a registration code string. It wraps this machine's enterprise registration in a
' RegistrationDto and serialises it with the injected serialiser. The registration is fetched
' again on each call, so the code reflects the current machine data.
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.Serialisation
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Enterprise

Namespace Enterprise.Storage
Public Class EnterpriseRegCodeStore
    Implements IGetStore(Of String)
    ''' <summary>
    ''' The format of the returned code depends entirely on what this implementation's Serialise
    ''' does.
    ''' </summary>
    Private ReadOnly _regEncryptor As ISerialise(Of RegistrationDto)
    Private ReadOnly _regStore As IGetStore(Of EnterpriseRegistrationDto)

    Public Sub New(regEncryptor As ISerialise(Of RegistrationDto), regStore As IGetStore(Of EnterpriseRegistrationDto))
        _regEncryptor = regEncryptor
        _regStore = regStore
    End Sub

    Public Function GetItem() As String Implements IGetStore(Of String).GetItem
        Dim reg = _regStore.GetItem()
        Return _regEncryptor.Serialise(New RegistrationDto With {
            .EnterpriseRegistration = reg
        })
    End Function

    ''' <summary>
    ''' Only fetching the registration is asynchronous. Serialisation still runs synchronously on
    ''' the result.
    ''' </summary>
    Public Async Function GetItemAsync() As Task(Of String) Implements IGetStore(Of String).GetItemAsync
        Dim reg = Await _regStore.GetItemAsync()
        Return _regEncryptor.Serialise(New RegistrationDto With {
            .EnterpriseRegistration = reg
        })
    End Function
End Class
End Namespace
