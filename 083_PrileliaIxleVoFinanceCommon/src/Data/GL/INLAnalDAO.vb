' NLAnalDTO access keyed by journal, page and line strings, with an insert and a delete that
' removes by journal alone.
Imports Prilelia.IxleVo.Finance.Types

Namespace Data.GL
    Public Interface INLAnalDAO
        Function GetData(ByVal journal As String, ByVal pageNo As String, ByVal lineNo As String) As NLAnalDTO
        Sub Insert(ByVal nlAnal As Types.NLAnalDTO)
        Sub DeleteJournal(ByVal Journal As String)
    End Interface
End Namespace
