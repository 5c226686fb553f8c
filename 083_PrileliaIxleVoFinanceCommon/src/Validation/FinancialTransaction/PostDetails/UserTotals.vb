' Checks a user-entered item total against the computed currency gross total when the batch does
' not calculate VAT.
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.GL
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item

Namespace Validation.FinancialTransaction.PostDetails
    Public Class UserTotals
        Inherits ItemValidator

        Protected Overrides Function Validate(ByVal transItem As Types.Financial.IFinancialTransItem) As Boolean
            Dim item As FinancialTransItemDTO = transItem
            If Not item.Batch.CalculateVAT Then
                If (item.UserItemTotal IsNot Nothing) Then
                    ' The user total must equal the gross total including VAT lines, e.g. 120
                    ' entered against 100 goods and 20 VAT passes, while 100 fails. Batches that
                    ' calculate VAT, and items with no user total, always pass.
                    If (item.UserItemTotal <> item.CurrencyGrossItemTotal) Then
                        AddMessage("UserItemTotalError", "UserItemTotal", "CurrencyGrossItemTotal")
                        Return False
                    End If
                End If
            End If
            Return True
        End Function
    End Class

End Namespace
