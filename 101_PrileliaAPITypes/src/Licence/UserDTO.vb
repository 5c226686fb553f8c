' A data contract for a user sent in licence requests and activations. It carries identity,
' computer details, the licences held and the last signature date. Licences and ComputerHash are
' not created here, so they stay Nothing until set.
Imports System.Runtime.Serialization

Namespace Licence
<DataContract()> Public Class UserDTO
    <DataMember()>
    Public Property ID As Integer
    <DataMember()>
    Public Property FirstName As String
    <DataMember()>
    Public Property LastName As String
    <DataMember()>
    Public Property Email As String
    <DataMember()>
    Public Property ComputerID As Integer
    <DataMember()>
    Public Property LicenceMethodName As String

    <DataMember()>
    Public Property Licences As List(Of LicenceInfo)
    <DataMember()>
    Public Property LastSignatureDate As Date
    <DataMember()>
    Public Property ComputerHash As List(Of String)
    <DataMember()>
    Public Property NumberOfUsers As Int32
End Class
End Namespace
