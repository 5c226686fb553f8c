Imports System.Data
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Financial

''' <summary>
''' A journal is not read or listed as a finance batch: GetUnpostedJournal, GetUnpostedJournals,
''' GetPostedJournal and GetPostedJournals read it from its own tables.
''' </summary>
Partial Public Class NominalJournalDAO

    ''' <summary>
    ''' The base class's batch listing and reading steps are switched off for journals: each
    ''' override here throws NotSupportedException, so any path reaching them fails at once rather
    ''' than querying batch tables.
    ''' </summary>
    Public Overrides Function GetBatchesForType(batchType As String) As IEnumerable(Of FinancialBatchDTO)
        Throw New NotSupportedException("Journals are listed by GetUnpostedJournals")
    End Function

    ''' <summary>
    ''' Journals keep no account items, so there is nothing for a duplicate-item check to find;
    ''' asking it throws.
    ''' </summary>
    Public Overrides Function ItemExistsOnBatch(accountNo As String, itemNo As String, checkBatch As String, excludeBatch As Boolean) As String
        Throw New NotSupportedException("Journals hold no account items")
    End Function

    ''' <summary>
    ''' This builder and the three Build...DTO overrides below throw the same message, naming the
    ''' method that does read an unposted journal.
    ''' </summary>
    Protected Overrides Function CreateGetDataQueryBuilder() As FinanceBatchQueryBuilder
        Throw New NotSupportedException("Journals are read by GetUnpostedJournal")
    End Function

    Protected Overrides Function BuildBatchDTO(row As DataRow) As IFinancialBatch
        Throw New NotSupportedException("Journals are read by GetUnpostedJournal")
    End Function

    Protected Overrides Function BuildItemDTO(finBatch As IFinancialBatch, row As DataRow) As IFinancialTransItem
        Throw New NotSupportedException("Journals are read by GetUnpostedJournal")
    End Function

    Protected Overrides Function BuildDetailDTO(financialTransItem As IFinancialTransItem, row As DataRow, idx As Integer) As IFinancialTransDetail
        Throw New NotSupportedException("Journals are read by GetUnpostedJournal")
    End Function

End Class
