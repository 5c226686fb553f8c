' Single lookup of a ControlAccountDTO from type, account type, short name and currency strings.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data
    Public Interface IControlAccountDAO
        Function GetControlAccount(ByVal type As String, ByVal accountType As String, ByVal shortName As String, ByVal currency As String) As ControlAccountDTO
    End Interface
End Namespace
