' Unregisters a standard licence by sending this machine's computer id and the stored user's
' company id to the licence service. The constructor rejects any Nothing dependency, so both
' methods can rely on their collaborators being present.
Imports System.Threading.Tasks
Imports Prilelia.Lic.Api.PrileliaLicenceService
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.Standard.Service
    Public Class StandardUnregister
        Implements IUnregister

        Private ReadOnly _svc As IPrileliaLicenceService
        Private ReadOnly _cidManager As IComputerIdManager
        Private ReadOnly _uInfo As IGetStore(Of UserInfo)

        Public Sub New(svc As IPrileliaLicenceService, cidManager As IComputerIdManager, uInfo As IGetStore(Of UserInfo))
            If (svc Is Nothing) Then
                Throw New ArgumentNullException("svc")
            End If
            If (cidManager Is Nothing) Then
                Throw New ArgumentNullException("cidManager")
            End If
            If (uInfo Is Nothing) Then
                Throw New ArgumentNullException("uInfo")
            End If
            _svc = svc
            _cidManager = cidManager
            _uInfo = uInfo
        End Sub

        Public Sub Unregister() Implements IUnregister.Unregister
            ' Arguments are evaluated left to right, so the computer id is read before the user
            ' info. If the store returns Nothing, reading CompanyId throws before the service is
            ' called.
            _svc.UnregisterStandard(_cidManager.GetComputerId(), _uInfo.GetItem().CompanyId)
        End Sub

        Public Async Function UnregisterAsync() As Task Implements IUnregister.UnregisterAsync
            ' GetComputerId runs synchronously before the user info is awaited, and the service
            ' call starts only once both values are in hand.
            Await _svc.UnregisterStandardAsync(_cidManager.GetComputerId(), (Await _uInfo.GetItemAsync()).CompanyId)
        End Function

    End Class
End Namespace
