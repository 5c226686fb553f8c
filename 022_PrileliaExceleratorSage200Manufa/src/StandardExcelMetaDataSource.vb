' Extends the stock Excel metadata source with Sage 200 manufacturing settings, registering each
' as a header-level field of StockDto, read through its ManufacturingDTO. The three browse
' properties supply lookup lists for three of those fields. They must be set before
' DefineModuleMetadata runs, because their values are copied into the fields when the fields are
' registered.
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Types


Namespace Prilelia.Excelerator.Sage200.Manufacturing
Public Class StandardExcelMetaDataSource
    Inherits Excelerator.Sage200.Stock.StandardExcelMetadataSource


    ''' <summary>
    ''' Lookup list for the MRP component replenishment location field.
    ''' </summary>
    Public Property ComponentReplenishmentsBrowse As Prilelia.Excelerator.Browses.IBrowse

    ''' <summary>
    ''' Lookup list for the MRP recommendation location field.
    ''' </summary>
    Public Property RecommendationLocationsBrowse As Prilelia.Excelerator.Browses.IBrowse

    ''' <summary>
    ''' Lookup list for the MRP replenishment option field.
    ''' </summary>
    Public Property ReplenishmentRulesBrowse As Prilelia.Excelerator.Browses.IBrowse

    Protected Overrides Sub DefineModuleMetadata(ByVal metaData As ExcelBasicMetaData)
        ' Keeps the inherited stock field definitions, so the lines below only add the
        ' manufacturing ones.
        MyBase.DefineModuleMetadata(metaData)

        ' Each field names a property path into StockDto.ManufacturingDTO, is marked HEAD, is
        ' grouped under Manufacturing, and carries the label shown to the user.
        With metaData.MetaDataFields
            'Manufacturing
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.CanCancelWorksOrders, HeadDetailInd.HEAD, Manufacturing, "Can Cancel Work Orders(Y/N)?")
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.CanCancelPurchaseOrders, HeadDetailInd.HEAD, Manufacturing, "Can Cancel Purchase Orders(Y/N)?")
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.AggregateDays, HeadDetailInd.HEAD, Manufacturing, "Aggregate Demand (dyas)")
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.Linked, HeadDetailInd.HEAD, Manufacturing, "Allow Linked Under MRP(Y/N)?")
            ' The browse property's value is read at this moment, so a browse assigned after this
            ' method has run is not attached to this field.
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.RecommendationLocation, HeadDetailInd.HEAD, Manufacturing, "MRP Recommendation Location").BrowseObject = RecommendationLocationsBrowse
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.ReplenishmentLocation, HeadDetailInd.HEAD, Manufacturing, "MRP Component Replenishment").BrowseObject = ComponentReplenishmentsBrowse

            'Works Order Batching Rules
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.WorksOrderBatchMaxQty, HeadDetailInd.HEAD, Manufacturing, "Max. Batch Size")
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.ApplyReorderLevelAfterMaximum, HeadDetailInd.HEAD, Manufacturing, "Reapply Reorder Rule(Y/N)?")

            'MRP
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.MrpReplenishmentRulesType, HeadDetailInd.HEAD, Manufacturing, "MRP Replenishment Option").BrowseObject = ReplenishmentRulesBrowse
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.MrpReplenishmentMultipleValue, HeadDetailInd.HEAD, Manufacturing, "Multiple Quantity")
            .Add(Of StockDto)(Function(x) x.ManufacturingDTO.ReplenishmentHorizonDays, HeadDetailInd.HEAD, Manufacturing, "Replenishment Horizon(days)")
        End With
    End Sub
End Class
End Namespace
