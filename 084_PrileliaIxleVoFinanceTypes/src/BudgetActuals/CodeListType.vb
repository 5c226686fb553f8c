Namespace BudgetActuals
Public Enum CodeListType
    ''' <summary>
    ''' PostingCodeList is 0, so it is the default value.
    ''' </summary>
    PostingCodeList
    CostCentreList
    AccountCodeList
    ' The same lists under the names the analyser uses.
    PostingCode = PostingCodeList
    Nominal = PostingCodeList
    AllPostingCodes = PostingCodeList
    CostCentre = CostCentreList
End Enum
End Namespace
