' Abstract base for validators of single journal detail lines. The protected constructor means
' only subclasses can create instances.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial

Public MustInherit Class JournalDetailValidator
    Inherits SEDTOValidatorNew(Of NLJournalDetailDTO)

    Protected Sub New()
    End Sub

End Class
