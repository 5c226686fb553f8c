' Licence service for Excelerator sales orders, giving the base licence service fixed standard and
' enterprise product codes.
Imports Prilelia.API.Framework.Licence

Public Class SalesOrderExLicence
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
