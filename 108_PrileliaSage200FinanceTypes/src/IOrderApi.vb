Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Models
Imports WCFExtrasPlus.Wsdl.Documentation
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.Server.Types

''' <summary>
''' Order management API.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
<XmlComments()>
Public Interface IOrderAPI
    Inherits IS200BusinessAPI

    ''' <summary>Gets Stock</summary>
    <CompanyPermissionRequired()>
    Function GetStocks() As List(Of StockBrowseDTO)

    ''' <summary>Gets items description</summary>
    <CompanyPermissionRequired()>
    Function GetStockItemDescription(codes As List(Of String)) As List(Of StockBrowseDTO)

    ''' <summary>Gets additional charges.</summary>
    <CompanyPermissionRequired()>
    Function GetAdditionalCharges() As List(Of StockBrowseDTO)

    ''' <summary>
    ''' Gets fulfilments.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetFulfilments() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>
    ''' Gets discounts and surcharge
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetDiscountAndSurcharge() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>
    ''' Gets payment methods.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetPaymentMethods() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>
    ''' Gets analysis codes.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetAnalysisCodes(analysisCodeIndex As Integer) As AnalysisCodeDto

    ''' <summary>
    ''' Get delivery addresses for provided account.
    ''' </summary>
    ''' <param name="account"></param>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetAccountAddresses(account As String) As List(Of DeliveryAddressDTO)

    ''' <summary>
    ''' Gets confirmations.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetConfirmations() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>
    ''' Delete an Purchase Order Items.
    ''' </summary>
    ''' <returns></returns>
    <CompanyPermissionRequired()>
    Function DeleteOrderItems(dto As OrderDTO) As OrderDTO

    ''' <summary>
    ''' Get stock item units.
    ''' </summary>
    ''' <param name="stockCode"></param>
    <CompanyPermissionRequired()>
    Function GetStockItemUnits(stockCode As String) As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>
    ''' Gets measure units.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetMeasureUnits() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>Calculates tax/settlement and prices.</summary>
    <CompanyPermissionRequired()>
    Function CalculatePrices(batchDTO As MainBusinessDTO) As MainBusinessDTO

    ''' <summary>
    ''' Save and generator PO
    ''' </summary>
    ''' <param name="batchDTO">
    ''' </param>
    <CompanyPermissionRequired()>
    Function SaveAndGeneratorPO(batchDTO As IMainBusinessObject) As Boolean

    ''' <summary>
    ''' Like most members of IOrderAPI, this has no OperationContract, so WCF does not expose
    ''' it. Only GetAccountAddresses, GetTaxCodes, GetOrdersByDocumentNumbers and
    ''' GetMainEntityByDocumentNumbers are client operations here, and a member becomes callable
    ''' only once it gets that attribute.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function PopulateStockItem(code As List(Of String)) As List(Of StockBrowseDTO)

    ''' <summary>Get Tax code.</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetTaxCodes() As List(Of TaxCodeDTO)

    ''' <summary>
    ''' Get the orders by document number.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetOrdersByDocumentNumbers(documentNos As List(Of String)) As List(Of OrderDTO)

    ''' <summary>
    ''' Unlike GetOrdersByDocumentNumbers, which takes a plain list of numbers, this takes
    ''' OrderDataServiceArgs, so the caller controls the browse options along with the numbers.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetMainEntityByDocumentNumbers(dataArgs As Browse.OrderDataServiceArgs) As List(Of OrderDTO)

End Interface
