Imports System.Runtime.Serialization

Namespace Interfaces
''' <summary>
''' A multi-company transaction recorded by IMultiCompanyAPIAudit, with the company batches it
''' was posted to.
''' </summary>
<DataContract()>
Public Class MultiCompanyReferenceDTO
    <DataMember()>
    Public Property ReferenceID As String
    <DataMember()>
    Public Property Description As String
    <DataMember()>
    Public Property [Date] As Date
    <DataMember()>
    Public Property Details As New List(Of MultiCompanyReferenceDetailDTO)
End Class

''' <summary>
''' One company's batch within a multi-company transaction.
''' </summary>
<DataContract()>
Public Class MultiCompanyReferenceDetailDTO
    <DataMember()>
    Public Property Company As String
    <DataMember()>
    Public Property ReferenceNo3 As String
End Class
End Namespace
