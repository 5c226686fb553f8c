Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header

Namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Controls
    ''' <summary>
    ''' Called with the indexes of the order lines picked for deletion; the handler can hand back a
    ''' replacement order through the ByRef argument.
    ''' </summary>
    Public Delegate Function OkHandler(selectedItems As List(Of Integer), ByRef updatedOrder As PurchaseOrderDTO) As Boolean
End Namespace
