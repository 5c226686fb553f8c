' Reads a ControlAccountDTO from section, account type, transaction type and currency, and tests
' whether a section has a given account type.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data
    Public Interface ICEContDAO
        Function ReadCECont(ByVal sectn As String, ByVal accounttype As String, ByVal trasactiontype As String, ByVal curr As String) As ControlAccountDTO
        Function AccountTypeExists(ByVal Section As String, ByVal AccountType As String) As Boolean
    End Interface
End Namespace
