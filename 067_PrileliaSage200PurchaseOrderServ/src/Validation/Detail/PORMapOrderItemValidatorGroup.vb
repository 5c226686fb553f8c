' Follows the same lazy, per-instance pattern as the purchase order mapping group but builds a
' PORDetailLineMappingValidator. PurchaseReturnValidatorGroup uses this group for return lines.
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.API.Common.Validation

Namespace Prilelia.Sage200.PurchaseOrder.Server.Validation.Detail
    Public Class PORMapOrderItemValidatorGroup
        Inherits MapOrderItemValidatorGroup

        Private _detailLineMappingValidator As IDTOValidator

        Public Overrides ReadOnly Property DetailLineMappingValidator() As IDTOValidator
            Get
                If _detailLineMappingValidator Is Nothing Then
                    _detailLineMappingValidator = New PORDetailLineMappingValidator()
                End If
                Return _detailLineMappingValidator
            End Get
        End Property
    End Class
End Namespace
