' Supplies the standard and enterprise product codes that the inherited licence service uses. The
' server API's licence factory names this class alongside the Ex variant.
Imports Prilelia.API.Common.Licence

Public Class OrderPaymentAllocationLicence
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
