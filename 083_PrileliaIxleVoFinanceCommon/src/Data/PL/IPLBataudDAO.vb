' Same shape as IBatchAuditDAO but over PLBataudDTO: DTO-based insert, update and delete return a
' Boolean, and lookups go by batch number.
Imports Prilelia.IxleVo.Finance.Types


Namespace Data.PL
    Public Interface IPLBataudDAO
        Function Insert(ByVal plBataud As PLBataudDTO) As Boolean
        Function Update(ByVal plBataud As PLBataudDTO) As Boolean
        Function Delete(ByVal plBataud As PLBataudDTO) As Boolean
        Function Exist(ByVal batchNo As String) As Boolean
        function GetData(ByVal batchoNo As String) As PLBataudDTO
    End Interface
End Namespace
