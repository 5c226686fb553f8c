' Links each detail line back to its invoice and numbers the lines in list order before detail
' validation. This step always passes.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial


Namespace Validation.Item

    Public Class PreDetailValidation
        Inherits SLInvoiceValidator

        Protected Overrides Function InternalValidate(ByVal slItem As SLInvoiceDTO) As Boolean

            Dim lineNum = 0

            For Each detailDTO In slItem.DetailList

                'invoice
                detailDTO.ItemDTO = slItem

                ' Numbering starts at zero, so three lines get 0, 1 and 2.
                detailDTO.LineNumber = lineNum

                lineNum += 1

            Next

            Return True

        End Function
    End Class

End Namespace
