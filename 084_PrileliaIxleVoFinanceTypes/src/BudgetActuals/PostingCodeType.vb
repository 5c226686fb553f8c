Namespace BudgetActuals
Public Enum PostingCodeType
    ''' <summary>
    ''' All is 0, so it is the default value.
    ''' </summary>
    All
    BalanceSheet
    ProfitAndLoss
End Enum
End Namespace
