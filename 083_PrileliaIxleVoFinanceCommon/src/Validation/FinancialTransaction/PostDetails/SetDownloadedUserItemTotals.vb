Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.FinancialTransaction.PostDetails
    ''' <summary>
    ''' Never rejects an item; it overwrites CurrencyItemTotal from the user totals, replacing any
    ''' earlier value.
    ''' </summary>
    Public Class SetDownloadedUserItemTotals
        Inherits Validation.Item.ItemValidator

        Protected Overrides Function Validate(ByVal transItem As IFinancialTransItem) As Boolean
            With transItem
                ' Net currency total is user gross minus user VAT, e.g. 120 - 20 = 100.
                .CurrencyItemTotal = .UserItemTotal - .UserItemVATTotal
            End With
            ' Succeeds unconditionally, even when VAT exceeds gross and the net comes out
            ' negative.
            Return True
        End Function
    End Class

End Namespace
