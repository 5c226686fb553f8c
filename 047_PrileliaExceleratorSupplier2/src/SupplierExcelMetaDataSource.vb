' Builds the Excel metadata for supplier records on top of the account metadata that the base
' class defines. It adds supplier group headings and fields, attaches browse lookups, relabels the
' sales figures as purchases, and sets the key range. DefineExcelMetadata runs the base definition
' first and then adds or adjusts entries. It ends by calling DefineOldRangeNames, which gives each
' field the range name used by older workbooks. The browse properties are copied into the fields
' while DefineExcelMetadata runs, so they must be set before it is called; assigning one
' afterwards does not change fields already defined.
Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.Excelerator.Browses

Public Class SupplierExcelMetaDataSource
  Inherits AccountExcelMetaDataSource(Of SupplierDTO, SupplierBaseDTO)


  ''' <summary>
  ''' Lookups that DefineExcelMetadata attaches to individual fields. One is attached to the new
  ''' Retention Code field and one to the new Despatch State field. VATRegisterBrowse is attached to
  ''' the VATRegister entry that already exists.
  ''' </summary>
  Public Property RetentionCodeBrowse As Supplier2.Browse.RetentionCodeBrowse
  Public Property DespatchStatusBrowse As Supplier2.Browse.DespatchStatusBrowse
  Public Property VATRegisterBrowse As Supplier2.Browse.VATRegisterBrowse
  Public Property SupplierBrowse As Supplier2.Browse.SupplierBrowse
  ''' <summary>
  ''' Current-cell-only variant, used just for the Payment Reference field. The full SupplierBrowse
  ''' goes on the account code.
  ''' </summary>
  Public Property SupplierBrowseCurrentCellOnly As IxleVo.Finance.Browse.SupplierBrowseCurrentCellOnly
  ''' <summary>
  ''' Typed only as IBrowse, so any browse implementation can be supplied for Payment Indicator and
  ''' Payment Type.
  ''' </summary>
  Public Property PaymentIndicatorBrowse As IBrowse
  Public Property PaymentTypeBrowse As IBrowse


  ''' <summary>
  ''' Extends the base metadata with supplier-specific groups, fields and lookups. Order matters:
  ''' the base call, then the additions, then the relabelling, then old range names, then the key.
  ''' </summary>
  Protected Overrides Sub DefineExcelMetadata(metaData As Excelerator.Types.MetaData.ExcelBasicMetaData)
    ' Must run first. The Item lookups below for YTDSales, CumulativeSales, AccountCode and
    ' VATRegister depend on entries that this method never adds.
    MyBase.DefineExcelMetadata(metaData)

    ' Fields refer to a group by the first argument. For example, the SpecialPrice field names
    ' "Pricing & Delivery", whose second argument is written differently as "Pricing Delivery".
    With metaData.GroupHeadingsList
      .Add(New Excelerator.Types.MetaData.ExcelDisplayGroup("EC Details", "EC Details"))
      .Add(New Excelerator.Types.MetaData.ExcelDisplayGroup("Pricing & Delivery", "Pricing Delivery"))
      .Add(New Excelerator.Types.MetaData.ExcelDisplayGroup("VAT Details", "VAT Details"))
      .Add(New Excelerator.Types.MetaData.ExcelDisplayGroup("Bank Details", "Bank Details"))
      .Add(New Excelerator.Types.MetaData.ExcelDisplayGroup("Analysis & Severity", "Analysis & Severity"))
      .Add(New Excelerator.Types.MetaData.ExcelDisplayGroup("References", "References"))
      .Add(New Excelerator.Types.MetaData.ExcelDisplayGroup("Figures & Dates", "Figures & Dates"))
      .Add(New Excelerator.Types.MetaData.ExcelDisplayGroup("Tax Retentions", "Tax Retentions"))
    End With

    ' Each Add takes a property selector, the Detail indicator and a group name, and optionally a
    ' description. It returns the new entry, so BrowseObject can be set on the same line.
    With metaData.MetaDataFields
      .Add(Of SupplierDTO)(Function(x) x.SpecialPrice, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Pricing & Delivery")
      .Add(Of SupplierDTO)(Function(x) x.EDISupplier, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Bank Details")
      .Add(Of SupplierDTO)(Function(x) x.CitSupplier, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Bank Details")
      ' Extends the analysis codes to a sixth one. DefineOldRangeNames also maps codes 1 to 5,
      ' which are not added in this method.
      .Add(Of SupplierDTO)(Function(x) x.AnalysisCodes.Code6, Excelerator.Types.MetaData.HeadDetailInd.Detail,
                           "Analysis & Severity", "Analysis 6").BrowseObject = AnalysisCodesBrowse
      ' This field uses the current-cell-only supplier browse rather than SupplierBrowse.
      .Add(Of SupplierDTO)(Function(x) x.PaymentReference, Excelerator.Types.MetaData.HeadDetailInd.Detail,
                           "References", "Payment Reference").BrowseObject = SupplierBrowseCurrentCellOnly
      .Add(Of SupplierDTO)(Function(x) x.DateLastSale, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Figures & Dates", "Date Last Sale")
      .Add(Of SupplierDTO)(Function(x) x.BalanceBroughtForward, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Figures & Dates", "Balance Brought Forward Indicator")
      ' These two fields use an empty group and are the only ones passed the trailing True
      ' argument. Each also gets its own IBrowse.
      .Add(Of SupplierDTO)(Function(x) x.PaymentType, Excelerator.Types.MetaData.HeadDetailInd.Detail, "", "Payment Type",True).BrowseObject = PaymentTypeBrowse
      .Add(Of SupplierDTO)(Function(x) x.PayIndicator, Excelerator.Types.MetaData.HeadDetailInd.Detail, "", "Payment Indicator",True).BrowseObject = PaymentIndicatorBrowse
      .Add(Of SupplierDTO)(Function(x) x.PaymentCategory, Excelerator.Types.MetaData.HeadDetailInd.Detail, "", "Payment Category")
      .Add(Of SupplierDTO)(Function(x) x.SupplierCategory, Excelerator.Types.MetaData.HeadDetailInd.Detail, "", "Supplier Category")
      .Add(Of SupplierDTO)(Function(x) x.DiscountCode, Excelerator.Types.MetaData.HeadDetailInd.Detail, "") 'This is supplier stuff - it has to be
      .Add(Of SupplierDTO)(Function(x) x.AccountType, Excelerator.Types.MetaData.HeadDetailInd.Detail, "", "Account Type") 'This is supplier stuff - it has to be
      ' The six Tax Retentions fields from here on are new. DefineOldRangeNames later gives them
      ' empty previous range names.
      .Add(Of SupplierDTO)(Function(x) x.Surname, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Tax Retentions")
      .Add(Of SupplierDTO)(Function(x) x.Firstname, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Tax Retentions", "First Name")
      .Add(Of SupplierDTO)(Function(x) x.DateOfBirth, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Tax Retentions", "Date Of Birth")
      .Add(Of SupplierDTO)(Function(x) x.PlaceOfBirth, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Tax Retentions", "Place Of Birth")
      .Add(Of SupplierDTO)(Function(x) x.TaxID, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Tax Retentions", "Tax ID")
      .Add(Of SupplierDTO)(Function(x) x.RetentionCode, Excelerator.Types.MetaData.HeadDetailInd.Detail, "Tax Retentions", "Retention Code").BrowseObject = RetentionCodeBrowse
      ' The With block works on the entry returned by Add, so the despatch state gets its
      ' description, its heading and its browse lookup in one place.
      With .Add(Of SupplierDTO)(Function(x) x.SsdState, Excelerator.Types.MetaData.HeadDetailInd.Detail, "EC Details")
        .Description = "Despatch State"
        .RangeHeading = "Despatch State"
        .BrowseObject = DespatchStatusBrowse
      End With
      ' Item finds the existing YTDSales entry and only changes its labels. The property stays
      ' YTDSales, and the legacy name "year_to_date_sales" still applies.
      With .Item(Of SupplierDTO)(Function(x) x.YTDSales)
        .Description = "YTD Purchases"
        .RangeHeading = "YTD Purchases"
      End With
      ' Same relabelling for cumulative sales. The heading is a shortened form of the description.
      With .Item(Of SupplierDTO)(Function(x) x.CumulativeSales)
        .Description = "Cummulative Purchase"
        .RangeHeading = "Cumm. Purchases"
      End With
      ' The account code browse is the full SupplierBrowse. The account code is also the key range
      ' set below.
      .Item(Of SupplierDTO)(Function(x) x.AccountCode).BrowseObject = SupplierBrowse
      .Item(Of SupplierDTO)(Function(x) x.VATRegister).BrowseObject = VATRegisterBrowse
    End With
    ' Called only after every Add above, because it looks up fields added in this method, such as
    ' SpecialPrice and RetentionCode, by Item.
    DefineOldRangeNames(metaData.MetaDataFields)

    ' The key range is the full property name built from the AccountCode selector, not a display
    ' heading.
    metaData.KeyRange = Excelerator.MetaData.Utils.GetFullPropertyName(Of SupplierDTO)(Function(x) x.AccountCode)
  End Sub

  ''' <summary>
  ''' Overridable, so a subclass can replace the legacy mapping. Each Item call expects that field
  ''' to be in the list already: either from the base definition or from DefineExcelMetadata above.
  ''' </summary>
  Protected Overridable Sub DefineOldRangeNames(metaDataFields As Excelerator.Types.MetaData.ExcelBasicMetaDataList)
    With metaDataFields
      ' The old names are lower-case and mostly use underscores. They often differ from the
      ' property name: AccountCode maps to "supplier" and CurrencyCode to "suppliers_currency".
      .Item(Of SupplierDTO)(Function(x) x.AccountCode).PreviousVersionRangeName = "supplier"
      .Item(Of SupplierDTO)(Function(x) x.Name).PreviousVersionRangeName = "name"
      .Item(Of SupplierDTO)(Function(x) x.Address1).PreviousVersionRangeName = "address1"
      .Item(Of SupplierDTO)(Function(x) x.Address2).PreviousVersionRangeName = "address2"
      .Item(Of SupplierDTO)(Function(x) x.Address3).PreviousVersionRangeName = "address3"
      .Item(Of SupplierDTO)(Function(x) x.Address4).PreviousVersionRangeName = "address4"
      .Item(Of SupplierDTO)(Function(x) x.PostCode).PreviousVersionRangeName = "postcode"
      .Item(Of SupplierDTO)(Function(x) x.Telephone).PreviousVersionRangeName = "telephone"
      .Item(Of SupplierDTO)(Function(x) x.Fax).PreviousVersionRangeName = "fax"
      .Item(Of SupplierDTO)(Function(x) x.Telex).PreviousVersionRangeName = "telex"
      .Item(Of SupplierDTO)(Function(x) x.Website).PreviousVersionRangeName = "web_site"
      .Item(Of SupplierDTO)(Function(x) x.Alpha).PreviousVersionRangeName = "alpha"
      .Item(Of SupplierDTO)(Function(x) x.CurrencyCode).PreviousVersionRangeName = "suppliers_currency"
      .Item(Of SupplierDTO)(Function(x) x.PriceList).PreviousVersionRangeName = "price_lt"
      .Item(Of SupplierDTO)(Function(x) x.VATRegister).PreviousVersionRangeName = "vat_register"
      .Item(Of SupplierDTO)(Function(x) x.BankName).PreviousVersionRangeName = "bank_name"
      .Item(Of SupplierDTO)(Function(x) x.BankAccountNo).PreviousVersionRangeName = "bank_account_number"
      .Item(Of SupplierDTO)(Function(x) x.SortCode).PreviousVersionRangeName = "bank_sort_code"
      .Item(Of SupplierDTO)(Function(x) x.BankBranch).PreviousVersionRangeName = "bank_branch_code"
      ' Analysis codes 1 to 6 map to "analys_codesA" through "analys_codesF". The sixth mapping
      ' appears further down with the other supplier additions.
      .Item(Of SupplierDTO)(Function(x) x.AnalysisCodes.Code1).PreviousVersionRangeName = "analys_codesA"
      .Item(Of SupplierDTO)(Function(x) x.AnalysisCodes.Code2).PreviousVersionRangeName = "analys_codesB"
      .Item(Of SupplierDTO)(Function(x) x.AnalysisCodes.Code3).PreviousVersionRangeName = "analys_codesC"
      .Item(Of SupplierDTO)(Function(x) x.AnalysisCodes.Code4).PreviousVersionRangeName = "analys_codesD"
      .Item(Of SupplierDTO)(Function(x) x.AnalysisCodes.Code5).PreviousVersionRangeName = "analys_codesE"
      .Item(Of SupplierDTO)(Function(x) x.SortCode).PreviousVersionRangeName = "bank_sort_code"
      ' From here to the tax fields, the mappings cover the fields added in DefineExcelMetadata,
      ' then further inherited fields such as Bic, IBAN and VATType.
      .Item(Of SupplierDTO)(Function(x) x.SpecialPrice).PreviousVersionRangeName = "special_price"
      .Item(Of SupplierDTO)(Function(x) x.EDISupplier).PreviousVersionRangeName = "edi_supplier"
      .Item(Of SupplierDTO)(Function(x) x.CitSupplier).PreviousVersionRangeName = "cit_supplier"
      .Item(Of SupplierDTO)(Function(x) x.AnalysisCodes.Code6).PreviousVersionRangeName = "analys_codesF"
      .Item(Of SupplierDTO)(Function(x) x.PaymentReference).PreviousVersionRangeName = "payment_reference"
      .Item(Of SupplierDTO)(Function(x) x.DateLastSale).PreviousVersionRangeName = "date_last_sale"
      .Item(Of SupplierDTO)(Function(x) x.BalanceBroughtForward).PreviousVersionRangeName = "balance_forward_ind"
      .Item(Of SupplierDTO)(Function(x) x.PaymentType).PreviousVersionRangeName = "payment_type"
      .Item(Of SupplierDTO)(Function(x) x.PayIndicator).PreviousVersionRangeName = "payment_ind"
      .Item(Of SupplierDTO)(Function(x) x.PaymentCategory).PreviousVersionRangeName = "payment_category"
      .Item(Of SupplierDTO)(Function(x) x.SupplierCategory).PreviousVersionRangeName = "supplier_category"
      .Item(Of SupplierDTO)(Function(x) x.DiscountCode).PreviousVersionRangeName = "discount_code"
      .Item(Of SupplierDTO)(Function(x) x.AccountType).PreviousVersionRangeName = "account_type"
      .Item(Of SupplierDTO)(Function(x) x.SettlementCategory).PreviousVersionRangeName = "settlement_category"
      .Item(Of SupplierDTO)(Function(x) x.Bic).PreviousVersionRangeName = "bic"
      .Item(Of SupplierDTO)(Function(x) x.Email).PreviousVersionRangeName = "email"
      .Item(Of SupplierDTO)(Function(x) x.IBAN).PreviousVersionRangeName = "international_banking_number"
      .Item(Of SupplierDTO)(Function(x) x.TransactionEmail).PreviousVersionRangeName = "transaction_email_char"
      .Item(Of SupplierDTO)(Function(x) x.VATType).PreviousVersionRangeName = "vat_type"
      .Item(Of SupplierDTO)(Function(x) x.VatRegistrationNumber).PreviousVersionRangeName = "vat_reg_no"
      .Item(Of SupplierDTO)(Function(x) x.DateCreated).PreviousVersionRangeName = "date_created"
      ' The old names keep "sales" for these two, even though the visible headings now say
      ' purchases.
      .Item(Of SupplierDTO)(Function(x) x.YTDSales).PreviousVersionRangeName = "year_to_date_sales"
      .Item(Of SupplierDTO)(Function(x) x.CumulativeSales).PreviousVersionRangeName = "cumulative_sales"
      ' The Tax Retentions fields are set explicitly to an empty previous range name instead of a
      ' legacy one.
      .Item(Of SupplierDTO)(Function(x) x.Surname).PreviousVersionRangeName = ""
      .Item(Of SupplierDTO)(Function(x) x.Firstname).PreviousVersionRangeName = ""
      .Item(Of SupplierDTO)(Function(x) x.DateOfBirth).PreviousVersionRangeName = ""
      .Item(Of SupplierDTO)(Function(x) x.PlaceOfBirth).PreviousVersionRangeName = ""
      .Item(Of SupplierDTO)(Function(x) x.TaxID).PreviousVersionRangeName = ""
      .Item(Of SupplierDTO)(Function(x) x.RetentionCode).PreviousVersionRangeName = ""
    End With

  End Sub


End Class
