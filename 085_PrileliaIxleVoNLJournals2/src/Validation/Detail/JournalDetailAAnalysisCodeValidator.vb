' Specializes the shared analysis-code validator for the first analysis code. It reports Code1 in
' messages, identifies itself as AcctCode1, reads Code1 from an analysis-code set, and fills a
' blank detail Code1 from the header.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Detail
Public Class JournalDetailAAnalysisCodeValidator
    Inherits BaseJournalDetailAnalysisCodeValidator

    Protected Overrides Sub SetMessageParameters(nlJournalDTO As NLJournalDetailDTO)
        MessageParameters = {nlJournalDTO.AnalysisCodes.Code1}.ToList()
    End Sub

    Protected Overrides ReadOnly Property CodeType As analysisCodeType
        Get
            Return analysisCodeType.AcctCode1
        End Get
    End Property

    Protected Overrides Function GetAnalysisCode(codes As AnalysisCodesDTO) As String
        Return codes.Code1
    End Function

    Protected Overrides Sub CopyCodeFromHeader(headerAnalysisCodes As AnalysisCodesDTO, detailAnalysisCodes As AnalysisCodesDTO)
        ' A detail Code1 that is empty or whitespace takes the header value; any other value is
        ' kept.
        If String.IsNullOrWhiteSpace(detailAnalysisCodes.Code1) Then
            detailAnalysisCodes.Code1 = headerAnalysisCodes.Code1
        End If
    End Sub

End Class
End Namespace
