Imports System.Runtime.Serialization

Namespace Licence
''' <summary>
''' Every concrete activation must supply LicenceType and LicenceVersion, as RequestHolder does for
''' requests.
''' </summary>
<DataContract()> Public MustInherit Class ActivationHolder
    <DataMember()>
    Public MustOverride Property LicenceType As LicenceType
    <DataMember()>
    Public MustOverride Property LicenceVersion As Integer
End Class
End Namespace
