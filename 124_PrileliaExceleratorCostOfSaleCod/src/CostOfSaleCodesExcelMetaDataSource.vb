Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

''' <summary>
''' The cost of sale codes sheet: a row per code (sales and stock G/L categories) with its
''' description and its cost of sales, sales and stock accounts.
''' </summary>
Public Class CostOfSaleCodesExcelMetaDataSource
    Inherits MasterExcelMetaDataSourceBase(Of CostOfSaleCodesBaseDTO)

    Protected Overrides Sub DefineExcelMetadata(ByVal metaData As ExcelBasicMetaData)
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup(GroupName.COS, "Cost Of Sale Codes"))
        With metaData.MetaDataFields
            .Add(Of CostOfSaleCodesDTO)(Function(x) x.SalesGLCategory, HeadDetailInd.Detail, GroupName.COS, "Sales G/L Category")
            .Add(Of CostOfSaleCodesDTO)(Function(x) x.StockGLCategory, HeadDetailInd.Detail, GroupName.COS, "Stock G/L Category")
            .Add(Of CostOfSaleCodesDTO)(Function(x) x.Description, HeadDetailInd.Detail, GroupName.COS)
            .Add(Of CostOfSaleCodesDTO)(Function(x) x.CostOfSalesAccount, HeadDetailInd.Detail, GroupName.COS, "Cost of Sales Account")
            .Add(Of CostOfSaleCodesDTO)(Function(x) x.SalesAccount, HeadDetailInd.Detail, GroupName.COS, "Sales Account")
            .Add(Of CostOfSaleCodesDTO)(Function(x) x.StockAccount, HeadDetailInd.Detail, GroupName.COS, "Stock Account")
        End With
        metaData.KeyRange = ExUtils.GetFullPropertyName(Of CostOfSaleCodesDTO)(Function(x) x.SalesGLCategory)
    End Sub
End Class
