' Code-behind for a WPF user control that adds nothing to the UserControl it inherits.
Imports System.Windows.Controls

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Prilelia.Excelerator.Sage200.SalesOrder.Controls
Public Class SalesOrderDetailsControl
    Inherits UserControl
End Class
End Namespace
