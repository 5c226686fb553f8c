' PRIntDDTo lookups keyed by code, component and one or two item codes; ICacheDataAccessed adds
' its members.
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Data.PR
    Public Interface IPRIntDDAO
        Inherits ICacheDataAccessed

        Function GetData(ByVal code As String, ByVal component As String, ByVal itemcode1 As String) As PRIntDDTo
        ''' <summary>
        ''' Differs from the other overload only by itemcode2, so the argument count picks which
        ''' overload runs.
        ''' </summary>
        Function GetData(ByVal code As String, ByVal component As String, ByVal itemcode1 As String, ByVal itemcode2 As String) As PRIntDDTo
    End Interface
End Namespace
