' Common base for validators that check a whole CBBatchDTO.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace Validation.Batch

    Public MustInherit Class CBBatchValidator
        Inherits SEDTOValidatorNew(Of CBBatchDTO)

    End Class

End Namespace
