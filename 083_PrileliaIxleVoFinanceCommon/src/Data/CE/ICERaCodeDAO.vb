' Reads CeracodeDTO records, either one by retention code or all of them through the parameterless
' GetData overload.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data.CE
    Public Interface ICERaCodeDAO
        Function GetData(ByVal RetentionCode As String) As CeracodeDTO
        Function GetData() As List(Of CeracodeDTO)

    End Interface
End Namespace
