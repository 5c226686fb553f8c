Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types

Namespace Validation.Journal
    Public Class NLStripZeroLinesValidator
        Inherits StripZeroLinesValidatorNew

        ''' <summary>
        ''' A line is zero only when the base test agrees and neither DebitValue nor CreditValue
        ''' holds a non-zero amount. Nothing counts as zero, so debit Nothing and credit 5 is kept.
        ''' </summary>
        Protected Overrides Function IsZeroValue(ByVal detailDTO As Financial.IFinancialTransDetail) As Boolean
            If MyBase.IsZeroValue(detailDTO) Then
                ' DirectCast throws if the detail is not an NLJournalDetailDTO.
                Dim nlDetail As GL.NLJournalDetailDTO = DirectCast(detailDTO, GL.NLJournalDetailDTO)
                ' Even if one of the debit or credit value is not zero, then the line is not a zero value line.
                If (nlDetail.DebitValue.HasValue AndAlso nlDetail.DebitValue <> 0) OrElse (nlDetail.CreditValue.HasValue AndAlso nlDetail.CreditValue <> 0) Then
                    Return False
                End If
                Return True
            End If

            Return False
        End Function
    End Class
End Namespace
