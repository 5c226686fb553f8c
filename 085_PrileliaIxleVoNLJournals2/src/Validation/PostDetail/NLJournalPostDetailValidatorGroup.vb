' Collects the validators run over a journal's detail lines, each set through its own property,
' and gives them to DTOValidatorGroup in a fixed order.
Imports Prilelia.API.Common.Validation

Namespace Validation.PostDetail

    Public Class NLJournalPostDetailValidatorGroup
        Inherits DTOValidatorGroup

        Public Property BalancingLineGenerator As IDTOValidator
        Public Property InsertShortCodeDetails As IDTOValidator
        Public Property JournalBalanceValidator As IDTOValidator
        Public Property JournalTotals As IDTOValidator

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' A new list is built on every read, in the order short codes, totals, balance
                ' check, balancing line. An unset property still takes its slot as Nothing.
                Return New IDTOValidator() {InsertShortCodeDetails, JournalTotals, JournalBalanceValidator, BalancingLineGenerator}.ToList()
            End Get
        End Property

    End Class

End Namespace
