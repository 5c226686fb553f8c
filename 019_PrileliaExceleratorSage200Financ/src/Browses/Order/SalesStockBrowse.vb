' Provides the stock item browse for sales order lines, built on the generic stock browse typed to
' order standard items. The caller supplies the data-fetching and column-metadata delegates plus a
' settings service and file name, and all of them are passed to the base class unchanged. This
' class only extends the map from order-line properties to stock item fields. After a pick, the
' sales nominal code, department, cost centre and sales price fill the matching line cells,
' alongside whatever the base class already maps.
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Sage200.Finance.Browses
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.DTO.Base.Models
Imports System.Collections.Generic
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Excelerator
Imports Prilelia.DTO.Base.MetaData

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order
Public Class SalesStockBrowse
    Inherits NewStockBrowse(Of OrderStandardItemDTO)

    ''' <summary>
    ''' getDataFunc turns browse arguments into rows, and metadataFunc describes the columns;
    ''' neither is used here directly.
    ''' </summary>
    Public Sub New(getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)),
                    metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)),
                    settingsService As ISettingsService,
                    settingsFileName As String)
        MyBase.New(getDataFunc, metadataFunc, settingsService, settingsFileName)
    End Sub

    Protected Overrides ReadOnly Property RangesAndFieldsToPopulate As Dictionary(Of String, String)
        Get
            ' The base mappings are taken first and the sales-specific ones are merged on top.
            ' Keys come from lambdas over OrderStandardItemDTO, not literal strings, and each
            ' value names a stock item schema field.
            Dim fields = MyBase.RangesAndFieldsToPopulate
            ' The unit price cell is filled from the stock item's sales price.
            Return MergeDictionary(fields,
                                   New Dictionary(Of String, String) From {
                                       {
                                           Utils.GetFullPropertyName(Of OrderStandardItemDTO)(Function(x) x.NominalAccountDTO.AccountReference),
                                           BrowseSchema.StockItemSchema.SalesNominalCode
                                       },
                                       {
                                           Utils.GetFullPropertyName(Of OrderStandardItemDTO)(Function(x) x.NominalAccountDTO.Department),
                                           BrowseSchema.StockItemSchema.SalesNominalDepartment
                                       },
                                       {
                                           Utils.GetFullPropertyName(Of OrderStandardItemDTO)(Function(x) x.NominalAccountDTO.CostCentre),
                                           BrowseSchema.StockItemSchema.SalesNominalCostCentre
                                       },
                                       {
                                           Utils.GetFullPropertyName(Of OrderStandardItemDTO)(Function(x) x.UnitPrice),
                                           BrowseSchema.StockItemSchema.SalesPrice
                                       }
                                   })
        End Get
    End Property
End Class
End Namespace
