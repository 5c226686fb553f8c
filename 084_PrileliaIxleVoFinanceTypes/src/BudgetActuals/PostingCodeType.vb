Namespace BudgetActuals
Public Enum PostingCodeType
    ''' <summary>
    ''' All is 0, so it is the default value.
    ''' </summary>
    All
    BalanceSheet
    ProfitAndLoss
    ' The same kinds under the names the analyser uses (posting code kind B and P).
    PostingCodeDTO = All
    Budget = BalanceSheet
    PNL = ProfitAndLoss
    Provision = ProfitAndLoss
End Enum
End Namespace
