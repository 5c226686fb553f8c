' Maps customer records onto an Excel workbook by extending the account-level metadata source with
' customer display groups, fields, lookup browses and older range names. DefineExcelMetadata runs
' the base definition first. It then adds twelve group headings, adds customer fields into those
' groups with browse objects attached, calls DefineOldRangeNames, and finally sets the key range
' to the account code. The browse properties are the shared state: they are read once, while
' DefineExcelMetadata runs, so callers must assign them before that point. The Item lookups and
' DefineOldRangeNames name properties that were put into the field list by either the base call or
' the Add calls above, and that fixes the order of the steps.
Imports Prilelia.Excelerator.Types.MetaData

''' <summary>
''' Both generic arguments go to the base account metadata source. CustomerDTO is the type every
''' field selector in this class is written against, while CustomerBaseDTO appears only in this base
''' type.
''' </summary>
Public Class CustomerExcelMetaDataSource
    Inherits Prilelia.Excelerator.IxleVo.Finance.AccountExcelMetaDataSource(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO, _
                                    Prilelia.IxleVo.Finance.Types.Account.CustomerBaseDTO)

    ''' <summary>
    ''' The browse properties are auto-properties with no initial value, so each one is Nothing
    ''' until a caller sets it. DefineExcelMetadata copies the current reference into a field's
    ''' BrowseObject, so assigning a different browse after the metadata is built does not reach the
    ''' field that was already defined.
    ''' </summary>
    Property CreditControllerBrowse As Prilelia.Excelerator.Customer2.Browse.CreditControllerBrowse
    Property LanguageBrowse As Prilelia.Excelerator.Customer2.Browse.LanguageBrowse
    Property CarrierBrowse As Prilelia.Excelerator.Customer2.Browse.CarrierBrowse
    Property DeliveryMethodBrowse As Prilelia.Excelerator.Customer2.Browse.DeliveryMethodBrowse
    Property PayerReferenceBrowse As Prilelia.Excelerator.Customer2.Browse.PayerReferenceBrowse
    Property ResponsibilityBrowse As Prilelia.Excelerator.Customer2.Browse.ResponsibilityBrowse
    Property DeliveryReasonBrowse As Prilelia.Excelerator.Customer2.Browse.DeliveryReasonBrowse
    ''' <summary>
    ''' This browse is attached to VatState, not to ECVatReg; neither ECVatReg nor SsdState gets a
    ''' browse in this class.
    ''' </summary>
    Property ECVatRegistrationBrowse As Prilelia.Excelerator.Customer2.Browse.ECVatRegistrationBrowse
    ''' <summary>
    ''' The three reference browses are bound to InvoiceCustomer, StatementCustomer and
    ''' GroupCustomer, whose property names differ from the browse names.
    ''' </summary>
    Property InvoiceReferenceBrowse As Prilelia.Excelerator.Customer2.Browse.InvoiceReferenceBrowse
    Property StatementReferenceBrowse As Prilelia.Excelerator.Customer2.Browse.StatementReferenceBrowse
    Property GroupReferenceBrowse As Prilelia.Excelerator.Customer2.Browse.GroupReferenceBrowse
    ''' <summary>
    ''' There are three separate browse types, one per shipper field, and each is bound only to its
    ''' own Shipper1, Shipper2 or Shipper3 entry.
    ''' </summary>
    Property ShipperBrowse1 As Prilelia.Excelerator.Customer2.Browse.ShipperBrowse1
    Property ShipperBrowse2 As Prilelia.Excelerator.Customer2.Browse.ShipperBrowse2
    Property ShipperBrowse3 As Prilelia.Excelerator.Customer2.Browse.ShipperBrowse3
    ''' <summary>
    ''' Attached only to AnalysisCodes.Code6, the one analysis code this class adds. Codes 1 to 5
    ''' only receive old range names here.
    ''' </summary>
    Property AnalysisCodeFBrowse As Prilelia.Excelerator.Customer2.Browse.AnalysisCodeFBrowse
    ''' <summary>
    ''' Bound to AccountCode, the key field. It is set through Item rather than Add because this
    ''' class never adds that field itself.
    ''' </summary>
    Property CustomerBrowse As Prilelia.Excelerator.Customer2.Browse.CustomerBrowse
    ''' <summary>
    ''' SOPPriceListBrowse goes onto PriceList and VATRegisterBrowse onto VATRegister, both through
    ''' Item on entries the base call made.
    ''' </summary>
    Property SOPPriceListBrowse As Prilelia.Excelerator.Customer2.Browse.SOPPriceListBrowse
    Property VATRegisterBrowse As Prilelia.Excelerator.Customer2.Browse.VATRegisterBrowse

    ''' <summary>
    ''' Builds the complete customer layout into metaData in a fixed order: base fields, headings,
    ''' customer fields with browses, the Item adjustments, old range names, and the key range. The
    ''' order matters for two reasons. The Item calls for AccountCode, PriceList, VATRegister, Bic
    ''' and IBAN name properties that this method never adds. DefineOldRangeNames also addresses
    ''' fields that only exist after the Add block.
    ''' </summary>
    Protected Overrides Sub DefineExcelMetadata(ByVal metaData As Prilelia.Excelerator.Types.MetaData.ExcelBasicMetaData)

        ' Must stay first. It fills metaData with the account-level entries that the later Item
        ' calls and DefineOldRangeNames rely on, for example Name, Address1, CurrencyCode and
        ' BankName, none of which this class adds.
        MyBase.DefineExcelMetadata(metaData)

        ' Each ExcelDisplayGroup takes two strings. The field Add calls below name their group by
        ' the exact text of the first string, so renaming a heading here means changing every
        ' field that uses it.
        With metaData.GroupHeadingsList
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("EC Details", "EC Details"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Credit Details", "Credit Details"))
            ' Here the second string drops the ampersand while the other headings repeat the first
            ' string unchanged. The fields still refer to this group as "Pricing & Delivery".
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Pricing & Delivery", "Pricing Delivery"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("VAT Details", "VAT Details"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Bank Details", "Bank Details"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Analysis & Severity", "Analysis & Severity"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("References", "References"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Location & Class", "Location & Class"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Figures & Dates", "Figures & Dates"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Payment & Invoice Details", "Payment & Invoice Details"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Shipping Information", "Shipping Information"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Interest & Administration", "Interest & Administration"))
        End With


        ' Each Add takes a selector on CustomerDTO, the Header indicator, a group name matching a
        ' heading above, and usually a description. The chained ".BrowseObject =" sets the lookup
        ' on the object that Add returns. Every field this method adds uses HeadDetailInd.Header.
        With metaData.MetaDataFields

            ' Credit Details

            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.CreditCategory, HeadDetailInd.Header, "Credit Details", "Credit Category")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DespatchHeld, HeadDetailInd.Header, "Credit Details", "Despatch Held Ind.")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.CreditLimit, HeadDetailInd.Header, "Credit Details", "Credit Limit")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ReminderLetters, HeadDetailInd.Header, "Credit Details", "Reminder Letters Ind.")
            ' CreditControllerBrowse is read at this moment. If it is still Nothing, this field's
            ' BrowseObject is Nothing too. Controller is the only credit field given a browse.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Controller, HeadDetailInd.Header, "Credit Details", "Credit Controller").BrowseObject = CreditControllerBrowse
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ReminderCategory, HeadDetailInd.Header, "Credit Details", "Reminder Category")

            ' Pricing & Delivery
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AlternateCurrency, HeadDetailInd.Header, "Pricing & Delivery", "Alternate Currency").BrowseObject = CurrencyCodeBrowse
            ' Language and Carrier use the three-argument form with no description text. The same
            ' form is used for Responsibility, Territory, Region and the three EC fields.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Language, HeadDetailInd.Header, "Pricing & Delivery").BrowseObject = LanguageBrowse
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Carrier, HeadDetailInd.Header, "Pricing & Delivery").BrowseObject = CarrierBrowse
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DeliveryMethod, HeadDetailInd.Header, "Pricing & Delivery", "Delivery Method").BrowseObject = DeliveryMethodBrowse
            ' DiscountCode, SalesGLCategory and SpecialPrice are added without any browse object.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DiscountCode, HeadDetailInd.Header, "Pricing & Delivery", "Discount Code")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SalesGLCategory, HeadDetailInd.Header, "Pricing & Delivery", "Sales GL Category")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SpecialPrice, HeadDetailInd.Header, "Pricing & Delivery", "Special Price")

            ' VAT Details
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ExemptionNumber, HeadDetailInd.Header, "VAT Details", "Exemption Number")

            ' Bank Details
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ControlDigit, HeadDetailInd.Header, "Bank Details", "Control Digit")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAddress1, HeadDetailInd.Header, "Bank Details", "Bank Address 1")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAddress2, HeadDetailInd.Header, "Bank Details", "Bank Address 2")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAddress3, HeadDetailInd.Header, "Bank Details", "Bank Address 3")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAddress4, HeadDetailInd.Header, "Bank Details", "Bank Address 4")

            ' Analyis & Severity
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AnalysisCodes.Code6, HeadDetailInd.Header, "Analysis & Severity", "Analysis 6").BrowseObject = AnalysisCodeFBrowse
            ' SeverityDays1 to SeverityDays6 are six separate properties. Each one is added here
            ' and later given the old name "severity_days" followed by its number, for example
            ' SeverityDays3 becomes "severity_days3".
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays1, HeadDetailInd.Header, "Analysis & Severity", "Severity Days 1")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays2, HeadDetailInd.Header, "Analysis & Severity", "Severity Days 2")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays3, HeadDetailInd.Header, "Analysis & Severity", "Severity Days 3")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays4, HeadDetailInd.Header, "Analysis & Severity", "Severity Days 4")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays5, HeadDetailInd.Header, "Analysis & Severity", "Severity Days 5")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays6, HeadDetailInd.Header, "Analysis & Severity", "Severity Days 6")

            '  References
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.InvoiceCustomer, HeadDetailInd.Header, "References", "Invoice Reference").BrowseObject = InvoiceReferenceBrowse
            ' InvoiceCustomer, StatementCustomer and GroupCustomer are shown with "Reference"
            ' descriptions. When editing, keep each one paired with its matching reference browse.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.StatementCustomer, HeadDetailInd.Header, "References", "Statement Reference").BrowseObject = StatementReferenceBrowse
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.GroupCustomer, HeadDetailInd.Header, "References", "Group Reference").BrowseObject = GroupReferenceBrowse

            ' Location & Class
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Territory, HeadDetailInd.Header, "Location & Class")
            ' This description is the only one in the method with a lower-case second word.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.IndustrialClass, HeadDetailInd.Header, "Location & Class", "Industrial class")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Region, HeadDetailInd.Header, "Location & Class")

            ' Figures & Dates
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.OrderBalance, HeadDetailInd.Header, "Figures & Dates", "Order Balance")
            ' YTDCost is added here, whereas YTDSales and CumulativeSales only receive old range
            ' names, so their entries come from the base call.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.YTDCost, HeadDetailInd.Header, "Figures & Dates", "YTD Cost")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.LastInvoice, HeadDetailInd.Header, "Figures & Dates", "Last Invoice")

            ' Payment & Invoice Details
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AccountType, HeadDetailInd.Header, "Payment & Invoice Details", "Account Type")
            ' The Payment & Invoice group holds eight fields, none with a browse object.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DirectDebit, HeadDetailInd.Header, "Payment & Invoice Details", "Direct Debit Payment")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ConsolidatedInvoiceMethod, HeadDetailInd.Header, "Payment & Invoice Details", "Consolidated Invoice Method")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ProduceInvoices, HeadDetailInd.Header, "Payment & Invoice Details", "Produce Invoices")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.CommentOnlyInvoices, HeadDetailInd.Header, "Payment & Invoice Details", "Comment Only Invoices")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ProduceStatements, HeadDetailInd.Header, "Payment & Invoice Details", "Produce Statements")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.EDICustomer, HeadDetailInd.Header, "Payment & Invoice Details", "EDI Customer")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BalanceBroughtForward, HeadDetailInd.Header, "Payment & Invoice Details", "Balance Brought Forward Indicator")

            ' Shipping Info
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ShippingNoteRequired, HeadDetailInd.Header, "Shipping Information", "Shipping Note Required", True)
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.PayerReference, HeadDetailInd.Header, "Shipping Information", "Payer Reference").BrowseObject = PayerReferenceBrowse
            ' Responsibility has no description text but does get ResponsibilityBrowse.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Responsibility, HeadDetailInd.Header, "Shipping Information").BrowseObject = ResponsibilityBrowse
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DeliveryReason, HeadDetailInd.Header, "Shipping Information", "Delivery Reason").BrowseObject = DeliveryReasonBrowse
            ' Each shipper code is paired with its own numbered browse property, so the three
            ' assignments must stay aligned if one is moved.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Shipper1, HeadDetailInd.Header, "Shipping Information", "Shipper Code 1").BrowseObject = ShipperBrowse1
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Shipper2, HeadDetailInd.Header, "Shipping Information", "Shipper Code 2").BrowseObject = ShipperBrowse2
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Shipper3, HeadDetailInd.Header, "Shipping Information", "Shipper Code 3").BrowseObject = ShipperBrowse3
            ' PartialReleaseOfOrders and ShippingNoteRequired, at the top of this group, are the
            ' only calls in this method that pass a fifth argument, True.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.PartialReleaseOfOrders, HeadDetailInd.Header, "Shipping Information", "Partial Release Of Orders", True)
            ' Interest & Admin
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.InterestRate, HeadDetailInd.Header, "Interest & Administration", "Interest Rate")
            ' The interest and administration fields carry descriptions but no browse objects.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AdministrationFee, HeadDetailInd.Header, "Interest & Administration", "Administration Fee")

            ' EC Details
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.VatState, HeadDetailInd.Header, "EC Details").BrowseObject = ECVatRegistrationBrowse
            ' ECVatReg and SsdState are added with neither description nor browse. Only VatState
            ' in this group gets a lookup.
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ECVatReg, HeadDetailInd.Header, "EC Details")
            .Add(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SsdState, HeadDetailInd.Header, "EC Details")

            ' Key Field
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AccountCode).BrowseObject = CustomerBrowse
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.PriceList).BrowseObject = SOPPriceListBrowse

            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.VATRegister).BrowseObject = VATRegisterBrowse
            ' The Bic and IBAN old names are set here rather than in DefineOldRangeNames. A
            ' subclass that overrides DefineOldRangeNames without calling the base therefore keeps
            ' these two names but loses all the others.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Bic).PreviousVersionRangeName = "bic"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.IBAN).PreviousVersionRangeName = "international_banking_number"

        End With


        ' Runs after every Add so that each property it names already has an entry. Because the
        ' method is Overridable, this call reaches a subclass's replacement if one exists.
        DefineOldRangeNames(metaData.MetaDataFields)

        ' KeyRange is computed from the same selector used for the key field's browse and old
        ' name. A compile-time rename of AccountCode therefore carries into the key range as well.
        metaData.KeyRange = Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AccountCode)

    End Sub

    ''' <summary>
    ''' Sets the older range name for each customer property and relabels Telephone. It expects
    ''' metaDataFields to already hold entries for every property named: the base ones (Name,
    ''' address lines, bank details, analysis codes 1 to 5, email, DelTerms, Nature, TransportMode)
    ''' and the ones DefineExcelMetadata adds. In the shown code it is called only from
    ''' DefineExcelMetadata.
    ''' </summary>
    Protected Overridable Sub DefineOldRangeNames(ByVal metaDataFields As Prilelia.Excelerator.Types.MetaData.ExcelBasicMetaDataList)
        ' The names are literal strings, not derived from property names, so they do not follow a
        ' property rename. For example, Controller maps to "credit_controller" and ProduceInvoices
        ' to "invoices_printed".
        With metaDataFields

            ' Account Dets
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AccountCode).PreviousVersionRangeName = "customer"
            ' AccountCode is the key field, and its old range name is "customer".
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Name).PreviousVersionRangeName = "name"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Address1).PreviousVersionRangeName = "address1"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Address2).PreviousVersionRangeName = "address2"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Address3).PreviousVersionRangeName = "address3"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Address4).PreviousVersionRangeName = "address4"
            ' The old names number the address parts across Address1 to Address4, Telephone
            ' ("address5") and PostCode ("address6"), rather than following the property names.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.PostCode).PreviousVersionRangeName = "address6"
            ' These two lines overwrite the description and heading the base gave Telephone, so it
            ' is presented as "Address 5" / "Address5", consistent with its old range name. They
            ' are the only settings in this method other than range names.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Telephone).Description = "Address 5"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Telephone).RangeHeading = "Address5"

            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Telephone).PreviousVersionRangeName = "address5"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Fax).PreviousVersionRangeName = "fax"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Telex).PreviousVersionRangeName = "telex"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Website).PreviousVersionRangeName = "btx"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Alpha).PreviousVersionRangeName = "alpha"
            ' CurrencyCode comes from the base list; AlternateCurrency, added in this class,
            ' receives no old name.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.CurrencyCode).PreviousVersionRangeName = "customer_currency"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.PriceList).PreviousVersionRangeName = "price_lt"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.VATRegister).PreviousVersionRangeName = "vat_register"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankName).PreviousVersionRangeName = "bank_name"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAccountNo).PreviousVersionRangeName = "bank_account_number"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SortCode).PreviousVersionRangeName = "bank_sort_code"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankBranch).PreviousVersionRangeName = "bank_branch_code"
            ' AnalysisCodes.Code1 to Code6 map to "analys_codes" plus the code number. Codes 1 to
            ' 5 come from the base list, while Code6 comes from this class.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AnalysisCodes.Code1).PreviousVersionRangeName = "analys_codes1"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AnalysisCodes.Code2).PreviousVersionRangeName = "analys_codes2"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AnalysisCodes.Code3).PreviousVersionRangeName = "analys_codes3"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AnalysisCodes.Code4).PreviousVersionRangeName = "analys_codes4"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AnalysisCodes.Code5).PreviousVersionRangeName = "analys_codes5"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AnalysisCodes.Code6).PreviousVersionRangeName = "analys_codes6"
            ' From here through AdministrationFee, most names belong to fields added in
            ' DefineExcelMetadata, interleaved with a few base properties such as
            ' SettlementCategory and VatRegistrationNumber.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.CreditCategory).PreviousVersionRangeName = "credit_category"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DespatchHeld).PreviousVersionRangeName = "despatch_held"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.CreditLimit).PreviousVersionRangeName = "credit_limit"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ReminderLetters).PreviousVersionRangeName = "reminder_letters"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Controller).PreviousVersionRangeName = "credit_controller"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ReminderCategory).PreviousVersionRangeName = "reminder_category"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Language).PreviousVersionRangeName = "language"
            ' SettlementCategory is not added in this class, so its entry comes from the base
            ' call.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SettlementCategory).PreviousVersionRangeName = "settlement_code"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Carrier).PreviousVersionRangeName = "carrier"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DeliveryMethod).PreviousVersionRangeName = "delivery_method"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DiscountCode).PreviousVersionRangeName = "customer_dcount_code"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SalesGLCategory).PreviousVersionRangeName = "sales_nl_category"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SpecialPrice).PreviousVersionRangeName = "special_price"
            ' VatRegistrationNumber is a base field, whereas ExemptionNumber on the next line is
            ' added by this class.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.VatRegistrationNumber).PreviousVersionRangeName = "vat_reg_no"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ExemptionNumber).PreviousVersionRangeName = "vat_exemption_number"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ControlDigit).PreviousVersionRangeName = "control_digit"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAddress1).PreviousVersionRangeName = "bank_address1"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAddress2).PreviousVersionRangeName = "bank_address2"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAddress3).PreviousVersionRangeName = "bank_address3"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BankAddress4).PreviousVersionRangeName = "bank_address4"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays1).PreviousVersionRangeName = "severity_days1"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays2).PreviousVersionRangeName = "severity_days2"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays3).PreviousVersionRangeName = "severity_days3"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays4).PreviousVersionRangeName = "severity_days4"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays5).PreviousVersionRangeName = "severity_days5"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SeverityDays6).PreviousVersionRangeName = "severity_days6"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.InvoiceCustomer).PreviousVersionRangeName = "invoice_customer"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.StatementCustomer).PreviousVersionRangeName = "statement_customer"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.GroupCustomer).PreviousVersionRangeName = "group_customer"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Territory).PreviousVersionRangeName = "territory"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.IndustrialClass).PreviousVersionRangeName = "industrialcls"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Region).PreviousVersionRangeName = "region"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.OrderBalance).PreviousVersionRangeName = "order_balance"
            ' YTDSales, CumulativeSales and DateCreated only receive names here; none of them is
            ' added by this class.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.YTDSales).PreviousVersionRangeName = "year_to_date_sales"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.CumulativeSales).PreviousVersionRangeName = "cumulative_sales"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.YTDCost).PreviousVersionRangeName = "year_to_date_cost_of_sales"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DateCreated).PreviousVersionRangeName = "date_created"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.LastInvoice).PreviousVersionRangeName = "date_ltsue"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AccountType).PreviousVersionRangeName = "account_type"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DirectDebit).PreviousVersionRangeName = "direct_debit"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ConsolidatedInvoiceMethod).PreviousVersionRangeName = "consolidated_invoice"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ProduceInvoices).PreviousVersionRangeName = "invoices_printed"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.CommentOnlyInvoices).PreviousVersionRangeName = "comment_only_invoices"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ProduceStatements).PreviousVersionRangeName = "produce_statements"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.EDICustomer).PreviousVersionRangeName = "edi_customer"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.BalanceBroughtForward).PreviousVersionRangeName = "balance_forward"
            ' Email and TransactionEmail come from the base list and are only renamed here.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Email).PreviousVersionRangeName = "email"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.TransactionEmail).PreviousVersionRangeName = "transaction_email_char"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ShippingNoteRequired).PreviousVersionRangeName = "shipping_note_indicator"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.PayerReference).PreviousVersionRangeName = "payer"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Responsibility).PreviousVersionRangeName = "responsibilty"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DeliveryReason).PreviousVersionRangeName = "delivery_reon"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Shipper1).PreviousVersionRangeName = "shipper_code1"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Shipper2).PreviousVersionRangeName = "shipper_code2"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Shipper3).PreviousVersionRangeName = "shipper_code3"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.PartialReleaseOfOrders).PreviousVersionRangeName = "partial_release_of_orders"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.InterestRate).PreviousVersionRangeName = "interest_rate"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.AdministrationFee).PreviousVersionRangeName = "adminFee"
            ' The three EC fields map to "registration_state", "ec_reg_no" and "arrival_state"
            ' respectively.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.VatState).PreviousVersionRangeName = "registration_state"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.ECVatReg).PreviousVersionRangeName = "ec_reg_no"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.SsdState).PreviousVersionRangeName = "arrival_state"
            ' DelTerms, Nature and TransportMode are not added by this class; this method only
            ' attaches old names to their base entries.
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.DelTerms).PreviousVersionRangeName = "delivery_terms"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.Nature).PreviousVersionRangeName = "nature_of_transaction"
            .Item(Of Prilelia.IxleVo.Finance.Types.Data.CustomerDTO)(Function(x) x.TransportMode).PreviousVersionRangeName = "mode_of_transport"

        End With
    End Sub

End Class
