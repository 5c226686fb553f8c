Namespace Validation
    ''' <summary>
    ''' Must be implemented by master record DTO validators...
    ''' </summary>
    Public Interface IMasterDTOValidator
        ''' <summary>
        ''' Names of the DTO properties this validator checks.
        ''' </summary>
        ReadOnly Property PropertiesValidated() As List(Of String)
    End Interface
End Namespace
