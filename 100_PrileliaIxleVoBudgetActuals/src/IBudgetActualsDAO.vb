Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

''' <summary>
''' Being generic lets callers receive a subclass of PostingCodeActualsDTO.
''' </summary>
Public Interface IPostingCodeActualsDAO(Of TResult As PostingCodeActualsDTO)

    Function Download(params As PostingCodeActualsParams) As List(Of TResult)


End Interface

Public Interface IBudgetsDAO

    ''' <summary>
    ''' Returns the budgets for a single posting code, taken from the listed budget codes.
    ''' </summary>
    Function GetBudgetForPostingCodes(code As String, budgets As List(Of String)) As List(Of ActualsBudgetDTO)

    Function GetBudgetCodes() As List(Of String)

End Interface

''' <summary>
''' The posting codes with their actuals and the budgets asked for, by ranges or from a list.
''' </summary>
Public Interface IBudgetActualsDAO
    Inherits IPostingCodeActualsDAO(Of BudgetActualsDTO)

    Function DownloadFromList(params As BudgetActualsDownloadParams, codes As List(Of CodeListItem)) As List(Of BudgetActualsDTO)

End Interface
