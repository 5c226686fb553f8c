Public Enum analysisCodeType
    EAnalysisA
    EAnalysisB
    EAnalysisC
    EAnalysisD
    EAnalysisE
    EAnalysisF
    ''' <summary>
    ''' EAnalysisA to EAnalysisF run 0 to 5, so the explicit 7 and 8 leave 6 unused.
    ''' </summary>
    IsHeader = 7
    IsDetail = 8
End Enum
