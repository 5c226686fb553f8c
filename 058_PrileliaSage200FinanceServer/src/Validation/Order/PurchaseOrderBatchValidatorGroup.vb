' Builds and caches a one-entry validator list holding the purchase order validator that a
' subclass supplies, and exposes it as the group's validators.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server.Validation

Namespace Prilelia.Sage200.Finance.Server.Validation.Order
  Public MustInherit Class PurchaseOrderBatchValidatorGroup
    Inherits DTOValidatorGroup

    Public MustOverride ReadOnly Property PurchaseOrderValidator As IDTOValidator

    ' Add your custom business validators in this property
    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
      Get
        ' The list is built on first read only, so PurchaseOrderValidator is read once and later
        ' changes to it are not picked up.
        If _validators Is Nothing Then
          _validators = New List(Of IDTOValidator) From
            {
              PurchaseOrderValidator
            }
        End If
        Return _validators
      End Get
    End Property

    Private _validators As List(Of IDTOValidator)
  End Class
End Namespace
