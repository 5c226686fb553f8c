' Builds and hands out browse column metadata for stock items, suppliers, customers, sales orders,
' purchase orders, nominal accounts and SOP invoices. Each list comes from
' MetadataProvider.GetMetadata, given a view, an array of key column names and a flag. Every list
' except the SOP invoice one is kept in a private field after it is first built and returned from
' that field on later calls. The SOP and POP stock lists copy the stock list and then add tax and
' nominal columns, so they call GetStockMetadata first. The stock call also passes callbacks that
' supply an entry for the BOM type column.
Imports System.Collections.Generic
Imports System.Linq
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Sage200.Core
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.BrowseSchema
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.BrowseMetadata
Imports Prilelia.Sage200.Views
Imports Microsoft.VisualBasic
Imports Sage.MMS.View.Data
Imports Sage.MMS.View.Data.Stock
Imports Sage.MMS.View.Data.PurchaseLedger
Imports Sage.MMS.View.Data.SalesLedger
Imports Sage.MMS.View.Data.SOP
Imports Sage.MMS.View.Data.POP
Imports Sage.MMS.View.Data.Invoicing

Namespace BrowseMetadata
Public Class BrowseMetadataProvider
    Implements IBrowseMetadataProvider

#Region "Private variables"

    ''' <summary>
    ''' Each cache field stays Nothing until its getter first stores a result, and Nothing is the
    ''' only signal that a list still has to be built.
    ''' </summary>
    Private _stockMetadata As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) = Nothing
    Private _sopStockMetadata As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) = Nothing
    Private _popStockMetadata As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) = Nothing
    Private _supplierMetadata As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) = Nothing
    Private _custMetadata As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) = Nothing
    Private _sorderMetadata As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) = Nothing
    Private _porderMetadata As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) = Nothing
    Private _nominalAccountMetadata As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) = Nothing

