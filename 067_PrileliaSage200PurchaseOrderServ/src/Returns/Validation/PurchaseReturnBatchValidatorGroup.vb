' Batch validator group for purchase returns. It swaps the order validator for one resolved under
' the name "PurchaseReturnValidator" and inherits everything else, so the inherited Validators
' list holds the return validator.
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Prilelia.Sage200.PurchaseOrder.Server.Returns.Validation

    Public Class PurchaseReturnBatchValidatorGroup
        Inherits PurchaseOrderBatchValidatorGroup
        Implements IReset

        Private _purchaseOrderValidator As API.Common.Validation.IDTOValidator

        Public Overrides ReadOnly Property PurchaseOrderValidator() As API.Common.Validation.IDTOValidator
            Get
                ' The resolved validator is cached after the first read.
                If _purchaseOrderValidator Is Nothing Then
                    _purchaseOrderValidator = InstancesManager.Resolve(Of PurchaseReturnValidator)("PurchaseReturnValidator")
                End If
                Return _purchaseOrderValidator
            End Get
        End Property

        Public Sub Reset() Implements IReset.Reset
        End Sub
    End Class
End Namespace
