' Excelerator licence for sales returns, with fixed standard and enterprise product codes matching
' those of the standard returns licence.
Imports Prilelia.API.Framework.Licence

Public Class SalesReturnsExLicence
  Inherits LicenceService

  Public Overrides ReadOnly Property ProductCode As String
    Get
      Return "ES200SRTSTPR"
    End Get
  End Property

  Public Overrides ReadOnly Property EnterpriseProductCode As String
    Get
      Return "ES200SRTENPR"
    End Get
  End Property



End Class
