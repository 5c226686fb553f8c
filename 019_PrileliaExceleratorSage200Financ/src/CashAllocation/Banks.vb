' Adapts the sales ledger bank browse for allocation sheets. Bank rows come from the ledger
' allocation API, and the chosen bank's code and name are written into the T-typed columns at the
' target row.
Imports Prilelia.Excelerator.Sage200.Browses.SL
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.CashAllocation
    Public Class Banks(Of T As BankAllocationBaseDTO)
        Inherits Browses.SL.Banks

        Property LedgerAllocationAPI As ILedgerAllocationAPI

        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As BankDTO)
            ' Id goes to the BankCode column and Name to BankName, both on row useIndex.
            SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x) x.BankCode, resultSet.Id)
            SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x) x.BankName, resultSet.Name)
        End Sub

        Protected Overrides Function GetData() As IList(Of BankDTO)
            ' LedgerAllocationAPI must be assigned before data is requested.
            Return LedgerAllocationAPI.GetBanks()
        End Function

    End Class

End Namespace
