''' <summary>
''' Orders with their lines that are still open: lines with a quantity ordered and not yet
''' received.
''' </summary>
Public Class POOpenOrderQueryBuilder
    Inherits POOrderQueryBuilder

    Protected Overrides Sub AddSelections()
        MyBase.AddSelections()
        Me.AddWhere(String.Format("{0}.qty_ordered-{0}.qty_received", Me.PODet), API.Framework.QueryBuilder.Enums.Comparison.GreaterThan, 0.0)
    End Sub
End Class
