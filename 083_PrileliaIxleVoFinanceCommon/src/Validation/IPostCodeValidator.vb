' A validator configured through account code, cost centre and full code properties, then run
' through Validate, which returns a Boolean.
Imports Prilelia.IxleVo.Finance.Types

Namespace Validation
    Public Interface IPostCodeValidator
        'configuration:
        Property AccountCode() As String
        Property CostCentreCode() As String
        Property CostCentre As StructuredCode
        Property FullCode() As String
        ''' <summary>
        ''' Every parameter is optional. The three structure arguments are typed Object, so any
        ''' value compiles, and type checks fall to the implementer.
        ''' </summary>
        Function Validate(Optional ByVal fullCode As String = "",
                          Optional ByVal codeStructure As Object = Nothing,
                          Optional ByVal accountCodeStructure As Object = Nothing,
                          Optional ByVal costCodeStructure As Object = Nothing) As Boolean
    End Interface
End Namespace
