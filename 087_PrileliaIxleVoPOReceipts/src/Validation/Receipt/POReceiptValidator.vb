' Rules for one PO receipt line, run in the order the receipt group lists them. OrderLineExists
' finds the order line and stores it in PODetail, and the status, line-type, currency and price
' rules then read it. Currency stores SupplierCurrencyConv, and Price then uses it. MarkValid sets
' IsValid last, and MoreToCome reads that flag on sibling receipts in the same batch. Failures add
' keyed messages and return False.
Imports Prilelia.API.Types
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.POData

Namespace Validation.Receipt

    Public MustInherit Class POReceiptValidator
        Inherits SEDTOValidatorBase(Of POReceiptDTO)

        Protected Overrides Sub SetMessageParameters(ByVal objectToValidate As POReceiptDTO)
            MyBase.SetMessageParameters(objectToValidate)
            With objectToValidate
                ' Messages for receipt rules take the PO number and line number as parameters.
                MessageParameters = New List(Of String) From {.PONumber, .POLineNumber.ToString}
            End With
        End Sub

    End Class

    Public Class MoreToCome
        Inherits POReceiptValidator

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            With poReceiptDTO
                For Each thisReceipt As POReceiptDTO In From thisReceipt1 In .POReceiptBatchDTO.POReceiptDTOList Where thisReceipt1.PONumber = poReceiptDTO.PONumber And thisReceipt1.POLineNumber = poReceiptDTO.POLineNumber And thisReceipt1.IsValid Where Not thisReceipt1 Is poReceiptDTO Select thisReceipt1
                    If thisReceipt.MoreToCome = False Then
                        AddMessage("poreceiptsAlreadyMarkedNoMoreToCome")
                        Return False
                    End If
                Next
                Return True
            End With
        End Function
    End Class

    Public Class OrderLineExists
        Inherits SEDTOValidatorBase(Of POReceiptDTO)

        Public Property POOrderDAO As IPOOrderDAO

        ''' <summary>
        ''' This rule does not derive from POReceiptValidator, so it sets its own message
        ''' parameters.
        ''' </summary>
        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            'Check Arguments
            MessageParameters = New List(Of String) From {poReceiptDTO.PONumber, poReceiptDTO.POLineNumber.ToString}
            ' A Nothing PO number or a line number of 0 counts as missing, and the lookup is
            ' skipped.
            If poReceiptDTO.PONumber Is Nothing Then
                AddMessage("poreceiptsNoOrderNumber")
                Return False
            ElseIf poReceiptDTO.POLineNumber = 0 Then
                AddMessage("poreceiptsNoOrderLineNumber")
                Return False
            End If

            'Check the order line exists
            Dim order = POOrderDAO.GetOrder(poReceiptDTO.PONumber, {poReceiptDTO.POLineNumber}, False, False)
            ' A Nothing order means the PO was not found. An order with no detail rows means that
            ' line does not exist.
            If order Is Nothing Then
                AddMessage("poreceiptsOrderNotFound", poReceiptDTO.PONumber)
                Return False
            ElseIf order.PODetailDTOList.Count = 0 Then
                AddMessage("poreceiptsOrderLineNotFound", poReceiptDTO.PONumber, poReceiptDTO.POLineNumber.ToString)
                Return False
            Else
                ' Stores the first detail row on the receipt. The later rules in the group read
                ' PODetail without checking it.
                poReceiptDTO.PODetail = order.PODetailDTOList(0)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Flagged critical. The rules after it depend on the PODetail set above.
        ''' </summary>
        Public Overrides ReadOnly Property IsCritical As Boolean = True
    End Class

    Public Class POValidStatus
        Inherits POReceiptValidator

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            With poReceiptDTO.PODetail
                ' Status "C" gets its own message, and any other value except "P" gets the generic
                ' one, so only "P" passes.
                If .POOrderDTO.Status = "C" Then
                    AddMessage("poreceiptsClosedPOException")
                    Return False
                ElseIf .POOrderDTO.Status <> "P" AndAlso .POOrderDTO.Status <> "C" Then
                    AddMessage("poreceiptsWrongStatusPO")
                    Return False
                End If
                Return True
            End With
        End Function
    End Class

    Public Class POValidLineType
        Inherits POReceiptValidator

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            ' The result is False only when the line type equals OrderLineTypeItem. Every other
            ' line type passes.
            Dim result = Not (poReceiptDTO.PODetail.OrderLineType = Distribution.Types.PurchaseOrders.PODetailDTO.eOrderLineType.OrderLineTypeItem)
            If Not result Then
                AddMessage("poreceiptsWrongLineType")
            End If
            Return result
        End Function
    End Class

    Public Class POValidLineStatus
        Inherits POReceiptValidator

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            ' Only line status "C" is rejected.
            If poReceiptDTO.PODetail.Status = "C" Then
                AddMessage("poreceiptsWrongStatusPOLine")
                Return False
            Else
                Return True
            End If
        End Function
    End Class

    Public Class Currency
        Inherits POReceiptValidator

        Public Property PLCurrencyFactory() As ICurrencyFactory

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            Dim thisOrder = poReceiptDTO.PODetail.POOrderDTO
            Try
                ' The converter is built from the order's PL currency and kept on the receipt for
                ' Price. The two missing-currency exceptions become messages, and any other
                ' exception is rethrown unchanged.
                poReceiptDTO.SupplierCurrencyConv = PLCurrencyFactory.Create(thisOrder.PLCurrency)
            Catch ex As CurrencyMissingException
                AddMessage("poreceiptsCurrencyMissing")
                Return False
            Catch ex As CurrencyRateMissingException
                AddMessage("poreceiptsCurrencyRateMissing")
                Return False
            Catch ex As Exception
                Throw
            End Try

            Return True
        End Function
    End Class

    Public Class Price
        Inherits POReceiptValidator

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            With poReceiptDTO
                ' A supplied price is accepted only when POGRNVAL is CURRENT or EXPECTED. The
                ' converter is first set to STVALDEC decimal places. The supplier transaction cost
                ' is converted to the base transaction cost. Both stock costs are then derived
                ' from their transaction costs through TransStockConv.
                If .Price.HasValue Then
                    If SageConfig.GetString("POGRNVAL") = "CURRENT" Or SageConfig.GetString("POGRNVAL") = "EXPECTED" Then
                        'If value current currencies allowed
                        .SupplierCurrencyConv.DecimalPlaces = SageConfig.GetShort("STVALDEC")
                        .PriceBreakdown.BaseCosts.Transaction = .SupplierCurrencyConv.Convert(.PriceBreakdown.SupplierCurrencyCosts.Transaction)
                        .PriceBreakdown.BaseCosts.Stock = .PODetail.TransStockConv.ConvertQty(.PriceBreakdown.BaseCosts.Transaction.Value)
                        .PriceBreakdown.SupplierCurrencyCosts.Stock = .PODetail.TransStockConv.ConvertQty(.PriceBreakdown.SupplierCurrencyCosts.Transaction.Value)
                    Else
                        'Otherwise new price not allowed
                        AddMessage("poreceiptsNoPriceAllowed")
                        Return False
                    End If
                Else
                    'If no new price - scale according to ordered value
                    .PriceBreakdown.BaseCosts.Stock = .PODetail.ActualPrice.BaseCosts.Stock
                    .PriceBreakdown.BaseCosts.Transaction = Utils.NewRound(.PriceBreakdown.BaseCosts.Stock.GetValueOrDefault(0) * .PODetail.TransStockConv.Factor, SageConfig.LocDp)
                    .PriceBreakdown.SupplierCurrencyCosts.Stock = .PODetail.ActualPrice.SupplierCurrencyCosts.Stock
                    .PriceBreakdown.SupplierCurrencyCosts.Transaction = .SupplierCurrencyConv.ConvertTo(.PriceBreakdown.BaseCosts.Transaction)
                    .Price = .PriceBreakdown.SupplierCurrencyCosts.Transaction
                End If
            End With

            Return True
        End Function
    End Class

    Public Class MarkValid
        Inherits SEDTOValidatorBase(Of BusinessDTO)

        Protected Overrides Function InternalValidate(ByVal thisDTO As BusinessDTO) As Boolean
            ' Runs last in the receipt group, so IsValid is True only when every earlier rule in
            ' the chain was passed.
            thisDTO.IsValid = True
            Return True
        End Function
    End Class

End Namespace
