' Reads WareHouseProductDTO rows at three scopes: all rows, one warehouse's rows, or a single
' warehouse and product pair.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types

Namespace Data
    Public Interface IWarehouseProductDAO
        Function GetData(ByVal warehouse As String) As List(Of WareHouseProductDTO)
        Function GetData() As List(Of WareHouseProductDTO)
        Function GetData(ByVal warehouse As String, ByVal product As String) As WareHouseProductDTO
        ''' <summary>
        ''' GetWarehouses and GetProducts also return WareHouseProductDTO lists rather than separate
        ''' warehouse or product types.
        ''' </summary>
        Function GetWarehouses() As List(Of WareHouseProductDTO)
        Function GetProducts(ByVal warehouse As String) As List(Of WareHouseProductDTO)
    End Interface
End Namespace
