' Top-level validator group for purchase orders, mirroring the return group but building both
' parts with New. It uses POMapOrderItemValidatorGroup for item mapping and this namespace's
' PurchaseOrderBatchValidatorGroup for batch checks, each created on first read and cached.
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.Validation.Order

Namespace Prilelia.Sage200.PurchaseOrder.Server.Validation

    Public Class PurchaseOrderValidatorGroup
        Inherits Finance.Server.Validation.PurchaseOrderValidatorGroup

        Private _poMapOrderItemValidatorGroup As MapOrderItemValidatorGroup
        Private _purchaseOrderBatchValidator As PurchaseOrderBatchValidatorGroup

        Public Overrides ReadOnly Property MapOrderItemValidator() As MapOrderItemValidatorGroup
            Get
                If _poMapOrderItemValidatorGroup Is Nothing Then
                    _poMapOrderItemValidatorGroup = New Detail.POMapOrderItemValidatorGroup()
                End If
                Return _poMapOrderItemValidatorGroup
            End Get
        End Property

        Public Overrides Property PurchaseOrderBatchValidator() As Finance.Server.Validation.Order.PurchaseOrderBatchValidatorGroup
            Get
                If _purchaseOrderBatchValidator Is Nothing Then
                    _purchaseOrderBatchValidator = New PurchaseOrderBatchValidatorGroup()
                End If
                Return _purchaseOrderBatchValidator
            End Get
            Set(ByVal Value As Finance.Server.Validation.Order.PurchaseOrderBatchValidatorGroup)
                ' The cast accepts Nothing or any instance of the derived
                ' PurchaseOrderBatchValidatorGroup, including a PurchaseReturnBatchValidatorGroup.
                ' A plain base-class instance raises InvalidCastException. After Nothing is
                ' assigned, the next read creates a new group.
                _purchaseOrderBatchValidator = DirectCast(Value, PurchaseOrderBatchValidatorGroup)
            End Set
        End Property
    End Class

End Namespace
