' FinancialBatchDTO storage by batch number: an existence test, a read, a save, a delete, a
' listing by batch type, and a check for an account item on a batch.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports System.Collections.Generic

Public Interface IFinanceBatchDAO
    Function Exist(ByVal batchno As String) As Boolean
    Function GetBatch(ByVal batch As String) As FinancialBatchDTO
    Sub DeleteBatch(ByVal batch As String)
    Sub SaveBatch(ByVal financialBatch As FinancialBatchDTO)
    Function GetBatchesForType(ByVal batchType As String) As IEnumerable(Of FinancialBatchDTO)
    ''' <summary>
    ''' Returns a String rather than a Boolean, so callers read text from the result.
    ''' </summary>
    Function ItemExistsOnBatch(ByVal accountNo As String, ByVal itemNo As String, ByVal checkBatch As String, ByVal excludeBatch As Boolean) As String
End Interface
