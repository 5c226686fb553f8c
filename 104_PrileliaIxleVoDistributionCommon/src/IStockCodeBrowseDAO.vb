' Contract for fetching the StockCodeBrowseDTO list, taking no parameters.
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Interface IStockCodeBrowseDAO
    Function GetData() As IList(Of StockCodeBrowseDTO)
End Interface
