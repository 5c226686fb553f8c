' Holds settlement discount terms: a settle-by date, a percentage and a discount value, each
' optional.
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization

Namespace Financial
<DataContract()> _
Public Class SettlementDiscountDTO

    <DataMember()> _
    <DTOField("Settlement date")> _
    Public Property SettleByDate As DateTime?
    <DataMember()> _
    <DTOField("Settlement discount %")> _
    Public Property Percentage As Double?
    <DataMember()> _
    <DTOField("Settlement discount Value")> _
    Public Property DiscountValue As Double?
    ''' <summary>
    ''' It has no DataMember, so under this DataContract the serializer leaves Days out and a
    ''' received object keeps the default 0.
    ''' </summary>
    Public Property Days As Integer

End Class
End Namespace
