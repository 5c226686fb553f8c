' Builds an enterprise check-in record by pairing the company id from the stored activation with
' this machine's current computer id. Both the sync and async paths read the activation store on
' every call, and nothing is cached.
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Enterprise

Namespace Enterprise.Storage
Public Class EnterpriseCheckInStore
    Implements IGetStore(Of EnterpriseCheckInDto)
    Private ReadOnly _licStore As IGetStore(Of ActivationDto)

    Private ReadOnly _cid As ComputerIds.IComputerIdManager
    Public Sub New(licStore As IGetStore(Of ActivationDto), cid As ComputerIds.IComputerIdManager)
        _licStore = licStore
        _cid = cid
    End Sub
    ''' <summary>
    ''' Throws if the stored activation or its EnterpriseActivation is Nothing, because both are
    ''' dereferenced without checks.
    ''' </summary>
    Public Function GetItem() As EnterpriseCheckInDto Implements IGetStore(Of EnterpriseCheckInDto).GetItem
        Return New EnterpriseCheckInDto With {
            .CompanyId = _licStore.GetItem().EnterpriseActivation.CompanyId,
            .ServerId = _cid.GetComputerId()
        }
    End Function

    ''' <summary>
    ''' Only the activation read is awaited. The computer id is then fetched synchronously.
    ''' </summary>
    Public Async Function GetItemAsync() As Task(Of EnterpriseCheckInDto) Implements IGetStore(Of EnterpriseCheckInDto).GetItemAsync
        Return New EnterpriseCheckInDto With {
            .CompanyId = (Await _licStore.GetItemAsync()).EnterpriseActivation.CompanyId,
            .ServerId = _cid.GetComputerId()
        }
    End Function
End Class
End Namespace
