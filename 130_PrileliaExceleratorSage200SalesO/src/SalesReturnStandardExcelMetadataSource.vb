' Adapts the inherited standard sales-order Excel metadata to sales returns. GetMetaData first
' takes the metadata the base class builds, then edits it: it relabels fields and groups, adds
' return-specific fields and swaps document browses. The empty overrides of the range and date
' hooks leave those hooks contributing no entries for returns.
Imports System.Linq.Expressions
Imports Prilelia.Excelerator.Sage200.Finance.SOP
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types.SalesOrder

Namespace Prilelia.Excelerator.Sage200.SalesOrder

    Partial Public Class SalesReturnStandardExcelMetadataSource
        Inherits Sage200.Finance.SOP.StandardExcelMetadataSource(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.ReturnBaseDTO, Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO, Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail.ReturnItemDTO)

        ''' <summary>
        ''' Prefix for header descriptions; "Return" in place of the base class's value.
        ''' </summary>
        Protected Overrides Property HeaderDescriptionPreFix As String = "Return"


        Public Overrides Function GetMetaData() As ExcelBasicMetaData
            Dim list = MyBase.GetMetaData()

            ' The group must exist before the two fields below, which name "SalesOrderDetails" as
            ' their group key.
            list.GroupHeadingsList.Add(New ExcelDisplayGroup("SalesOrderDetails", "Sales Order Details(Download only)"))
            ' Relabels an existing group, found by the inherited OrderDeliveryAddress key, because
            ' a return's address is where goods come from.
            list.GroupHeadingsList(OrderDeliveryAddress).Description = "Return From Address"

            Dim metalist = list.MetaDataFields
            ' Document-number lookups now browse returns instead of the base class's browse.
            metalist.Item(Function(x As Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO) x.DocumentNo).BrowseObjectFunc = AddressOf CreateSalesReturnsBrowse

            ' Header-level field holding the linked sales order number, with a sales order browse
            ' attached to the newly added entry.
            metalist.Add(Function(x As Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO) x.ReturnsSalesOrderNo, HeadDetailInd.Head, "SalesOrderDetails", "Order no.").BrowseObjectFunc = AddressOf CreateSalesOrderBrowse
            ' Detail-level counterpart giving each return line's ordered quantity.
            metalist.Add(Function(x As Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail.ReturnItemDTO) x.ReturnsSalesOrderQty, HeadDetailInd.Detail, "SalesOrderDetails", "Order qty")

            metalist.Item(Function(x As Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO) x.OnHold).Description = "Return On Hold(Y/N)"

            ' The same text serves as both range heading and column description.
            With metalist.Item(Function(x As Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO) x.Name)
                .RangeHeading = "Return taken by"
                .Description = "Return taken by"
            End With

            With metalist.Item(Function(x As Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO) x.SupplyFrom)
                .RangeHeading = "Return to"
                .Description = "Return to"
            End With

            list.TypeNameMap.Clear()
            metalist = Nothing
            Return list
        End Function

        ''' <summary>
        ''' Fulfilment is not shown for returns.
        ''' </summary>
        Protected Overrides ReadOnly Property ShowFulfilment As Boolean = False

        ''' <summary>
        ''' This and the following empty overrides replace the base class's additions with nothing.
        ''' </summary>
        Protected Overrides Sub AddPaymentsRanges(ByVal metaData As Global.Prilelia.Excelerator.MetaData.ExcelBasicMetaData)
        End Sub

        Protected Overrides Sub AddDeliveryDates(ByVal metaData As Global.Prilelia.Excelerator.MetaData.ExcelBasicMetaData)
        End Sub

        Protected Overrides Sub AddSalesOrderRanges(ByVal metaData As Global.Prilelia.Excelerator.MetaData.ExcelBasicMetaDataList)
        End Sub

        Protected Overrides Sub AddDetailDeliveryDates(ByVal metadataList As Global.Prilelia.Excelerator.MetaData.ExcelBasicMetaDataList)
        End Sub

        ''' <summary>
        ''' No order-status ranges are added for returns.
        ''' </summary>
        Protected Overrides Sub AddOrderStatusRanges(ByVal metaData As Global.Prilelia.Excelerator.MetaData.ExcelBasicMetaData)
        End Sub

    End Class

End Namespace
