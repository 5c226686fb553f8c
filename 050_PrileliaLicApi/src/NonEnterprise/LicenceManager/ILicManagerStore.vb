' Groups the stores a non-enterprise licence manager needs: user info, licences, log strings, and
' registration codes through IGetStore.
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Lic.Api.Common.Storage

Namespace NonEnterprise.LicenceManager
Public Interface ILicManagerStore
    ReadOnly Property UserStore As IStore(Of UserInfo)
    ReadOnly Property LicenceStore As ILicenceStore
    ReadOnly Property LogStore As IStore(Of String)
    ReadOnly Property RegCodeStore As IGetStore(Of String)
End Interface
End Namespace
