' WCF service contract that reports the running Sage version and build numbers, and whether it is
' 2013-or-later or online.
Imports System.ServiceModel

<ServiceContract(Namespace:="http://services.example")>
Public Interface ISageDetailsProvider
    <OperationContract()>
    Function IsSage2013AndHigher() As Boolean
    <OperationContract()>
    Function SageVersion() As Integer
    <OperationContract()>
    Function SageBuildVersion() As Integer
    <OperationContract()>
    Function IsSageOnline() As Boolean
End Interface
