' Declares a lookup that fetches one retention type record by its type string.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data.CE
    Public Interface ICEratypeDAO

        Function GetData(ByVal type As String) As CEraTypeDTO

    End Interface
End Namespace
