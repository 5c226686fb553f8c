' Declares the price list store that the validators query and save through. It reads by supplier
' and list or by list alone, checks whether lists and details exist, saves, and deletes at list,
' customer or product level.
Imports Prilelia.IxleVo.Common.Types.DAO
Imports Prilelia.IxleVo.Finance.Types.PriceList

Public Interface IPriceListDAO

    Function GetData(supplier as String, priceList as String) as PriceListPOPDTO

    Function GetData(priceList As String) as PriceListSOPDTO

    Function GetDataForBrowse() as IList(Of PriceListBrowseDTO)

    Function Exists(priceList As String, Optional supplier As String = "") As Boolean

    Function DetailExists(priceList As String, customer As String, productCode As String) As Boolean

    Sub Save(Of TDetail as PriceListDetailDTO)(priceList As PriceListBaseDTO)

    Sub SaveDetails(Of TDetail as PriceListDetailDTO)(priceList As PriceListBaseDTO)

    Sub SaveDetail(priceList As PriceListBaseDTO, priceListDetail As PriceListDetailDTO)

    ' Default delete, without other param just delete list and Items
    Function Delete(priceList As String) As Boolean

    Function Delete(priceList As String, customer As String) As Boolean

    Function Delete(priceList As String, customer As String, productCode As String) As Boolean

    ''' <summary>
    ''' PriceListValidator sets this from the DTO's mode before calling Exists, so existence checks
    ''' follow the ledger being validated.
    ''' </summary>
    Property Mode As EnumPriceListMode

    Property SupplierForBrowse As String

End Interface
