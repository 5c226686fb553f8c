' IAnalysisCodeDAO plus a Validate overload that takes only the code string.
Namespace Data.GL
    Public Interface ISLAnalysisCodeDAO
        Inherits IAnalysisCodeDAO

        ''' <summary>
        ''' Overloads is needed because this shares its name with the inherited Validate(codeType,
        ''' analysisCode).
        ''' </summary>
        Overloads Function Validate(ByVal analysisCode As String) As Boolean
    End Interface
End Namespace
