' Ties the generic standard Excel metadata source to the purchase order base, header and detail
' DTO types, adding one browse field and nothing else.
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header

Namespace Prilelia.Excelerator.Sage200.PurchaseOrder
Public Class POStandardExcelMetadataSource
    Inherits StandardExcelMetadataSource(Of PurchaseOrderBaseDTO, PurchaseOrderDTO, PurchaseOrderDetailDTO)

    Dim browseObj As Prilelia.Excelerator.Browses.IBrowse
End Class
End Namespace
