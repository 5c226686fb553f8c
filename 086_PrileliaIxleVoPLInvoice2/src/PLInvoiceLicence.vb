' The licence service that PLInvoiceAPI creates when IsExcelerator is false. Both product codes
' return the same fixed text.
Imports Prilelia.API.Framework.Licence

Public Class PLInvoiceLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "PLInvoiceAPI"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "PLInvoiceAPI"
        End Get
    End Property


End Class
