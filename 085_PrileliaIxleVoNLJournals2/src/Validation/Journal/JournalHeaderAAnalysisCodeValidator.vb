' Validates the first header analysis code (Code1) through the shared base check, supplying Code1
' as the code type and as the code read from the journal.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Journal
    Public Class JournalHeaderAAnalysisCodeValidator
        Inherits BaseJournalHeaderAnalysisCodeValidator


        ''' <summary>
        ''' The message parameter list holds only the Code1 value, so messages for this check can
        ''' show the code that was tested.
        ''' </summary>
        Protected Overrides Sub SetMessageParameters(ByVal nlJournalDTO As NLJournalDTO)
            MessageParameters = New String() {nlJournalDTO.AnalysisCodes.Code1}.ToList()
        End Sub

        Protected Overrides ReadOnly Property CodeType As analysisCodeType
            Get
                Return analysisCodeType.Code1
            End Get
        End Property

        Protected Overrides Function GetAnalysisCode(ByVal codes As AnalysisCodesDTO) As String
            Return codes.Code1
        End Function
    End Class
End Namespace
