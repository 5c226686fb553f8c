Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.IxleVo.Finance.Types.CE

''' <summary>
''' The exchange rates sheet (the ranges of RangeNames): a row per rate.
''' </summary>
Public Class ExchangeRatesExcelMetaDataSource
    Inherits MasterExcelMetaDataSourceBase(Of ExchangeRateBaseDTO)

    ''' <summary>
    ''' Each field is added with the ExchangeRateDTO lambda form, and every one is a detail field,
    ''' so the sheet has no header block and each rate fills one row.
    ''' </summary>
    Protected Overrides Sub DefineExcelMetadata(ByVal metaData As ExcelBasicMetaData)
        ' The key GroupNames.Detail is the group each field below names, so all seven columns sit
        ' under the "Exchange Rates" heading.
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup(GroupNames.Detail, "Exchange Rates"))
        With metaData.MetaDataFields
            .Add(Of ExchangeRateDTO)(Function(x) x.Base, HeadDetailInd.Detail, GroupNames.Detail, "Base Currency")
            ' Year and Period pass no heading argument, unlike the other five fields.
            .Add(Of ExchangeRateDTO)(Function(x) x.Year, HeadDetailInd.Detail, GroupNames.Detail)
            .Add(Of ExchangeRateDTO)(Function(x) x.Code, HeadDetailInd.Detail, GroupNames.Detail, "Currency")
            .Add(Of ExchangeRateDTO)(Function(x) x.Type, HeadDetailInd.Detail, GroupNames.Detail, "Currency Type")
            .Add(Of ExchangeRateDTO)(Function(x) x.Period, HeadDetailInd.Detail, GroupNames.Detail)
            .Add(Of ExchangeRateDTO)(Function(x) x.SpotDate, HeadDetailInd.Detail, GroupNames.Detail, "Spot Date")
            .Add(Of ExchangeRateDTO)(Function(x) x.ExchangeRate, HeadDetailInd.Detail, GroupNames.Detail, "Exchange Rate")
        End With
        ' The key range is set after the fields are added, and it names the currency code range.
        metaData.KeyRange = RangeNames.Code
    End Sub
End Class
