' Defines an OK callback that takes a list of selected integers and a sales order passed ByRef, so
' the callee can replace it.
Imports System.Windows
Imports Prilelia.Excelerator.Shared.Threading
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header

Namespace Prilelia.Excelerator.Sage200.Finance.Controls
Public Delegate Function OkHandler(selectedItems As List(Of Integer), ByRef updatedSalesOrder As SalesOrderDTOBase) As Boolean
End Namespace
