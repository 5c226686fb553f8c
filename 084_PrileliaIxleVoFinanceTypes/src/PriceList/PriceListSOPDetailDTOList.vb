' A typed sales detail row list that can be linked to its header when it is constructed.
Imports Prilelia.DTO.Base

Namespace PriceList
<System.Runtime.Serialization.CollectionDataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class PriceListSOPDetailDTOList
    Inherits Core.BusinessListBase(Of PriceListSOPDetailDTO)

    Public Sub New(parent As PriceListSOPDTO)
        SetParent(parent)
    End Sub

    ''' <summary>
    ''' Needed because the generic header base requires a parameterless constructor for T.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
End Namespace
