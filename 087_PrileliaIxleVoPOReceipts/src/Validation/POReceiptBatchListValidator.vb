' Wires the validator groups for a PO receipt batch tree. Each DTO type in the tree is paired with
' the group that checks it. Groups under BeforeChildrenValidators are keyed by base, batch,
' receipt and detail type. The batch type also gets an after-children group in
' AfterChildrenValidators.
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Namespace Validation
    Public Class POReceiptBatchListValidator
        Inherits TieredDTOValidatorGroup(Of POReceiptBaseDTO)

        Public Property POReceiptBaseValidator As IDTOValidatorGroup
        Public Property POReceiptBatchValidatorGroup As IDTOValidatorGroup
        Public Property POReceiptAfterBatchValidatorGroup As IDTOValidatorGroup
        Public Property POReceiptValidatorGroup As IDTOValidatorGroup
        Public Property POReceiptDetailValidatorGroup As IDTOValidatorGroup

        ''' <summary>
        ''' Each Add stores the property's value as it is when this runs, so all five properties
        ''' must be assigned first.
        ''' </summary>
        Protected Overrides Sub AddValidators()
            With BeforeChildrenValidators
                .Add(GetType(POReceiptBaseDTO), POReceiptBaseValidator)
                .Add(GetType(POReceiptBatchDTO), POReceiptBatchValidatorGroup)
                .Add(GetType(POReceiptDTO), POReceiptValidatorGroup)
                .Add(GetType(POReceiptDetailDTO), POReceiptDetailValidatorGroup)
            End With

            With AfterChildrenValidators
                .Add(GetType(POReceiptBatchDTO), POReceiptAfterBatchValidatorGroup)
            End With
        End Sub
    End Class
End Namespace
