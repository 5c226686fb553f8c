' Declares how to read and update one POOStockDTO for a warehouse and product.
Imports Prilelia.IxleVo.Distribution.Types

Namespace Data

Public Interface IPOOStockDAO
    Function GetData(ByVal warehouse As String, ByVal product As String) As POOStockDTO
    Function Update(ByVal poostock As POOStockDTO) As Boolean  
End Interface
End Namespace
