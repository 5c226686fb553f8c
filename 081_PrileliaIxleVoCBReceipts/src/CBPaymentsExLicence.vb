' Licence service with separate product codes for standard and enterprise checks: E1000CBPSTPR and
' E1000CBPENPR.
Imports Prilelia.API.Framework.Licence

Public Class CBPaymentsExLicence
    Inherits LicenceService

#Region "Public Properties"
    Public Overrides ReadOnly Property ProductCode() As String
        Get
            Return "E1000CBPSTPR"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode() As String
        Get
            Return "E1000CBPENPR"
        End Get
    End Property

#End Region

End Class
