' Gives subclasses a validator group whose only validator is the one each subclass supplies
' through DetailLineMappingValidator, read on first access and then cached.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.Sage200.Server.Validation

Namespace Prilelia.Sage200.Finance.Server
    Public MustInherit Class MapOrderItemValidatorGroup
        Inherits DTOValidatorGroup
        Implements IReset

        Public MustOverride ReadOnly Property DetailLineMappingValidator() As IDTOValidator

        Private _validators As List(Of IDTOValidator)
        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                If (_validators Is Nothing) Then
                    ' The subclass property is read only here, so later changes to what it returns
                    ' are not seen by the cached single-entry list.
                    _validators = New List(Of IDTOValidator)({DetailLineMappingValidator})
                End If
                Return _validators
            End Get
        End Property
        Public Sub Reset() Implements IReset.Reset
        End Sub

    End Class

End Namespace
