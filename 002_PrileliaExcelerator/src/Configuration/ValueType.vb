' Lists the value kinds Boolean (0), String (1) and Numeric (2); inside this namespace the name
' hides System.ValueType.
Namespace Prilelia.Excelerator.Configuration
Public Enum ValueType
    [Boolean] = 0
    [String]
    [Numeric]
End Enum

End Namespace
