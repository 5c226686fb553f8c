' The licence service that PLInvoiceAPI creates when IsExcelerator is set. It returns fixed
' enterprise and standard product codes.
Imports Prilelia.API.Framework.Licence

Public Class PLInvoiceExLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "E1000PLIENPR"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "E1000PLISTPR"
        End Get
    End Property


End Class
