' Inserts, counts and reads NLTranDTO records; the count is a Long keyed by posting code.
Imports Prilelia.IxleVo.Finance.Types
Imports System.Collections.Generic

Namespace Data.GL
    Public Interface INLtranDAO
        Sub Insert(ByVal nlTran As Types.NLTranDTO)
        Function CountTransactions(PostingCode As String) As Long
        ''' <summary>
        ''' Visual Basic names are case-insensitive, so NLtranDTO here is the same type as NLTranDTO
        ''' in Insert.
        ''' </summary>
        Function GetData(ByVal journalNo As String, ByVal isTransactionGroup As Boolean) As List(Of Types.NLtranDTO)
    End Interface
End Namespace
