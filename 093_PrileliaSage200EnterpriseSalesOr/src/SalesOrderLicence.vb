' Standard sales order licence. It returns the same product code as the Ex licence but a different
' enterprise code.
Imports Prilelia.API.Framework.Licence

Public Class SalesOrderLicence
  Inherits LicenceService

  Public Overrides ReadOnly Property ProductCode As String
    Get
      Return "ES200SORSTPR"
    End Get
  End Property

  Public Overrides ReadOnly Property EnterpriseProductCode As String
    Get
      Return "WS200SORMDPR"
    End Get
  End Property

End Class
