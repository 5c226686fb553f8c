' Existence test by replenish category and a full list of ReplenishCategoryDTO.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types


Namespace Data.ST
    Public Interface IReplenishCategoryDAO
        Function Exist(ByVal repCategory As String) As Boolean
        Function GetData() As List(Of ReplenishCategoryDTO)
    End Interface
End Namespace
