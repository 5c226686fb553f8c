' Shows the stock deletion control in a modal dialog, handing it the API and the inactive-products
' flag before ShowDialog so both are set when the control loads.
Imports System.Windows.Forms.Integration
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Stock.Forms
Public Class DeleteStocksForm

  Public InActiveProducts As Boolean

  Public Sub ShowDelete(ByVal proxy As IStockAPI)

    Me.SavedResultControl1.StockAPI = proxy
    Me.SavedResultControl1.InActiveProducts = Me.InActiveProducts
    Me.lblTitle.Text = "Select stock(s) to delete..."
    Me.ShowDialog()
  End Sub
End Class
End Namespace
