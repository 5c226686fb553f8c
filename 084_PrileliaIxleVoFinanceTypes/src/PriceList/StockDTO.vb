' A serializable stock item with code, descriptions, unit and optional price and cost.
Imports System.Runtime.Serialization

Namespace PriceList
<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class StockDTO
    <DataMember()>
    Public Property Product() As String

    <DataMember()>
    Public Property Description() As String

    ''' <summary>
    ''' Nullable, so an item with no price can be told apart from one priced at zero.
    ''' </summary>
    <DataMember()>
    Public Property Price() As Decimal?

    <DataMember()>
    Public Property Cost() As Decimal?
    <DataMember()>
    Public Property Unit() As String

    <DataMember()>
    Public Property Alpha() As String

End Class
End Namespace
