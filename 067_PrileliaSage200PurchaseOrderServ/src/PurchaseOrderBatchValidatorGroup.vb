' Supplies the validators run over a purchase order batch. The order validator is resolved by name
' through InstancesManager, cached, and wrapped in a one-element list. Validators reads the
' overridable PurchaseOrderValidator property, so a subclass that overrides only that property
' changes what the list holds.
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.API.Common.Validation

Namespace Prilelia.Sage200.PurchaseOrder.Server

    Public Class PurchaseOrderBatchValidatorGroup
        Inherits Finance.Server.Validation.Order.PurchaseOrderBatchValidatorGroup

        Private _purchaseOrderValidator As IDTOValidator

        ''' <summary>
        ''' Override to specify the Validator for the PurchaseOrder
        ''' </summary>
        Public Overrides ReadOnly Property PurchaseOrderValidator() As IDTOValidator
            Get
                ' The validator is resolved on the first read only, and later reads return the
                ' same instance for the life of this object.
                If _purchaseOrderValidator Is Nothing Then
                    _purchaseOrderValidator = InstancesManager.Resolve(Of Validation.Order.PurchaseOrderValidator)(
                        "PurchaseOrderValidator")
                End If
                Return _purchaseOrderValidator
            End Get
        End Property

        Private _validators As List(Of IDTOValidator)
        Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of API.Common.Validation.IDTOValidator)
            Get
                Return If(_validators, New List(Of IDTOValidator)() From {
                    PurchaseOrderValidator
                })
            End Get
        End Property
    End Class
End Namespace