#End Region

    Public Function GetStockMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) _
        Implements IBrowseMetadataProvider.GetStockMetadata

        If _stockMetadata IsNot Nothing Then
            Return _stockMetadata
        Else
            ' Maps a column name to a function that returns that column's metadata entry. Here
            ' only BomType is mapped, to StockAdditionalBrowseData, and the map is passed as the
            ' last argument to GetMetadata.
            Dim additionalBrowseData As New Dictionary(Of String, Func(Of Object, DTO.Base.MetaData.BrowseMetadata)) From {
                    {StockItemSchema.BomType, AddressOf StockAdditionalBrowseData}
                }

            Dim metadataProvider = New MetadataProvider
            ' The result is converted with CType to a List before it is cached. If GetMetadata
            ' returns an enumerable that is not a List, this conversion throws
            ' InvalidCastException instead of caching anything.
            _stockMetadata = CType(metadataProvider.GetMetadata(
                New StockItemsView(),
                {StockItemSchema.Code,
                 StockItemSchema.Name},
                True, Nothing, additionalBrowseData), List(Of DTO.Base.MetaData.BrowseMetadata))

            Return _stockMetadata
        End If
    End Function

    Public Function GetSOPStockMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) _
        Implements IBrowseMetadataProvider.GetSOPStockMetadata

        If _sopStockMetadata IsNot Nothing Then
            Return _sopStockMetadata
        Else
            ' ToList creates a new list, so adding to it below leaves the cached _stockMetadata
            ' unchanged, and the POP list can start from the same base.
            Dim newList As List(Of DTO.Base.MetaData.BrowseMetadata) = GetStockMetadata.ToList()

            'Add Tax names
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.TaxCode, "Short Tax Code"))
            ' The tax code is added in two forms: the short code and its description, each under
            ' its own friendly name.
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.TaxCodeDescription, "Tax Code"))

            'Sales Revenue Code Details
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.SalesNominalCode, "Sales Nominal Code"))
            ' Sales nominal code, department and cost centre are added as three separate columns.
            ' These are what separate the SOP list from the POP list.
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.SalesNominalDepartment, "Sales Department"))
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.SalesNominalCostCentre, "Sales Cost Centre"))

            ' With a stock list of N entries, the cached SOP list has N + 5: two tax columns plus
            ' three sales nominal columns.
            _sopStockMetadata = newList

            Return _sopStockMetadata
        End If
    End Function

    Public Function GetPOPStockMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) _
        Implements IBrowseMetadataProvider.GetPOPStockMetadata

        If _popStockMetadata IsNot Nothing Then
            Return _popStockMetadata
        Else
            ' Uses the same copy-then-extend pattern as the SOP list, so the shared stock cache is
            ' not changed here either.
            Dim newList As List(Of DTO.Base.MetaData.BrowseMetadata) = GetStockMetadata.ToList()

            'Add Tax names
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.TaxCode, "Short Tax Code"))
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.TaxCodeDescription, "Tax Code"))

            'Stock Revenue Code Details
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.StockNominalCode, "Stock Nominal Code"))
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.StockNominalDepartment, "Stock Department"))
            ' This list adds stock nominal columns where the SOP list adds sales ones, so it also
            ' ends up with N + 5 entries.
            newList.Add(New DTO.Base.MetaData.BrowseMetadata(StockItemSchema.StockNominalCostCentre, "Stock Cost Centre"))

            _popStockMetadata = newList

            Return _popStockMetadata
        End If
    End Function

    ''' <summary>
    ''' Callback for the stock additional-data map. It turns the incoming object into a string and
    ''' builds an entry only when that string equals the BOM type column name. Any other name gives
    ''' Nothing.
    ''' </summary>
    Private Function StockAdditionalBrowseData(obj As Object) As DTO.Base.MetaData.BrowseMetadata
        Select Case CStr(obj)
            Case StockItemSchema.BomType
                ' DataType is set from GetType(String).ToString(), which gives the full type name
                ' System.String. Category groups this column under BOM.
                Return New DTO.Base.MetaData.BrowseMetadata With _
                {
                    .Name = StockItemSchema.BomType,
                    .FriendlyName = "BOM Type",
                    .DataType = GetType(String).ToString(),
                    .Category = "BOM"
                }
            Case Else
                Return Nothing
        End Select
    End Function

#Region "IBrowseMetadataProvider Members"


    ''' <summary>
    ''' Built lazily, like the other cached lists. Suppliers are keyed on reference, short name and
    ''' name, passed in that order.
    ''' </summary>
    Function GetSupplierMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) Implements IBrowseMetadataProvider.GetSupplierMetadata
        If _supplierMetadata Is Nothing Then
            Dim metadataProvider = New MetadataProvider
            _supplierMetadata = metadataProvider.GetMetadata(
                New SupplierView,
                {SupplierSchema.Reference,
                SupplierSchema.ShortName,
                SupplierSchema.Name},
                True)
        End If
        Return _supplierMetadata
    End Function

    ''' <summary>
    ''' Same pattern as the supplier list, using the customer view and customer schema columns.
    ''' </summary>
    Function GetCustomerMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) Implements IBrowseMetadataProvider.GetCustomerMetadata
        If _custMetadata Is Nothing Then
            Dim metadataProvider = New MetadataProvider
            _custMetadata = metadataProvider.GetMetadata(
                New CustomerView,
                {CustomerSchema.Reference,
                CustomerSchema.ShortName,
                CustomerSchema.Name},
                True)
        End If
        Return _custMetadata
    End Function

    ''' <summary>
    ''' Sales orders are keyed on document number and status only.
    ''' </summary>
    Function GetSalesOrderMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) Implements IBrowseMetadataProvider.GetSalesOrderMetadata
        If _sorderMetadata Is Nothing Then
            Dim metadataProvider = New MetadataProvider
            _sorderMetadata = metadataProvider.GetMetadata(
                New SalesOrderView,
                {SalesOrderSchema.DocumentNo,
                SalesOrderSchema.DocumentStatus},
                True)
        End If
        Return _sorderMetadata
    End Function

    ''' <summary>
    ''' Follows the cached pattern, with PurchaseOrderView as the source view.
    ''' </summary>
    Function GetPurchaseOrderMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) Implements IBrowseMetadataProvider.GetPurchaseOrderMetadata
        If _porderMetadata Is Nothing Then
            Dim metadataProvider = New MetadataProvider
            _porderMetadata = metadataProvider.GetMetadata(
                New PurchaseOrderView,
                {SalesOrderSchema.DocumentNo,
                SalesOrderSchema.DocumentStatus},
                True)
        End If
        Return _porderMetadata
    End Function

    ''' <summary>
    ''' Nominal accounts take four key columns: account, cost centre, department and name.
    ''' </summary>
    Function GetNominalAccountMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) Implements IBrowseMetadataProvider.GetNominalAccountMetadata
        If _nominalAccountMetadata Is Nothing Then
            Dim metadataProvider = New MetadataProvider
            _nominalAccountMetadata = metadataProvider.GetMetadata(
                New NominalAccountView,
                {NominalAccountSchema.NominalAccount,
                NominalAccountSchema.CostCentre,
                NominalAccountSchema.Department,
                NominalAccountSchema.NominalName},
                True)
        End If
        Return _nominalAccountMetadata
    End Function

    Public Function GetSOPInvoiceMetadata() As IEnumerable(Of DTO.Base.MetaData.BrowseMetadata) _
        Implements IBrowseMetadataProvider.GetSOPInvoiceMetadata

        ' Nothing is cached here. Each call creates a new provider and a new InvoiceView, so every
        ' caller gets a freshly built result.
        Dim metadataProvider = New MetadataProvider
        Return metadataProvider.GetMetadata(
            New InvoiceView,
            {SOPInvoiceSchema.DocumentNo,
             SOPInvoiceSchema.DocumentType},
            True)
    End Function

#End Region
End Class
End Namespace
