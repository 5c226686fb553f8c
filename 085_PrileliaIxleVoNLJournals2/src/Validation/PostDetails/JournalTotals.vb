' Recounts a journal's debit and credit totals in currency, base and transaction values from its
' child details, rounding each running sum to SageConfig.LocDp. The balance check reads the base
' totals, and BalancingLineGenerator runs this again after building a rounding line.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.API.Framework

Namespace Validation.PostDetails
    Public Class JournalTotals
        Inherits SEDTOValidatorNew(Of NLJournalDTO)

        Protected Overrides Function InternalValidate(nlJournalDto As NLJournalDTO) As Boolean
            ' Zeroing first makes a rerun give fresh totals instead of adding onto the previous
            ' ones.
            With nlJournalDto
                'Initialise Debit and Credit Totals
                .TotalCreditsCurrency = 0
                .TotalCreditsBase = 0
                .TotalCreditsTrans = 0
                .TotalDebitsCurrency = 0
                .TotalDebitsBase = 0
                .TotalDebitsTrans = 0

                For Each nominalDetail As IFinancialTransDetail In .Children
                    ' Children with no currency value count toward neither side.
                    If nominalDetail.CurrencyValue Is Nothing Then
                        Continue For
                    End If

                    'total in debits or credits depending on value
                    If nominalDetail.CurrencyValue < 0 Then
                        ' The sign of CurrencyValue alone decides the side for all three values,
                        ' and credits are kept positive by subtracting: lines of 50 and -30 give
                        ' debits of 50 and credits of 30.
                        .TotalCreditsCurrency = APIUtils.NewRound(.TotalCreditsCurrency - nominalDetail.CurrencyValue, SageConfig.LocDp)
                        .TotalCreditsBase = APIUtils.NewRound(.TotalCreditsBase - nominalDetail.LocalValue, SageConfig.LocDp)
                        .TotalCreditsTrans = APIUtils.NewRound(.TotalCreditsTrans - nominalDetail.TransactionValue, SageConfig.LocDp)
                    Else
                        .TotalDebitsCurrency = APIUtils.NewRound(.TotalDebitsCurrency + nominalDetail.CurrencyValue, SageConfig.LocDp)
                        .TotalDebitsBase = APIUtils.NewRound(.TotalDebitsBase + nominalDetail.LocalValue, SageConfig.LocDp)
                        .TotalDebitsTrans = APIUtils.NewRound(.TotalDebitsTrans + nominalDetail.TransactionValue, SageConfig.LocDp)
                    End If
                Next
            End With

            Return True
        End Function
    End Class
End Namespace
