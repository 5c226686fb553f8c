Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace Validation.PostDetails

    Public Class VATAmountByBankCurrency
        Inherits ItemValidatorNew

        Protected Overloads Overrides Function InternalValidate(transItem As Prilelia.DTO.Base.BusinessDTO) As Boolean

            Dim ok = True
            Dim item = DirectCast(transItem, CBItemDTO)

            ' Only when DA0370 is on does each detail's BankCurrencyValue get overwritten from its
            ' CurrencyValue, and only where a bank currency conversion is set. This check never fails validation.
            If ProjectConfig.DA0370 Then
                For Each detail In item.CBDetailDTOList
                    If detail.CBItemDTO.BankBaseCurrConv IsNot Nothing Then
                        detail.BankCurrencyValue = detail.CBItemDTO.BankBaseCurrConv.Convert(detail.CurrencyValue)
                    End If
                Next
            End If
            Return ok

        End Function

    End Class

End Namespace
