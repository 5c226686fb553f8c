' Specializes the shared analysis-code validator for the third analysis code. It reports Code3 in
' messages, identifies itself as AcctCode3, reads Code3 from an analysis-code set, and fills a
' blank detail Code3 from the header.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Detail
Public Class JournalDetailCAnalysisCodeValidator
    Inherits BaseJournalDetailAnalysisCodeValidator

    Protected Overrides Sub SetMessageParameters(nlJournalDTO As NLJournalDetailDTO)
        MessageParameters = {nlJournalDTO.AnalysisCodes.Code3}.ToList()
    End Sub

    Protected Overrides ReadOnly Property CodeType As analysisCodeType
        Get
            Return analysisCodeType.AcctCode3
        End Get
    End Property

    Protected Overrides Function GetAnalysisCode(codes As AnalysisCodesDTO) As String
        Return codes.Code3
    End Function

    Protected Overrides Sub CopyCodeFromHeader(headerAnalysisCodes As AnalysisCodesDTO, detailAnalysisCodes As AnalysisCodesDTO)
        ' A detail Code3 that is empty or whitespace takes the header value; any other value is
        ' kept.
        If String.IsNullOrWhiteSpace(detailAnalysisCodes.Code3) Then
            detailAnalysisCodes.Code3 = headerAnalysisCodes.Code3
        End If
    End Sub

End Class
End Namespace
