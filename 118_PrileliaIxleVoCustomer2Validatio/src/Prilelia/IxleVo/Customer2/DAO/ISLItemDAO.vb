' Interface for an existence check keyed by a single string.
Imports Prilelia.IxleVo.Customer2.Validation
Namespace Global.Prilelia.IxleVo.Customer2.DAO
    Public Interface ISLItemDAO
        Function Exists(ByVal customer As String) As Boolean
    End Interface
End Namespace
