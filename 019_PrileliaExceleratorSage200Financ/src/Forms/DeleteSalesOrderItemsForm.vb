' Shows a modal, resizable dialog for choosing sales order lines to delete. The hosted control
' gets the items, default columns, bound type and OK handler, and builds its bindings. Once the
' dialog closes, the method returns the control's IsOk flag.
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Excelerator.Sage200.Finance.Controls

Namespace Prilelia.Excelerator.Sage200.Finance.Forms
Public Class DeleteSalesOrderItemsForm
    Public Function ShowForm(ByVal itemType As Type, ByVal defaultColumns As  List(Of String), ByVal itemSource As Object, ByVal okHandler As OkHandler) As Boolean
        lblTitle.Text = "Select order lines to delete..."
        DeleteSalesOrderItemsControl1.ItemSource = itemSource
        DeleteSalesOrderItemsControl1.DefaultBindProperties = defaultColumns
        DeleteSalesOrderItemsControl1.OkReturnHandler = okHandler
        DeleteSalesOrderItemsControl1.GridBoundType = itemType
        ' Bindings are built only after the item source, columns, handler and bound type have all
        ' been assigned.
        DeleteSalesOrderItemsControl1.SetBindings()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        ' Half the working width and 40% of the height; for example, a 1920x1040 working area
        ' gives 960x416.
        Me.Size = New Size(Screen.PrimaryScreen.WorkingArea.Width * 0.5,
                           Screen.PrimaryScreen.WorkingArea.Height * 0.4)
        Me.ShowDialog()
        Return DeleteSalesOrderItemsControl1.IsOk
    End Function

End Class
End Namespace
