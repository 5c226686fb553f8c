' Before detail validation, points each detail line's ItemDTO back to its invoice and numbers the
' lines from 0 in list order, then always passes.
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace Validation
Public Class PreDetailValidation
    Inherits Common.SEDTOValidatorNew(Of Finance.Types.PL.PLInvoiceDTO)

    Protected Overrides Function InternalValidate(objectToValidate As Finance.Types.PL.PLInvoiceDTO) As Boolean
        Dim lineNumber As Integer = 0
        For Each plDet As Finance.Types.PL.PLInvoiceDetailDTO In objectToValidate.DetailList
            plDet.ItemDTO = objectToValidate
            plDet.LineNumber = lineNumber
            lineNumber += 1
        Next
        Return True
    End Function

End Class
End Namespace
