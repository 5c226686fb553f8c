''' <summary>
''' Values are explicit and consecutive. A new tag goes at the end with the next number (27) so
''' existing numbers keep their meaning.
''' </summary>
Public Enum RangeTags
    ''' <summary>
    ''' 0 is the value of an unset field.
    ''' </summary>
    SpareData = 0
    ''' <summary>
    ''' Each tag's value comes from its explicit number, not from the line order. Moving a line
    ''' changes nothing, but editing a number changes what stored values mean.
    ''' </summary>
    AnalysisCodes = 1 'Format: [Range], [NumberOfDetailsForRange]
    StockNominalCode = 2 'Format: [Range],[SpecificNominalAccount],[SpecificStockGroup]
    StockSupplier = 3 'Format: [Range],[Preference],[LeadTime],[LeadTimeUnit],[SupplierGroup],[LastPrice]
    StockAlternative = 4
    StockMemo = 5
    StockBatchAndSerialNumber = 6
    StockManufacturing = 7
    StockBalance = 8
    StockSearchCategories = 9
    StockUnits = 10
    TraderContact = 11
    TraderMemo = 12
    TraderAddress = 13
    TraderCreditInfo = 14
    TraderTradingAccount = 15
    TraderContactTelephone = 16
    TraderContactMobile = 17
    TraderContactFax = 18
    TraderContactIsDefault = 19
    TraderContactRoleInfo = 20
    TraderContactEmail = 21
    TraderContactWebsite = 22
    TraderCountryCode = 23
    TraderDefaultTaxCode = 24
    CustomerExtraFields = 25
    ''' <summary>
    ''' The names below reuse values 0 to 26 and add none. Enum.GetNames lists every alias too, so a
    ''' loop over names meets some tags several times.
    ''' </summary>
    SupplierExtraFields = 26
    ' The names the metadata sources (032) and the download browses (018, 036, 039) use for the
    ' same tags.
    Spare = SpareData
    ''' <summary>
    ''' Each short name has the same value as its long one, so turning a stored number back into
    ''' text with ToString may give either name.
    ''' </summary>
    sp = SpareData
    Analysis = AnalysisCodes
    sn = AnalysisCodes
    Nominals = StockNominalCode
    ns = StockNominalCode
    Suppliers = StockSupplier
    ss = StockSupplier
    Alternatives = StockAlternative
    sa = StockAlternative
    Memos = StockMemo
    sm = StockMemo
    BatchSerial = StockBatchAndSerialNumber
    sb = StockBatchAndSerialNumber
    Manufacturing = StockManufacturing
    sf = StockManufacturing
    Balances = StockBalance
    so = StockBalance
    Categories = StockSearchCategories
    sg = StockSearchCategories
    Units = StockUnits
    su = StockUnits
    ContactInfo = TraderContact
    Contacts = TraderContact
    MemoInfo = TraderMemo
    Memo = TraderMemo
    ContactMemo = TraderMemo
    AddressInfo = TraderAddress
    Address = TraderAddress
    ContactAddress = TraderAddress
    CreditInfo = TraderCreditInfo
    ContactCredit = TraderCreditInfo
    TradingAccountInfo = TraderTradingAccount
    TradingAccount = TraderTradingAccount
    Account = TraderTradingAccount
    ContactTelephone = TraderContactTelephone
    ContactPhone = TraderContactTelephone
    ContactMobile = TraderContactMobile
    ContactFax = TraderContactFax
    ContactIsDefault = TraderContactIsDefault
    ContactDefault = TraderContactIsDefault
    ContactRole = TraderContactRoleInfo
    ContactRoleInfo = TraderContactRoleInfo
    ContactEmail = TraderContactEmail
    ContactWebsite = TraderContactWebsite
    ''' <summary>
    ''' Value 23 has three names here besides TraderCountryCode, so a Select Case on the value
    ''' cannot give them separate branches.
    ''' </summary>
    NominalOrTaxSplitDismantle = TraderCountryCode
    CountryDetail = TraderCountryCode
    ContactCountry = TraderCountryCode
    DerivedDefaultTaxCode = TraderDefaultTaxCode
    TaxCode = TraderDefaultTaxCode
    ContactTax = TraderDefaultTaxCode
    DimExCCDDepNoms = CustomerExtraFields
    Extra = CustomerExtraFields
    ''' <summary>
    ''' This PurchaseLedger is 26 and unrelated to SpecialProperties.PurchaseLedger, which is 2^39.
    ''' Mapping one enum to the other by name gives a wrong value.
    ''' </summary>
    PurchaseLedger = SupplierExtraFields
    ContactExtra = SupplierExtraFields
End Enum
