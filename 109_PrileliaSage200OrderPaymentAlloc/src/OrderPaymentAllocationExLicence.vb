' Supplies the standard and enterprise product codes that the inherited licence service uses for
' the order payment allocation licence.
Imports Prilelia.API.Common.Licence

Public Class OrderPaymentAllocationExLicence
    Inherits LicenceService
    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "ES200SORSTPR"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "ES200SORENPR"
        End Get
    End Property

End Class
