' Returns the NLDistributionDTO list for one order number and line.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Public Interface IPONLCodeBaseDAO
    Function GetDistributions(ByVal OrderNo As String, ByVal LineNo As Integer) As List(Of NLDistributionDTO)
End Interface
