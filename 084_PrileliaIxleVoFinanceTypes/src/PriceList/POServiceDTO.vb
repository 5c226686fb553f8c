' A serializable result row that pairs a service code with its description, unit, last price and
' cost, where the prices may be absent.
Namespace PriceList
<Runtime.Serialization.DataContract(Namespace := "http://www.prilelia.co.uk/IxleVo")>
Public Class POServiceDTO

    <Runtime.Serialization.DataMember()> _
    Public Property Service() As String

    <Runtime.Serialization.DataMember()> _
    Public Property Description() As String

    <Runtime.Serialization.DataMember()> _
    Public Property Unit() As String

    ''' <summary>
    ''' Nullable so a service with no recorded price serializes as an empty value rather than zero.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
    Public Property LastPrice() As Decimal?

    <Runtime.Serialization.DataMember()> _
    Public Property Cost() As Decimal?

End Class
End Namespace
