' Describes the Excel layout for account codes. Each field is registered against a property of the
' account code DTO with a header label, a browse object and an earlier range name. Shared fields
' come from the base class, which is called midway, and the code is then named as the key range.
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.Shared
Imports Prilelia.IxleVo.Finance.Types.GL

Public Class AccountCodeExcelMetaDataSource
    Inherits AccountCodeCommonExcelMetaDataSource(Of AccountCodeDTO, AccountCodeBaseDTO)

    Protected Overrides Sub DefineExcelMetadata(metaData As ExcelBasicMetaData)
        metaData.HasDownloadOnlyRanges = False

        With metaData.MetaDataFields
            .Add(Of AccountCodeDTO)(Function(x) x.Code, HeadDetailInd.Both, "", "Account Code").BrowseObject = AccountCodeBrowse
            .Item(Of AccountCodeDTO)(Function(x) x.Code).PreviousVersionRangeName = "account_code"

            ' Called between the Adds so that the base fields come after Code in registration
            ' order.
            MyBase.DefineExcelMetadata(metaData)

            .Add(Of AccountCodeDTO)(Function(x) x.AllowCreate, HeadDetailInd.Both, "", "Allow Creation?").BrowseObject = YesNoBrowse
            .Item(Of AccountCodeDTO)(Function(x) x.AllowCreate).PreviousVersionRangeName = "create_flag"
            .Add(Of AccountCodeDTO)(Function(x) x.ShortDescription, HeadDetailInd.Both, "", "Short Description")
            .Item(Of AccountCodeDTO)(Function(x) x.ShortDescription).PreviousVersionRangeName = "short_description"
        End With

        metaData.KeyRange = ExUtils.GetFullPropertyName(Of AccountCodeDTO)(Function(x) x.Code)
    End Sub

End Class
