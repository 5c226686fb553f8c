Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Distribution.Types.ST

Namespace Data.ST
    ''' <summary>
    ''' Stock items (stockm and its extension tables), keyed by warehouse and product.
    ''' </summary>
    Public Interface IStockDAO
        Inherits IMasterCodeDAO(Of StockDTO, StockCodeBrowseDTO)

        Overloads Function GetData(ByVal dto As StockDTO) As StockDTO
    End Interface
End Namespace
