' Lookup contract for CBBankDTO records by bank account number, with an existence check, a single
' fetch and a list of all banks.
Imports Prilelia.API.Types
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.Data

Namespace Data.CB
    Public Interface ICBBankDAO
        Function Exists(bankAccountNo As String) As Boolean
        Function GetData(bankAccountNo As String) As CBBankDTO
        Function GetBanks() As IList(Of CBBankDTO)
    End Interface
End Namespace
