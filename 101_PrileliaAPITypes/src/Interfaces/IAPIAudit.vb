' Declares audit header writing in two overloads: a short form with two references and a gross
' value, and a longer form that adds a third reference and a multi-company reference ID.
Namespace Interfaces
Public Interface IAPIAudit
    Function WriteAuditHeader(auditEvent As String, reference1 As String, reference2 As String, grossValue As Double) As Boolean
    Function WriteAuditHeader(auditEvent As String, reference1 As String, reference2 As String, reference3 As String, multiCompanyReferenceID As String, grossValue As Double) As Boolean
End Interface
End Namespace
