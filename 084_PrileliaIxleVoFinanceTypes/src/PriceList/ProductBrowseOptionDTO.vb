' Carries a single browse option string.
Imports System.Runtime.Serialization

Namespace PriceList
<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class ProductBrowseOptionDTO

    <DataMember()>
    Public Property BrowseOption() As String

End Class
End Namespace
