Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types.PriceList
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Core
Imports Sage.Accounting.Stock
Imports Prilelia.Sage200.Finance.Server.PurchaseLedger
Imports Sage.Common.DataAccess
Imports Sage.Accounting.PurchaseLedger

Namespace Prilelia.Sage200.SupplierPriceList.Server
''' <summary>
''' All methods manipulating Stocks must be present in this interface.
''' </summary>
Public Interface ISupplierPriceListSDAO
    Inherits ISageBaseDAO

    ''' <summary>
    ''' Searches for Supplier Stock Items
    ''' </summary>
    ''' <param name="suppliersStockItemsFetchDTO">The fetch DTO defining the search</param>
    ''' <returns>List of DTOs containing each supplier stock item information</returns>
    Function GetSupplierStockItems(ByVal suppliersStockItemsFetchDTO As List(Of SupplierStockItemsFetchDTO)) As List(Of SupplierPriceListDTO)

    ''' <summary>
    ''' Get the units allowed for price source
    ''' </summary>
    ''' <returns>The formatted list of pricing source</returns>
    Function GetPriceSource() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Searches for Supplier Stock Item
    ''' </summary>
    ''' <param name="supplierStockItemsFetchDTO">The fetch DTO defining the search</param>
    ''' <returns>DTO containing the stock items information for Supplier</returns>
    Function GetSupplierStockItem(ByVal supplierStockItemsFetchDTO As SupplierStockItemsFetchDTO) As SupplierPriceListDTO

    ''' <summary>
    ''' Get the units allowed for lead times
    ''' </summary>
    ''' <returns>The formatted list of time units</returns>
    Function GetLeadTimeUnits() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Find Supplier
    ''' </summary>
    ''' <param name="accountReference">Account reference</param>
    ''' <returns>the found Supplier instance, or null if nothing found</returns>
    Function FindSupplier(ByVal accountReference As String) As Sage.Accounting.PurchaseLedger.Supplier

    ''' <summary>
    ''' Find a LeadTimeUnit from a string name
    ''' </summary>
    ''' <param name="leadTimeUnit">the name of the LeadTimeUnit</param>
    ''' <returns>the found LeadTimeUnit instance, or null if nothing found</returns>
    Function FindLeadTimeUnit(ByVal leadTimeUnit As String) As Object
End Interface
End Namespace
