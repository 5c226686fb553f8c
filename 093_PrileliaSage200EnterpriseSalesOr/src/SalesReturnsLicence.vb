' Standard returns licence, picked by SalesReturnsAPI when not in Excelerator mode. It returns the
' same codes as the Ex variant.
Imports Prilelia.API.Framework.Licence

Public Class SalesReturnsLicence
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
