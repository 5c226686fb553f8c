' Declares the sales order details control, which adds no members of its own.
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Controls
    Public Class SalesOrderDetailsControl

    End Class
End Namespace
