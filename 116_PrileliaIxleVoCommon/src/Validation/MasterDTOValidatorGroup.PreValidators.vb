Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base

Namespace Validation
    Partial Public MustInherit Class MasterDTOValidatorGroup

        ''' <summary>
        ''' Checks that run first, before the exists validator reads the stored record (the
        ''' property lengths, the notes made ready for the save). None by default.
        ''' </summary>
        Protected Overridable ReadOnly Property PreValidators As List(Of IDTOValidator)
            Get
                Return Nothing
            End Get
        End Property

        Protected Overrides Function RunValidationGroup(validatorsList As List(Of IDTOValidator), objectToValidate As BusinessDTO) As Boolean
            Dim validators As New List(Of IDTOValidator)
            If PreValidators IsNot Nothing Then validators.AddRange(PreValidators.Where(Function(v) v IsNot Nothing))
            validators.AddRange(validatorsList)
            Return MyBase.RunValidationGroup(validators, objectToValidate)
        End Function
    End Class
End Namespace
