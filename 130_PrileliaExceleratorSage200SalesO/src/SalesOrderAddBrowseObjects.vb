Imports Prilelia.Excelerator.Sage200.Browses.SOP
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header

Namespace Prilelia.Excelerator.Sage200.SalesOrder

    ''' <summary>
    ''' The lookups of a sales order, quotation or return sheet; orders and quotations also take
    ''' the delivery date pickers.
    ''' </summary>
    Public Class SalesOrderAddBrowseObjects(Of THeader As SalesOrderDTOBase, TDetail As SalesOrderItemDTO)
        Inherits SOPAddBrowseObject(Of THeader, TDetail)

        Private ReadOnly _deliveryDates As Boolean

        Public Sub New(objectsParams As ISOAddBrowseObjectsParams(Of THeader, TDetail), deliveryDates As Boolean)
            MyBase.New(objectsParams)
            _deliveryDates = deliveryDates
        End Sub

        Public Overrides Sub AddBrowseObjects(exMetaDataList As List(Of ExcelMetaDataField))
            MyBase.AddBrowseObjects(exMetaDataList)
            If _deliveryDates Then AddOrderOnlyDate(exMetaDataList)
        End Sub
    End Class

End Namespace
