' Declares the control class; this declaration adds no members.
Namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Controls
Public Class SalesOrderDetailsControl

End Class
End Namespace
