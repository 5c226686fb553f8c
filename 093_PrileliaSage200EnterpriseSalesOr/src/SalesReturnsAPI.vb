' Provides sales order return operations through ISalesReturnsAPI, on top of the returns server
' API. Both fetch methods pass the same arguments either to the portal object by method name, when
' Sage is online, or directly to the business server API, and return that result. The licence is
' chosen once and then cached.
Imports Prilelia.API.Common
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Licence
Imports Prilelia.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.SalesOrder.Authorisation
Imports Prilelia.Sage200.SalesOrder.Server.Returns

Public Class SalesReturnsAPI
  Inherits SalesOrderBaseAPI(Of SalesOrderReturnServerAPI)
  Implements ISalesReturnsAPI

  Private _apiLicence As LicenceService

  ''' <summary>
  ''' Returns BusinessServerAPI typed as the returns server API.
  ''' </summary>
  Private ReadOnly Property SalesOrderReturnServerAPI As SalesOrderReturnServerAPI
    Get
      Return BusinessServerAPI
    End Get
  End Property

  ''' <summary>
  ''' Cached after the first call. The value of IsExcelerator at that moment picks the Ex or the
  ''' standard returns licence.
  ''' </summary>
  Protected Overrides Function LicenceServiceFactory() As LicenceService
    If _apiLicence Is Nothing Then
      If IsExcelerator Then
        _apiLicence = New SalesReturnsExLicence
      Else
        _apiLicence = New SalesReturnsLicence
      End If
    End If
    Return _apiLicence
  End Function


  Protected Overridable ReadOnly Property LicenceDescription() As String
    Get
      Return "Sales Order Returns Processing"
    End Get
  End Property

  ''' <summary>
  ''' When online, the call goes through CallMethod using this method's own name; otherwise it calls
  ''' the server method directly.
  ''' </summary>
  Public Function GetReturnsByDocumentNumbers(dataArgs As OrderDataServiceArgs) As IEnumerable(Of OrderDTO) Implements ISalesReturnsAPI.GetReturnsByDocumentNumbers

    If SageDetailsProvider.IsSageOnline Then
      Return GetPortalObject.CallMethod(BusinessServerAPI, "GetReturnsByDocumentNumbers", {dataArgs})

    Else
      Return BusinessServerAPI.GetReturnsByDocumentNumbers(dataArgs)
    End If
  End Function

  ''' <summary>
  ''' Routed the same way as GetReturnsByDocumentNumbers, under the server method name
  ''' "GetSalesOrderAsReturnsByDocumentNumbers".
  ''' </summary>
  Public Function GetSalesOrderAsReturnsByDocumentNumbers(dataArgs As OrderDataServiceArgs) As IEnumerable(Of OrderDTO) Implements ISalesReturnsAPI.GetSalesOrderAsReturnsByDocumentNumbers

    If SageDetailsProvider.IsSageOnline Then
      Return GetPortalObject.CallMethod(BusinessServerAPI, "GetSalesOrderAsReturnsByDocumentNumbers", {dataArgs})

    Else
      Return BusinessServerAPI.GetSalesOrderAsReturnsByDocumentNumbers(dataArgs)
    End If
  End Function

End Class
