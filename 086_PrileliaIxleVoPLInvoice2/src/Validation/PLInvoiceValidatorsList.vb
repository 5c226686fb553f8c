' Builds the purchase-invoice validation tiers by mapping each DTO type to a validator group. The
' batch, invoice and detail groups run before a node's children, while the invoice post-details
' group and the batch post-items group run after them. The five group properties must be set
' before AddValidators runs, because their current values are what get registered.
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.API.Common.Validation

Namespace Validation
Public Class PLInvoiceValidatorsList
    Inherits TieredDTOValidatorGroup(Of PLInvoiceBaseDTO)

#Region "Properties"
    Public Property PLInvoiceBatchValidatorsGroup As IDTOValidatorGroup
    Public Property PLInvoiceHeadersValidatorGroup As IDTOValidatorGroup
    Public Property PLInvoiceDetailValidatorsGroup As IDTOValidatorGroup

    Public Property PLInvoiceDownloadedPostDetailsValidatorsGroup As IDTOValidatorGroup
    Public Property PLInvoicePostItemsValidatorsGroup As IDTOValidatorGroup
#End Region

    Protected Overrides Sub AddValidators()

        BeforeChildrenValidators.Add(GetType(PLInvoiceBatchDTO), PLInvoiceBatchValidatorsGroup)
        BeforeChildrenValidators.Add(GetType(PLInvoiceDTO), PLInvoiceHeadersValidatorGroup)
        BeforeChildrenValidators.Add(GetType(PLInvoiceDetailDTO), PLInvoiceDetailValidatorsGroup)

        AfterChildrenValidators.Add(GetType(PLInvoiceDTO), PLInvoiceDownloadedPostDetailsValidatorsGroup)
        AfterChildrenValidators.Add(GetType(PLInvoiceBatchDTO), PLInvoicePostItemsValidatorsGroup)

    End Sub

End Class
End Namespace
