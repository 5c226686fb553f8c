' Defines the price list browse contract and two enums. One enum picks which price list a call
' works on, and the other sets how saved entries replace existing ones. Browse rows are fetched
' either for sales lists alone or for a mode passed as EnumPriceListMode. Detail is fetched per
' list, and purchase lists are also keyed by supplier. The other operations supply the products,
' services and stock units that a price list draws on.
Imports Prilelia.DTO.Base.Attributes

Namespace PriceList

    ''' <summary>
    ''' Every alias equals one of the two base values, so comparisons treat all purchase names as
    ''' one mode and all sales names as the other; converting a value to text may return any of its
    ''' equal names.
    ''' </summary>
    Public Enum EnumPriceListMode
        PurchaseOrderPriceList = 0
        SalesOrderPriceList = 1
        ' The same two lists under the names the price list code uses.
        POP = PurchaseOrderPriceList
        PO = PurchaseOrderPriceList
        PriceListPOP = PurchaseOrderPriceList
        PurchaseLedger = PurchaseOrderPriceList
        PurchaseOnPrice = PurchaseOrderPriceList
        SOP = SalesOrderPriceList
        OP = SalesOrderPriceList
        SalesLedger = SalesOrderPriceList
        SafeOnPrice = SalesOrderPriceList
    End Enum

    <System.ServiceModel.ServiceContract(Namespace:="http://www.vendor.example/IxleVo")>
    Public Interface IPriceListBrowseAPI
        Inherits IFinanceBrowseAPI


        <System.ServiceModel.OperationContract> <CompanyPermissionRequired()>
        Function GetSOPData(priceList As String) As PriceListSOPDTO

        <System.ServiceModel.OperationContract> <CompanyPermissionRequired()>
        Function GetPOPData(supplier As String, priceList As String) As PriceListPOPDTO

        <System.ServiceModel.OperationContract> <CompanyPermissionRequired()>
        Function GetDataForSOPBrowse() As List(Of PriceListBrowseDTO)

        <System.ServiceModel.OperationContract> <CompanyPermissionRequired()>
        Function GetDataForBrowse(moduleType As EnumPriceListMode) As List(Of PriceListBrowseDTO)

        <System.ServiceModel.OperationContract> <CompanyPermissionRequired()>
        Function GetProducts() As List(Of StockDTO)

        <System.ServiceModel.OperationContract> <CompanyPermissionRequired()>
        Function GetSalesOrderServices() As List(Of OPServiceDTO)

        <System.ServiceModel.OperationContract> <CompanyPermissionRequired()>
        Function GetPurchaseOrderServices() As List(Of POServiceDTO)

        <System.ServiceModel.OperationContract> <CompanyPermissionRequired()>
        Function GetStockUnits() As List(Of STUnitDTO)

    End Interface

    ''' <summary>
    ''' Only the three base names carry EnumMember, so only they form the data contract; the aliases
    ''' share their values.
    ''' </summary>
    <System.Runtime.Serialization.DataContract()>
    Public Enum PriceListSaveOption
        <System.Runtime.Serialization.EnumMember()>
        ReplaceAll = 0
        <System.Runtime.Serialization.EnumMember()>
        ReplaceForAccountProduct = 1
        <System.Runtime.Serialization.EnumMember()>
        ReplaceForAccount = 2
        ' The same options under the names the price list code uses.
        SaveAll = ReplaceAll
        Replace = ReplaceAll
        SaveAccountProduct = ReplaceForAccountProduct
        Replace_item = ReplaceForAccountProduct
        SaveAccount = ReplaceForAccount
    End Enum

End Namespace
