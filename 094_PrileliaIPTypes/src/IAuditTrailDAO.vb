''' <summary>
''' Defines data access for the audit trail. Reads return audit transactions as arrays, a list or a
''' DataSet, several of them taking a where string, and the last audit date as a nullable Date.
''' Writes add a transaction built from an IAudit, and detail rows of old and new field values keyed
''' by a header Guid.
''' </summary>
Public Interface IAuditTrailDAO
    Sub UpdateAuditConfig(ByVal mAuditBusinessService() As AuditBusinessService)
    Function GetAuditTransactions() As AuditTransInterface()
    Function GetUserAudit() As AuditTransInterface()
    Function GetAuditConfig() As AuditBusinessService()
    Function GetAuditTransactionsByServiceName(ByVal sWhere As String) As AuditTransInterface()
    Function GetAuditTransactions(ByVal sWhere As String) As DataSet
    Function GetAuditFieldsById(ByVal sId As String) As AuditTransInterface()
    Function GetLastAuditDate(ByVal serviceName As String, ByVal eventID As String) As Date?
    Function GetMultiCompanyAuditTransactions(ByVal referenceId As String) As IList(Of AuditTransInterface)
    Function InsertAuditTransaction(ByVal auditTransaction As IAudit) As String
    Sub InsertIntoAuditDetail(ByVal HeaderID As Guid, ByVal Field As String, ByVal Oldvalue As String, ByVal NewValue As String)
End Interface
