' Common base tying journal validators to NLJournalDTO with warning handling.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace Validation.Journal
    Public MustInherit Class JournalValidator
        Inherits SEDTOWarningValidatorBase(Of NLJournalDTO)

    End Class
End Namespace
