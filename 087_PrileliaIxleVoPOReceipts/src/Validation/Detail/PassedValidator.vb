' Sets Passed on a stock receipt detail line from the bought item's BatchTraceability and the
' STINSPECT setting. It never reports failure, and it leaves non-stock lines and lines without a
' bought item untouched.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.POReceipts.Stock

Namespace Validation.Detail

    Public Class PassedValidator
        Inherits POReceiptDetailValidator

        Protected Overrides Function InternalValidate(poReceiptDetailDTO As POReceiptDetailDTO) As Boolean
            With poReceiptDetailDTO
                If .POReceiptDTO.PODetail.OrderLineType = PODetailDTO.eOrderLineType.Stock Then
                    If .POReceiptDTO.BoughtItem IsNot Nothing Then
                        ' The CType cast throws if BoughtItem is not an STStockPODTO. Any value
                        ' other than "F", including Nothing, marks the line passed.
                        If CType(.POReceiptDTO.BoughtItem, STStockPODTO).BatchTraceability <> "F" Then
                            .Passed = True
                        Else
                            ' For "F", the line passes only when inspection is configured as NONE;
                            ' otherwise Passed keeps its current value.
                            If SageConfig.GetString("STINSPECT") = "NONE" Then
                                .Passed = True
                            End If
                        End If
                    End If
                End If
            End With

            Return True
        End Function

    End Class

End Namespace
