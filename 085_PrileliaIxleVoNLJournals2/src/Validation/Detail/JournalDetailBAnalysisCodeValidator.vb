' Specializes the shared analysis-code validator for the second analysis code. It reports Code2 in
' messages, identifies itself as AcctCode2, reads Code2 from an analysis-code set, and fills a
' blank detail Code2 from the header.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Detail
Public Class JournalDetailBAnalysisCodeValidator
    Inherits BaseJournalDetailAnalysisCodeValidator

    Protected Overrides Sub SetMessageParameters(nlJournalDTO As NLJournalDetailDTO)
        MessageParameters = {nlJournalDTO.AnalysisCodes.Code2}.ToList()
    End Sub

    Protected Overrides ReadOnly Property CodeType As analysisCodeType
        Get
            Return analysisCodeType.AcctCode2
        End Get
    End Property

    Protected Overrides Function GetAnalysisCode(codes As AnalysisCodesDTO) As String
        Return codes.Code2
    End Function

    Protected Overrides Sub CopyCodeFromHeader(headerAnalysisCodes As AnalysisCodesDTO, detailAnalysisCodes As AnalysisCodesDTO)
        ' A detail Code2 that is empty or whitespace takes the header value; any other value is
        ' kept.
        If String.IsNullOrWhiteSpace(detailAnalysisCodes.Code2) Then
            detailAnalysisCodes.Code2 = headerAnalysisCodes.Code2
        End If
    End Sub

End Class
End Namespace
