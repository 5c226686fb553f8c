' Assembles the injected posting-code validators into a group and exposes the posting-code exist
' validator as the master record check.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

Namespace PostingCode
    Public Class PostingCodeMasterValidationGroup
        Inherits MasterDTOValidatorGroup

        Public Property PCPostingCodeExistValidator() As IDTOValidator
        Public Property PCSplitPostCode() As IDTOValidator
        Public Property PCDTOPropertyValidator() As IDTOValidator
        Public Property PCPRPostTypeValidator() As IDTOValidator
        Public Property CreateFullPCFromCCAndAccountValidator() As IDTOValidator
        Public Property SubHeaderCreationValidator() As IDTOValidator
        Protected Overrides ReadOnly Property MasterRecordExistsValidator() As IDTOValidator
            Get
                Return Me.PCPostingCodeExistValidator
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list on each read, with the five validators in a fixed order: split,
        ''' property length, post type, full code creation from cost centre and account, then
        ''' sub-header creation. The exist validator is not in this list.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of IDTOValidator)
            Get
                Return New List(Of IDTOValidator) _
                       From {PCSplitPostCode,
                             PCDTOPropertyValidator,
                             PCPRPostTypeValidator,
                             CreateFullPCFromCCAndAccountValidator,
                             SubHeaderCreationValidator}
            End Get
        End Property
    End Class
End Namespace
