' Default licence service that CBReceiptsAPI creates, with standard code CBReceiptsAPI and a
' separate enterprise code CBReceiptsEEAPI.
Imports Prilelia.API.Framework.Licence

Public Class CBReceiptsLicence
    Inherits LicenceService

#Region "Public Properties"
    Public Overrides ReadOnly Property ProductCode() As String
        Get
            Return "CBReceiptsAPI"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode() As String
        Get
            Return "CBReceiptsEEAPI"
        End Get
    End Property

#End Region

End Class
