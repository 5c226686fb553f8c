' Gives an object read-only access to its AnalysisCodesDTO; the detail and item interfaces both
' inherit it.
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Financial
Public Interface IContainAnalysis

    ReadOnly Property AnalysisCodes As AnalysisCodesDTO

End Interface
End Namespace
