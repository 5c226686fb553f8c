' Builds the Excel sheet layout for nominal ledger journals by adjusting the field list produced
' by the shared financial-transaction metadata source. GetMetaData takes the base list, removes
' two fields, adds journal header and detail fields, and sets headings, browse objects and a
' PreviousVersionRangeName for each field. The empty hook overrides and the relabelled item-number
' and value fields change what the base contributes. The six browse properties are read only while
' GetMetaData runs, so a caller must assign them before calling it. AddGroupHeadings registers
' every group key that the added fields refer to.
Imports Prilelia.IxleVo.Finance.Types.GL

Public Class NLJournalsExcelMetaDataSource
    Inherits IxleVo.Finance.FinancialTransItemMetaDataSource(Of NLJournalDTO, NLJournalDetailDTO)

    ''' <summary>
    ''' One browse object serves all three header analysis codes (Code1 to Code3); the detail
    ''' analysis codes use NLDetailAnalysisCodesBrowse instead.
    ''' </summary>
    Public Property NLHeaderAnalysisCodesBrowse As Browse.NLHeaderAnalysisCodes

    Public Property NLDetailAnalysisCodesBrowse As Browse.NLDetailAnalysisCodes

    ''' <summary>
    ''' Attached to the header ActionIndicator field in GetMetaData; if it is still Nothing at that
    ''' point, the field gets no browse object.
    ''' </summary>
    Public Property ActionIndicatorBrowse As Browse.ActionIndicatorBrowse

    Public Property YearIndicatorBrowse As Browse.YearIndicatorBrowse

    ''' <summary>
    ''' Attached to the detail TransCurrencyCode field, while CurrencyTypeBrowse goes to
    ''' TransCurrencyType; both are read when GetMetaData builds the fields.
    ''' </summary>
    Public Property CurrencyCodeBrowse As IxleVo.Finance.Browse.CurrencyCode

    Public Property CurrencyTypeBrowse As IxleVo.Finance.Browse.CurrencyType

    ''' <summary>
    ''' Keeps the field the base builds and changes only its column heading, so every other setting
    ''' from the base stays as it is.
    ''' </summary>
    Protected Overrides Function CreateItemNoRange() As Types.MetaData.ExcelBasicMetaDataField
        Dim itemNoField = MyBase.CreateItemNoRange()
        itemNoField.RangeHeading = "Jrn No."
        Return itemNoField
    End Function

    ''' <summary>
    ''' The same key is used as the group for both extended-text fields and for the display group
    ''' added in AddGroupHeadings, so all three stay linked through this one constant.
    ''' </summary>
    Public Const ExtendedTextGroup As String = "da0583"

    ''' <summary>
    ''' Overridden with an empty body, so whenever the base calls this hook no account-number field
    ''' is added to the list.
    ''' </summary>
    Protected Overrides Sub AddAccountNumber(metaDataList As Types.MetaData.ExcelBasicMetaDataList)

    End Sub

    ''' <summary>
    ''' Empty on purpose in effect: no current non-recoverable VAT field is contributed through this
    ''' hook.
    ''' </summary>
    Protected Overrides Sub AddCurrNonRecoverableVAT(metaDataList As Types.MetaData.ExcelBasicMetaDataList)

    End Sub

    ''' <summary>
    ''' Empty, so this hook adds no user-total field for journals.
    ''' </summary>
    Protected Overrides Sub AddUserTotal(metaDataList As Types.MetaData.ExcelBasicMetaDataList)

    End Sub

    ''' <summary>
    ''' Like CreateItemNoRange, this reuses the base field and only relabels its column heading as
    ''' "Value".
    ''' </summary>
    Protected Overrides Function CreateTransactionValue() As Types.MetaData.ExcelBasicMetaDataField
        Dim value = MyBase.CreateTransactionValue()
        value.RangeHeading = "Value"
        Return value
    End Function

    ''' <summary>
    ''' Used as the heading of the "ItemGroup" display group in AddGroupHeadings.
    ''' </summary>
    Protected Overrides ReadOnly Property ItemGroupName As String
        Get
            Return "Journal"
        End Get
    End Property

    Public Overrides Function GetMetaData() As Types.MetaData.ExcelBasicMetaData
        ' The base call must come first, because the removals and the Item lookups on base fields
        ' below need those fields to exist already.
        Dim sheetMetaData = MyBase.GetMetaData()
        Dim metaDataList = sheetMetaData.MetaDataFields

        ' Removed from the header; the year is carried instead by YearIndicator, which is added
        ' below and later mapped to the "year" range.
        metaDataList.Remove(Of NLJournalDTO)(Function(x) x.TransYear)

        metaDataList.Remove(Of NLJournalDetailDTO)(Function(x) x.VATAmount)

        ' Unlike the header-only fields that follow, Description is added as HeaderDetail.
        metaDataList.Add(Of NLJournalDTO)(Function(x) x.Description, Types.MetaData.HeadDetailInd.HeaderDetail, "ItemGroup")

        With metaDataList.Add(Of NLJournalDTO)(Function(x) x.ActionIndicator, Types.MetaData.HeadDetailInd.HeaderOnly, "ItemGroup")
            .BrowseObject = ActionIndicatorBrowse
            .RangeHeading = "Action Ind."
        End With

        With metaDataList.Add(Of NLJournalDTO)(Function(x) x.YearIndicator, Types.MetaData.HeadDetailInd.HeaderOnly, "ItemGroup")
            .BrowseObject = YearIndicatorBrowse
            .RangeHeading = "Year Ind."
        End With

        metaDataList.Add(Of NLJournalDTO)(Function(x) x.GroupIndicator, Types.MetaData.HeadDetailInd.HeaderOnly, "ItemGroup").RangeHeading = "Group Ind."
        metaDataList.Add(Of NLJournalDTO)(Function(x) x.JournalType, Types.MetaData.HeadDetailInd.HeaderOnly, "ItemGroup").RangeHeading = "Journal Type"

        With metaDataList.Add(Of NLJournalDTO)(Function(x) x.ExpiryDate, Types.MetaData.HeadDetailInd.HeaderOnly, "ItemGroup")
            .RangeHeading = "Expiry Date"
            .BrowseObject = DateBrowse
        End With

        metaDataList.Add(Of NLJournalDTO)(Function(x) x.Source2, Types.MetaData.HeadDetailInd.HeaderOnly, "ItemGroup")

        ' The four-argument Add takes an explicit label as its last argument, so the header and
        ' detail extended-text fields can share one property name and still be told apart.
        metaDataList.Add(Of NLJournalDTO)(Function(x) x.ExtendedLongText, Types.MetaData.HeadDetailInd.HeaderOnly, ExtendedTextGroup, "Extended Header Text")
        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.ExtendedLongText, Types.MetaData.HeadDetailInd.DetailOnly, ExtendedTextGroup, "Extended Detail Text")

        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.BaseRepExcRate, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")
        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.BaseReptFixRateInd, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")
        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.TransBaseExcRate, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")
        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.TransBaseFixRateInd, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")

        ' Item looks up a field already in the list, here the one built by CreateTransactionValue.
        ' Its Description is set to match the relabelled heading.
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.TransactionValue).Description = "Value"
        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.LocalValue, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")
        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.ReportingValue, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")
        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.RevalueStat, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")

        ' The field is kept in a variable so its heading and browse object can be set after Add;
        ' the With blocks above do the same thing.
        Dim currencyType = metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.TransCurrencyType, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")
        currencyType.RangeHeading = "Currency Type"
        currencyType.BrowseObject = CurrencyTypeBrowse

        Dim currencyCode = metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.TransCurrencyCode, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")
        currencyCode.RangeHeading = "Currency Code"
        currencyCode.BrowseObject = CurrencyCodeBrowse

        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.DebitValue, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")
        metaDataList.Add(Of NLJournalDetailDTO)(Function(x) x.CreditValue, Types.MetaData.HeadDetailInd.DetailOnly, "DetailGroup")

        ' Added from NLJournalBaseDTO with no group key (Nothing), unlike the other added fields.
        ' The last argument gives its label.
        Dim companyField = metaDataList.Add(Of NLJournalBaseDTO)(Function(x) x.Company, Types.MetaData.HeadDetailInd.HeaderOnly, Nothing, "Sage Company")
        ' The same string serves as the browse column and as the previous-version range name set
        ' below.
        companyField.BrowseColumn = "sage_company"
        ' AddDownloadOnly is False, so the company column is not treated as download-only.
        ' (002's C# field has no AddDownloadOnly: its fields are never download-only by themselves.)
        'companyField.AddDownloadOnly = False
        companyField.PreviousVersionRangeName = "sage_company"

        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.GoodsVATIndicator).Description = "Goods VAT Indicator"


        ' Every Item lookup from here down needs its field to exist, either from the base or from
        ' an Add above. Moving these lines above the Adds would look up fields that are not yet in
        ' the list.
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.ItemNo).PreviousVersionRangeName = "journal_number"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.Description).PreviousVersionRangeName = "narrative"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.TransPeriod).PreviousVersionRangeName = "period"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.YearIndicator).PreviousVersionRangeName = "year"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.ExpiryDate).PreviousVersionRangeName = "expiry_date"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.Dated).PreviousVersionRangeName = "journal_date"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.ActionIndicator).PreviousVersionRangeName = "action"

        ' Code1 to Code3 on the header all share NLHeaderAnalysisCodesBrowse; only the previous
        ' range names differ (analysis_1 to analysis_3).
        With metaDataList.Item(Of NLJournalDTO)(Function(x) x.AnalysisCodes.Code1)
            .BrowseObject = NLHeaderAnalysisCodesBrowse
            .PreviousVersionRangeName = "analysis_1"
        End With

        With metaDataList.Item(Of NLJournalDTO)(Function(x) x.AnalysisCodes.Code2)
            .BrowseObject = NLHeaderAnalysisCodesBrowse
            .PreviousVersionRangeName = "analysis_2"
        End With

        With metaDataList.Item(Of NLJournalDTO)(Function(x) x.AnalysisCodes.Code3)
            .BrowseObject = NLHeaderAnalysisCodesBrowse
            .PreviousVersionRangeName = "analysis_3"
        End With

        metaDataList.Item(Of NLJournalDTO)(Function(x) x.JournalType).PreviousVersionRangeName = "journal_type"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.ExtendedLongText).PreviousVersionRangeName = "extended_text"

        ' The same assignment as a few lines above; the value ends up "journal_type" either way.
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.JournalType).PreviousVersionRangeName = "journal_type"




        metaDataList.Item(Of NLJournalDTO)(Function(x) x.Source2).PreviousVersionRangeName = "source2"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.GroupIndicator).PreviousVersionRangeName = "group_journal"

        metaDataList.Item(Of NLJournalDTO)(Function(x) x.EffectiveDate).PreviousVersionRangeName = "effective_date"
        metaDataList.Item(Of NLJournalDTO)(Function(x) x.VATRegister).PreviousVersionRangeName = "vat_register"

        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.NominalCode).PreviousVersionRangeName = "nominal_code"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.TransactionValue).PreviousVersionRangeName = "value"
        ' The value column gets the same blank-range treatment that the comment below explains for
        ' credits.
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.TransactionValue).BlankRangeExists = True
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.TransCurrencyCode).PreviousVersionRangeName = "currency"
        ' The detail analysis codes mirror the header block, but use the detail browse and the
        ' line_analysis1 to line_analysis3 names.
        With metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.AnalysisCodes.Code1)
            .BrowseObject = NLDetailAnalysisCodesBrowse
            .PreviousVersionRangeName = "line_analysis1"
        End With

        With metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.AnalysisCodes.Code2)
            .BrowseObject = NLDetailAnalysisCodesBrowse
            .PreviousVersionRangeName = "line_analysis2"
        End With

        With metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.AnalysisCodes.Code3)
            .BrowseObject = NLDetailAnalysisCodesBrowse
            .PreviousVersionRangeName = "line_analysis3"
        End With

        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.Description).PreviousVersionRangeName = "description"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.TransCurrencyType).PreviousVersionRangeName = "type"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.VATCode).PreviousVersionRangeName = "vat"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.ProjectCode).PreviousVersionRangeName = "project_code"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.ExpRevCode).PreviousVersionRangeName = "exp_rev_code"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.ExtendedLongText).PreviousVersionRangeName = "extended_detail_text"

        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.CreditValue).PreviousVersionRangeName = "credits"
        'This is required so that the U/D toolkit will add a blank row. Otherwise the user may not be able to delete a row as with no value in the range it will be removed from the workbook
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.CreditValue).BlankRangeExists = True
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.DebitValue).PreviousVersionRangeName = "debits"
        ' Debits follow credits, so both amount columns keep a blank range.
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.DebitValue).BlankRangeExists = True

        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.TransBaseExcRate).PreviousVersionRangeName = "trans_base_exc_rate"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.BaseRepExcRate).PreviousVersionRangeName = "base_rep_exc_rate"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.ReportingValue).PreviousVersionRangeName = "reporting_value"
        ' LocalValue is mapped to the "base_value" range, so the property name and the range name
        ' differ here.
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.LocalValue).PreviousVersionRangeName = "base_value"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.TransBaseFixRateInd).PreviousVersionRangeName = "trans_base_fix_rate_ind"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.BaseReptFixRateInd).PreviousVersionRangeName = "base_rep_fix_rate_ind"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.RevalueStat).PreviousVersionRangeName = "revalue_status"
        metaDataList.Item(Of NLJournalDetailDTO)(Function(x) x.GoodsVATIndicator).PreviousVersionRangeName = "goods_vat_ind"
        ' Set last on the sheet metadata itself rather than on a field, and applies to the sheet
        ' as a whole.
        sheetMetaData.PreviousRangeNamePrefix = "nl_"

        Return sheetMetaData

    End Function

    ''' <summary>
    ''' Group keys must match the strings passed to Add in GetMetaData ("ItemGroup", "DetailGroup",
    ''' ExtendedTextGroup). A field whose key has no group here would point at a group that is not
    ''' registered.
    ''' </summary>
    Protected Overrides Sub AddGroupHeadings(groupList As Types.MetaData.ExcelDisplayGroupList)
        groupList.Add(New Types.MetaData.ExcelDisplayGroup("ItemGroup", ItemGroupName))
        groupList.Add(New Types.MetaData.ExcelDisplayGroup("DetailGroup", "Detail"))
        ' The third argument names another group's key, which ties Analysis to ItemGroup and
        ' Detail Analysis to DetailGroup.
        groupList.Add(New Types.MetaData.ExcelDisplayGroup("AnalysisGroup", "Analysis", "ItemGroup"))
        groupList.Add(New Types.MetaData.ExcelDisplayGroup("DetailAnalysisGroup", "Detail Analysis", "DetailGroup"))

        ' Uses the same constant as the two extended-text fields, so its key matches theirs.
        groupList.Add(New Types.MetaData.ExcelDisplayGroup(ExtendedTextGroup, "DA0583 Extended"))

    End Sub

End Class
