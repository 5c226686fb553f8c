' Checks a journal's three analysis codes. InternalValidate tests every code without stopping
' early and adds a separate message for each one that holds non-blank text, so a journal can
' collect up to three messages. SetMessageParameters passes the three codes, in order, as the
' message arguments.
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.NLJournals2.Validation.Journal
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial

Public Class AnalysisCodeValidator
    Inherits JournalValidator

    Protected Overrides Sub SetMessageParameters(nlJournalDTO As NLJournalDTO)
        MessageParameters = New String() {nlJournalDTO.AnalysisCodes.Code1, nlJournalDTO.AnalysisCodes.Code2, nlJournalDTO.AnalysisCodes.Code3}.ToList()
    End Sub


    ''' <summary>
    ''' A code that is Nothing, empty or only whitespace passes. Any of the three failing makes the
    ''' result False.
    ''' </summary>
    Protected Overrides Function InternalValidate(objectToValidate As NLJournalDTO) As Boolean
        Dim result = True

        If objectToValidate.AnalysisCodes.Code1 IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.AnalysisCodes.Code1) Then
            AddMessage("InvalidAnalysisCode1")
            result = False
        End If
        If objectToValidate.AnalysisCodes.Code2 IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.AnalysisCodes.Code2) Then
            AddMessage("InvalidAnalysisCode2")
            result = False
        End If

        If objectToValidate.AnalysisCodes.Code3 IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.AnalysisCodes.Code3) Then
            AddMessage("InvalidAnalysisCode3")
            result = False
        End If

        Return result
    End Function

End Class
