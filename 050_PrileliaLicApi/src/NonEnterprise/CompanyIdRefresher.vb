' Copies the company id from a valid licence into the stored user info, in blocking and async
' forms that run the same steps. Each one checks that the existing licence is valid, reads the
' licence and the user info, takes the company id from the Standard activation or else the
' Terminal/Citrix one, and writes the user info back. An invalid licence throws before anything is
' read or written.
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Licence.Online.Types
Imports System.Threading.Tasks

Namespace NonEnterprise
Public Class CompanyIdRefresher
    Implements ICompanyIdRefresher

    Private ReadOnly _validator As ILicenceValidator
    Private ReadOnly _licStore As IGetStore(Of ActivationDto)
    Private ReadOnly _uInfoStore As IStore(Of UserInfo)

    ''' <summary>
    ''' All three are required, so a null throws at construction rather than on the first refresh.
    ''' </summary>
    Sub New(validator As ILicenceValidator, licStore As IGetStore(Of ActivationDto), uInfoStore As IStore(Of UserInfo))
        If validator Is Nothing Then Throw New ArgumentNullException(NameOf(validator))
        If licStore Is Nothing Then Throw New ArgumentNullException(NameOf(licStore))
        If uInfoStore Is Nothing Then Throw New ArgumentNullException(NameOf(uInfoStore))

        _validator = validator
        _licStore = licStore
        _uInfoStore = uInfoStore
    End Sub
    ''' <summary>
    ''' Only CompanyId is changed; the rest of the user info is written back as read.
    ''' </summary>
    Public Sub Refresh() Implements ICompanyIdRefresher.Refresh
        If Not _validator.IsExistingLicenceValid Then
            Throw New Exception("Could not set comany Id: the Licence is invalid")
        End If

        Dim lic As ActivationDto = _licStore.GetItem
        Dim uInfo As UserInfo = _uInfoStore.GetItem

        uInfo.CompanyId = GetCompanyId(lic)

        _uInfoStore.SetItem(uInfo)
    End Sub
    ''' <summary>
    ''' Standard wins when both activations exist. If reading the Standard id throws, for example
    ''' because StandardActivation is Nothing, the Terminal/Citrix id is tried; if that also throws,
    ''' the error below is raised.
    ''' </summary>
    Private Function GetCompanyId(lic As ActivationDto) As Integer
        Try
            Return lic.StandardActivation.CompanyId
        Catch ex As Exception

        End Try

        Try
            Return lic.TerminalCitrixActivation.CompanyId
        Catch ex As Exception

        End Try

        Throw New Exception("No company id found in the licence file, possibly because no terminal or standard activation exists inside it")
    End Function
    ''' <summary>
    ''' Same sequence as Refresh, awaiting each validator and store call in turn.
    ''' </summary>
    Public Async Function RefreshAsync() As Task Implements ICompanyIdRefresher.RefreshAsync
        If Not Await _validator.IsExistingLicenceValidAsync Then
            Throw New Exception("Could not set comany Id: the Licence is invalid")
        End If

        Dim lic As ActivationDto = Await _licStore.GetItemAsync()
        Dim uInfo As UserInfo = Await _uInfoStore.GetItemAsync()

        uInfo.CompanyId = GetCompanyId(lic)

        Await _uInfoStore.SetItemAsync(uInfo)
    End Function
End Class
End Namespace
