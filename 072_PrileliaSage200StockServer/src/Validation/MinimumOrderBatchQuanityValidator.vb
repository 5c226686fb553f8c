' Copies the works-order batch minimum quantity from the stock DTO's manufacturing part onto the
' underlying Sage manufacturing stock item, and it never fails validation.
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types

Namespace Prilelia.Sage200.Stock.Server.Validation

    Public Class MinimumOrderBatchQuanityValidator
        Inherits DTOValidatorBase(Of StockDto)

        Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDto) As Boolean
            With objectToValidate.ManufacturingDTO
                Me.MessageParameters = (New String() {.CostHeading}).ToList()
                Dim item As Sage.Manufacturing.BusinessObjects.Stock.MseStockItem = .SageObject
                ' An unset value leaves the Sage item untouched; e.g. DTO 5 against item 3 writes
                ' 5 and sets IsDirty, while 5 against 5 changes nothing.
                If .WorksOrderBatchMinQty.HasValue Then
                    If .WorksOrderBatchMinQty <> item.WorksOrderBatchMinQty Then
                        item.WorksOrderBatchMinQty = .WorksOrderBatchMinQty.Value
                        .IsDirty = True
                    End If
                End If
            End With
            Return True
        End Function

    End Class

End Namespace
