' Sets up the shared header analysis-code validator for code A by giving it type A, reading Code1
' from the analysis codes and reporting HeaderAnalysisAInvalid.
Imports Prilelia.IxleVo.PLInvoice2.Validate.Item
Imports Prilelia.IxleVo.Finance.Types

Namespace Validation.Item

    'Validating Header A
    Public Class AnalysisCodeAValidatorHeader
        Inherits AnalysisCodeBaseValidatorHeader

        Protected Overrides ReadOnly Property CodeType As Finance.Types.analysisCodeType
            Get
                Return analysisCodeType.A
            End Get
        End Property

        Protected Overrides Function GetCode(analysisCodes As Finance.Types.Financial.AnalysisCodesDTO) As Object
            ' Code1 is the slot paired with type A; the B and C validators read Code2 and Code3.
            Return analysisCodes.Code1
        End Function

        Protected Overrides ReadOnly Property MessageId As String
            Get
                Return "HeaderAnalysisAInvalid"
            End Get
        End Property
    End Class
End Namespace
