' Prices the receipt at a base cost chosen by the POGRNVAL policy; the check always returns True.
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Validation.Receipt
    Public Class SetBaseValue
        Inherits POReceiptValidator

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            With poReceiptDTO
                Dim SProcess As String = CType(SageConfig, IPolicy).GetString("POGRNVAL")
                If SProcess = "STANDARD" OrElse SProcess = "ACTUAL" Then
                    ' STANDARD and ACTUAL both take the item's standard cost total; any value
                    ' other than the four named keeps the existing cost.
                    .Receiptvalue.BaseCosts.Stock = CType(.BoughtItem.ItemCosts.Standard.Total, Double?)
                ElseIf SProcess = "CURRENT" OrElse SProcess = "EXPECTED" Then
                    .Receiptvalue.BaseCosts.Stock = poReceiptDTO.PODetail.ActualPrice.BaseCosts.Stock
                End If
                ' Base value is cost times the stock total built by ReceiptQuantity.SumTotals; for
                ' example, cost 2.5 and 4 units give 10.
                .Receiptvalue.BaseValue = .Receiptvalue.BaseCosts.Stock.Value * poReceiptDTO.TotalQtyReceived.Stock.Value
            End With
            Return True
        End Function
    End Class

End Namespace
