' Declares the supplier price list contract on top of IS200BusinessAPI. Stock items are fetched,
' singly or in bulk, through SupplierStockItemsFetchDTO and deleted through that same DTO. The
' contract also supplies the supplier list, the code lists for price sources and lead time units,
' and item printing.
Imports Prilelia.Sage200.Types.Interfaces
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.PriceList
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base

Namespace PriceList

    <ServiceContract(Namespace:="http://www.erpvendor.example/IxleVo")>
    <ServiceKnownType(GetType(SupplierPriceListBaseDTO))>
    Public Interface ISupplierPriceListAPI
        Inherits IS200BusinessAPI

        ''' <summary>
        ''' Delete uses the same fetch DTO as the reads and reports only a Boolean.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function Delete(supplierStockItemsFetchDTO As SupplierStockItemsFetchDTO) As Boolean

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetPriceSource() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetLeadTimeUnits() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetSupplierStockItems(supplierStockItemsFetchDTO As SupplierStockItemsFetchDTO) As SupplierPriceListDTO

        ''' <summary>
        ''' The Name is required because overloaded methods would otherwise share one operation
        ''' name. Clients call the list form as GetSupplierStockItemsList.
        ''' </summary>
        <OperationContract(Name:="GetSupplierStockItemsList")>
        <CompanyPermissionRequired>
        Function GetSupplierStockItems(suppliersStockItemsFetchDTO As List(Of SupplierStockItemsFetchDTO)) As List(Of SupplierPriceListDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetSuppliers() As List(Of SupplierBrowseDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function PrintItems(items As List(Of String), useLayout As String) As Boolean

    End Interface

End Namespace
