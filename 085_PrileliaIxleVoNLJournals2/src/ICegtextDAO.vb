' Declares storage of a journal's extended text. Text can be read as a string-keyed dictionary,
' either directly or by sequence number, saved one record at a time, or deleted per journal.
' Header or detail text can also be split into ExtendedTextDTO records.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types

Public Interface ICegtextDAO
    Function GetData(journalnumber As String) As Dictionary(Of String, ExtendedTextDTO)
    Function GetDataBasedOnSequenceNo(journalnumber As String) As Dictionary(Of String, ExtendedTextDTO)
    Function SaveData(extText As ExtendedTextDTO) As Boolean
    Function SplitExtendedHeaderText(transItem As IFinancialTransItem) As ExtendedTextDTO
    Function SplitExtendedDetailText(transDetail As IFinancialTransDetail, jrnNumber As String, iPageCnt As Integer, iLineCnt As Integer, slash As String) As ExtendedTextDTO
    Sub DeleteForJournal(journalNo As String)
End Interface
