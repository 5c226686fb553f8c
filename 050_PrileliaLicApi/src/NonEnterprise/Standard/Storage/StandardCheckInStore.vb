' Builds the check-in record for a standard licence by combining the stored user details, the
' computer id from the id manager and the machine name reported by the runtime. The synchronous
' and asynchronous methods fill the same fields the same way. The asynchronous one awaits the
' user-info store and moves the computer-id lookup onto the thread pool.
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types.Standard

Namespace NonEnterprise.Standard.Storage

    Public Class StandardCheckInStore : Implements IGetStore(Of StandardCheckInDto)

        Private ReadOnly _uInfoStore As IStore(Of UserInfo)
        Private ReadOnly _cid As IComputerIdManager


        Public Sub New(ByVal uInfoStore As IStore(Of UserInfo), ByVal cid As IComputerIdManager)
            If uInfoStore Is Nothing Then Throw New ArgumentNullException("uInfoStore")
            If cid Is Nothing Then Throw New ArgumentNullException("cid")

            _uInfoStore = uInfoStore
            _cid = cid
        End Sub


        Public Function GetItem() As StandardCheckInDto Implements IGetStore(Of StandardCheckInDto).GetItem

            Dim sci As New StandardCheckInDto()
            ' If the store yields Nothing, the first field read below throws a
            ' NullReferenceException.
            Dim uInfo = _uInfoStore.GetItem()
            Dim machineId = _cid.GetComputerId()

            With sci
                .CompanyId = uInfo.CompanyId
                .ComputerName = Environment.MachineName
                ' The email is copied only when the user subscribed to emails; otherwise it keeps
                ' the DTO's default.
                If uInfo.SubscribeToEmails Then .Email = uInfo.Email
                .FirstName = uInfo.FirstName
                .LastName = uInfo.LastName
                .MachineId = machineId
                ' Gives one code per installed product, in list order with duplicates kept, so
                ' products with codes X and Y give [X, Y].
                .ProductsInUse = (From p As InstalledProductDto In uInfo.InstalledProducts Select p.ProductCode).ToList()
            End With

            Return sci

        End Function


        Public Async Function GetItemAsync() As Task(Of StandardCheckInDto) Implements IGetStore(Of StandardCheckInDto).GetItemAsync

            Dim sci As New StandardCheckInDto()
            Dim uInfo = Await _uInfoStore.GetItemAsync()
            ' Task.Run keeps the synchronous id lookup off the calling thread.
            Dim machineId As String = Await Task.Run(Function() _cid.GetComputerId())

            With sci
                .CompanyId = uInfo.CompanyId
                .ComputerName = Environment.MachineName
                If uInfo.SubscribeToEmails Then .Email = uInfo.Email
                .FirstName = uInfo.FirstName
                .LastName = uInfo.LastName
                .MachineId = machineId
                .ProductsInUse = (From p As InstalledProductDto In uInfo.InstalledProducts Select p.ProductCode).ToList
            End With

            Return sci

        End Function


    End Class

End Namespace
