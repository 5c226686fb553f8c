' Builds the purchase order side of the price list. A typed list holds the detail rows, a header
' binds that list through the generic base and reports purchase mode, and a wrapper holds several
' such headers as one array field.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace PriceList
<System.Runtime.Serialization.CollectionDataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListPOPDetailDTOList
    Inherits Core.BusinessListBase(Of PriceListPOPDetailDTO)

    ''' <summary>
    ''' Links the list to its header at construction, so its rows can reach the header before the
    ''' header's getter is ever read.
    ''' </summary>
    Public Sub New(parent As PriceListPOPDTO)
        SetParent(parent)
    End Sub

    ''' <summary>
    ''' Needed because the generic header base requires a parameterless constructor for T.
    ''' </summary>
    Public Sub New()

    End Sub
End Class

<System.Runtime.Serialization.DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListPOPDTO
    Inherits PriceListBaseDTO(Of PriceListPOPDetailDTOList)


    ''' <summary>
    ''' Always purchase mode, because nothing in the class writes to this field.
    ''' </summary>
    Private _Mode As EnumPriceListMode = EnumPriceListMode.PurchaseOrderPriceList
    Public Overrides ReadOnly Property Mode As EnumPriceListMode
        Get
            Return _Mode
        End Get
    End Property
End Class

<System.Runtime.Serialization.DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListPOPMainDTO
    Inherits BusinessDTO

    Private _priceListPop As List(Of PriceListPOPDTO)

    <System.Runtime.Serialization.DataMember()> _
    <DTOFieldArray("Purchase Order Processing", 5, SpecialProperties:=Attributes.SpecialProperties.Array)>
    Public Property PriceListPOPList As List(Of PriceListPOPDTO)
        Get
            ' Created on first read, so callers never receive Nothing from this getter.
            If _priceListPop Is Nothing Then
                _priceListPop = New List(Of PriceListPOPDTO)
            End If

            Return _priceListPop
        End Get
        Set
            _priceListPop = Value
        End Set
    End Property

End Class

End Namespace
