' Licence service that CBReceiptsAPI creates when IsExcelerator is set, with standard code
' E1000CBRSTPR and enterprise code E1000CBRENPR.
Imports Prilelia.API.Framework.Licence

Public Class CBReceiptsExLicence
    Inherits LicenceService

#Region "Public Properties"
    Public Overrides ReadOnly Property ProductCode() As String
        Get
            Return "E1000CBRSTPR"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode() As String
        Get
            Return "E1000CBRENPR"
        End Get
    End Property

#End Region

End Class
