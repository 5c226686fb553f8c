' Sets up the shared header analysis-code validator for code C by giving it type C, reading Code3
' from the analysis codes and reporting HeaderAnalysisCInvalid.
Imports Prilelia.IxleVo.PLInvoice2.Validate.Item
Imports Prilelia.IxleVo.Finance.Types

Namespace Validation.Item

    'Validating Header C
    Public Class AnalysisCodeCValidatorHeader
        Inherits AnalysisCodeBaseValidatorHeader

        Protected Overrides ReadOnly Property CodeType As Finance.Types.analysisCodeType
            Get
                Return analysisCodeType.C
            End Get
        End Property

        Protected Overrides Function GetCode(analysisCodes As Finance.Types.Financial.AnalysisCodesDTO) As Object
            ' Code3 is the slot paired with type C; the A and B validators read Code1 and Code2.
            Return analysisCodes.Code3
        End Function

        Protected Overrides ReadOnly Property MessageId As String
            Get
                Return "HeaderAnalysisCInvalid"
            End Get
        End Property
    End Class
End Namespace
