' Routes each item in a journal list to the validator group for its type. Journals and journal
' lines go to their groups before child items are validated, and journals pass through the
' post-detail group afterwards.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation
    Public Class NLJournalListValidator
        Inherits TieredDTOValidatorGroup(Of NLJournalBaseDTO)

        Public Property NLJournalBaseValidator As IDTOValidatorGroup
        Public Property NLJournalValidatorGroup As IDTOValidatorGroup
        Public Property NLJournalDetailValidatorGroup As IDTOValidatorGroup
        Public Property NLJournalPostDetailValidatorGroup As IDTOValidatorGroup

        Protected Overrides Sub AddValidators()
            With BeforeChildrenValidators
                .Add(GetType(NLJournalDTO), NLJournalValidatorGroup)
                .Add(GetType(NLJournalDetailDTO), NLJournalDetailValidatorGroup)
            End With

            ' Only NLJournalDTO items get this second pass, which runs after their child items.
            AfterChildrenValidators.Add(GetType(NLJournalDTO), NLJournalPostDetailValidatorGroup)
        End Sub
    End Class
End Namespace
