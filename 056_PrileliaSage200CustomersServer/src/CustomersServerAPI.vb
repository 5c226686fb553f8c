' Customer-specific server API built on the generic trader API. It supplies the base class with
' the sales-ledger data-access objects, validators, licence name and permission checks, and it
' exposes lookup lists to callers. The data-access properties are filled lazily from
' InstancesManager using the string keys that InternalRegisterInstances registers, so the keys in
' both places must match. Most public entry points call RegisterInstancesAndReset before they read
' any of these properties. Permission checks map to Sage form authorisation names, and browsing
' needs either amend or enquiry rights.
#Region "Imports"

Imports System.Runtime.Serialization
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Customers.Server.Validation
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.PriceBook
Imports Prilelia.Sage200.Finance.Server.Types.TaxAndTypeCodes
Imports Prilelia.Sage200.Finance.Server.Validation
Imports Sage.Accounting
Imports Sage.Accounting.Common
Imports Sage.Accounting.PersistentObjects
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger
Imports Sage.ObjectStore
Imports Sage.Accounting.DocumentCentre
Imports Sage.Accounting.Utils
Imports Prilelia.Sage200.Finance.Server.Validation.Trader

#End Region

Namespace Prilelia.Sage200.Customers.Server

#Region "Class CustomersServerAPI"

    ''' <summary>
    ''' This Server API can be queried by the frontend
    ''' </summary>
    <DataContract()>
    Public Class CustomersServerAPI
        Inherits Global.Prilelia.Sage200.Finance.Server.Trader.TraderServerAPI(Of CustomerBaseDTO, CustomerDTO, CustomerValidatorGroup)

#Region "Fields"

        ''' <summary>
        ''' Cached data-access objects. Each stays Nothing until its property first resolves it from
        ''' InstancesManager, and later reads reuse it.
        ''' </summary>
        Private _customersServerSDAO As CustomersServerSDAO
        Private _customerSDAO As ICustomerSDAO
        Private _traderSDAO As ITraderSDAO
        Private _salesAnalysisCodesSDAO As IAnalysisCodesSDAO

#End Region

#Region "Properties"

        ''' <summary>
        ''' Properties called by registered instances.
        ''' </summary>
        <IgnoreDataMember()>
        Private ReadOnly Property CustomersServerSDAO As CustomersServerSDAO
            Get
                ' Resolved only on the first read, using the key "CustomersServerSDAO". The
                ' progress publisher is set to this API at that point, so progress from SDAO
                ' operations is reported through this object.
                If _customersServerSDAO Is Nothing Then
                    Dim newItem As CustomersServerSDAO = InstancesManager.Resolve(Of CustomersServerSDAO)("CustomersServerSDAO")
                    _customersServerSDAO = newItem
                    _customersServerSDAO.ProgressPublisher = Me
                End If

                Return _customersServerSDAO
            End Get
        End Property

        ''' <summary>
        ''' Called from inherited class, Service layer
        ''' </summary>
        Protected Overrides ReadOnly Property TraderServerSDAO As TraderBaseSDAO(Of CustomerDTO)
            Get
                ' Gives the base trader code the customer SDAO, so base-class logic that goes
                ' through TraderServerSDAO acts on customer records.
                Return CustomersServerSDAO
            End Get
        End Property

        <IgnoreDataMember()>
        Private ReadOnly Property CustomerSDAO As ICustomerSDAO
            Get
                If _customerSDAO Is Nothing Then
                    ' The key "ICustomerSDAO" must match the name used in
                    ' InternalRegisterInstances.
                    Dim newItem As ICustomerSDAO = InstancesManager.Resolve(Of ICustomerSDAO)("ICustomerSDAO")
                    _customerSDAO = newItem
                End If

                Return _customerSDAO
            End Get
        End Property

        <IgnoreDataMember()>
        Private ReadOnly Property TraderSDAO As ITraderSDAO
            Get
                If _traderSDAO Is Nothing Then
                    Dim newItem As ITraderSDAO = InstancesManager.Resolve(Of ITraderSDAO)("ITraderSDAO")
                    _traderSDAO = newItem
                End If

                Return _traderSDAO
            End Get
        End Property

        <IgnoreDataMember()>
        Private ReadOnly Property SalesAnalysisCodesSDAO As IAnalysisCodesSDAO
            Get
                If _salesAnalysisCodesSDAO Is Nothing Then
                    ' Unlike the other lookups, the key is not the interface name. It resolves the
                    ' sales-ledger analysis-codes implementation registered under
                    ' "SalesAnalysisCodesSDAO".
                    Dim newItem As IAnalysisCodesSDAO = InstancesManager.Resolve(Of IAnalysisCodesSDAO)("SalesAnalysisCodesSDAO")
                    _salesAnalysisCodesSDAO = newItem
                End If

                Return _salesAnalysisCodesSDAO
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Runs the base registrations first, then adds the customer SDAOs and validators under the
        ''' keys that the lazy properties and the validator groups resolve.
        ''' </summary>
        Protected Overrides Sub InternalRegisterInstances()
            MyBase.InternalRegisterInstances()

            'SDAO
            InstancesManager.Register(Of CustomersServerSDAO)("CustomersServerSDAO", Global.Prilelia.Sage200.Customers.Server.CustomersServerSDAO.GetInstance)
            ' Binds the generic ICustomerSDAO, ITraderSDAO and IAnalysisCodesSDAO contracts to
            ' their sales-ledger or shared implementations.
            InstancesManager.Register(Of Global.Prilelia.Sage200.Finance.Server.SalesLedger.ICustomerSDAO)("ICustomerSDAO", Global.Prilelia.Sage200.Finance.Server.SalesLedger.CustomerSDAO.GetInstance)
            InstancesManager.Register(Of Global.Prilelia.Sage200.Finance.Server.ITraderSDAO)("ITraderSDAO", Global.Prilelia.Sage200.Finance.Server.TraderSDAO.GetInstance)
            InstancesManager.Register(Of Global.Prilelia.Sage200.Finance.Server.SalesLedger.IAnalysisCodesSDAO)("SalesAnalysisCodesSDAO", Global.Prilelia.Sage200.Finance.Server.SalesLedger.SalesAnalysisCodesSDAO.GetInstance)

            'Validation
            InstancesManager.Register(Of Validation.CustomerChangeValidator)("CustomerChangeValidator", New Validation.CustomerChangeValidator)
            InstancesManager.Register(Of Validation.CustomerRequiredValidator)("CustomerRequiredValidator", New Validation.CustomerRequiredValidator)
            InstancesManager.Register(Of Validation.CustomerAttachmentAndMemoValidator)("CustomerAttachmentAndMemoValidator", New Validation.CustomerAttachmentAndMemoValidator)
            ' The shared trader company and payment validators are registered under
            ' customer-prefixed keys, so customer validator groups can resolve them by name.
            InstancesManager.Register(Of Global.Prilelia.Sage200.Finance.Server.Validation.Trader.CompanyValidator)("CustomerCompanyValidator", New Global.Prilelia.Sage200.Finance.Server.Validation.Trader.CompanyValidator)
            InstancesManager.Register(Of Validation.CustomerContactValidator)("CustomerContactValidator", New Validation.CustomerContactValidator)
            InstancesManager.Register(Of Validation.CustomerCreditTermsValidator)("CustomerCreditTermsValidator", New Validation.CustomerCreditTermsValidator)
            InstancesManager.Register(Of Global.Prilelia.Sage200.Finance.Server.Validation.Trader.PaymentValidator)("CustomerPaymentValidator", New Global.Prilelia.Sage200.Finance.Server.Validation.Trader.PaymentValidator)
            InstancesManager.Register(Of Validation.CustomerTradingValidator)("CustomerTradingValidator", New Validation.CustomerTradingValidator)
            InstancesManager.Register(Of Validation.DocumentsValidator)("DocumentsValidator", New Validation.DocumentsValidator)

            ' Registered under a trader-level key and interface, so code that asks for
            ' "TraderNextValueProvider" receives the customer implementation.
            InstancesManager.Register(Of INextValueProvider)("TraderNextValueProvider", New CustomerNextValueProvider)
            ' GetInstance receives the negation of IsExcelerator.
            InstancesManager.Register(Of Validation.CustomerByExternalId)("CustomerByExternalId", Validation.CustomerByExternalId.GetInstance(Not IsExcelerator))
        End Sub

        Public Overrides Function Downloads(codes As List(Of String)) As IEnumerable(Of TraderDTO)
            RegisterInstancesAndReset()
            ' Passes Nothing as the second argument, so only the list of codes shapes the
            ' download.
            Return CustomersServerSDAO.Downloads(codes, Nothing)
        End Function

        ''' <summary>
        ''' Pure virtual function in MasterDAO. Implementation is necessary for the Create method.
        ''' </summary>
        Public Overrides Function GenerateAccountReference(trader As Sage.Accounting.TradeLedger.Trader) As Boolean
            ' Direct cast: a Trader that is not a Customer throws InvalidCastException. The result
            ' comes from the sales ledger's GenerateAccountReference setting.
            Return CType(trader, Customer).SalesLedger.GenerateAccountReference
        End Function

        Public Overrides Function GetAnalysisCodes(index As Short) As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            ' The index is forwarded unchanged to the sales analysis-codes SDAO.
            Return SalesAnalysisCodesSDAO.GetAnalysisCodes(index)
        End Function

        Protected Overrides Function GetLicenceName() As String
            ' Licence name used by the base class for this API.
            Return "Customers"
        End Function

        Public Overrides Function GetRoles() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            Return TraderSDAO.GetRoles(True)
        End Function

        Public Overrides Function GetTaxCodes() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            ' The Sales filter restricts the list to tax codes for sales use.
            Return TaxAndTypeCodesSDAO.GetTaxCodes(TaxCodeFilter.Sales)
        End Function

        Protected Overrides Function GetTrader(trader As String) As Sage.Accounting.TradeLedger.Trader
            RegisterInstancesAndReset()
            ' Direct cast of whatever the master DAO returns for the code. Nothing passes through
            ' as Nothing, but a non-Trader object throws InvalidCastException.
            Return CType(MasterDAO.GetSageObjectForCode(trader), Sage.Accounting.TradeLedger.Trader)
        End Function

        Public Overrides Function GetTraders(activeStatus As Boolean) As List(Of TraderForBrowseDTO)
            RegisterInstancesAndReset()
            ' Both browse and status-amend rights are required, in this order. A user who may
            ' browse but not amend status still gets the second exception.
            If Not CanBrowse() Then
                Throw New Exception("Access denied. Cannot browse accounts.")
            End If

            If Not CanStatusAmend() Then
                Throw New Exception("Access denied. Cannot amend account(s) status.")
            End If

            ' The Cast call requires every element to be a TraderForBrowseDTO. ToList produces a
            ' new list holding the same objects.
            Dim data As List(Of CustomerBrowseDTO) = CustomerSDAO.GetCustomers(activeStatus)
            Return data.Cast(Of TraderForBrowseDTO)().ToList()
        End Function

