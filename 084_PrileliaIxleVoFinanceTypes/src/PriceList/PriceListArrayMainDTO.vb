' Top-level record for one product or service code, carrying its purchase order and sales order
' price lists as nested complex arrays. Both nested getters create an empty container on first
' read, so callers can add entries straight away without a null check.
Imports System.Runtime.Serialization
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace PriceList
<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListArrayMainDTO
    Inherits MainBusinessDTO

    ''' <summary>
    ''' MainKey marks this code as the identifying field of the record.
    ''' </summary>
    <DataMember()>
    <DTOField("Product / Service Code", 20, SpecialProperties:=SpecialProperties.MainKey)>
    Public Property ProductServiceCode As String

    <DataMember()>
    <DTOField("Product Description", SpecialProperties:=SpecialProperties.Command)>
    Public Property ProductDescription As String

    <DataMember()>
    <DTOField("Standard Price")>
    Public Property StandardPrice As Double?

    ''' <summary>
    ''' Stays Nothing until PriceListPOP is first read or assigned.
    ''' </summary>
    Private _pricelistPopMainDto As PriceListPOPMainDTO

    <DataMember()>
    <DTOField("POP Price List", SpecialProperties.Array Or SpecialProperties.IsComplexType)>
    Public Property PriceListPOP() As PriceListPOPMainDTO
        Get
            ' Assigning Nothing through the setter only resets the field, and the next read hands
            ' back a new empty container.
            If _pricelistPopMainDto Is Nothing Then
                _pricelistPopMainDto = New PriceListPOPMainDTO
            End If

            Return _pricelistPopMainDto
        End Get
        Set
            _pricelistPopMainDto = Value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern as the purchase order field, kept separately so the two lists never share
    ''' an instance.
    ''' </summary>
    Private _pricelistSopMainDto As PriceListSOPMainDTO

    <DataMember()>
    <DTOField("SOP Price List", SpecialProperties.Array Or SpecialProperties.IsComplexType)>
    Public Property PriceListSOP() As PriceListSOPMainDTO
        Get
            If _pricelistSopMainDto Is Nothing Then
                _pricelistSopMainDto = New PriceListSOPMainDTO
            End If

            Return _pricelistSopMainDto
        End Get
        Set
            _pricelistSopMainDto = Value
        End Set
    End Property

End Class
End Namespace
