Option Strict On
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.NominalLedger
Imports Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.TransactionItems
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting
Imports Sage.Accounting.Common
Imports Sage.Accounting.Exceptions.Common
Imports Sage.MMS.View.Data

Namespace Prilelia.Sage200.Finance.Server.PurchaseLedger

  ''' <summary>
  ''' Business interface for suppliers
  ''' </summary>
  Public Interface ISupplierSDAO
    Inherits ISageBaseDAO

    ''' <summary>
    ''' Returns a list of suppliers.
    ''' </summary>
    Function GetSuppliers(activeStatus As Boolean) As List(Of SupplierBrowseDTO)

    ''' <summary>
    ''' Retrieves an existing supplier record
    ''' </summary>
    ''' <param name="reference">Supplier account reference</param>

    Function GetSupplier(reference As String) As Sage.Accounting.PurchaseLedger.Supplier

    ''' <summary>
    ''' Performs a browse query on requested Suppliers fields, and returns results within a List in a List of strings.
    ''' </summary>
    ''' <param name="activeStatus">Identifies which to search on, active or inactive supplier <see cref="Sage.Accounting.PurchaseLedger.Supplier.InactiveAccount"/></param>
    ''' <param name="fields">IEnumerable of <see cref="String"/> of Requested Fields.</param>
    Function GetSuppliersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String))

    ''' <summary>
    ''' Performs a browse query on requested Supplier fields using a data service and returns arrays of strings as generic objects.
    ''' </summary>
    ''' <param name="dataArgs">Data query parameters</param>
    Function SuppliersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

  End Interface
End Namespace

Namespace Prilelia.Sage200.Finance.Server.PurchaseLedger

  ''' <summary>
  ''' Contract for Factor House data access object
  ''' </summary>
  Public Interface IFactorHouseSDAO
    Inherits ISageBaseDAO

    ''' <summary>
    ''' Gets Factor Houses from Sage
    ''' </summary>
    Function GetFactorHouses() As List(Of FactorHouseDTO)

  End Interface
End Namespace

#Region "SL"
Namespace Prilelia.Sage200.Finance.Server.SalesLedger

  ''' <summary>
  ''' Contract for customer data access object.
  ''' </summary>
  Public Interface ICustomerSDAO
    Inherits ISageBaseDAO

    ''' <summary>
    ''' Returns customers based on the activity status
    ''' </summary>
    ''' <param name="activeStatus">Active customers or inactive customers.</param>
    Function GetCustomers(activeStatus As Boolean) As List(Of Types.SalesLedger.CustomerBrowseDTO)

    ''' <summary>
    ''' Returns a single customer
    ''' </summary>
    Function GetCustomer(reference As String) As Types.SalesLedger.CustomerBrowseDTO
    ''' <summary>
    ''' Returns the discount group for the customer with the given reference. The result is the Sage
    ''' CustomerDiscountGrp type, not a DTO.
    ''' </summary>
    Function GetCustomerPromotions(reference As String) As CustomerDiscountGrp

    ''' <summary>
    ''' Returns the customer data for the given account number
    ''' </summary>
    ''' <param name="reference">Account number</param>
    Function GetCustomerData(reference As String) As Sage.Accounting.SalesLedger.Customer

    ''' <summary>
    ''' Returns a list of all head office accounts
    ''' </summary>
    Function GetHeadOfficeAccounts() As List(Of Types.SalesLedger.CustomerBrowseDTO)

    ''' <summary>
    ''' Browses customers on the requested fields, taking active or inactive accounts according to
    ''' activeStatus. Results come back as a list of lists of strings, as for suppliers.
    ''' </summary>
    Function GetCustomersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String))

    ''' <summary>
    ''' Customer counterpart of SuppliersByFieldsAsObjects. The browse runs through a data service
    ''' driven by dataArgs, and rows come back as generic objects.
    ''' </summary>
    Function CustomerByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

    ''' <summary>
    ''' Looks up a customer by account number. Unlike GetCustomer, this returns the Sage
    ''' PersistentCustomer object, not a browse DTO.
    ''' </summary>
    Function FindPersistentCustomer(accountNo As String) As PersistentCustomer

  End Interface
End Namespace
#End Region

#Region "SOP"

