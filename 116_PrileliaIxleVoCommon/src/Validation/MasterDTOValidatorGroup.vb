Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace Validation
    ''' <summary>
    ''' Validates one master record: the exists validator first (it reads the stored record and
    ''' sets IsNew, IsDirty and ChangedFields), then the group's validators. With
    ''' IgnoreExistingValues a validator of an existing record whose properties are all unchanged
    ''' is left out, so stored values are not checked again.
    ''' </summary>
    Public MustInherit Class MasterDTOValidatorGroup
        Inherits DTOValidatorGroup

        Protected MustOverride ReadOnly Property MasterRecordExistsValidator As IDTOValidator

        Public Property IgnoreExistingValues As Boolean

        Protected Overrides Function InternalValidate(objectToValidate As BusinessDTO) As Boolean
            Dim validators As New List(Of IDTOValidator)
            If MasterRecordExistsValidator IsNot Nothing Then validators.Add(MasterRecordExistsValidator)
            validators.AddRange(Me.Validators.Where(Function(v) v IsNot Nothing))
            Return RunValidationGroup(validators, objectToValidate)
        End Function

        Protected Overrides Function OverrideValidator(baseDTOValidator As ValidatorBase, businessDTO As BusinessDTO, ByRef valid As Boolean) As Boolean
            Dim masterValidator = TryCast(baseDTOValidator, IMasterDTOValidator)
            Dim record = TryCast(businessDTO, MasterRecordDTO)
            If Not IgnoreExistingValues OrElse masterValidator Is Nothing OrElse record Is Nothing OrElse record.IsNew Then
                Return False
            End If
            Dim properties = masterValidator.PropertiesValidated
            If properties Is Nothing OrElse properties.Count = 0 Then Return False
            Return Not properties.Any(Function(p) record.ChangedFields.Contains(p))
        End Function
    End Class
End Namespace
