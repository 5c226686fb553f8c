''' <summary>
''' Names the six analysis slots EAnalysisA to EAnalysisF, valued 0 to 5, plus aliases that resolve
''' to those same values and two markers outside that range.
''' </summary>
Public Enum analysisCodeType
    EAnalysisA
    EAnalysisB
    EAnalysisC
    EAnalysisD
    EAnalysisE
    EAnalysisF
    ' The same slots under the names the ledgers use.
    A = EAnalysisA
    B = EAnalysisB
    C = EAnalysisC
    acA = EAnalysisA
    acB = EAnalysisB
    acC = EAnalysisC
    AcctCode1 = EAnalysisA
    AcctCode2 = EAnalysisB
    AcctCode3 = EAnalysisC
    Code1 = EAnalysisA
    Code2 = EAnalysisB
    Code3 = EAnalysisC
    Code4 = EAnalysisD
    Code5 = EAnalysisE
    ''' <summary>
    ''' The analysisCodeN and CodeN names both map N to slot N-1; for example, Code4 is EAnalysisD,
    ''' value 3.
    ''' </summary>
    analysisCode1 = EAnalysisA
    analysisCode2 = EAnalysisB
    analysisCode3 = EAnalysisC
    analysisCode4 = EAnalysisD
    analysisCode5 = EAnalysisE
    ''' <summary>
    ''' accountType takes slot A, which shifts the userAnalysis names one slot along: userAnalysis1
    ''' is EAnalysisB, value 1.
    ''' </summary>
    accountType = EAnalysisA
    userAnalysis1 = EAnalysisB
    userAnalysis2 = EAnalysisC
    userAnalysis3 = EAnalysisD
    userAnalysis4 = EAnalysisE
    ''' <summary>
    ''' The values 7 and 8 lie outside 0 to 5, so these markers never equal an analysis slot; no
    ''' name here uses 6.
    ''' </summary>
    IsHeader = 7
    IsDetail = 8
End Enum
