' Lists the batch-level validators for a sales invoice batch, from number format through existence
' and repeats to audit status.
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Validation
Imports System.Collections.Generic
Imports System.Linq

Namespace Validation.Batch

    Public Class SLInvoiceBatchValidatorsGroup
        Inherits DTOValidatorGroup

        Property ValidBatch As IDTOValidator
        Property BatchExistsNew As IDTOValidator
        Property ItemRepeatedWithinDTONew As IDTOValidator
        Property SLBatchAuditCheck As IDTOValidator
        Property SLItemRepeatedWithInBatch As IDTOValidator

        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of IDTOValidator)
            Get
                ' ValidBatch comes first and is the one that trims and prefixes BatchNo, so the
                ' checks after it receive the normalised number.
                Return New IDTOValidator() {ValidBatch, BatchExistsNew, ItemRepeatedWithinDTONew, SLBatchAuditCheck, SLItemRepeatedWithInBatch}.ToList
            End Get
        End Property
    End Class

End Namespace
