''' <summary>
''' Retrieve/save Multi-Company Audit Information
''' </summary>
''' <remarks></remarks>
Public Interface IMultiCompanyAuditDAO

    ''' <summary>
    ''' Generic List of MultiCompanyAuditTransactionDTO
    ''' </summary>
    ''' <returns>GenericList of MultiCompanyAuditTransactionDTO</returns>
    ''' <remarks></remarks>
    Function GetAuditTransactions() As IList(Of MultiCompanyAuditTransactionDTO)

    ''' <summary>
    ''' Returns Criteria for the List of MultiCompanyAuditTransactionDTO. 
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    Function GetAuditTransactions(ByVal source As String) As List(Of MultiCompanyAuditTransactionDTO)

    ''' <summary>
    ''' Returns the details on MultiCompanyAuditTransactionDTO based on ReferenceID
    ''' </summary>
    ''' <param name="referenceID"></param>
    ''' <returns></returns>
    Function GetAuditDetails(ByVal referenceID As String) As MultiCompanyAuditTransactionDTO

    ''' <summary>
    ''' Generic List for MultiCompanyAuditTransactionDTO 
    ''' </summary>
    ''' <param name="criteria">Auditcriteria is passed</param>
    ''' <returns>Generic List </returns>
    Function GetAuditTransactions(criteria As MultiCompanyAuditFilterCriteriaDTO) As IList(Of MultiCompanyAuditTransactionDTO)

    ''' <summary>
    ''' Insert audit data into MultiCompanyAudit
    ''' </summary>
    ''' <param name="auditDTO"></param>
    ''' <returns></returns>
    Function InsertMultiCompanyAudit(ByVal auditDTO As MultiCompanyAuditTransactionDTO) As Boolean

    ''' <summary>
    ''' Returns the Lastnumber CFDMAU_YY_MM_00000000
    ''' </summary>
    ''' <returns></returns>
    Function GetLastNumber() As String

    ''' <summary>
    ''' Checks if the ReferenceID is exsist or not
    ''' </summary>
    ''' <param name="referenceID">Referenceid</param>
    ''' <returns></returns>
    Function ReferenceIDExists(ByVal referenceID As String) As Boolean

    ''' <summary>
    ''' Returns the Row count for Audit Transaction
    ''' </summary>
    ''' <param name="criteria"></param>
    ''' <returns></returns>
    Function GetRowsCount(criteria As MultiCompanyAuditFilterCriteriaDTO) As Integer

End Interface
