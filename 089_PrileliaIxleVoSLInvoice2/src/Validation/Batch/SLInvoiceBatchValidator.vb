' Common base binding SEDTOValidatorNew to SLInvoiceBatchDTO for sales invoice batch validators.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.SL.DTO

Namespace Validation.Batch

    Public MustInherit Class SLInvoiceBatchValidator
        Inherits SEDTOValidatorNew(Of SLInvoiceBatchDTO)

    End Class

End Namespace
