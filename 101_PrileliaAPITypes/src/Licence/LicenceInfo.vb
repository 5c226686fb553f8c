' A data contract describing one licence: its product, type, status, expiry, user count and
' whether the computer is authorised. UserDTO carries a list of these.
Imports System.Runtime.Serialization

Namespace Licence
<DataContract()>
Public Class LicenceInfo

    <DataMember()>
    Public Property AuthorisedComputer As Boolean
    <DataMember()>
    Public Property ExpiryDate As DateTime
    <DataMember()>
    Public Property ProductCode As String
    <DataMember()>
    Public Property LicenceID As Integer
    <DataMember()>
    Public Property LicenceType As LicenceType
    <DataMember()>
    Public Property NumberOfUsers As Int32
    <DataMember()>
    Public Property LicenceStatus As LicenceStatus

End Class
End Namespace
