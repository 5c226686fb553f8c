' Licence service that reports CBPaymentsAPI as both its standard and enterprise product code, so
' either check uses one code.
Imports Prilelia.API.Framework.Licence

Public Class CBPaymentsLicence
    Inherits LicenceService

#Region "Public Properties"
    Public Overrides ReadOnly Property ProductCode() As String
        Get
            Return "CBPaymentsAPI"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode() As String
        Get
            Return "CBPaymentsAPI"
        End Get
    End Property

#End Region

End Class
