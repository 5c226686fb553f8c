' Fetches one account as an AccountBaseDTO from its account string.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Types

Namespace Data
    Public Interface IAccountDAO

        Function GetAccount(account As String) As Prilelia.IxleVo.Finance.Types.Account.AccountBaseDTO

    End Interface
End Namespace
