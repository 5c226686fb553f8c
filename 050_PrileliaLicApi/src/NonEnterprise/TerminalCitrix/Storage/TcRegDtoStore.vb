' Builds a fresh TCRegistrationDto on each request from the machine's computer name, its current
' computer id and its list of old computer ids. Nothing is cached, so every GetItem or
' GetItemAsync call queries both id managers again.
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types.TerminalCitrix

Namespace NonEnterprise.TerminalCitrix.Storage
Public Class TcRegDtoStore
    Implements IGetStore(Of TCRegistrationDto)

    Private ReadOnly _cid As IComputerIdManager
    Private ReadOnly _oldCid As IOldComputerIdManager
 
    Public Sub New(cid As IComputerIdManager,  oldCid As IOldComputerIdManager)

        ' Both managers are required, so a missing one fails at construction rather than at the
        ' first GetItem.
        If cid Is Nothing Then Throw New ArgumentNullException("cid")
        If oldCid Is Nothing Then Throw New ArgumentNullException("oldCid")

        Me._cid = cid
        Me._oldCid = oldCid
 
    End Sub

    Public Function GetItem() As TCRegistrationDto Implements IGetStore(Of TCRegistrationDto).GetItem

        Dim newDto = New TCRegistrationDto()

        Dim newCompId = _cid.GetComputerId()
        Dim newOldCompIds = _oldCid.GetOldComputerIds()

        newDto.ServerName = _cid.GetComputerName()
        newDto.MachineId = newCompId
        newDto.OldMachineIds = newOldCompIds

        Return newDto
    End Function

    Public Async Function GetItemAsync() As Task(Of TCRegistrationDto) Implements IGetStore(Of TCRegistrationDto).GetItemAsync

        Dim newDto = New TCRegistrationDto()

        Dim newCompId = _cid.GetComputerId()
        ' Only the old-id lookup is awaited; the current id and the computer name are still read
        ' synchronously.
        Dim newOldCompIds = Await _oldCid.GetOldComputerIdsAsync()

        newDto.ServerName = _cid.GetComputerName()
        newDto.MachineId = newCompId
        newDto.OldMachineIds = newOldCompIds

        Return newDto
    End Function
End Class
End Namespace
