' Shows a modal dialog, 150 pixels high, that lists an order save's results through its control,
' passing along the Type property.
Imports Prilelia.Excelerator.Sage200.Finance.Controls

Namespace Prilelia.Excelerator.Sage200.Finance
Public Class OrderSavedResultForm
    Public Property Type As String
    Public Sub ShowResult(ByVal result As IList)
        OrderSavedResultControl1.Type = Type
        OrderSavedResultControl1.ResultList = result
        lblTitle.Text = "Order saved result..."
        Height = 150
        Me.ShowDialog()
    End Sub
End Class
End Namespace
