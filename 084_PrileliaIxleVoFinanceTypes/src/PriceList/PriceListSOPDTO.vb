' A header whose Mode always reports sales order pricing; its detail list type comes from the
' generic base.
Namespace PriceList
<System.Runtime.Serialization.DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListSOPDTO
    Inherits PriceListBaseDTO(Of PriceListSOPDetailDTOList)

    Private _Mode As EnumPriceListMode = EnumPriceListMode.SalesOrderPriceList
    Public Overrides ReadOnly Property Mode As EnumPriceListMode
        Get
            Return _Mode
        End Get
    End Property

End Class
End Namespace
