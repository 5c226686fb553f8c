' Analysis-code check for detail lines that validates Code1 against code type A. Failures are
' reported under DetailAnalysisAInvalid. The base class handles the PLABCANAL switch, the lookup
' and the message.
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Enums
Namespace Validation.Detail
Public Class DetailAnalysisCodeAValidator
    Inherits AnalysisCodeBaseValidatorDetail
    Protected Overrides ReadOnly Property CodeType As analysisCodeType
        Get
            Return analysisCodeType.A
        End Get
    End Property

    Protected Overrides Function GetCode(analysisCodes As AnalysisCodesDTO) As Object
        Return analysisCodes.Code1
    End Function

    Protected Overrides ReadOnly Property MessageId As String
        Get
            Return "DetailAnalysisAInvalid"
        End Get
    End Property
End Class
End Namespace
