' Declares data access for nominal journals on top of IFinanceBatchDAO. It loads one unposted
' journal by number, or a posted one by transaction number or group, and lists unposted and posted
' journals for download. It also saves a journal and reads its analysis codes keyed by integer.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial

Public Interface INominalJournalDAO
    Inherits IFinanceBatchDAO

    Function GetUnpostedJournal(journalNo As String) As NLJournalDTO
    Function GetUnpostedJournals() As IList(Of NLJournalsUnPostedDownloadDTO)
    Function GetPostedJournals() As IList(Of NLJournalsPostedDownloadDTO)
    Function GetPostedJournal(transNo As String, bIsTransactionGroup As Boolean) As NLJournalDTO
    Sub SaveJournal(nlJournalDTO As NLJournalDTO)
    Function GetAnalysisCodes(ByVal [journal] As String) As Dictionary(Of Integer, AnalysisCodesDTO)

End Interface
