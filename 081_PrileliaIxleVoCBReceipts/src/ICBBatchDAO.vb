' Cash book batch data access: extends the shared finance batch contract with a bank account list
' and an audit read for one batch number.
Imports Prilelia.IxleVo.Finance.[Common]
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Data

Public Interface ICBBatchDAO
    Inherits IFinanceBatchDAO
    Function GetAccounts() As List(Of CBBankDTO)
    Function GetCBAudit(batchno As String) As CBBatchAudDTO

End Interface
