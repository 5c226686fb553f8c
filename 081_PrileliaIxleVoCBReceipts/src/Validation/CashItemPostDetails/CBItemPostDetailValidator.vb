' Common base for the post-detail validators of a CBItemDTO.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace Validation.CashItemPostDetails

    Public MustInherit Class CBItemPostDetailValidator
        Inherits SEDTOValidatorNew(Of CBItemDTO)
    End Class

End Namespace
