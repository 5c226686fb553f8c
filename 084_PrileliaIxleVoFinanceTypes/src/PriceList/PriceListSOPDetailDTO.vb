' Two concrete detail rows that fix Mode to sales or purchase, which in turn chooses the Key
' layout inherited from PriceListDetailDTO.
Namespace PriceList
<System.Runtime.Serialization.DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListSOPDetailDTO
    Inherits PriceListDetailDTO

    Private _Mode As EnumPriceListMode = EnumPriceListMode.SalesOrderPriceList
    Public Overrides ReadOnly Property Mode As EnumPriceListMode
        Get
            Return _Mode
        End Get
    End Property
End Class

<System.Runtime.Serialization.DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListPOPDetailDTO
    Inherits PriceListDetailDTO
    ''' <summary>
    ''' Returns the constant directly rather than through a field.
    ''' </summary>
    Public Overrides ReadOnly Property Mode As EnumPriceListMode
        Get
            Return EnumPriceListMode.PurchaseOrderPriceList
        End Get
    End Property

End Class
End Namespace
