' Base types for batch-posting validators: one takes any BusinessDTO, the other takes an
' IFinancialBatch.
#Region "Imports"
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Financial
#End Region 'Imports

Namespace Validation.FinancialTransaction.PostItems
    Public MustInherit Class PostBatchValidatorNew
        Inherits SEDTOValidatorNew(Of BusinessDTO)
    End Class

    Public MustInherit Class PostBatchValidator
        Inherits SEDTOValidator(Of IFinancialBatch)
    End Class

End Namespace
