' BatchAuditDTO persistence. Insert, update and delete take the whole DTO and report success as a
' Boolean, while existence checks and reads go by batch number.
Imports Prilelia.IxleVo.Finance.Types

Namespace Data
    Public Interface IBatchAuditDAO
        Function Insert(ByVal bataud As BatchAuditDTO) As Boolean
        Function Update(ByVal plBataud As BatchAuditDTO) As Boolean
        Function Delete(ByVal plBataud As BatchAuditDTO) As Boolean
        Function Exist(ByVal batchNo As String) As Boolean
        Function GetData(ByVal batchNo As String) As BatchAuditDTO
    End Interface
End Namespace
