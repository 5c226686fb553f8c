Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.IxleVo.Finance.Types.Account

''' <summary>
''' The columns every account sheet (customers and suppliers) has: code, name and address,
''' contact, currency and price list, VAT, EC, bank and analysis details, and the figures. A module
''' adds its own groups and columns after these and may give them other browses or headings.
''' </summary>
Public MustInherit Class AccountExcelMetaDataSource(Of TDTO As AccountBaseDTO, TBaseDTO As CompanyBusinessDTO)
    Inherits MasterExcelMetaDataSourceBase(Of TBaseDTO)

    ''' <summary>
    ''' Read when DefineExcelMetadata runs, so set them before.
    ''' </summary>
    Public Property CurrencyCodeBrowse As IBrowse
    ''' <summary>
    ''' This one browse is attached to all five analysis code columns.
    ''' </summary>
    Public Property AnalysisCodesBrowse As IBrowse
    Public Property VATTypeBrowse As IBrowse
    Public Property SettlementCategoryBrowse As IBrowse
    Public Property DeliveryTermsBrowse As IBrowse
    Public Property NatureOfTransactionBrowse As IBrowse
    Public Property TransportModeBrowse As IBrowse

    Protected Overrides Sub DefineExcelMetadata(ByVal metaData As ExcelBasicMetaData)
        With metaData.MetaDataFields
            ' AccountExcelerator's KeyRangeName is the full property name of AccountCode, so this
            ' column is the account sheet's key range. Its property and heading must stay in step
            ' with that.
            .Add(Of TDTO)(Function(x) x.AccountCode, HeadDetailInd.Header, "", "Account Code")
            ' Name and Alpha pass no heading, so the extension leaves RangeHeading as the list's
            ' Add set it. The empty group puts them in no display group, like the other ungrouped
            ' contact fields down to Email.
            .Add(Of TDTO)(Function(x) x.Name, HeadDetailInd.Header, "")
            .Add(Of TDTO)(Function(x) x.Alpha, HeadDetailInd.Header, "")
            .Add(Of TDTO)(Function(x) x.Address1, HeadDetailInd.Header, "", "Address 1")
            .Add(Of TDTO)(Function(x) x.Address2, HeadDetailInd.Header, "", "Address 2")
            .Add(Of TDTO)(Function(x) x.Address3, HeadDetailInd.Header, "", "Address 3")
            .Add(Of TDTO)(Function(x) x.Address4, HeadDetailInd.Header, "", "Address 4")
            .Add(Of TDTO)(Function(x) x.PostCode, HeadDetailInd.Header, "", "Postcode")
            .Add(Of TDTO)(Function(x) x.Telephone, HeadDetailInd.Header, "")
            .Add(Of TDTO)(Function(x) x.Fax, HeadDetailInd.Header, "")
            .Add(Of TDTO)(Function(x) x.Telex, HeadDetailInd.Header, "")
            .Add(Of TDTO)(Function(x) x.Website, HeadDetailInd.Header, "")
            .Add(Of TDTO)(Function(x) x.Email, HeadDetailInd.Header, "")
            .Add(Of TDTO)(Function(x) x.TransactionEmail, HeadDetailInd.Header, "", "Transaction Email")

            ' BrowseObject takes whatever CurrencyCodeBrowse holds at this moment. A browse
            ' assigned to the property after DefineExcelMetadata has run never reaches this field.
            .Add(Of TDTO)(Function(x) x.CurrencyCode, HeadDetailInd.Header, AccountGroupName.PricingDelivery, "Currency").BrowseObject = CurrencyCodeBrowse
            .Add(Of TDTO)(Function(x) x.PriceList, HeadDetailInd.Header, AccountGroupName.PricingDelivery, "Price List")
            .Add(Of TDTO)(Function(x) x.SettlementCategory, HeadDetailInd.Header, AccountGroupName.PricingDelivery, "Settlement Category").BrowseObject = SettlementCategoryBrowse

            ' VAT Register and VAT Registration Number get no browse; only VAT Type has one.
            .Add(Of TDTO)(Function(x) x.VATRegister, HeadDetailInd.Header, AccountGroupName.VATDetails, "VAT Register")
            .Add(Of TDTO)(Function(x) x.VATType, HeadDetailInd.Header, AccountGroupName.VATDetails, "VAT Type").BrowseObject = VATTypeBrowse
            .Add(Of TDTO)(Function(x) x.VatRegistrationNumber, HeadDetailInd.Header, AccountGroupName.VATDetails, "VAT Registration Number")

            ' Each of the three EC columns takes its own browse property. Any of them left unset
            ' gives a column with no browse.
            .Add(Of TDTO)(Function(x) x.DelTerms, HeadDetailInd.Header, AccountGroupName.ECDetails, "Delivery Terms").BrowseObject = DeliveryTermsBrowse
            .Add(Of TDTO)(Function(x) x.Nature, HeadDetailInd.Header, AccountGroupName.ECDetails, "Nature of Transaction").BrowseObject = NatureOfTransactionBrowse
            .Add(Of TDTO)(Function(x) x.TransportMode, HeadDetailInd.Header, AccountGroupName.ECDetails, "Mode of Transport").BrowseObject = TransportModeBrowse

            ' Bic and IBAN pass no heading and keep the list's default, unlike the other bank
            ' columns.
            .Add(Of TDTO)(Function(x) x.BankName, HeadDetailInd.Header, AccountGroupName.BankDetails, "Bank Name")
            .Add(Of TDTO)(Function(x) x.BankAccountNo, HeadDetailInd.Header, AccountGroupName.BankDetails, "Bank Account")
            .Add(Of TDTO)(Function(x) x.SortCode, HeadDetailInd.Header, AccountGroupName.BankDetails, "Sort Code")
            .Add(Of TDTO)(Function(x) x.BankBranch, HeadDetailInd.Header, AccountGroupName.BankDetails, "Bank Branch")
            .Add(Of TDTO)(Function(x) x.Bic, HeadDetailInd.Header, AccountGroupName.BankDetails)
            .Add(Of TDTO)(Function(x) x.IBAN, HeadDetailInd.Header, AccountGroupName.BankDetails)

            ' The analysis columns name a nested path through AnalysisCodes. All five share
            ' AnalysisCodesBrowse and the AnalysisSeverity group.
            .Add(Of TDTO)(Function(x) x.AnalysisCodes.Code1, HeadDetailInd.Header, AccountGroupName.AnalysisSeverity, "Analysis 1").BrowseObject = AnalysisCodesBrowse
            .Add(Of TDTO)(Function(x) x.AnalysisCodes.Code2, HeadDetailInd.Header, AccountGroupName.AnalysisSeverity, "Analysis 2").BrowseObject = AnalysisCodesBrowse
            .Add(Of TDTO)(Function(x) x.AnalysisCodes.Code3, HeadDetailInd.Header, AccountGroupName.AnalysisSeverity, "Analysis 3").BrowseObject = AnalysisCodesBrowse
            .Add(Of TDTO)(Function(x) x.AnalysisCodes.Code4, HeadDetailInd.Header, AccountGroupName.AnalysisSeverity, "Analysis 4").BrowseObject = AnalysisCodesBrowse
            .Add(Of TDTO)(Function(x) x.AnalysisCodes.Code5, HeadDetailInd.Header, AccountGroupName.AnalysisSeverity, "Analysis 5").BrowseObject = AnalysisCodesBrowse

            ' The figures and dates close the shared columns. A module's own groups and columns
            ' come after this point.
            .Add(Of TDTO)(Function(x) x.DateCreated, HeadDetailInd.Header, AccountGroupName.FiguresDates, "Date Created")
            .Add(Of TDTO)(Function(x) x.YTDSales, HeadDetailInd.Header, AccountGroupName.FiguresDates, "YTD Sales")
            .Add(Of TDTO)(Function(x) x.CumulativeSales, HeadDetailInd.Header, AccountGroupName.FiguresDates, "Cumulative Sales")
        End With
    End Sub

End Class
