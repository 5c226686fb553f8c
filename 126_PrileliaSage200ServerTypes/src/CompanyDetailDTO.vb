' Holds one company's name, four address lines, telephone, fax and email for data contract
' serialization; every property is a DataMember, so all eight values serialize.
Imports System.Runtime.Serialization

<DataContract()> _
Public Class CompanyDetailDTO

    <DataMember()> Public Property Name As String
    <DataMember()> Public Property Address1 As String
    <DataMember()> Public Property Address2 As String
    <DataMember()> Public Property Address3 As String
    <DataMember()> Public Property Address4 As String
    <DataMember()> Public Property TelephoneNo As String
    <DataMember()> Public Property Fax As String
    <DataMember()> Public Property Email As String

End Class
