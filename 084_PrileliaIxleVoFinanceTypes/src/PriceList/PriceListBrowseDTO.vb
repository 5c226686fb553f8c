Imports System.Runtime.Serialization

Namespace PriceList
''' <summary>
''' Browse row for choosing a price list. It holds codes and a description only, with no detail
''' lines.
''' </summary>
<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListBrowseDTO

    <DataMember()>
    Public Property Code() As String

    <DataMember()>
    Public Property CurrencyCode() As String

    <DataMember()>
    Public Property Description() As String

    <DataMember()>
    Public Property Account() As String

End Class
End Namespace
