' Describes the Excel layout for posting codes. It combines the code, account code and cost centre
' with a description formula and a project flag, each mapped to its earlier range name. Base-class
' fields are inserted midway, one of them is then adjusted, and the code becomes the key range.
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.NLPC2.Browse
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.Shared
Imports Prilelia.IxleVo.Finance.Types.GL

Public Class PostingCodeExcelMetaDataSource
    Inherits AccountCodeCommonExcelMetaDataSource(Of PostingCodeDTO, PostingCodeBaseDTO)
    ''' <summary>
    ''' Read when the layout is defined, so it must be set beforehand for the code field to get a
    ''' browse.
    ''' </summary>
    Public Property PostingCodeBrowse() As PostingCodeBrowse

    Protected Overrides Sub DefineExcelMetadata(metaData As ExcelBasicMetaData)
        metaData.HasDownloadOnlyRanges = False

        With metaData.MetaDataFields
            .Add(Of PostingCodeDTO)(Function(x) x.Code).BrowseObject = PostingCodeBrowse
            .Item(Of PostingCodeDTO)(Function(x) x.Code).PreviousVersionRangeName = "nominal_code"
            .Add(Of PostingCodeDTO)(Function(x) x.AccountCode, HeadDetailInd.Both, "", "Account Code")
            .Item(Of PostingCodeDTO)(Function(x) x.AccountCode).PreviousVersionRangeName = "account_code"
            .Add(Of PostingCodeDTO)(Function(x) x.CostCentre, HeadDetailInd.Both, "", "Cost Centre")
            .Item(Of PostingCodeDTO)(Function(x) x.CostCentre).PreviousVersionRangeName = "cost_centre"

            MyBase.DefineExcelMetadata(metaData)

            .Add(Of PostingCodeDTO)(Function(x) x.DescriptionFormula, HeadDetailInd.Both, "", "Description Formula")
            With .Item(Of PostingCodeDTO)(Function(x) x.DescriptionFormula)
                .PreviousVersionRangeName = "description_formula"
                .Tooltip = "This will be used to build a posting code description from the cost centre and the account code"
            End With
            ' CurrencyCode is not added here, so this relies on the base call above having
            ' registered it; its browse object is removed.
            .Item(Of PostingCodeDTO)(Function(x) x.CurrencyCode).BrowseObject = Nothing

            .Add(Of PostingCodeDTO)(Function(x) x.ProjectFlag, HeadDetailInd.Both, "", "Project Acc?")
            .Item(Of PostingCodeDTO)(Function(x) x.ProjectFlag).PreviousVersionRangeName = "project_flag"
        End With

        ' Set after the base call, so this decides the key.
        metaData.KeyRange = ExUtils.GetFullPropertyName(Of PostingCodeDTO)(Function(x) x.Code)
    End Sub

End Class
