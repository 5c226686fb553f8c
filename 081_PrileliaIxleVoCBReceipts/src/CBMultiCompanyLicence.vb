' Licence service that reports E1000CBMENPR as both its standard and enterprise product code, so
' either check uses one code.
Imports Prilelia.API.Framework.Licence

Public Class CBMultiCompanyLicence
    Inherits LicenceService

#Region "Public Properties"
    Public Overrides ReadOnly Property ProductCode() As String
        Get
            Return "E1000CBMENPR"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode() As String
        Get
            Return "E1000CBMENPR"
        End Get
    End Property

#End Region

End Class
