Imports Prilelia.IxleVo.Finance.Types.ValueObjects.RVS

Public Interface IRVSValidator
    ''' <summary>
    ''' Tells whether a value is allowed for the given RVS type.
    ''' </summary>
    Function Allowed(ByVal rvsType As String, ByVal value As String) As Boolean
End Interface
