' Contract for testing whether a credit category exists through system keys.
Namespace Data
    Public Interface IValidCreditCategory
        Function Exists(ByVal category As String) As Boolean
        Property SystemKeyDAO As Prilelia.IxleVo.Common.Types.Interfaces.ISystemKeyDAO
    End Interface
End Namespace