Namespace Prilelia.Sage200.Finance.Server.SOP
  ''' <summary>
  ''' Base interface for SOP Entry and Quotation entry DAO's.
  ''' </summary>
  Public Interface ISalesOrderSDAOBase
    Inherits OrderProcessing.IOrderSDAO

    ''' <summary>
    ''' Returns all customer addresses
    ''' </summary>
    Function GetCustomerAddresses(customerName As String) As List(Of DeliveryAddressDTO)

    ''' <summary>
    ''' Returns Fullfilment from a value matching with the Name property of the ValueDescriptionPair collection
    ''' </summary>
    ''' <param name="name">Method name</param>
    Function FindFulfilment(name As String) As Sage.Accounting.Stock.SOPOrderFulfilmentMethodEnum

    ''' <summary>
    ''' Returns the Method from a value matching with the Name property of the ValueDescriptionPair collection
    ''' </summary>
    ''' <param name="methodName">Method name</param>
    Function FindPaymentMethod(methodName As String) As Sage.Accounting.SOP.SOPPaymentMethod

    ''' <summary>
    ''' Returns Confirmation value from a name matching with the Name property of the ValueDescriptionPair collection
    ''' </summary>
    ''' <param name="name">Name of confirmation intent</param>
    Function FindConfirmationValue(name As String) As Sage.Accounting.SOP.SOPConfirmationIntentEnum

    ''' <summary>
    ''' Returns Sales order object loaded in existing status with lines that are suitable to be used for copying or linking.
    ''' Each order line will be copied for order lines and lines for invoicing.
    ''' </summary>
    ''' <param name="documentNo">Order document number</param>
    Function FindSalesOrder(documentNo As String) As Sage.Accounting.SOP.SOPOrderReturn

    ''' <summary>
    ''' Returns Quote object loaded in existing status with lines that are suitable to be used for copying or linking.
    ''' Each quote line will be copied for order lines and lines for invoicing.
    ''' </summary>
    ''' <param name="documentNo">Quote document number</param>
    Function FindQuotation(documentNo As String) As Sage.Accounting.SOP.SOPOrderReturn

    ''' <summary>
    ''' Returns the print layout names as plain strings.
    ''' </summary>
    Function GetPrintLayouts() As List(Of String)

    ''' <summary>
    ''' Order browse through a data service driven by dataArgs. Rows come back as generic objects,
    ''' as in the customer and supplier versions.
    ''' </summary>
    Function OrdersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

  End Interface

  ''' <summary>
  ''' Data access object for the sales quotation entry model.
  ''' </summary>
  Public Interface ISalesQuotationSDAO
    Inherits ISalesOrderSDAOBase

    ''' <summary>
    ''' Returns a collection of sales quotes
    ''' </summary>
    ''' <param name="salesOrderFetch">The quotation fetch parameter</param>
    ''' <param name="opportunityId">The opportunity Id</param>
    ''' <param name="useConnector">If value is TRUE, the filtering will be based on the
    ''' quotation status that are flagged to appear on the connector. If value is FALSE,
    ''' quotations will be based on the status lower or equal to the value
    ''' specified in sales order fetch parameter.</param>
    Function GetSalesQuotes(ByVal salesOrderFetch As Types.OrderFetch, opportunityId As Integer,
                            useConnector As Boolean) As List(Of QuotationDTO)


    ''' <param name="asSalesOrders">
    ''' If true the returned quotation will be presented in sales order data format.
    ''' </param>
  Function GetSalesQuotes(ByVal dataArgs As QuotationsDataServiceArgs, ByVal asSalesOrders As Boolean) As List(Of Types.OrderProcessing.Header.OrderDTO)

  End Interface
End Namespace
#End Region
#Region "NominalLedger"
Namespace Prilelia.Sage200.Finance.Server.NominalLedger
  ''' <summary>
  ''' Contract for project code data access object.
  ''' </summary>
  Public Interface IProjectCodeSDAO
    Inherits ISageBaseDAO

    ''' <summary>
    ''' Returns list of project codes.
    ''' </summary>
    Function GetProjectCodes() As List(Of ProjectCodeDTO)

  End Interface
