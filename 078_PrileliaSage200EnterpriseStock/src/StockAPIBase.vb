' Gives IStockAPI callers the stock data they look up: cost centres, suppliers, tax rates, stock
' items, warehouses and similar lists. Each lookup first asks SageDetailsProvider.IsSageOnline.
' When it is true, the lookup goes through GetPortalObject.CallMethod with the server method name
' as a string and its arguments in an array. Otherwise the typed method on BusinessServerAPI is
' called directly. The licence service is built once, on first request, and the IsExcelerator flag
' picks its class. AddCriteria and PrintCriteriaName supply the report criteria used for printing
' stock items.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Framework.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.Types

''' <summary>
''' TApi is constrained to StockAPIServer, so BusinessServerAPI exposes the typed stock methods
''' called on the offline path. BusinessServerAPI, GetPortalObject, IsExcelerator and CheckLicence
''' are inherited members used throughout.
''' </summary>
Public MustInherit Class StockAPIBase(Of TApi As Sage200.Stock.Server.StockAPIServer)
    Inherits MasterAPI(Of TApi, StockDto)
    Implements IStockAPI

    ''' <summary>
    ''' Stays Nothing until LicenceServiceFactory first runs, then holds the same instance for the
    ''' life of this object.
    ''' </summary>
    Private _apiLicence As LicenceService

    ''' <summary>
    ''' Lazily creates and caches the licence service. IsExcelerator is read only on the first call,
    ''' so a later change to it does not switch the licence class.
    ''' </summary>
    Protected Overrides Function LicenceServiceFactory() As LicenceService
        If _apiLicence Is Nothing Then
            'test for excel/enterprise
            If IsExcelerator Then
                _apiLicence = New StockExLicence
            Else
                _apiLicence = New StockLicence
            End If
        End If
        Return _apiLicence
    End Function

    ''' <summary>
    ''' Turns a False result from CheckLicence into a PrileliaLicenceException, so the caller stops
    ''' instead of continuing without a licence.
    ''' </summary>
    Private Sub InternalCheckLicence()
        If Not CheckLicence() Then
            Throw New PrileliaLicenceException("Stock Error: Product not licenced")
        End If
    End Sub

    ''' <summary>
    ''' Carries CacheResultByCompany, as do most parameterless lists here. GetStockItems,
    ''' GetAnalysisCodes, GetPricingSource, GetCostHeadings, the warehouse and product-group item
    ''' queries and the last-updated queries do not carry it.
    ''' </summary>
    <CacheResultByCompany()>
    Public Function GetCostCentres() As List(Of CodeAndNameDTO) Implements IStockAPI.GetCostCentres
        ' On the online path the server method is named by string, so renaming the server method
        ' breaks only this path, and only at run time. Nothing is passed as the argument list
        ' because the method takes no parameters.
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetCostCentres", Nothing)
        End If
        Return BusinessServerAPI.GetCostCentres()
    End Function

    <CacheResultByCompany()>
    Public Function GetDepartments() As List(Of CodeAndNameDTO) Implements IStockAPI.GetDepartments
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetDepartments", Nothing)
        End If
        Return BusinessServerAPI.GetDepartments()
    End Function

    <CacheResultByCompany()>
    Public Function GetNominalCodes() As List(Of NominalAccountBrowseDTO) Implements IStockAPI.GetNominalCodes
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetNominalCodes", Nothing)
        End If
        Return BusinessServerAPI.GetNominalCodes()
    End Function

    <CacheResultByCompany()>
    Public Function GetProductCodes() As List(Of CodeAndNameDTO) Implements IStockAPI.GetProductCodes
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetProductCodes", Nothing)
        End If
        ' The offline path calls GetProductGroups, while the online path asks for
        ' "GetProductCodes". The two paths therefore reach differently named server members.
        Return BusinessServerAPI.GetProductGroups()
    End Function

    Public Function GetStockItems(ignoreInActiveProducts As Boolean) As List(Of StockBrowseDTO) Implements IStockAPI.GetStockItems
        If SageDetailsProvider.IsSageOnline() Then
            ' Arguments travel positionally in an object array, so their order must match the
            ' server method's parameter order.
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetStockItems", New Object() {ignoreInActiveProducts})
        End If
        Return BusinessServerAPI.GetStockItems(ignoreInActiveProducts)
    End Function

    <CacheResultByCompany()>
    Public Function GetStockUnits() As List(Of CodeAndNameDTO) Implements IStockAPI.GetStockUnits
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetStockUnits", Nothing)
        End If
        Return BusinessServerAPI.GetStockUnits()
    End Function

    <CacheResultByCompany()>
    Public Function GetSuppliers() As List(Of SupplierBrowseDTO) Implements IStockAPI.GetSuppliers
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetSuppliers", Nothing)
        End If
        Return BusinessServerAPI.GetSuppliers()
    End Function

    <CacheResultByCompany()>
    Public Function GetTaxRates() As List(Of TaxCodeDTO) Implements IStockAPI.GetTaxRates
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetTaxRates", Nothing)
        End If
        Return BusinessServerAPI.GetTaxRates()
    End Function

    <CacheResultByCompany()>
    Public Function GetWarehouses() As List(Of CodeAndNameDTO) Implements IStockAPI.GetWarehouses
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetWarehouses", Nothing)
        End If
        Return BusinessServerAPI.GetWarehouses()
    End Function

    <CacheResultByCompany()>
    Public Function GetLabelPrintingOptions() As List(Of CodeAndNameDTO) Implements IStockAPI.GetLabelPrintingOptions
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetLabelPrintingOptions", Nothing)
        End If
        Return BusinessServerAPI.GetLabelPrintingOptions()
    End Function

    <CacheResultByCompany()>
    Public Function GetStockSearchCategories(productCode As String, productGroup As String) As CategoriesDTO Implements IStockAPI.GetStockSearchCategories
        ' Unlike the other lookups, this one holds the result in a local so that one
        ' post-processing step can run whichever path produced it.
        Dim result As CategoriesDTO
        If SageDetailsProvider.IsSageOnline() Then
            result = GetPortalObject.CallMethod(BusinessServerAPI, "GetStockSearchCategories", New Object() {productCode, productGroup})
        Else
            result = BusinessServerAPI.GetStockSearchCategories(productCode, productGroup)
        End If
        ' MapMessagesInBatch runs on the result from both the online and offline paths before it
        ' is returned.
        MapMessagesInBatch(result)
        Return result
    End Function

    <CacheResultByCompany()>
    Public Function GetLeadTimeUnits() As List(Of CodeAndNameDTO) Implements IStockAPI.GetLeadTimeUnits
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetLeadTimeUnits", Nothing)
        End If
        Return BusinessServerAPI.GetLeadTimeUnits()
    End Function

    Public Function GetAnalysisCodes(index As Integer) As List(Of CodeAndNameDTO) Implements IStockAPI.GetAnalysisCodes
        If SageDetailsProvider.IsSageOnline() Then
            ' The index is forwarded unchanged on both paths and is not range-checked here.
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetAnalysisCodes", New Object() {index})
        End If
        Return BusinessServerAPI.GetAnalysisCodes(index)
    End Function

    Public Function GetPricingSource() As List(Of CodeAndNameDTO) Implements IStockAPI.GetPricingSource
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetPricingSource", Nothing)
        End If
        Return BusinessServerAPI.GetPricingSource()
    End Function

    ''' <summary>
    ''' The public name BOMOptions differs from the interface member GetBOMOptions. The online
    ''' string uses the interface name, which also matches the offline server method.
    ''' </summary>
    <CacheResultByCompany()>
    Public Function BOMOptions() As List(Of CodeAndNameDTO) Implements IStockAPI.GetBOMOptions
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetBOMOptions", Nothing)
        End If
        Return BusinessServerAPI.GetBOMOptions()
    End Function

    Public Function GetCostHeadings() As List(Of CodeAndNameDTO) Implements IStockAPI.GetCostHeadings
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetCostHeadings", Nothing)
        End If
        Return BusinessServerAPI.GetCostHeadings()
    End Function

    Public Function GetDefaultWarehouses(stockCode As String) As List(Of CodeAndNameDTO) Implements IStockAPI.GetDefaultWarehouses
        If SageDetailsProvider.IsSageOnline() Then
            ' The array literal holds the single stock code as the only positional argument.
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetDefaultWarehouses", {stockCode})
        End If
        Return BusinessServerAPI.GetDefaultWarehouses(stockCode)
    End Function

    Public Function BuiltOrBoughtOptions() As List(Of CodeAndNameDTO) _
        Implements IStockAPI.GetBuiltOrBoughtOptions
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetBuiltOrBoughtOptions", Nothing)
        End If
        ' The offline call uses the singular GetBuiltOrBoughtOption, while the online string names
        ' GetBuiltOrBoughtOptions.
        Return BusinessServerAPI.GetBuiltOrBoughtOption()
    End Function

    Public Function GetCountries() As List(Of CodeAndNameDTO) Implements IStockAPI.GetCountries
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetCountries", Nothing)
        End If
        Return BusinessServerAPI.GetCountries()
    End Function

    Public Function GetLastUpdatedProducts(lastSyncTime As Date) As List(Of StockDto) _
        Implements IStockAPI.GetLastUpdatedProducts
        If SageDetailsProvider.IsSageOnline() Then
            ' lastSyncTime is forwarded as is; how it compares against changed products is left to
            ' the server method.
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetLastUpdatedProducts", {lastSyncTime})
        End If
        Return BusinessServerAPI.GetLastUpdatedProducts(lastSyncTime)
    End Function

    Public Function GetLastUpdatedStock(lastSyncTime As Date) As List(Of StockLevelDTO) _
        Implements IStockAPI.GetLastUpdatedStock
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetLastUpdatedStock", {lastSyncTime})
        End If
        Return BusinessServerAPI.GetLastUpdatedStock(lastSyncTime)
    End Function

    Public Function GetStockItemInWarehouse(codes As List(Of String), warehouse As String) As List(Of StockDto) _
        Implements IStockAPI.GetStockItemInWarehouse
        If SageDetailsProvider.IsSageOnline() Then
            ' The codes list and the warehouse are sent together, in that order, as two positional
            ' arguments.
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetStockItemInWarehouse", New Object() {codes, warehouse})
        End If
        Return BusinessServerAPI.GetStockItemInWarehouse(codes, warehouse)
    End Function

    Public Function GetStockItemsByProductGroup(
        productGroup As String, ignoreInActiveProducts As Boolean) As List(Of StockBrowseDTO) _
        Implements IStockAPI.GetStockItemsByProductGroup
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(
                BusinessServerAPI, "GetStockItemsByProductGroup", New Object() {productGroup, ignoreInActiveProducts})
        End If
        Return BusinessServerAPI.GetStockItemsByProductGroup(productGroup, ignoreInActiveProducts)
    End Function

    Public Function GetStockItemsByWarehouse(
        warehouseName As String, ignoreInActiveProducts As Boolean) _
        As List(Of StockBrowseDTO) Implements IStockAPI.GetStockItemsByWarehouse
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(
                BusinessServerAPI, "GetStockItemsByWarehouse", New Object() {warehouseName, ignoreInActiveProducts})
        End If
        Return BusinessServerAPI.GetStockItemsByWarehouse(warehouseName, ignoreInActiveProducts)
    End Function

    Public Function GetStockItemsByProductGroupAndWarehouse(
        productGroup As String, warehouseName As String, ignoreInActiveProducts As Boolean) As List(Of StockBrowseDTO) _
        Implements IStockAPI.GetStockItemsByProductGroupAndWarehouse
        If SageDetailsProvider.IsSageOnline() Then
            ' Three positional arguments, in the order productGroup, warehouseName and
            ' ignoreInActiveProducts.
            Return GetPortalObject.CallMethod(
                BusinessServerAPI, "GetStockItemsByProductGroupAndWarehouse", New Object() {productGroup, warehouseName,
                ignoreInActiveProducts})
        End If
        Return BusinessServerAPI.GetStockItemsByProductGroupAndWarehouse(
            productGroup, warehouseName, ignoreInActiveProducts)
    End Function

    ''' <summary>
    ''' The public name GetSearchCategoriesFromStockItem implements
    ''' GetSearchCategoriesFromStockCode. The online string and the offline call both use the
    ''' interface's name.
    ''' </summary>
    Public Function GetSearchCategoriesFromStockItem(code As String) As List(Of CategoryDTO) _
        Implements IStockAPI.GetSearchCategoriesFromStockCode
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(
                BusinessServerAPI, "GetSearchCategoriesFromStockCode", {code})
        End If
        Return BusinessServerAPI.GetSearchCategoriesFromStockCode(code)
    End Function

    Public Function GetStockItem(stockItems As List(Of String)) As List(Of StockDto) Implements IStockAPI.GetStockItem
        If SageDetailsProvider.IsSageOnline() Then
            ' The whole list of stock codes goes as one argument, so a single call fetches every
            ' requested item.
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetStockItem", {stockItems})
        End If
        Return BusinessServerAPI.GetStockItem(stockItems)
    End Function

    Public Function GetShelfLifeType() As List(Of CodeAndNameDTO) Implements IStockAPI.GetShelfLifeType
        If SageDetailsProvider.IsSageOnline() Then
            ' No argument array is passed here, unlike the earlier parameterless lookups, which
            ' pass Nothing.
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetShelfLifeType")
        End If
        Return BusinessServerAPI.GetShelfLifeType()
    End Function

    Public Function GetTraceableTypes() As List(Of CodeAndNameDTO) Implements IStockAPI.GetTraceableTypes
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetTraceableTypes")
        End If
        Return BusinessServerAPI.GetTraceableTypes()
    End Function

    Public Function GetAutoGeneratedOptions() As List(Of CodeAndNameDTO) Implements IStockAPI.GetAutoGeneratedOptions
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetAutoGeneratedOptions")
        End If
        Return BusinessServerAPI.GetAutoGeneratedOptions()
    End Function

    ''' <summary>
    ''' The public member keeps the spelling GetSeperatorCharacters, while the interface member and
    ''' the server method are GetSeparatorCharacters.
    ''' </summary>
    Public Function GetSeperatorCharacters() As List(Of CodeAndNameDTO) Implements IStockAPI.GetSeparatorCharacters
        If SageDetailsProvider.IsSageOnline() Then
            Return GetPortalObject.CallMethod(BusinessServerAPI, "GetSeparatorCharacters")
        End If
        Return BusinessServerAPI.GetSeparatorCharacters()
    End Function

    ''' <summary>
    ''' Matches the name of the first criterion added in AddCriteria, which is the one that carries
    ''' the stock codes.
    ''' </summary>
    Protected Overrides ReadOnly Property PrintCriteriaName As String
        Get
            Return "StockItemCode"
        End Get
    End Property

    ''' <summary>
    ''' Adds 16 criteria in total. Only StockItemCode receives values, and the other 15 are added
    ''' with just a name. Every entry in items is cast to StockItem, so passing any other
    ''' PersistentObject type throws an InvalidCastException. For example, two stock items with
    ''' codes A and B give StockItemCode values of {"A", "B"}.
    ''' </summary>
    Protected Overrides Sub AddCriteria(criteria As Sage.Accounting.Reporting.Criteria, items As List(Of Sage.ObjectStore.PersistentObject))
        ' Each With block works on the criterion object returned by one criteria.Add call, so
        ' every block adds exactly one criterion.
        With criteria.Add
            .Name = "StockItemCode"
            Dim valueList As New List(Of Object)
            For Each stockItem As Sage.Accounting.Stock.StockItem In items
                valueList.Add(stockItem.Code)
            Next
            ' An empty items list yields an empty Values array, not Nothing.
            .Values = valueList.ToArray
        End With
        ' The remaining criteria get a name only, so their values stay at whatever Add initialises
        ' them to.
        With criteria.Add
            .Name = "SOPProduct"
        End With
        With criteria.Add
            .Name = "StockItemTypeID"
        End With
        With criteria.Add
            .Name = "ProductGroupCode"
        End With
        With criteria.Add
            .Name = "StockItemStatus"
        End With
        With criteria.Add
            .Name = "RCV"
        End With
        With criteria.Add
            .Name = "SearchValueID_1"
        End With
        With criteria.Add
            .Name = "SearchValueID_2"
        End With
        With criteria.Add
            .Name = "SearchValueID_3"
        End With
        With criteria.Add
            .Name = "StockItemAnalysisCode1"
        End With
        With criteria.Add
            .Name = "StockItemAnalysisCode2"
        End With
        With criteria.Add
            .Name = "StockItemAnalysisCode3"
        End With
        With criteria.Add
            .Name = "StockItemAnalysisCode4"
        End With
        With criteria.Add
            .Name = "StockItemAnalysisCode5"
        End With
        With criteria.Add
            .Name = "ProductGroupBatchSerialType"
        End With
        With criteria.Add
            .Name = "ItemBatchSerialType"
        End With
    End Sub

End Class
