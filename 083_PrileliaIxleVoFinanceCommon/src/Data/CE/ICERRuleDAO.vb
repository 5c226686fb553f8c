' Single-record lookup of CERRuleDTO by a round rule string; inheriting ICacheDataAccessed adds
' that interface's members to every implementer.
Imports Prilelia.API.Common.CodeTables
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data.CE
    Public Interface ICERRuleDAO
        Inherits ICacheDataAccessed

        Function GetData(roundrule As String) As CERRuleDTO
    End Interface
End Namespace
