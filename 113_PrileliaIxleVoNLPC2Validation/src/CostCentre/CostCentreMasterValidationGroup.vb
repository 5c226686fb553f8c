' Wires the injected cost-centre validators into a group. The exist validator is exposed
' separately as the master record check, and the other five are returned as an ordered list.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation


Namespace CostCentre
    Public Class CostCentreMasterValidationGroup
        Inherits MasterDTOValidatorGroup


        Public Property CostCentreExistValidator() As IDTOValidator
        Public Property CCDTOPropertyValidator() As IDTOValidator
        Public Property CCSetDefaultValues() As IDTOValidator
        Public Property CCCostCentreValidator() As IDTOValidator
        Public Property CCCreateFlagValidator() As IDTOValidator
        Public Property CCCurrencyValidator() As IDTOValidator

        Protected Overrides ReadOnly Property MasterRecordExistsValidator() As IDTOValidator
            Get
                Return CostCentreExistValidator
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh list on each read, in a fixed order. CCSetDefaultValues comes before
        ''' CCCreateFlagValidator, so if the group runs the list in order, AllowCreate has already
        ''' been filled when it is checked.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of IDTOValidator)
            Get
                Return New List(Of IDTOValidator) _
                       From {CCDTOPropertyValidator,
                             CCSetDefaultValues,
                             CCCostCentreValidator,
                             CCCreateFlagValidator,
                             CCCurrencyValidator}
            End Get
        End Property

    End Class
End Namespace
