Namespace BudgetActuals
Public Enum CodeListType
    ''' <summary>
    ''' PostingCodeList is 0, so it is the default value.
    ''' </summary>
    PostingCodeList
    CostCentreList
    AccountCodeList
End Enum
End Namespace
