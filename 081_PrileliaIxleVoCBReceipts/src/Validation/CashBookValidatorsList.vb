' Wires injected validator groups into a tiered validation run over the cash book DTO tree, keyed
' by DTO type. Batch, item and detail DTOs each get a group registered before their children are
' validated. Batch and item DTOs also get a group registered after their children. This lets
' totals be checked once the lines below them are done.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace Validation

    Public Class CashBookValidatorsList
        Inherits TieredDTOValidatorGroup(Of CBReceiptsBaseDTO)

        Public Property CBBatchValidatorsGroup As IDTOValidatorGroup
        Public Property CBDetailValidatorsGroup As IDTOValidatorGroup
        Public Property CBItemValidatorsGroup As IDTOValidatorGroup
        Public Property CBPostDetailsValidator As IDTOValidatorGroup
        Public Property CBPostItemsValidator As IDTOValidatorGroup

        Protected Overrides Sub AddValidators()
            BeforeChildrenValidators.Add(GetType(CBBatchDTO), CBBatchValidatorsGroup)
            BeforeChildrenValidators.Add(GetType(CBItemDTO), CBItemValidatorsGroup)
            BeforeChildrenValidators.Add(GetType(CBDetailDTO), CBDetailValidatorsGroup)

            ' The names cross over on purpose: a batch's after-children group is the items one and
            ' an item's is the details one, matching the level just finished.
            AfterChildrenValidators.Add(GetType(CBBatchDTO), CBPostItemsValidator)
            AfterChildrenValidators.Add(GetType(CBItemDTO), CBPostDetailsValidator)
        End Sub

    End Class

End Namespace
