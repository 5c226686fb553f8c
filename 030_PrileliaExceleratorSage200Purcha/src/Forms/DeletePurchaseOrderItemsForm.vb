' Opens the delete-lines dialog modally. It first hands the order, column names, element type and
' OK handler to the hosted control and builds its columns, then returns whether OK was the last
' button pressed. The item source must be a PurchaseOrderDTO or the cast fails.
Imports Prilelia.Excelerator.Sage200.PurchaseOrder.Controls
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports System.Windows.Forms.Integration

Namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Forms
Public Class DeletePurchaseOrderItemsForm
    Public Function ShowForm(ItemType As Type, defaultColumns As List(Of String), itemSource As Object, okHandler As Controls.OkHandler) As Boolean
        lblTitle.Text = "Select order lines to delete..."
        DeletePurchaseOrderItemsControl1.ItemSource = CType(itemSource, Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header.PurchaseOrderDTO)
        DeletePurchaseOrderItemsControl1.DefaultBindProperties = defaultColumns
        DeletePurchaseOrderItemsControl1.OkReturnHandler = okHandler
        DeletePurchaseOrderItemsControl1.GridBoundType = ItemType
        DeletePurchaseOrderItemsControl1.SetDisplayBindings()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

        ' Half the primary screen's working width and 40% of its height, e.g. 1920x1040 gives
        ' 960x416.
        Size = New Size(Screen.PrimaryScreen.WorkingArea.Width * 0.5, Screen.PrimaryScreen.WorkingArea.Height * 0.4)

        ShowDialog()

        Return DeletePurchaseOrderItemsControl1.IsOk
    End Function
End Class
End Namespace
