' Declares a delegate that maps a name to a list of ledger DTOs.
Namespace Prilelia.Excelerator.Sage200.Finance
Public Delegate Function TransactionResult(name As String) As List(Of Global.Prilelia.Sage200.Finance.Server.Types.LedgerDTO)
End Namespace
