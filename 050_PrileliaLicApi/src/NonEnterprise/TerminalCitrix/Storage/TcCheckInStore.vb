' Builds a terminal Citrix check-in object from the company id in the user info store plus the
' client name and server id from the computer id manager, with synchronous and asynchronous
' variants.
Option Strict On
Option Explicit On

Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.TerminalCitrix

Namespace NonEnterprise.TerminalCitrix.Storage

''' <summary>
''' Get a terminal citrix check in data object
''' </summary>
Public Class TcCheckInStore
     Implements IGetStore(Of TCCheckInDto)

    ''' <summary>
    ''' Source of the company id; it is read again on every call, so each DTO reflects the store's
    ''' current user info.
    ''' </summary>
    Private ReadOnly _uInfoStore As IStore(Of UserInfo)

    Private ReadOnly _cid As IComputerIdManager

    ''' <summary>
    ''' Initialise a TcCheckInStore
    ''' </summary>
    ''' <param name="uInfoStore">The userinfo store</param>
    Public Sub New(uInfoStore As IStore(Of UserInfo), cid As IComputerIdManager)
        ' Both dependencies are checked here so GetItem can use them without further null checks.
        If uInfoStore Is Nothing Then
            Throw New ArgumentNullException(NameOf(uInfoStore))
        End If

        If cid Is Nothing Then
            Throw New ArgumentNullException(NameOf(cid))
        End If

        _uInfoStore = uInfoStore

        _cid = cid
    End Sub

    ''' <summary>
    ''' Get a populated TcCheckInDto
    ''' </summary>
    Public Function GetItem() As TCCheckInDto Implements IGetStore(Of TCCheckInDto).GetItem
        Dim i As New TCCheckInDto

        Dim u As UserInfo = _uInfoStore.GetItem()
        i.ClientName = _cid.GetClientComputerName()
        i.CompanyId = u.CompanyId
        i.ServerId = _cid.GetComputerId()

        Return i
    End Function

    ''' <summary>
    ''' Asynchronously get a populated TcCheckInDto
    ''' </summary>
    Public Async Function GetItemAsync() As Task(Of TCCheckInDto) Implements IGetStore(Of TCCheckInDto).GetItemAsync
        Dim i As New TCCheckInDto

        ' Only the user info read is awaited; the computer id calls stay synchronous, so this
        ' yields the same fields as GetItem.
        Dim u As UserInfo = Await _uInfoStore.GetItemAsync()
        i.ClientName = _cid.GetClientComputerName()
        i.CompanyId = u.CompanyId
        i.ServerId = _cid.GetComputerId()

        Return i
    End Function

End Class
End Namespace
