' Two validators that always pass do not check anything; instead they overwrite a detail line's
' CurrencyValue with its TransactionValue. The New variant casts its BusinessDTO to
' IFinancialTransDetail first.
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Detail

    Public Class ForceAccountToTransactionNew
        Inherits DetailValidatorNew

        Protected Overrides Function InternalValidate(ByVal financialTransDetail As Prilelia.DTO.Base.BusinessDTO) As Boolean
            ' DirectCast throws InvalidCastException for a DTO that does not implement
            ' IFinancialTransDetail.
            Dim transDetail_ = DirectCast(financialTransDetail, IFinancialTransDetail)

            transDetail_.CurrencyValue = transDetail_.TransactionValue

            Return True
        End Function

    End Class

    Public Class ForceAccountToTransaction
        Inherits DetailValidator

        Protected Overrides Function Validate(ByVal financialTransDetail As IFinancialTransDetail) As Boolean

            financialTransDetail.CurrencyValue = financialTransDetail.TransactionValue

            Return True
        End Function

    End Class

End Namespace
