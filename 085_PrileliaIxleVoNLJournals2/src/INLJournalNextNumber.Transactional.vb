' Extends INextBatchNumber with a journal type and a next-number call that Spring runs inside a
' declarative transaction.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common
Imports Spring.Transaction.Interceptor

Public Interface INLJournalNextNumber
    Inherits INextBatchNumber
    <Transaction()> _
    Function NextNumberInTransaction() As String
    Property JournalType() As String
End Interface
