' Sets up the sales order API over the sales order server API. It picks and caches a licence
' service, and it sets the server's connector flag before the base class registers objects.
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Configuration
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Licence
Imports Prilelia.Sage200.Core
Imports Prilelia.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.SalesOrder.Authorisation
Imports Prilelia.Sage200.SalesOrder.Server
Imports Sage.Common.Licensing

Public Class SalesOrderAPI
  Inherits SalesOrderBaseAPI(Of SalesOrderServerAPI)

  Private _apiLicence As LicenceService

  Public Property CrmServiceProvider() As ICrmServiceProvider

  ''' <summary>
  ''' Builds the licence on the first call and returns the same instance afterwards. The value of
  ''' IsExcelerator on that first call decides between the Ex and the standard licence, and later
  ''' changes to it have no effect.
  ''' </summary>
  Protected Overrides Function LicenceServiceFactory() As LicenceService
    If _apiLicence Is Nothing Then
      If IsExcelerator Then
        _apiLicence = New SalesOrderExLicence
      Else
        _apiLicence = New SalesOrderLicence
      End If
    End If
    Return _apiLicence
  End Function

  Protected Overridable ReadOnly Property LicenceDescription() As String
    Get
      Return "Sales Order Processing"
    End Get
  End Property

  Protected Overrides Sub RegisterObjects(api As SalesOrderServerAPI)
    ' When Sage is online, AndAlso short-circuits and CrmServiceProvider is never read. Otherwise
    ' CrmServiceProvider must be set. The flag is assigned before MyBase.RegisterObjects runs.
    If Not SageDetailsProvider.IsSageOnline AndAlso CrmServiceProvider.IsCrmLinked Then
      api.UseConnector = CrmServiceProvider.IsConnector
    End If
    MyBase.RegisterObjects(api)

  End Sub

End Class
