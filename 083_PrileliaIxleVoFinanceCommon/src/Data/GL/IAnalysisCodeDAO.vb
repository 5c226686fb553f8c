' Validates and lists analysis codes by analysisCodeType, returning CECenacodeDTO rows. Two
' read-write DAO properties let a caller set the code and type lookups.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data.GL
    Public Interface IAnalysisCodeDAO
        Function Validate(ByVal codeType As analysisCodeType, ByVal analysisCode As String) As Boolean
        Function GetAnalysisCodes(ByVal analysisCode As analysisCodeType) As List(Of CECenacodeDTO)
        Property CECenacodeDAO As ICECenacodeDAO
        Property CECenatypeDAO As ICECenatypeDAO
    End Interface
End Namespace
