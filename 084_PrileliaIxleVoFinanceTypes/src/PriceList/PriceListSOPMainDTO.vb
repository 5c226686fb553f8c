' Groups one customer's sales price lists under a single account. The list getter creates an empty
' list on first read, so new headers can be added without a null check; assigning Nothing only
' resets it, and the next read makes a new empty list.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core

Namespace PriceList
<System.Runtime.Serialization.DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListSOPMainDTO
    Inherits BusinessDTO

    <System.Runtime.Serialization.DataMember()> _
    <DTOField("Customer", 8)>
    Public Property Account As String

    <System.Runtime.Serialization.DataMember()> _
   <DTOField("Customer Name", SpecialProperties:=Attributes.SpecialProperties.Command)>
    Public Property AccountName As String

    Private _priceListSop As List(Of PriceListSOPDTO)

    <System.Runtime.Serialization.DataMember()> _
    <DTOFieldArray("Sales Order Processing", 5, SpecialProperties:=Attributes.SpecialProperties.Array)>
    Public Property PriceListSOPList As List(Of PriceListSOPDTO)
        Get
            If _priceListSop Is Nothing Then
                _priceListSop = New List(Of PriceListSOPDTO)
            End If

            Return _priceListSop
        End Get
        Set
            _priceListSop = Value
        End Set
    End Property

End Class
End Namespace
