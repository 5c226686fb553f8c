Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types

Namespace Prilelia.Excelerator.Sage200.Finance.SOP
    ''' <summary>
    ''' Binds the generic metadata source to the sales order types: the base order DTO, the full
    ''' order DTO and the order item DTO, whose properties become the extra detail fields below.
    ''' </summary>
    Public Class StandardExcelMetadataSource
        Inherits StandardExcelMetadataSource(Of SalesOrderBaseDTO, SalesOrderDTO, SalesOrderItemDTO)

        ''' <summary>
        ''' Starts from whatever the base class produces and adds to it, so its result holds every
        ''' base field plus three item fields.
        ''' </summary>
        Public Overrides Function GetMetaData() As ExcelBasicMetaData

            ' Extends the base metadata rather than replacing it, so base fields keep their
            ' settings.
            Dim result = MyBase.GetMetaData
            Dim metadatafields As ExcelBasicMetaDataList = result.MetaDataFields
            ' Adds three detail fields to the header/detail group. Each is flagged
            ' QuantityCannotBeSetBelowZero, including Complete.
            metadatafields.Add(Of SalesOrderItemDTO)(Function(d) d.DespatchReceiptQuantity, _headerDetail, OrderHeaderDetail).SpecialProperties = ExcelSpecialProperties.QuantityCannotBeSetBelowZero
            metadatafields.Add(Of SalesOrderItemDTO)(Function(d) d.InvoiceCreditQuantity, _headerDetail, OrderHeaderDetail).SpecialProperties = ExcelSpecialProperties.QuantityCannotBeSetBelowZero
            metadatafields.Add(Of SalesOrderItemDTO)(Function(d) d.Complete, _headerDetail, OrderHeaderDetail).SpecialProperties = ExcelSpecialProperties.QuantityCannotBeSetBelowZero
            ' Returns the base result object with the three detail fields added to its field list.
            Return result

        End Function

    End Class
End Namespace
