' Fetches the list of bin records held for a given warehouse.
Imports Prilelia.IxleVo.Distribution.Types.Stock

Namespace Stock
    Public Interface ISTBinDAO
        Function GetDataForWarehouse(ByVal warehouse As String) As List(Of STBinDTO)

    End Interface
End Namespace
