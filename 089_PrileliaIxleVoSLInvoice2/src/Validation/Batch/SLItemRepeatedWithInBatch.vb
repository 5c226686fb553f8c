Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Batch
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.DTO.Base

Namespace Validation.Batch

    ''' <summary>
    ''' Batch-level check that reuses the base class's repeated-item validation for SL invoice
    ''' batches.
    ''' </summary>
    Public Class SLItemRepeatedWithInBatch
        Inherits ItemRepeatedWithinDTONew

        ''' <summary>
        ''' Narrows the general BusinessDTO to IFinancialBatch and passes it to the base overload,
        ''' whose Boolean result is returned unchanged.
        ''' </summary>
        Protected Overrides Function InternalValidate(ByVal objectToValidate As BusinessDTO) As Boolean
            Dim fBatch As IFinancialBatch
            fBatch = CType(objectToValidate, IFinancialBatch)
            ' A DTO that does not implement IFinancialBatch throws InvalidCastException here.
            Return MyBase.InternalValidate(fBatch)
        End Function

    End Class

End Namespace
