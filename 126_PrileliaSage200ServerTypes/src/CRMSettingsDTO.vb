' Serializable connection settings: an address, a user name and password, and a flag for whether
' the connector is used.
Imports System.Runtime.Serialization

<DataContract()>
Public Class CRMSettingsDTO

    <DataMember()>
    Public Property URL() As String

    <DataMember()>
    Public Property UserName() As String

    <DataMember()>
    Public Property Password() As String

    <DataMember()>
    Public Property UseConnector() As Boolean

End Class