#Region "Custom Info"

        Public Function GetHeadOffice() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            ' Builds one CodeAndNameDTO per value of EnumHeadOfficeStatus, pairing the value
            ' converted with CStr with its enum member name.
            Return [Enum].GetValues(GetType(Sage.Accounting.EnumHeadOfficeStatus)).Cast(Of Object)() _
                .Select(Function(value As Object) New CodeAndNameDTO(CStr(value), [Enum].GetName(GetType(Sage.Accounting.EnumHeadOfficeStatus), value))).ToList()
        End Function

        Public Function GetCreditNotesLayouts() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            ' Same layouts SDAO as the invoice list; the document type argument selects
            ' credit-note layouts here and invoice layouts below.
            Return DocumentLayoutsSDAO.GetDocumentLayouts(DocumentTypeEnum.Creditnote)
        End Function

        Public Function GetDiscountGroup() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            ' Discount groups, order-value discounts and price bands all come from the price book
            ' SDAO.
            Return PriceBookSDAO.GetCustomerDiscountGroups()
        End Function

        Public Function GetFinanceCharges() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            Return DocumentLayoutsSDAO.GetFinanceCharges
        End Function

        Public Function GetOrderValueDiscounts() As List(Of PriceBandAndOrderDiscountDTO)
            RegisterInstancesAndReset()
            Return PriceBookSDAO.GetOrderValueDiscounts()
        End Function

        Public Function GetPriceBand() As List(Of PriceBandAndOrderDiscountDTO)
            RegisterInstancesAndReset()
            Return PriceBookSDAO.GetPriceBands
        End Function

        Public Function GetSalesInvoiceLayouts() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            Return DocumentLayoutsSDAO.GetDocumentLayouts(DocumentTypeEnum.Invoice)
        End Function

        Public Function GetStatementLayout() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            Return DocumentLayoutsSDAO.GetStatementLayouts
        End Function

