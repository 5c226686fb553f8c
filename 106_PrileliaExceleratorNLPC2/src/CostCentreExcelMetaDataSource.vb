' Describes how cost centre records are laid out for Excel. DefineExcelMetadata registers eleven
' CostCentreDTO properties as metadata fields, some with captions and two with browse objects. It
' links each field to an older named range and makes Code the key range. The two browse properties
' must be set before the metadata is defined, because they are read at that point.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.Excelerator.IxleVo.Finance.Browse
Imports Prilelia.Excelerator.NLPC2.Browse

Public Class CostCentreExcelMetaDataSource
    Inherits MasterExcelMetaDataSourceBase(Of CostCentreBaseDTO)

    ''' <summary>
    ''' Assigned to the Code field's BrowseObject when DefineExcelMetadata runs, so a later change
    ''' does not reach that field.
    ''' </summary>
    Public Property CostCentreBrowse As CostCentreBrowse
    ''' <summary>
    ''' Read the same way for the Currency field, so it must be set before the metadata is defined.
    ''' </summary>
    Public Property CurrencyCodeBrowse As CurrencyCode

    Protected Overrides Sub DefineExcelMetadata(ByVal metaData As Types.MetaData.ExcelBasicMetaData)

        metaData.HasDownloadOnlyRanges = False

        With metaData.MetaDataFields
            ' Each field is added first and then fetched again by the same lambda through Item to
            ' set PreviousVersionRangeName, so every Item call must follow its Add.
            .Add(Of CostCentreDTO)(Function(x) x.Code).BrowseObject = CostCentreBrowse
            .Item(Of CostCentreDTO)(Function(x) x.Code).PreviousVersionRangeName = "cost_centre"

            ' The fourth argument is the caption shown for the field; fields added without it take
            ' whatever default Add supplies.
            .Add(Of CostCentreDTO)(Function(x) x.AlphaCode, , , "Alpha Code")
            .Item(Of CostCentreDTO)(Function(x) x.AlphaCode).PreviousVersionRangeName = "alpha_code"

            .Add(Of CostCentreDTO)(Function(x) x.ShortDescription, , , "Short Description")
            .Item(Of CostCentreDTO)(Function(x) x.ShortDescription).PreviousVersionRangeName = "short_description"

            .Add(Of CostCentreDTO)(Function(x) x.Description)
            .Item(Of CostCentreDTO)(Function(x) x.Description).PreviousVersionRangeName = "description"

            .Add(Of CostCentreDTO)(Function(x) x.Analysis1, , , "Analysis 1")
            .Item(Of CostCentreDTO)(Function(x) x.Analysis1).PreviousVersionRangeName = "analysis_1"

            .Add(Of CostCentreDTO)(Function(x) x.Analysis2, , , "Analysis 2")
            .Item(Of CostCentreDTO)(Function(x) x.Analysis2).PreviousVersionRangeName = "analysis_2"

            .Add(Of CostCentreDTO)(Function(x) x.Analysis3, , , "Analysis 3")
            .Item(Of CostCentreDTO)(Function(x) x.Analysis3).PreviousVersionRangeName = "analysis_3"

            .Add(Of CostCentreDTO)(Function(x) x.Comments)
            .Item(Of CostCentreDTO)(Function(x) x.Comments).PreviousVersionRangeName = "comments"

            .Add(Of CostCentreDTO)(Function(x) x.AllowCreate, , , "Allow creation?")
            .Item(Of CostCentreDTO)(Function(x) x.AllowCreate).PreviousVersionRangeName = "create_flag"

            .Add(Of CostCentreDTO)(Function(x) x.Suspended, , )
            .Item(Of CostCentreDTO)(Function(x) x.Suspended).PreviousVersionRangeName = "status"

            .Add(Of CostCentreDTO)(Function(x) x.CurrencyCode, , , "Currency").BrowseObject = CurrencyCodeBrowse
            .Item(Of CostCentreDTO)(Function(x) x.CurrencyCode).PreviousVersionRangeName = "currency_code"
        End With

        ' The key is Code's full property name, which ties it to the first field registered above.
        metaData.KeyRange = Global.Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of CostCentreDTO)(Function(x) x.Code)

    End Sub


End Class
