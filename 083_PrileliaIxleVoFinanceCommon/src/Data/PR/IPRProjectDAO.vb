' PRProjectDTO access by project code: an existence test, a single read, the full IList, and an
' update that returns a Boolean.
Imports Prilelia.IxleVo.Common.Types
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Data.PR
    Public Interface IPRProjectDAO
        Function Exist(ByVal project As String) As Boolean
        Function GetData(ByVal project As String) As PRProjectDTO
        Function GetAllData() As IList(Of PRProjectDTO)
        Function Update(prProjectDTo As PRProjectDTO) As Boolean
    End Interface
End Namespace
