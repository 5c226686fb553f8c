' Assembles the standard registration record from the stored user details and the computer
' identity. The current computer id and name come from one manager, and previously used computer
' ids come from another. GetItem and GetItemAsync set the same fields. The asynchronous version
' awaits the user-info store and the old-id lookup, but calls GetComputerId and GetComputerName
' synchronously on the current thread. Nothing is cached, so each call reads the stores anew.
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types.Standard

Namespace NonEnterprise.Standard.Storage

    Public Class StandardRegDtoStore : Implements IGetStore(Of StandardRegistrationDto)

        Private ReadOnly _uInfoStore As IStore(Of UserInfo)
        Private ReadOnly _cid As IComputerIdManager
        Private ReadOnly _oldCid As IOldComputerIdManager


        ''' <summary>
        ''' All three dependencies are required, and a Nothing argument throws an
        ''' ArgumentNullException that names it.
        ''' </summary>
        Public Sub New(ByVal uInfoStore As IStore(Of UserInfo), ByVal cid As IComputerIdManager, ByVal oldCid As IOldComputerIdManager)
            If uInfoStore Is Nothing Then Throw New ArgumentNullException("uInfoStore")
            If cid Is Nothing Then Throw New ArgumentNullException("cid")
            If oldCid Is Nothing Then Throw New ArgumentNullException("oldCid")

            _uInfoStore = uInfoStore
            _cid = cid
            _oldCid = oldCid
        End Sub


        Public Function GetItem() As StandardRegistrationDto Implements IGetStore(Of StandardRegistrationDto).GetItem

            Dim regDto As New StandardRegistrationDto()
            Dim uInfo = _uInfoStore.GetItem()
            Dim machineId = _cid.GetComputerId()
            Dim oldComputerIds = _oldCid.GetOldComputerIds()

            With regDto
                ' Unlike the check-in record, the name here comes from the computer-id manager,
                ' not from Environment.MachineName.
                .ComputerName = _cid.GetComputerName()
                .FirstName = uInfo.FirstName
                .LastName = uInfo.LastName
                ' Email is set only for users subscribed to emails.
                If uInfo.SubscribeToEmails Then .Email = uInfo.Email
                .MachineId = machineId
                .OldComputerIds = oldComputerIds
                ' Codes are taken from the installed products in order, and a Nothing
                ' InstalledProducts makes this query throw.
                .ProductsInUse = (From p As InstalledProductDto In uInfo.InstalledProducts Select p.ProductCode).ToList
            End With

            Return regDto

        End Function


        Public Async Function GetItemAsync() As Task(Of StandardRegistrationDto) Implements IGetStore(Of StandardRegistrationDto).GetItemAsync

            Dim regDto As New StandardRegistrationDto()
            Dim uInfo = Await _uInfoStore.GetItemAsync()
            Dim machineId = _cid.GetComputerId()
            Dim oldComputerIds = Await _oldCid.GetOldComputerIdsAsync()

            With regDto
                .ComputerName = _cid.GetComputerName()
                .FirstName = uInfo.FirstName
                .LastName = uInfo.LastName
                If uInfo.SubscribeToEmails Then .Email = uInfo.Email
                .MachineId = machineId
                .OldComputerIds = oldComputerIds
                .ProductsInUse = (From p As InstalledProductDto In uInfo.InstalledProducts Select p.ProductCode).ToList()
            End With

            Return regDto

        End Function


    End Class

End Namespace
