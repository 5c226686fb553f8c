' Rejects a detail's received quantity when it has more decimal places than the order line's
' transaction-to-stock conversion allows.
Imports Prilelia.API.Framework
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.POReceipts.Validation.Detail
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Namespace Validation
    Public Class ReceivedQty
        Inherits POReceiptDetailValidator

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDetailDTO) As Boolean
            With poReceiptDTO
                Dim quantity = .ReceivedQty.GetValueOrDefault(0)
                Dim decimals = .POReceiptDTO.PODetail.TransStockConv.FromDecimalPlaces
                ' The quantity fails when rounding it to FromDecimalPlaces changes it; for
                ' example, 2.345 with 2 places fails. A missing quantity is treated as 0, which
                ' passes.
                If APIUtils.NewRound(quantity, decimals) <> quantity Then
                    AddMessage("poreceiptsInvalidQtyRecPlaces")
                    Return False
                Else
                    Return True
                End If
            End With
        End Function
    End Class
End Namespace