#End Region

        Public Function GetHeadOfficeAccounts() As List(Of CustomerBrowseDTO)
            RegisterInstancesAndReset()
            ' Head office accounts come back as CustomerBrowseDTO rows from the customer SDAO.
            Return CustomerSDAO.GetHeadOfficeAccounts()
        End Function

        Protected Overrides Function GetData(code As String) As PersistentObject
            ' Unlike the public entry points, this does not call RegisterInstancesAndReset, so
            ' CustomerSDAO must already be resolvable when the base class calls it.
            Return CustomerSDAO.FindPersistentCustomer(code)
        End Function

        Public Overrides Function CanAdd() As Boolean
            RegisterInstancesAndReset()
            ' Each permission check asks AuthorisationCheck about a specific Sage form name.
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SalesLedger.EnterNewCustomerAccountForm")
        End Function

        Public Overrides Function CanAmend() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SalesLedger.MaintainCustomerAccountForm")
        End Function

        Public Overrides Function CanDelete() As Boolean
            RegisterInstancesAndReset()
            ' There is no separate delete right: deletion is allowed exactly when amending is.
            Return CanAmend()
        End Function

        Public Overrides Function CanEnquiry() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SalesLedger.ViewCustomerAccountEnquiryForm")
        End Function

        Public Overrides Function CanBrowse() As Boolean
            ' For example, an enquiry-only user can browse, but a user with only add rights
            ' cannot.
            Return CanAmend() OrElse CanEnquiry()
        End Function

        Public Overrides Function NeedAccess() As Boolean
            ' Access is granted if any one of add, amend or enquiry is allowed. Status-amend
            ' rights alone do not count.
            Return CanAdd() OrElse CanAmend() OrElse CanEnquiry()
        End Function

        Public Overrides Function CanStatusAmend() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SalesLedger.MaintainCustomerStatusForm")
        End Function

        Protected Overrides Function GetSingleValidatorGroup() As CustomerValidatorGroup
            ' A new group is created on each call, so no validator state carries over between
            ' calls.
            Return New CustomerValidatorGroup()
        End Function

        Public Overrides Function GetTradersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String))
            RegisterInstancesAndReset()
            ' The requested field names are passed through, and each inner list holds one record's
            ' values as strings.
            Return CustomerSDAO.GetCustomersByFields(activeStatus, fields)
        End Function

#End Region

    End Class

#End Region

End Namespace
