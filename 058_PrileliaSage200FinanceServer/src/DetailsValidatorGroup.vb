' Builds the validator list for order details: a detail validator followed by a
' MultipleDeliveryDatesValidator, both created on first access and then reused.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.Validation.Detail
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.Sage200.Server.Validation

Namespace Prilelia.Sage200.Finance.Server
    Public Class DetailsValidatorGroup
        Inherits DTOValidatorGroup
        Implements IReset

        Private _detailValidator As IDTOValidator
        Public Property DetailValidator As IDTOValidator
            Get
                ' Resolves the detail validator by the name "DetailValidator" only when none has
                ' been assigned, so assigning one through the setter before the first read
                ' replaces the resolved instance.
                If (_detailValidator Is Nothing) Then
                    _detailValidator = InstancesManager.Resolve(Of DetailValidator)("DetailValidator")
                End If
                Return _detailValidator
            End Get
            Set(V As IDTOValidator)
                _detailValidator = V
            End Set
        End Property

        Private _validators As List(Of IDTOValidator)
        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                If (_validators Is Nothing) Then
                    ' The list is built once from whatever DetailValidator returns at that moment,
                    ' so assigning DetailValidator later does not change the cached list.
                    _validators = New List(Of IDTOValidator)(New IDTOValidator() {DetailValidator, New MultipleDeliveryDatesValidator()})
                End If
                Return _validators
            End Get
        End Property
        Public Sub Reset() Implements IReset.Reset
        End Sub
    End Class
End Namespace
