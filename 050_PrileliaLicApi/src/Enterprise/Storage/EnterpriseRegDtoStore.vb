' Assembles this machine's enterprise registration from three parts: the current computer id, the
' computer name, and the list of previous ids supplied by the old-id manager. Each call queries
' both managers anew, and nothing is cached.
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types.Enterprise

Namespace Enterprise.Storage
Public Class EnterpriseRegDtoStore
    Implements IGetStore(Of EnterpriseRegistrationDto)

    Private ReadOnly _idManager As ComputerIds.IComputerIdManager
    ''' <summary>
    ''' This is the source of previously used machine ids. It is kept separate from the current-id
    ''' manager and offers an async read.
    ''' </summary>
    Private ReadOnly _oldIdManager As ComputerIds.IOldComputerIdManager

    Public Sub New(idManager As ComputerIds.IComputerIdManager, oldIdManager As ComputerIds.IOldComputerIdManager)
        _idManager = idManager
        _oldIdManager = oldIdManager
    End Sub

    Public Function GetItem() As EnterpriseRegistrationDto Implements IGetStore(Of EnterpriseRegistrationDto).GetItem
        Return New EnterpriseRegistrationDto With {
            .MachineId = _idManager.GetComputerId(),
            .ComputerName = _idManager.GetComputerName(),
            .OldMachineIds = _oldIdManager.GetOldComputerIds()
        }
    End Function

    ''' <summary>
    ''' Only the old-id lookup is awaited. Initializers run in order, so the current id and name are
    ''' read synchronously before it.
    ''' </summary>
    Public Async Function GetItemAsync() As Task(Of EnterpriseRegistrationDto) Implements IGetStore(Of EnterpriseRegistrationDto).GetItemAsync
        Return New EnterpriseRegistrationDto With {
            .MachineId = _idManager.GetComputerId(),
            .ComputerName = _idManager.GetComputerName(),
            .OldMachineIds = Await _oldIdManager.GetOldComputerIdsAsync()
        }
    End Function
End Class
End Namespace
