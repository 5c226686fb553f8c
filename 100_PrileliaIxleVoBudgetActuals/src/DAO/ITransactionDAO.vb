' Declares the contract for fetching transactions for a given list of transaction ranges.
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

Namespace DAO
    Public Interface ITransactionDAO

        Function GetTransactions(transactionRanges As List(Of TransactionRange)) As List(Of TransactionDTO)

    End Interface
End Namespace