End Namespace
#End Region
#Region "NominalReconciliation"
Namespace Prilelia.Sage200.Finance.Server.NominalReconciliation

  ''' <summary>
  ''' Reads, creates and updates nominal reconciliation sessions and their allocations. Id types
  ''' differ across members: CreateNominalReconciliation and GetNextSessionID return Short, and
  ''' UpdateNominalReconciliation returns String.
  ''' </summary>
  Public Interface INominalReconciliationSDAO
    Inherits ISageBaseDAO
    ''' <summary>
    ''' Method to get Nominal ReconciliationsListing for browse screen
    ''' </summary>
    ''' <returns>List of NominalReconciliationBrowseDTO</returns>
    Function GetNLReconciliationSessions() As List(Of NominalReconciliationBrowseDTO)

    ''' <summary>
    ''' Returns a list of reconciliation sessions for the given nominal code
    ''' </summary>
    ''' <param name="nominalCode">Nominal code</param>
    Function GetNLReconciliationSessions(nominalCode As NominalCodeDTO) As List(Of NominalReconciliationBrowseDTO)

    ''' <summary>
    ''' Method to get the last Nominal Reconciliation for entry screen
    ''' </summary>
    ''' <returns>NominalReconciliationDTO</returns>
    Function GetNLReconciliationSessionWithTrans(ByVal nlReconArgs As BrowseGetDataArgs) As List(Of NominalReconciliationDTO)

    ''' <summary>
    ''' Method to create a new NominalReconciliation
    ''' </summary>
    ''' <param name="NominalReconciliation">NominalReconciliationDTO</param>
    ''' <returns>new NominalReconciliation Id</returns>
    Function CreateNominalReconciliation(ByVal NominalReconciliation As NominalReconciliationDTO) As Short

    ''' <summary>
    ''' Method to update an existing NominalReconciliation
    ''' </summary>
    ''' <param name="NominalReconciliation">NominalReconciliationDTO</param>
    ''' <returns>new or updated NominalReconciliation Id</returns>
    Function UpdateNominalReconciliation(ByVal NominalReconciliation As NominalReconciliationDTO) As String

    ''' <summary>
    ''' Method to get next Session Id
    ''' </summary>
    ''' <param name="nominalReconciliation">Nominal Reconciliation Id</param>
    ''' <returns>next Session Id</returns>
    Function GetNextSessionID(ByVal nominalReconciliation As Integer) As Short
    ''' <summary>
    ''' Returns posted transactions together with outstanding items, filtered by dataArgs.
    ''' </summary>
    Function GetPostedTransactionsAndOutstanding(dataArgs As BrowseGetDataArgs) As List(Of NominalAccountItemsDetailDTO)

    ''' <summary>
    ''' Returns the amount already allocated against the given transaction. The session named by
    ''' excludeSessionID is left out of that total.
    ''' </summary>
    Function FetchAllocatedAmount(transactionID As Long, excludeSessionID As Integer) As Decimal
  
    ''' <summary>
    ''' Returns reconciliation allocations that match the filters in dataArgs.
    ''' </summary>
    Function GetNLReconciliationAllocationsByParameters(dataArgs As BrowseGetDataArgs) As List(Of NLReconciliationAllocationsDTO)
  End Interface

End Namespace
#End Region
#Region "Trader"
Namespace Prilelia.Sage200.Finance.Server
  ''' <summary>
  ''' Data accessor for trader type information
  ''' </summary>
  Public Interface ITraderSDAO
    Inherits ISageBaseDAO

    ''' <summary>
    ''' Returns Account Types
    ''' </summary>
    Function GetAccountTypes() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Roles
    ''' </summary>
    ''' <param name="isSales">Returns sales or purchase roles.</param>
    Function GetRoles(isSales As Boolean) As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns payment basises
    ''' </summary>
    Function GetPaymentBasises() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Order Priorities
    ''' </summary>
    Function GetOrderPriorities() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Credit Bureaus
    ''' </summary>
    Function GetCreditBureaus() As List(Of BureauDTO)

    ''' <summary>
    ''' Returns Credit Position
    ''' </summary>
    Function GetCreditPositions() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Salutations
    ''' </summary>
    Function GetSalutations() As List(Of CodeAndNameDTO)

  End Interface
End Namespace
#End Region

#Region "CoreBrowse"

Namespace Prilelia.Sage200.Finance.Server.CoreBrowse

  ''' <summary>
  ''' Common browse features. E.g. browse by fields.
  ''' </summary>
  Public Interface ICommonBrowse
    Inherits Prilelia.DTO.Base.Interfaces.IReset

    ''' <summary>
    ''' Performs a browse query on requested Customer fields, and returns results within a List in a List of strings.
    ''' </summary>
    ''' <param name="activeStatus">Identifies which to search on, active or inactive customer <see cref="Sage.Accounting.SalesLedger.Customer.InactiveAccount"/></param>
    ''' <param name="fields">IEnumerable of <see cref="String"/> of Requested Fields.</param>
    Function GetCustomersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String))

    ''' <summary>
    ''' Supplier counterpart of GetCustomersByFields. activeStatus picks active or inactive
    ''' suppliers, and fields lists the columns wanted.
    ''' </summary>
    Function GetSuppliersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String))

  End Interface
End Namespace
#End Region
