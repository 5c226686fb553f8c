' Declares three browse contracts that all extend IBrowseServerServices: one for sales order
' processing, one for stock and one for the nominal ledger. Each has a ByFieldsAsObjects call that
' turns a BrowseGetDataArgs into untyped rows. Each also has small code and name lookups and
' BrowseMetadata getters, and none of those getters is published as a WCF operation.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models
Imports Prilelia.DTO.Base.Attributes
Imports System.ServiceModel

Public Interface ISOPBrowseServices
    Inherits Browse.IBrowseServerServices



    <OperationContract>
    <CompanyPermissionRequired>
    Function OrdersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetAccountAddresses(account As String) As List(Of DeliveryAddressDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetFulfilments() As List(Of CodeAndNameDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetConfirmations() As List(Of CodeAndNameDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetDocumentStatus() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns a single AnalysisCodeDto for the index, unlike the stock and supplier versions,
    ''' which return a List(Of CodeAndNameDTO).
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function GetAnalysisCodes(index As Short) As AnalysisCodeDto


    ''' <summary>
    ''' This getter and GetSOPInvoiceMetadata have no OperationContract attribute, so WCF does not
    ''' expose them as operations.
    ''' </summary>
    Function GetSalesOrderMetadata() As List(Of BrowseMetadata)

    Function GetSOPInvoiceMetadata() As List(Of BrowseMetadata)

End Interface

Public Interface ISTBrowseServices
    Inherits Browse.IBrowseServerServices

    <OperationContract>
    <CompanyPermissionRequired>
    Function StockByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)


    <OperationContract>
    <CompanyPermissionRequired>
    Function GetWarehouses(stockCode As String) As List(Of CodeAndNameDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetWarehouses() As List(Of CodeAndNameDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetStockItemUnits(stockCode As String) As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Has CompanyPermissionRequired but no OperationContract, so unlike the call of the same name
    ''' on ISOPBrowseServices it is not a published WCF operation.
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetAnalysisCodes(index As Short) As List(Of CodeAndNameDTO)
    Function GetStockMetadata() As List(Of BrowseMetadata)

    Function GetSOPStockMetadata() As List(Of BrowseMetadata)
    Function GetPOPStockMetadata() As List(Of BrowseMetadata)

End Interface

Namespace Browse

    ''' <summary>
    ''' Sits in the Browse namespace, while the two interfaces above are declared at the root
    ''' namespace.
    ''' </summary>
    Public Interface INLBrowseServices
        Inherits IBrowseServerServices
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetNominalAccounts() As List(Of NominalAccountBrowseDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetCostCentres() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetDepartments() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetNominalTransactionAnalyses() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetNominalTransactionAnalysises() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function NominalAccountsByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

        ''' <summary>
        ''' The only member of this interface without OperationContract, so WCF does not publish it.
        ''' </summary>
        Function GetNominalAccountMetadata() As List(Of BrowseMetadata)


    End Interface

End Namespace
