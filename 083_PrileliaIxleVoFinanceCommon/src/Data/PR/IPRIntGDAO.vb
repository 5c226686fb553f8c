' PRIntGDTo access by integration code, with an existence test and a single read, plus the members
' inherited from ICacheDataAccessed.
Imports Prilelia.API.Common.CodeTables
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Data.PR
    Public Interface IPRIntGDAO
        Inherits ICacheDataAccessed

        Function Exist(ByVal integrationCode As String) As Boolean
        Function GetData(ByVal integrationCode As String) As PRIntGDTo

    End Interface
End Namespace
