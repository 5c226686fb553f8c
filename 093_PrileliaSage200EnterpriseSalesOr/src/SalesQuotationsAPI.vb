' Provides sales quotation operations through ISalesQuotationAPI, built on the shared sales order
' API base. When Sage is online, server calls go through the portal object's CallMethod by method
' name; otherwise they call the business server API directly. Opportunity and team lookups are
' passed to OpportunityHelper, so that property must be set before those methods run. PrintQuotes
' calls the business server API directly with no online branch.
Imports Prilelia.API.Common
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.Sage200.Core
Imports Prilelia.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.SalesOrder.Server
Imports Prilelia.Sage200.SalesOrder.Server.Quotation
Imports Prilelia.Sage200Enterprise.SalesOrder.Quotation

''' <summary>
''' Concrete quotation API with no members of its own; it fixes the server type to
''' SalesQuotationServerAPI.
''' </summary>
Public Class SalesQuotationAPI
  Inherits QuotationBase(Of SalesQuotationServerAPI)

End Class


''' <summary>
''' The generic parameter accepts SalesQuotationServerAPI or a derived type, so subclasses can work
''' with a more specific server API.
''' </summary>
Public MustInherit Class QuotationBase(Of T As SalesQuotationServerAPI)
  Inherits SalesOrderBaseAPI(Of T)
  Implements ISalesQuotationAPI

  Public Property CrmServiceProvider As ICrmServiceProvider
  Public Property OpportunityValidator As Validation.ValidatorBase
  Public Property OpportunityHelper As OpportunityHelper

  Private _apiLicence As LicenceService
  ''' <summary>
  ''' Creates the licence once and caches it. The Ex quotation licence is chosen if IsExcelerator is
  ''' set on the first call.
  ''' </summary>
  Protected Overrides Function LicenceServiceFactory() As LicenceService
    If _apiLicence Is Nothing Then
      If IsExcelerator Then
        _apiLicence = New SalesQuotationExLicence
      Else
        _apiLicence = New SalesQuotationLicence
      End If
    End If
    Return _apiLicence
  End Function

  Protected Overridable ReadOnly Property LicenceDescription() As String
    Get
      Return "Sales Quotation"
    End Get
  End Property

#Region "ISalesQuotationAPI"

  ''' <summary>
  ''' When online, the server method is invoked by the name "GetSalesQuotes", not this method's
  ''' name, with the fetch and the opportunity id as arguments.
  ''' </summary>
  Public Function GetSalesQuotesByOpportunity(salesOrderFetch As OrderFetch, opportunityId As Integer) As List(Of QuotationDTO) Implements ISalesQuotationAPI.GetSalesQuotesByOpportunity
    If SageDetailsProvider.IsSageOnline Then
      Return GetPortalObject.CallMethod(BusinessServerAPI, "GetSalesQuotes", {salesOrderFetch, opportunityId})
    Else
      Return BusinessServerAPI.GetSalesQuotes(salesOrderFetch, opportunityId)
    End If
  End Function

  ''' <summary>
  ''' In both branches the returned batch replaces the argument, so messages are mapped on the
  ''' converted result rather than on the input.
  ''' </summary>
  Public Function ConvertQuoteToOrder(batchDTO As IMainBusinessObject) As MainBusinessDTO Implements ISalesQuotationAPI.ConvertQuoteToOrder

    If SageDetailsProvider.IsSageOnline Then
      batchDTO = GetPortalObject.CallMethod(BusinessServerAPI, "ConvertQuoteToOrder", {batchDTO})
    Else
      batchDTO = BusinessServerAPI.ConvertQuoteToOrder(batchDTO)
    End If

    MapMessagesInBatch(batchDTO)

    Return batchDTO

  End Function

#End Region

#Region "IOpportunityHelper"

  Public Function GetOpportunities(account As String) As List(Of OpportunityDTO) Implements ISalesQuotationAPI.GetOpportunities
    Return OpportunityHelper.GetOpportunities(account)
  End Function

  Public Function FetchCustomerFromOpportunity(opportunity As OpportunityDTO) As CustomerBrowseDTO Implements ISalesQuotationAPI.FetchCustomerFromOpportunity
    Return OpportunityHelper.GetCustomer(opportunity)
  End Function

  Public Function GetTeams() As List(Of CodeAndNameDTO) Implements ISalesQuotationAPI.GetTeams
    Return OpportunityHelper.GetTeams()
  End Function

  Public Overrides Function CalculatePrices(batchDTO As IMainBusinessObject) As IMainBusinessObject

    ' The validator is passed to the server API only when not online. When online, the base
    ' pricing runs without it being set here.
    If Not SageDetailsProvider.IsSageOnline Then
      BusinessServerAPI.OpportunityValidator = OpportunityValidator
    End If
    Return MyBase.CalculatePrices(batchDTO)
  End Function

#End Region

  Public Function GetOpportunity(id As Integer) As OpportunityDTO Implements ISalesQuotationAPI.GetOpportunity
    Return OpportunityHelper.GetOpportunity(id)

  End Function

  ''' <summary>
  ''' Loads the quotes for the given document numbers, previews the report layout filtered by their
  ''' primary keys, and returns True when done. Exceptions propagate once every loaded quote has
  ''' been disposed.
  ''' </summary>
  Public Function PrintQuotes(documentNos As List(Of String), useLayout As String) As Boolean Implements ISalesQuotationAPI.PrintQuotes
    Dim PrintOk As Boolean = False

    Dim quotes As List(Of Sage.Accounting.SOP.SOPQuote) = BusinessServerAPI.GetPrintSOPQuotes(documentNos)
    Try
      ' With no quotes, no report runs, but True is still returned.
      If quotes.Count > 0 Then
        Dim report As Sage.Accounting.Reporting.Report = Sage.Accounting.Application.ReportingService.CreateReport
        Dim criteria = New Sage.Accounting.Reporting.Criteria
        Dim criterion As Sage.Accounting.Reporting.Criterion = criteria.Add()
        ' A single criterion holds all quote keys, so one report run covers every document.
        criterion.Name = "Key_SOPOrderReturns_SOPOrderReturnID"
        Dim quoteKeys As New List(Of Object)
        For Each q In quotes
          quoteKeys.Add(q.PrimaryKey)
        Next
        criterion.Values = quoteKeys.ToArray
        report.FileName = useLayout
        report.OutputMode = Sage.Accounting.Reporting.OutputModeEnum.Preview
        report.Criteria = criteria
        report.Run()
      End If
      PrintOk = True
    Catch ex As Exception
      Throw
    Finally
      ' The quotes are fetched outside the Try block, so a failure there skips this cleanup. Once
      ' loaded, each quote is disposed even if the report fails.
      If Not quotes Is Nothing Then
        For i As Integer = 0 To quotes.Count - 1
          quotes(i).Dispose()
          quotes(i) = Nothing
        Next
      End If
    End Try

    Return PrintOk
  End Function


End Class
