' Declares data access for register rows keyed by journal number, covering lookup, insertion with
' status and description, and deletion.
Imports Prilelia.IxleVo.Finance.Types

Namespace DAO
Public Interface INLJRegDAO
    Function Exist(journalNumber As String) As String
    Sub InsertRow(journalNumber As String, status As String, description As String)
    Sub DeleteForJournal(journalNumber As String)
    Function GetData(journalNumber As String) As NLJRegDTO
End Interface
End Namespace
