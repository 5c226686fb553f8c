Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.IxleVo.Finance.Types.GL

''' <summary>
''' The columns account codes and posting codes share: description, alpha code, analysis,
''' comments, status, currency and the posting details. The module's own source adds its code
''' columns around these.
''' </summary>
Public MustInherit Class AccountCodeCommonExcelMetaDataSource(Of TDTO As AccountCodeCommonDTO, TBaseDTO As CompanyBusinessDTO)
    Inherits MasterExcelMetaDataSourceBase(Of TBaseDTO)

    ''' <summary>
    ''' Read when DefineExcelMetadata runs, so set them before.
    ''' </summary>
    Public Property AccountCodeBrowse As IBrowse
    ''' <summary>
    ''' One browse backs two columns, Revalue and Summary Posting, so both offer the same choices.
    ''' </summary>
    Public Property YesNoBrowse As IBrowse
    Public Property CurrencyCodeBrowse As IBrowse
    Public Property CreditDebitBrowse As IBrowse
    Public Property DirectPostingIndBrowse As IBrowse

    ''' <summary>
    ''' Each column is added with Add and then fetched again with Item, using the same property
    ''' expression, to set its range name. Every Item call therefore depends on the Add just before
    ''' it. The columns are added in this order, and each one is marked HeadDetailInd.Both with an
    ''' empty third argument.
    ''' </summary>
    Protected Overrides Sub DefineExcelMetadata(metaData As ExcelBasicMetaData)
        With metaData.MetaDataFields
            ' Most range names are the property name in lower case with underscores between words.
            ' For example, AlphaCode gives alpha_code and CreditDebitInd gives credit_debit_ind.
            .Add(Of TDTO)(Function(x) x.Description, HeadDetailInd.Both, "", "Description")
            .Item(Of TDTO)(Function(x) x.Description).PreviousVersionRangeName = "description"
            .Add(Of TDTO)(Function(x) x.AlphaCode, HeadDetailInd.Both, "", "Alpha Code")
            .Item(Of TDTO)(Function(x) x.AlphaCode).PreviousVersionRangeName = "alpha_code"
            .Add(Of TDTO)(Function(x) x.Analysis1, HeadDetailInd.Both, "", "Analysis 1")
            .Item(Of TDTO)(Function(x) x.Analysis1).PreviousVersionRangeName = "analysis_1"
            .Add(Of TDTO)(Function(x) x.Analysis2, HeadDetailInd.Both, "", "Analysis 2")
            .Item(Of TDTO)(Function(x) x.Analysis2).PreviousVersionRangeName = "analysis_2"
            .Add(Of TDTO)(Function(x) x.Analysis3, HeadDetailInd.Both, "", "Analysis 3")
            .Item(Of TDTO)(Function(x) x.Analysis3).PreviousVersionRangeName = "analysis_3"
            .Add(Of TDTO)(Function(x) x.Comments, HeadDetailInd.Both, "", "Comments")
            .Item(Of TDTO)(Function(x) x.Comments).PreviousVersionRangeName = "comments"
            ' Suspended is the one column whose range name, status, is not built from its property
            ' name.
            .Add(Of TDTO)(Function(x) x.Suspended, HeadDetailInd.Both, "", "Suspended")
            .Item(Of TDTO)(Function(x) x.Suspended).PreviousVersionRangeName = "status"
            ' The browse property's value is read at this point. If CurrencyCodeBrowse is still
            ' Nothing, the column's BrowseObject stays Nothing even if the property is set later.
            .Add(Of TDTO)(Function(x) x.CurrencyCode, HeadDetailInd.Both, "", "Currency").BrowseObject = CurrencyCodeBrowse
            .Item(Of TDTO)(Function(x) x.CurrencyCode).PreviousVersionRangeName = "currency_code"
            ' Account Type, Archive Period and Security Category get no browse object here.
            .Add(Of TDTO)(Function(x) x.AccountType, HeadDetailInd.Both, "", "Account Type")
            .Item(Of TDTO)(Function(x) x.AccountType).PreviousVersionRangeName = "account_type"
            ' The header names the two letters the column holds: D for debit and C for credit.
            .Add(Of TDTO)(Function(x) x.CreditDebitInd, HeadDetailInd.Both, "", "Debit(D) / Credit(C)").BrowseObject = CreditDebitBrowse
            .Item(Of TDTO)(Function(x) x.CreditDebitInd).PreviousVersionRangeName = "credit_debit_ind"
            .Add(Of TDTO)(Function(x) x.DirectPosting, HeadDetailInd.Both, "", "Direct Posting").BrowseObject = DirectPostingIndBrowse
            .Item(Of TDTO)(Function(x) x.DirectPosting).PreviousVersionRangeName = "direct_posting"
            .Add(Of TDTO)(Function(x) x.ArchivePeriod, HeadDetailInd.Both, "", "Archive Period")
            .Item(Of TDTO)(Function(x) x.ArchivePeriod).PreviousVersionRangeName = "archive_period"
            .Add(Of TDTO)(Function(x) x.SecurityCategory, HeadDetailInd.Both, "", "Security Category")
            .Item(Of TDTO)(Function(x) x.SecurityCategory).PreviousVersionRangeName = "security_category"
            .Add(Of TDTO)(Function(x) x.Revalue, HeadDetailInd.Both, "", "Revalue").BrowseObject = YesNoBrowse
            .Item(Of TDTO)(Function(x) x.Revalue).PreviousVersionRangeName = "revalue"
            .Add(Of TDTO)(Function(x) x.SummaryPosting, HeadDetailInd.Both, "", "Summary Posting").BrowseObject = YesNoBrowse
            .Item(Of TDTO)(Function(x) x.SummaryPosting).PreviousVersionRangeName = "summary_posting"
            .Add(Of TDTO)(Function(x) x.Memo, HeadDetailInd.Both, "", "Memo")
            .Item(Of TDTO)(Function(x) x.Memo).PreviousVersionRangeName = "memo"
        End With
    End Sub

End Class
