' When the item asks to ignore zero-value lines, this removes each detail line whose transaction
' and local values are both empty or zero. Validation itself always succeeds.
Namespace Validation.FinancialTransaction.Item
    Public Class StripZeroLinesValidator
        Inherits ItemValidator

        Protected Overrides Function Validate(ByVal financialTransItem As Types.Financial.IFinancialTransItem) As Boolean

            If financialTransItem.IgnoreZeroValueLines Then
                Dim list As IList = DirectCast(financialTransItem.Details, IList)
                Dim i As Integer = 0
                ' The loop runs once for each original line, but i moves on only past kept lines,
                ' because a removal shifts the next line into slot i. Since i plus the removals
                ' equals the passes made, i always stays in range.
                For line As Integer = 0 To financialTransItem.Details.Count - 1
                    Dim financialTransDetail As Types.Financial.IFinancialTransDetail = financialTransItem.Details(i)
                    If IsZeroValue(financialTransDetail) Then
                        list.Remove(financialTransDetail)
                    Else
                        i += 1
                    End If
                Next
            End If

            Return True
        End Function

        'gets if both the value fields are zero
        Protected Overridable Function IsZeroValue(ByVal detailDTO As Types.Financial.IFinancialTransDetail) As Boolean

            ' An empty value counts as zero, so a line with neither value set is removed.
            If detailDTO.TransactionValue IsNot Nothing AndAlso detailDTO.TransactionValue <> 0 Then
                Return False
            End If

            If detailDTO.LocalValue IsNot Nothing AndAlso detailDTO.LocalValue <> 0 Then
                Return False
            End If

            Return True

        End Function

    End Class

End Namespace
