' Base for validators that handle one analysis code type on a journal detail line.
' InternalValidate loads that type's settings, lets the subclass copy the header's code onto the
' line if configured, then, when detail validation is on, checks any non-blank code against
' NLAnalysisCodeDAO.
Imports Prilelia.IxleVo.Finance.Types.avSys
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Detail

    Public MustInherit Class BaseJournalDetailAnalysisCodeValidator
        Inherits Prilelia.IxleVo.NLJournals2.Validation.BaseJournalAnalysisCodeValidator(Of Finance.Types.GL.NLJournalDetailDTO)

        Protected MustOverride Sub CopyCodeFromHeader(headerAnalysisCodes As AnalysisCodesDTO, detailAnalysisCodes As AnalysisCodesDTO)

        Protected Overrides Function InternalValidate(journalDetailDTO As Finance.Types.GL.NLJournalDetailDTO) As Boolean

            Dim settings As DTO.NLAnalysisValidationSettingsDTO = NLTranCoDAO.GetSettings(CodeType)
            ' Skipped when the line has no parent journal; copying runs before the check so a code
            ' taken from the header is validated too.
            If settings.CopyDetailFromHeader AndAlso journalDetailDTO.NLJournalDTO IsNot Nothing Then
                CopyCodeFromHeader(journalDetailDTO.NLJournalDTO.AnalysisCodes, journalDetailDTO.AnalysisCodes)
            End If
            If settings.ValidateDetail Then
                Dim analysisCode As String = GetAnalysisCode(journalDetailDTO.AnalysisCodes)
                ' A blank or missing code passes.
                If Not String.IsNullOrWhiteSpace(analysisCode) Then
                    If Not NLAnalysisCodeDAO.Validate(CodeType, analysisCode) Then
                        AddMessage("InvalidDetailAnalysisCode")
                        Return False
                    End If

                End If
            End If

            Return True
        End Function

    End Class

End Namespace
