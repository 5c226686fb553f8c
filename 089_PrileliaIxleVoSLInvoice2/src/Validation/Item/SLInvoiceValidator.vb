' Abstract base that fixes the validated type to the sales invoice DTO; PreDetailValidation
' derives from it.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.SL.DTO

Namespace Validation.Item
    Public MustInherit Class SLInvoiceValidator
        Inherits SEDTOValidatorNew(Of SLInvoiceDTO)
    End Class

     
End Namespace
