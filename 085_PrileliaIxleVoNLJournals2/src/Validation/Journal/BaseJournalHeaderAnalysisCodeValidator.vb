' Checks one header analysis code of a journal against the stored codes, but only when the
' settings for that code type ask for header validation. Subclasses choose the code through
' CodeType and GetAnalysisCode.
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Common.Messaging
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Journal
    Public MustInherit Class BaseJournalHeaderAnalysisCodeValidator
        Inherits BaseJournalAnalysisCodeValidator(Of NLJournalDTO)


        Protected Overrides Function InternalValidate(ByVal nlJournalDTO As NLJournalDTO) As Boolean

            Dim transAC As IAnalysisCodes = nlJournalDTO.AnalysisCodes
            Dim analCodeSettings As DTO.NLAnalysisValidationSettingsDTO
            analCodeSettings = NLTranCoDAO.GetSettings(CodeType)
            ' Settings are read per code type, so when ValidateHeader is off the code is not
            ' checked and the journal passes.
            If analCodeSettings.ValidateHeader Then
                Dim analysisCode As String
                analysisCode = GetAnalysisCode(nlJournalDTO.AnalysisCodes)
                ' A blank or whitespace-only code counts as absent and is accepted.
                If Not String.IsNullOrWhiteSpace(analysisCode) Then
                    If Not NLAnalysisCodeDAO.Validate(CodeType, analysisCode) Then
                        AddMessage("InvalidAnalysisCode")
                        Return False
                    End If
                End If
            End If
            Return True
        End Function


    End Class
End Namespace
