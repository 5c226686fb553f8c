' Licence service used in Excelerator mode, giving fixed standard and enterprise product codes for
' the sales invoice check.
Imports Prilelia.API.Framework.Licence

Public Class SLInvoiceExLicence
    Inherits LicenceService
    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "E1000SLIENPR"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "E1000SLISTPR"
        End Get
    End Property
End Class
