Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Finance.Types
Imports System.Collections.Generic

Namespace Data.ST
    Public Interface IStockBinDAO
        Function Exist(ByVal warehouse As String, ByVal bin As String) As Boolean
        ''' <summary>
        ''' With a warehouse this returns the bins of that warehouse; without one it returns a list
        ''' of all bins.
        ''' </summary>
        Function GetData(ByVal warehouse As String) As List(Of StockBinBrowseDTO)
        Function GetData() As List(Of StockBinBrowseDTO)
        Sub Insert(ByVal stkBin As StockBinDTO)
        Sub Delete(ByVal warehouse As String, ByVal bin As String)
    End Interface
End Namespace
