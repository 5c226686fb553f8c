' Calls the IP service through an API channel whose service object name is IPServiceName. The
' combined IP and API metadata is requested once per instance and kept in a field, so GetMetaData
' and GetEnterpriseRangeList both answer from that single response. AllowedCompanies asks the
' service again on every read.
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Enterprise.Types
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.IP.Types
Imports System.Collections.ObjectModel

Namespace Core
    Public Class IPServicesProxy
        Inherits APIChannelBase(Of IIPServices)
        Implements ICompanyListProvider, IMetaDataSource, IIPMetaDataSource

        Private Const CompaniesCacheKey As String = "Company-cache"

        ''' <summary>
        ''' This is filled on first use and never cleared, so this instance does not see later
        ''' changes on the service.
        ''' </summary>
        Private _combinedIpAndAPIMetadata As CombinedIPAndAPIMetadata

        Private Function GetCombinedMetadata() As CombinedIPAndAPIMetadata
            If _combinedIpAndAPIMetadata Is Nothing Then
                'NOTE: This being in the IP service only, retrieival of this metadata does NOT communicate with down-level servers.
                'GetChannel.GetAllowedCompanyList() will retrieve from down-level servers, but the expense of doing this is currently not worth the benefit.
                _combinedIpAndAPIMetadata = GetChannel().GetCombinedMetadata()
            End If
            Return _combinedIpAndAPIMetadata
        End Function

        Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
            Return GetCombinedMetadata().MetaDataDefinition
        End Function

        Public Function GetEnterpriseRangeList() As RangePermissionsList Implements IIPMetaDataSource.GetEnterpriseRangeList
            Return GetCombinedMetadata.RangePermissionsList
        End Function


        Public ReadOnly Property AllowedCompanies() As ReadOnlyCollection(Of PrileliaCompanyInterface) Implements ICompanyListProvider.AllowedCompanies
            Get
                ' Each access makes a service call and wraps the returned list in a new read-only
                ' view.
                Return New ReadOnlyCollection(Of PrileliaCompanyInterface)(GetChannel.GetAllowedCompanyList)

            End Get
        End Property

        Protected Overrides ReadOnly Property ServiceObject As String
            Get
                ' This becomes the last path segment of the endpoint built by APIChannelBase.
                Return IPServiceName
            End Get
        End Property

        Public Property IPServiceName As String
    End Class
End Namespace
