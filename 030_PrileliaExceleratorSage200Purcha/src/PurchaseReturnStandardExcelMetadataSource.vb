' Ties the standard Excel metadata source to the purchase return base, header and detail DTO
' types. It sets the header description prefix when constructed and overrides landed-cost handling
' with an empty body.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.DTO.Base.Models

Namespace Prilelia.Excelerator.Sage200.PurchaseOrder
Public Class PurchaseReturnStandardExcelMetadataSource
    Inherits StandardExcelMetadataSource(Of POReturnBaseDTO, POReturnDTO, POReturnDetailDTO)

    Public Sub New()
        HeaderDescriptionPreFix = "Return"
    End Sub

    ''' <summary>
    ''' Auto-implemented override, so the prefix set in the constructor lives in this class's own
    ''' backing field.
    ''' </summary>
    Protected Overrides Property HeaderDescriptionPreFix As String

    ''' <summary>
    ''' Empty body, so no landed-cost metadata is added for returns.
    ''' </summary>
    Protected Overrides Sub AddLandedCost(metaData As ExcelBasicMetaData)
    End Sub

End Class
End Namespace
