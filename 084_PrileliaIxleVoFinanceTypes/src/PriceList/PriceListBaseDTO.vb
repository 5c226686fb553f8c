' Defines the price-list header in two layers. The non-generic base holds the account, price list
' code, currency and save and concurrency data, and leaves Mode for each concrete list type to
' fix. The generic layer adds a typed detail list and makes sure the list always points back to
' the header that owns it, which is how a detail row finds its header.
Imports System.Runtime.Serialization

Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core

Namespace PriceList
<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public MustInherit Class PriceListBaseDTO(Of T As {IParentList, New})
    Inherits PriceListBaseDTO

    ''' <summary>
    ''' Filled lazily by the getter or replaced by the setter; every path that stores a list also
    ''' calls SetParent.
    ''' </summary>
    Dim _priceListDetailList As T = Nothing

    <DataMember()>
    <DTOField("Price List Details", SpecialProperties.List)> _
    Public Property PriceListDetailList() As T
        Get
            ' The New constraint on T is what allows an empty list to be built here on first read.
            If _priceListDetailList Is Nothing Then
                _priceListDetailList = New T
                ' Linking the list back to this header lets each detail row resolve its header
                ' through its parent list.
                _priceListDetailList.SetParent(Me)
            End If
            Return _priceListDetailList
        End Get
        Set(ByVal value As T)
            _priceListDetailList = value
            ' SetParent is called on the incoming value, so the value assigned must not be
            ' Nothing.
            _priceListDetailList.SetParent(Me)
        End Set
    End Property


    ''' <summary>
    ''' Gives generic base-class code access to the detail rows without knowing T.
    ''' </summary>
    Public Overrides Property Children As IChildrenList
        Get
            Return PriceListDetailList
        End Get
        Set(value As IChildrenList)
            ' The children can only be replaced through PriceListDetailList, which is what keeps
            ' the parent link in place.
            Throw New NotImplementedException()
        End Set
    End Property
End Class

<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public MustInherit Class PriceListBaseDTO
    Inherits MainBusinessDTO


    <DataMember()>
    <DTOField("Supplier", 8)>
    Public Overridable Property Account As String


    <DataMember()>
    <DTOField("Supplier Name", SpecialProperties:=SpecialProperties.Command)>
    Public Overridable Property AccountName As String

    <DataMember()>
    <DTOField("Price List", 3)>
    Public Property PriceList As String

    <DataMember()>
    <DTOField("Price List Description")>
    Public Property PriceListDescription As String

    <DataMember()>
    <DTOField("Currency Code", 3)>
    Public Property CurrencyCode As String

    ''' <summary>
    ''' Not a DataMember, so it is not carried by the data contract serializer.
    ''' </summary>
    Public Property SaveOption As PriceListSaveOption

    ''' <summary>
    ''' Not a DataMember either, so a deserialized header arrives with no row stamp.
    ''' </summary>
    Public Property RowStamp() As Byte()


    ''' <summary>
    ''' Each concrete list fixes this value, which tells purchase and sales lists apart.
    ''' </summary>
    Public MustOverride ReadOnly Property Mode As EnumPriceListMode

End Class
End Namespace
