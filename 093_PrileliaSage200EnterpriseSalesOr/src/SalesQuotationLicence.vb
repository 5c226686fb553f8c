' Standard sales quotation licence, chosen when the API is not in Excelerator mode. Its codes are
' the same as the Ex variant's.
Imports Prilelia.API.Framework.Licence

Public Class SalesQuotationLicence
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
