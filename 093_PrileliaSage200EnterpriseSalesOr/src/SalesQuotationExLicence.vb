' Excelerator licence for sales quotations, returning fixed product and enterprise codes that
' equal those of the standard quotation licence.
Imports Prilelia.API.Framework.Licence

Public Class SalesQuotationExLicence
  Inherits LicenceService

  Public Overrides ReadOnly Property ProductCode As String
    Get
      Return "ES200SQTSTPR"
    End Get
  End Property

  Public Overrides ReadOnly Property EnterpriseProductCode As String
    Get
      Return "ES200SQTTCPR"
    End Get
  End Property



End Class
