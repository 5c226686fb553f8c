' Top-level validator group for purchase returns, wiring return-specific pieces into the inherited
' order validation. The batch validator is a PurchaseReturnBatchValidatorGroup resolved by name,
' and item mapping uses PORMapOrderItemValidatorGroup. Both are built lazily on first read and
' kept for this instance.
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.Validation.Order
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.PurchaseOrder.Server.Validation.Detail
    Public Class PurchaseReturnValidatorGroup
        Inherits Prilelia.Sage200.Finance.Server.Validation.PurchaseOrderValidatorGroup

        Private _purchaseOrderBatchValidator As Finance.Server.Validation.Order.PurchaseOrderBatchValidatorGroup
        Private _mappingValidatorGroup As MapOrderItemValidatorGroup

        Public Overrides Property PurchaseOrderBatchValidator() As Finance.Server.Validation.Order.PurchaseOrderBatchValidatorGroup
            Get
                If _purchaseOrderBatchValidator Is Nothing Then
                    _purchaseOrderBatchValidator = InstancesManager.Resolve(Of Returns.Validation.PurchaseReturnBatchValidatorGroup)(
                        "PurchaseReturnBatchValidatorGroup")
                End If
                Return _purchaseOrderBatchValidator
            End Get
            Set(ByVal Value As Finance.Server.Validation.Order.PurchaseOrderBatchValidatorGroup)
                ' Any value is accepted, including a batch group of another type. Assigning
                ' Nothing makes the next read resolve a fresh return batch group.
                _purchaseOrderBatchValidator = Value
            End Set
        End Property

        Public Overrides ReadOnly Property MapOrderItemValidator() As MapOrderItemValidatorGroup
            Get
                If _mappingValidatorGroup Is Nothing Then
                    _mappingValidatorGroup = New Detail.PORMapOrderItemValidatorGroup()
                End If
                Return _mappingValidatorGroup
            End Get
        End Property

    End Class

End Namespace
