' Describes one priced operation for a price list as a serializable record.
Imports System.Runtime.Serialization

Namespace PriceList
    ''' <summary>
    ''' DTO class for Operations
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.example/IxleVo")>
    Public Class OPServiceDTO
        <DataMember>
        Public Property Product() As String

        <DataMember>
        Public Property Description() As String

        <DataMember>
        Public Property Unit() As String

        ''' <summary>
        ''' ListPrice and Cost are nullable, so a missing price stays Nothing rather than becoming
        ''' 0.
        ''' </summary>
        <DataMember>
        Public Property ListPrice() As Decimal?

        <DataMember>
        Public Property Cost() As Decimal?
    End Class
End Namespace
