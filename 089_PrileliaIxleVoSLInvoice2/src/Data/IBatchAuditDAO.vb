' Contract for batch audit records: insert, update and delete take a whole record, while lookups
' use the batch number alone.
Imports Prilelia.IxleVo.Finance.Types

Namespace Data
    Public Interface IBatchAuditDAO
        Function Insert(bataud As BatchAuditDTO) As Boolean
        Function Update(plBataud As BatchAuditDTO) As Boolean
        Function Delete(plBataud As BatchAuditDTO) As Boolean
        Function Exist(batchNo As String) As Boolean
        Function GetData(batchNo As String) As BatchAuditDTO
    End Interface
End Namespace
