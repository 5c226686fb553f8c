''' <summary>
''' Reads purchase order service records.
''' </summary>
Public Interface IPOServiceDAO
    ''' <summary>
    ''' The record is looked up by service code.
    ''' </summary>
    Function GetData(ByVal serviceCode As String) As Distribution.Types.PurchaseOrders.POServiceDTO
End Interface
