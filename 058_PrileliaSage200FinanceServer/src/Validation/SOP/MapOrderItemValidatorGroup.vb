' Wraps a single detail-line mapping validator in a DTOValidatorGroup so it can run as a group.
' The validator is resolved lazily from InstancesManager under the key
' "DetailLineMappingValidator", unless one was assigned through the property setter first.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP

    Public Class MapOrderItemValidatorGroup
        Inherits DTOValidatorGroup
        Implements IReset

        Private _detailLineMappingValidator As IDTOValidator

        Public Property DetailLineMappingValidator() As IDTOValidator
            Get
                If _detailLineMappingValidator Is Nothing Then
                    _detailLineMappingValidator = InstancesManager.Resolve(Of IDTOValidatorReset)("DetailLineMappingValidator")
                End If
                Return _detailLineMappingValidator
            End Get
            Set(ByVal value As IDTOValidator)
                _detailLineMappingValidator = value
            End Set
        End Property

        ''' <summary>
        ''' Built once from DetailLineMappingValidator. A validator assigned after the first read of
        ''' Validators is not seen by this list.
        ''' </summary>
        Private _validators As List(Of IDTOValidator)
        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                If _validators Is Nothing Then
                    _validators = New List(Of IDTOValidator)(
                    {Me.DetailLineMappingValidator})
                End If
                Return _validators
            End Get
        End Property

        Public Sub Reset() Implements IReset.Reset

        End Sub

    End Class

End Namespace
