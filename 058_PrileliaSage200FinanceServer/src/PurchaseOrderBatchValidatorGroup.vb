' Builds a validator group whose only member is a purchase order validator, resolved by name from
' InstancesManager on first read and cached in _supplierChangeValidator. The Validators list is
' created once from that property and reused on later reads.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Validation.Order
Imports Prilelia.Sage200.Server
Namespace Prilelia.Sage200.Finance.Server
Public Class PurchaseOrderBatchValidatorGroup
    Inherits DTOValidatorGroup

    Private _supplierChangeValidator As IDTOValidator
    Private _validators As List(Of IDTOValidator)

    Public Overridable Property PurchaseOrderValidator As IDTOValidator
        Get
            If (_supplierChangeValidator Is Nothing) Then
                _supplierChangeValidator = InstancesManager.Resolve(Of PurchaseOrderValidator)("PurchaseOrderValidator")
            End If
            Return _supplierChangeValidator
        End Get
        Set(value As IDTOValidator)

        End Set
    End Property

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get

            If _validators Is Nothing Then
                ' The list is filled through the overridable property, so a subclass that
                ' overrides PurchaseOrderValidator changes the validator held here.
                _validators = New List(Of IDTOValidator)({PurchaseOrderValidator})
            End If
            Return _validators
        End Get
    End Property
End Class
End Namespace
