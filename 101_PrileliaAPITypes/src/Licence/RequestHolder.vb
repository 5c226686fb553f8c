' An abstract data-contract base for licence requests, where each subclass must supply the licence
' type and version.
Imports System.Runtime.Serialization

Namespace Licence
<DataContract()> Public MustInherit Class RequestHolder
    <DataMember()>
    Public MustOverride Property LicenceType As LicenceType
    <DataMember()>
    Public MustOverride Property LicenceVersion As Integer
End Class
End Namespace
