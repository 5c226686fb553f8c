' Declares WCF operations that return the active company name and the active user's name and
' number.
Imports System.ServiceModel

Public Interface ICurrentUserDetails
    <OperationContract()>
    Function GetActiveCompanyName() As String
    <OperationContract()>
    Function ActiveUserName() As String
    <OperationContract()>
    Function ActiveUserNumber() As Integer

End Interface
