' Analysis-code check for detail lines that validates Code3 against code type C. Failures are
' reported under DetailAnalysisCInvalid. The base class handles the PLABCANAL switch, the lookup
' and the message.
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Enums
Namespace Validation.Detail
Public Class DetailAnalysisCodeCValidator
    Inherits AnalysisCodeBaseValidatorDetail
    Protected Overrides ReadOnly Property CodeType As analysisCodeType
        Get
            Return analysisCodeType.C
        End Get
    End Property

    Protected Overrides Function GetCode(analysisCodes As AnalysisCodesDTO) As Object
        Return analysisCodes.Code3
    End Function

    Protected Overrides ReadOnly Property MessageId As String
        Get
            Return "DetailAnalysisCInvalid"
        End Get
    End Property
End Class
End Namespace
