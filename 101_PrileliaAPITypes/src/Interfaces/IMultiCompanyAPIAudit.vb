' Records and queries multi-company audit transactions. Writing a header can hand back the
' reference ID through its ByRef parameter. That ID then drives validation, detail lookup and
' reference-number updates, while GetTransactions lists the transactions.
Namespace Interfaces
Public Interface IMultiCompanyAPIAudit
    Function WriteAuditMultiCompanyHeader(ByRef referenceID As String,
           [date] As Date, description As String, credits As Double,
           debits As Double) As Boolean

    Function Validate(referenceId As String) As Boolean

    Function GetTransactions() As Generic.IList(Of MultiCompanyReferenceDTO)

    Function GetMultiCompanyTransactionDetails(referenceId As String) As MultiCompanyReferenceDTO

    Function UpdateReferenceNumber(referenceId As String) As Boolean

End Interface
End Namespace
