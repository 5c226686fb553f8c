' Declares stock lookups that return a list of StockDTO for one product, or for all products.
Imports Prilelia.IxleVo.Common.Types.DAO
Imports Prilelia.IxleVo.Finance.Types.PriceList

Public Interface IStockDAO

    Function GetData(product as string) as List(Of StockDTO)

    Function GetAllData() as List(Of StockDTO)

End Interface
