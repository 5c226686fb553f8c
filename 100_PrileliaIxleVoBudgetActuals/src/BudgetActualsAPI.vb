Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.IxleVo.BudgetActuals.DAO
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.GL

''' <summary>
''' Budgets against actuals: the posting codes' actuals and budgets by ranges or from a list of
''' the sheet, the transactions behind a balance, and the adjustment journal, saved as an NL
''' journal is.
''' </summary>
Public Class BudgetActualsAPI
    Inherits NLJournals2.NLJournalsAPI
    Implements IBudgetActualsAPI

    Public Property BudgetActualsDAO As IBudgetActualsDAO
    Public Property TransactionDAO As ITransactionDAO
    Public Property PostingMetaDataSource As IMetaDataSource

    Public Function DownloadBudgetActuals(params As BudgetActualsDownloadParams) As List(Of BudgetActualsDTO) Implements IBudgetActualsAPI.DownloadBudgetActuals
        Return BudgetActualsDAO.Download(params)
    End Function

    Public Function DownloadPostingCodesFromList(params As BudgetActualsDownloadParams, codes As List(Of CodeListItem)) As List(Of BudgetActualsDTO) Implements IBudgetActualsAPI.DownloadPostingCodesFromList
        Return BudgetActualsDAO.DownloadFromList(params, codes)
    End Function

    Public Function GetTransactions(ranges As List(Of TransactionRange)) As List(Of TransactionDTO) Implements IBudgetActualsAPI.GetTransactions
        Return TransactionDAO.GetTransactions(ranges)
    End Function

    Public Function GetPostingMetadata() As MetaDataDefinition Implements IBudgetActualsAPI.GetPostingMetadata
        Return PostingMetaDataSource.GetMetaData()
    End Function
End Class

''' <summary>
''' The look-ups of the download form: account codes, cost centres, budgets, the periods of the
''' year and the system keys the sheet reads (NLYEAR, NLPERIOD, LASTPERIOD) and the adjustment
''' journal's confirmation reads (NLEFFDATE, NLADJOPEN, NLOPENPOST).
''' </summary>
Public Class BudgetActualsBrowseAPI
    Inherits Finance.Common.FinanceBrowseAPI
    Implements IBudgetActualsBrowseAPI

    Public Property AccountCodeDAO As IMasterCodeDAO(Of AccountCodeDTO, AccountCodeDownloadDTO)
    Public Property CostCentreDAO As IMasterCodeDAO(Of CostCentreDTO, CostCentreDownloadDTO)
    Public Property BudgetsDAO As IBudgetsDAO

    Public Function GetAccountCodes() As List(Of AccountCodeDownloadDTO) Implements IBudgetActualsBrowseAPI.GetAccountCodes
        Return AccountCodeDAO.GetBrowseData()
    End Function

    Public Function GetCostCentres() As List(Of CostCentreDownloadDTO) Implements IBudgetActualsBrowseAPI.GetCostCentres
        Return CostCentreDAO.GetBrowseData()
    End Function

    Public Function GetBudgets() As List(Of String) Implements IBudgetActualsBrowseAPI.GetBudgets
        Return BudgetsDAO.GetBudgetCodes()
    End Function

    Public Function PeriodList() As List(Of String) Implements IBudgetActualsBrowseAPI.PeriodList
        Return Enumerable.Range(1, SageConfig.GetShort("LASTPERIOD")).Select(Function(p) p.ToString()).ToList()
    End Function

    Public Function GetSystemKeys() As List(Of KeyValueDTO) Implements IBudgetActualsBrowseAPI.GetSystemKeys
        Return {"NLYEAR", "NLPERIOD", "LASTPERIOD", "NLEFFDATE", "NLADJOPEN", "NLOPENPOST"}.Select(Function(k) New KeyValueDTO(k, SageConfig.GetString(k))).ToList()
    End Function
End Class
