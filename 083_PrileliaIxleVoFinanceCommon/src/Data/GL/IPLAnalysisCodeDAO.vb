' Adds a settable UseDeptForAnalysis flag to IAnalysisCodeDAO.
Namespace Data.GL
    Public Interface IPLAnalysisCodeDAO
        Inherits IAnalysisCodeDAO

        Property UseDeptForAnalysis As Boolean
    End Interface
End Namespace
