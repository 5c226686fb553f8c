' Common base for validators that check a single CBItemDTO.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace Validation.CashItem

    Public MustInherit Class CBItemValidator
        Inherits SEDTOValidatorNew(Of CBItemDTO)

    End Class
End Namespace
