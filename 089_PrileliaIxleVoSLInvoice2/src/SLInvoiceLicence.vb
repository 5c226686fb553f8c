' Licence service for the normal mode, returning the same fixed code as both standard and
' enterprise product code.
Imports Prilelia.API.Framework.Licence

Public Class SLInvoiceLicence
    Inherits LicenceService
    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "SLInvoiceAPI"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "SLInvoiceAPI"
        End Get
    End Property
End Class
