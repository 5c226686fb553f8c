/*
 * Builds the Excel field layout for trader accounts whose DTO type is T. DefineModuleMetadata
 * first registers the display groups, then appends field definitions to metaData.MetaDataFields in
 * a fixed order: account, trading-account, address, phone, trading, analysis, payment, credit,
 * memo, spare and contact fields. Each private Add helper fills a temporary list, marks every
 * field with a RangeTags value, and copies the fields into the shared list. Memo, contact and role
 * fields are built by hand with range names composed from typeof(T).Name and an index.
 * PropertyName turns member lambdas into the property names used in those range names.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types;
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Services {
  /// <summary>
  /// Subclasses fix T to a concrete trader DTO, so every field path and every composed range name
  /// below comes from T's members or typeof(T).Name.
  /// </summary>
  public abstract class TraderExcelMetadataSource<T> : MasterExcelMetadataSource<T> where T : TraderDTO  {
    /// <summary>
    /// Nothing is stored here; the version check in AddTradingAccountRelatedFields reads the base
    /// class's _versionFunc on each call.
    /// </summary>
    protected TraderExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) :
      base(optionsConfigurationService, versionFunc) {
    }
    /// <summary>
    /// Field order in metaDataFields is the order of the calls below, so moving a helper call moves
    /// its whole block of fields. DefaultBlankRangeExists is switched between BlankRangesExist and
    /// false ahead of each run of direct Add&lt;T&gt; calls.
    /// </summary>
    protected override void DefineModuleMetadata(ExcelBasicMetaData metaData) {
      // Top-level groups come first, and each child group follows its parent; memo and contact
      // groups are appended later inside the loops.
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Account", "Company Details"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Contacts", "Contacts"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Trading", "Trading"));
      // The third argument names the parent group, as the parent parameter of CreateMemoGroup and
      // CreateContactGroup shows, so "Trading Details" sits under "Trading".
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Trading Details", "Trading Details", "Trading"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Analysis Codes", "Analysis Codes", "Trading"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Payment", "Payment"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Credit", "Credit"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Credit Review", "Credit Review", "Credit"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Credit Terms", "Credit Terms", "Credit"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Attachments", "Attachments"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Memo", "Memos"));
      metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("SpareFields", "Spare Fields"));

      // This is the same list object that metaData holds, so every Add here goes straight into
      // metaData.
      ExcelBasicMetaDataList metaDataFields = metaData.MetaDataFields;

      // The account reference is the key column: it is mandatory, cannot be a header, is left out
      // of the mirror download, and is marked as the control range.
      metaDataFields.Add<T>(x => x.AccountReference, HeadDetailInd.Account, "Account")
        .IsMandatory().CanBeHeader(false).DontAddToMirrorDownload().IsControlRange().IsMandatory();
      metaDataFields.Add<T>(x => x.Name, HeadDetailInd.Account, "Account").CanBeHeader(false);
      metaDataFields.Add<T>(x => x.ShortName, HeadDetailInd.Account, "Account");
      metaDataFields.Add<T>(x => x.OnHold, HeadDetailInd.Account, "Account");

      // Trading-account fields are placed after OnHold and before the address block, even though
      // AccountType is filed under the "Payment" group.
      AddTradingAccountRelatedFields(metaDataFields);
      // This default applies to the phone, fax and website adds that follow; the address helper
      // sets BlankRangeExists on its own fields directly.
      metaDataFields.DefaultBlankRangeExists = BlankRangesExist;

      AddAddressFields(metaDataFields);

      // This calls the Description extension in static form and replaces the label with "Tel.
      // Country Code".
      ExcelBasicMetaDataFieldsExtensions.Description(
        metaDataFields.Add<T>(x => x.TelephoneCountryCode, HeadDetailInd.Account, "Account"), "Tel. Country Code");

      metaDataFields.Add<T>(x => x.TelephoneAreaCode, HeadDetailInd.Account, "Account");
      metaDataFields.Add<T>(x => x.TelephoneNumber, HeadDetailInd.Account, "Account");
      metaDataFields.Add<T>(x => x.FaxCountryCode, HeadDetailInd.Account, "Account");
      metaDataFields.Add<T>(x => x.FaxAreaCode, HeadDetailInd.Account, "Account");
      metaDataFields.Add<T>(x => x.FaxNumber, HeadDetailInd.Account, "Account");
      metaDataFields.Add<T>(x => x.Website, HeadDetailInd.Account, "Account");

      // Trading Details fields start with no blank range; OrderPriority and the default nominal
      // account reference are then switched on individually.
      metaDataFields.DefaultBlankRangeExists = false;
      metaDataFields.Add<T>(x => x.CountryCode, HeadDetailInd.Account, "Trading Details").SetTags(RangeTags.NominalOrTaxSplitDismantle);
      // The tooltip asks for the tax code's short text description, not a numeric code.
      metaDataFields.Add<T>(x => x.DefaultTaxCode, HeadDetailInd.Account, "Trading Details").Tooltip("This should be the short text description of the tax code e.g.'Exempt'").SetTags(RangeTags.DerivedDefaultTaxCode);
      // Only the displayed heading changes, to "VAT number"; the property path stays TaxNumber.
      ExcelBasicMetaDataFieldsExtensions.RangeHeading(metaDataFields.Add<T>(x => x.TaxNumber, HeadDetailInd.Account, "Trading Details"), "VAT number");
      metaDataFields.Add<T>(x => x.MonthsToKeepTransactions, HeadDetailInd.Account, "Trading Details");
      metaDataFields.Add<T>(x => x.OrderPriority, HeadDetailInd.Account, "Trading Details");
      // Item<T> looks up the field just added, so OrderPriority gets a blank range even though the
      // default is false at this point.
      metaDataFields.Item<T>(x => x.OrderPriority).BlankRangeExists = true;
      // Only the nominal account reference follows BlankRangesExist; CostCentre, Department and
      // Name keep the false default.
      ExcelBasicMetaDataField basicMetaDataField1 = metaDataFields.Add<T>(x => x.DefaultNominalCode.AccountReference, HeadDetailInd.Account, "Trading");
      basicMetaDataField1.BlankRangeExists = BlankRangesExist;

      metaDataFields.Add<T>(x => x.DefaultNominalCode.CostCentre, HeadDetailInd.Account, "Trading");
      metaDataFields.Add<T>(x => x.DefaultNominalCode.Department, HeadDetailInd.Account, "Trading");
      metaDataFields.Add<T>(x => x.DefaultNominalCode.Name, HeadDetailInd.Account, "Trading").SpecialProperties = ExcelSpecialProperties.AutoComplete;

      // Restored before the analysis codes, although AddAnalysisCodeFields also sets
      // BlankRangeExists on each of its fields explicitly.
      metaDataFields.DefaultBlankRangeExists = BlankRangesExist;
      AddAnalysisCodeFields(metaDataFields);

      // Payment fields start with no blank range; SettlementDiscount is shown with two decimal
      // places.
      metaDataFields.DefaultBlankRangeExists = false;
      metaDataFields.Add<T>(x => x.SettlementDiscount, HeadDetailInd.Account, "Payment").DecimalPlaces = 2;
      metaDataFields.Add<T>(x => x.SettlementDiscountDays, HeadDetailInd.Account, "Payment");
      metaDataFields.Add<T>(x => x.PaymentTerms, HeadDetailInd.Account, "Payment");
      metaDataFields.Add<T>(x => x.PaymentTermBasis, HeadDetailInd.Account, "Payment");

      AddCreditInfoRelatedFields(metaDataFields);

      // For index 1 to 10, this adds group "MemoN" under "Memo", then that memo's Text and
      // LastUpdated fields. Memo N's pair therefore follows memo N-1's: 10 groups and 20 fields.
      for (int index = 1; index <= 10; ++index) {
        this.CreateMemoGroup(metaData.GroupHeadingsList, "Memo" + index.ToString(), "Memo " + index.ToString(), "Memo");
        AddMemoMetaData(metaData, index);
      }

      // Spare fields sit between the memo block and the contact block.
      AddSpareFields(metaDataFields);

      // Each pass adds "ContactN" under "Contacts" plus its five role groups, then 27 fields: 17
      // contact fields and 5 roles × 2 role fields. Over 10 contacts that is 60 groups and 270
      // fields.
      for (int index = 1; index <= 10; ++index) {
        this.CreateContactGroup(metaData.GroupHeadingsList, "Contact" + index.ToString(), "Contact " + index.ToString(), "Contacts");
        AddContactMetaData(metaData, index);
      }

      //Key range used for uniqueness
      metaData.KeyRange = ExUtils.GetFullPropertyName<T>(x => x.AccountReference);
      metaData.ExtraKeyRanges.Add(ExUtils.GetFullPropertyName<T>(x => x.Name));
    }

    /// <summary>
    /// Builds the currency, credit limit, balance and account type fields, plus two more on newer
    /// versions. Each is tagged TradingAccountInfo before it is appended.
    /// </summary>
    private void AddTradingAccountRelatedFields(ExcelBasicMetaDataList metaDataFields) {
      ExcelBasicMetaDataList tradingAccountRelatedFields = new ExcelBasicMetaDataList();
      tradingAccountRelatedFields.Add<T>(x => x.Currency, HeadDetailInd.Account, "Account");
      tradingAccountRelatedFields.Add<T>(x => x.CreditLimit, HeadDetailInd.Account, "Account").Description = "Credit Limit";
      // The field is created, given AutoComplete, then its blank range is set; each call passes
      // the same field along.
      ExcelBasicMetaDataFieldsExtensions.BlankRangeExists(
        tradingAccountRelatedFields.Add<T>(x => x.Balance, HeadDetailInd.Account, "Account").SetSpecialProperties(ExcelSpecialProperties.AutoComplete), BlankRangesExist);
      tradingAccountRelatedFields.Add<T>(x => x.AccountType, HeadDetailInd.Account, "Payment");
      // ActiveStatus and Reason are registered only when the version function returns more than
      // 19; at 19 or below these two fields are absent.
      if (this._versionFunc() > 19) {
        tradingAccountRelatedFields.Add<T>(x => x.ActiveStatus, HeadDetailInd.Account, "Account");
        tradingAccountRelatedFields.Add<T>(x => x.Reason, HeadDetailInd.Account, "Account");
      }
     
      // Tagging happens here, after all fields are built, so a field added above inside the
      // version check gets the tag as well.
      foreach (ExcelBasicMetaDataField basicMetaDataField in tradingAccountRelatedFields) {
        basicMetaDataField.SetTags(RangeTags.TradingAccountInfo);
        metaDataFields.Add(basicMetaDataField);
      }
    }

    /// <summary>
    /// Collects the credit review dates, the memo and the credit terms, 11 fields in all, each
    /// tagged CreditInfo.
    /// </summary>
    private void AddCreditInfoRelatedFields(ExcelBasicMetaDataList metaDataFields) {
      ExcelBasicMetaDataList tradingAccountRelatedFields = new ExcelBasicMetaDataList();
      tradingAccountRelatedFields.Add<T>(x => x.AccountOpenedDate, HeadDetailInd.Account, "Credit Review");
      tradingAccountRelatedFields.Add<T>(x => x.LastCreditReviewDate, HeadDetailInd.Account, "Credit Review");
      tradingAccountRelatedFields.Add<T>(x => x.NextCreditReviewDate, HeadDetailInd.Account, "Credit Review");
      tradingAccountRelatedFields.Add<T>(x => x.ApplicationDate, HeadDetailInd.Account, "Credit Review");
      tradingAccountRelatedFields.Add<T>(x => x.DateReceived, HeadDetailInd.Account, "Credit Review");
      // The credit review memo follows BlankRangesExist and may hold line breaks.
      ExcelBasicMetaDataFieldsExtensions.BlankRangeExists(
        tradingAccountRelatedFields.Add<T>(x => x.Memo, HeadDetailInd.Account, "Credit Review"), BlankRangesExist).SetAllowNewLineCharacters(true);
      tradingAccountRelatedFields.Add<T>(x => x.TradingTerms, HeadDetailInd.Account, "Credit Terms");
      tradingAccountRelatedFields.Add<T>(x => x.CreditReference, HeadDetailInd.Account, "Credit Terms");
      tradingAccountRelatedFields.Add<T>(x => x.Bureau, HeadDetailInd.Account, "Credit Terms");
      tradingAccountRelatedFields.Add<T>(x => x.CreditPosition, HeadDetailInd.Account, "Credit Terms");
      tradingAccountRelatedFields.Add<T>(x => x.TermsAgreed, HeadDetailInd.Account, "Credit Terms");

      foreach (ExcelBasicMetaDataField basicMetaDataField in tradingAccountRelatedFields) {
        basicMetaDataField.SetTags(RangeTags.CreditInfo);
        metaDataFields.Add(basicMetaDataField);
      }
    }

    /// <summary>
    /// All eight address fields get BlankRangesExist and the AddressInfo tag in the loop, whatever
    /// DefaultBlankRangeExists is set to when this is called.
    /// </summary>
    private void AddAddressFields(ExcelBasicMetaDataList metaDataFields) {
      ExcelBasicMetaDataList addressFields = new ExcelBasicMetaDataList();
      addressFields.Add<T>(x => x.Address1, HeadDetailInd.Account, "Account");
      addressFields.Add<T>(x => x.Address2, HeadDetailInd.Account, "Account");
      addressFields.Add<T>(x => x.Address3, HeadDetailInd.Account, "Account");
      addressFields.Add<T>(x => x.Address4, HeadDetailInd.Account, "Account");
      addressFields.Add<T>(x => x.PostCode, HeadDetailInd.Account, "Account");
      addressFields.Add<T>(x => x.City, HeadDetailInd.Account, "Account");
      addressFields.Add<T>(x => x.County, HeadDetailInd.Account, "Account");
      ExcelBasicMetaDataFieldsExtensions.Description(
        addressFields.Add<T>(x => x.CompanyCountryCode, HeadDetailInd.Account, "Account"), "Company Country Code");

      foreach (ExcelBasicMetaDataField basicMetaDataField in addressFields) {
        ExcelBasicMetaDataFieldsExtensions.BlankRangeExists(basicMetaDataField, BlankRangesExist);
        basicMetaDataField.SetTags(RangeTags.AddressInfo);

        metaDataFields.Add(basicMetaDataField);
      }
    }

    /// <summary>
    /// Adds AnalysisCode1 to AnalysisCode20 from the nested AnalysisCodesDTO. Each field gets
    /// BlankRangesExist and the AnalysisCodes tag.
    /// </summary>
    private void AddAnalysisCodeFields(ExcelBasicMetaDataList metaDataFields) {
      ExcelBasicMetaDataList AnalysisCodeFields = new ExcelBasicMetaDataList();
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode1, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode2, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode3, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode4, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode5, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode6, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode7, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode8, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode9, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode10, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode11, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode12, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode13, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode14, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode15, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode16, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode17, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode18, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode19, HeadDetailInd.Account, "Analysis Codes");
      AnalysisCodeFields.Add<T>(x => x.AnalysisCodesDTO.AnalysisCode20, HeadDetailInd.Account, "Analysis Codes");

      foreach (ExcelBasicMetaDataField basicMetaDataField in AnalysisCodeFields) {
        ExcelBasicMetaDataFieldsExtensions.BlankRangeExists(basicMetaDataField, BlankRangesExist);
        basicMetaDataField.SetTags(RangeTags.AnalysisCodes);

        metaDataFields.Add(basicMetaDataField);
      }
    }

    /// <summary>
    /// Static because it reads no instance state. The twelve spare fields cover three each of date,
    /// text, number and bit.
    /// </summary>
    private static void AddSpareFields(ExcelBasicMetaDataList metaDataFields) {
      ExcelBasicMetaDataList spareMetaData = new ExcelBasicMetaDataList();
      spareMetaData.Add<T>(x => x.SpareData.SpareDate1, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareDate2, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareDate3, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareText1, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareText2, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareText3, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareNumber1, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareNumber2, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareNumber3, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareBit1, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareBit2, HeadDetailInd.Account, "SpareFields");
      spareMetaData.Add<T>(x => x.SpareData.SpareBit3, HeadDetailInd.Account, "SpareFields");

      // Each spare field is tagged with the RangeTags default value rather than a named tag.
      foreach (var metaDataField in spareMetaData) {
        metaDataField.SetTags(default(RangeTags));
        metaDataFields.Add(metaDataField);
      }
    }

    #region Memo
    //All memo related meta data must go at the end. Other meta data will be combined. So, we need to break up adding to the metaDataFields,
    //e.g. Text and last updated date will be row 100, subject and date will be 1000 making the spacing weird
    private void AddMemoMetaData(ExcelBasicMetaData metadata, int index) {
      // For index 4 this yields "{T}.Memo4.Text" and "{T}.Memo4.LastUpdated", headed "Text(M4)"
      // and "LastUpdated(M4)", both tagged MemoInfo.
      ExcelBasicMetaDataList metaDataFields = new ExcelBasicMetaDataList();

      metaDataFields.Add(CreateMemoExcelBasicMetaDataField(PropertyName.For<Memo>(x => x.Text), index));
      metaDataFields.Add(CreateMemoExcelBasicMetaDataField(PropertyName.For<Memo>(x => x.LastUpdated), index));
      foreach (var metaDataField in metaDataFields) {
        metaDataField.SetTags(RangeTags.MemoInfo);
        metadata.MetaDataFields.Add(metaDataField);
      }
    }
    #endregion

    #region Contact
    /// <summary>
    /// Builds one contact's fields in column order: identity and name parts, telephone, mobile,
    /// fax, email, website, the default flag, then five role pairs. All of them go into the
    /// contact's detail-level group "ContactN".
    /// </summary>
    private void AddContactMetaData(ExcelBasicMetaData metadata, int index) {
      ExcelBasicMetaDataList metaDataFields = new ExcelBasicMetaDataList();

      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.PrimaryKey)), index));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.FirstName)), index));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.Salutation)), index));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.MiddleName)), index));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.LastName)), index));
      // These fields also receive SetTags(RangeTags.ContactInfo) in the final loop; how the two
      // tags combine depends on SetTags.
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.TelephoneCountry)), index).SetTags(RangeTags.ContactTelephone));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.TelephoneArea)), index).SetTags(RangeTags.ContactTelephone));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.TelephoneNumber)), index).SetTags(RangeTags.ContactTelephone));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.MobileCountry)), index).SetTags(RangeTags.ContactMobile));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.MobileArea)), index).SetTags(RangeTags.ContactMobile));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.MobileNumber)), index).SetTags(RangeTags.ContactMobile));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.FaxCountry)), index).SetTags(RangeTags.ContactFax));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.FaxArea)), index).SetTags(RangeTags.ContactFax));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.FaxNumber)), index).SetTags(RangeTags.ContactFax));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.Email)), index).SetTags(RangeTags.ContactEmail));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.Website)), index).SetTags(RangeTags.ContactWebsite));
      metaDataFields.Add(CreateExcelBasicMetaDataField(PropertyName.For<ContactDTO>((x => x.IsDefault)), index).SetTags(RangeTags.ContactIsDefault));
      // Each role index adds the role field and its preferred-contact flag. For contact 2, role 4
      // the role field's heading is "Role4(Contact2)".
      for (int roleIndex = 1; roleIndex <= 5; roleIndex++) {
        //The tag is used for the ordering, i.e. Contact1Role1, Contact2Rol1, ... Contact1Role2, Contact2Test2, etc.
        metaDataFields.Add(CreateRoleExcelBasicMetaDataField(PropertyName.For<RoleDTO>((x => x.Role)), index, roleIndex,
          "Role" + roleIndex.ToString() + "(Contact" + index.ToString() + ")").SetTags(RangeTags.ContactRole));
        // Every preferred-contact field shares the heading "Pref role?". They stay distinct only
        // through their range names, which carry the contact and role segments.
        metaDataFields.Add(CreateRoleExcelBasicMetaDataField(PropertyName.For<RoleDTO>((x => x.PreferredContact)), index, roleIndex, "Pref role?").
          SetTags(RangeTags.ContactRole));
      }

      // The list is copied into metadata only after all 27 fields are built and tagged.
      foreach(var metaDataField in metaDataFields) {
        metaDataField.SetTags(RangeTags.ContactInfo);
        metadata.MetaDataFields.Add(metaDataField);
      }
    }
    #endregion

    #region Converters, Utilities, Definer
    private HeadDetailInd GetHeaderDetail(PartOf value) {
      switch(value) {
        case PartOf.Account:
          return HeadDetailInd.Account;
        case PartOf.Header:
          return HeadDetailInd.Header;
        case PartOf.Detail:
          return HeadDetailInd.Detail;
        default:
          return HeadDetailInd.Both;
      }
    }

    /// <summary>
    /// For contact 3 and "FirstName" this gives name "{T}.Contact3.FirstName", group "Contact3" and
    /// heading "FirstName(C3)", where {T} is typeof(T).Name. The group name must match the one
    /// CreateContactGroup registered.
    /// </summary>
    private ExcelBasicMetaDataField CreateExcelBasicMetaDataField(string propertyName, int index) {
      return new ExcelBasicMetaDataField(String.Format("{0}.Contact{1}.{2}", typeof(T).Name, index, propertyName)) {
        DisplayGroup = "Contact" + index,
        HeaderDetailIndicator = HeadDetailInd.Detail,
        BlankRangeExists = this.BlankRangesExist,
        RangeHeading = propertyName + "(C" + index.ToString() + ")"
      };
    }

    /// <summary>
    /// For memo 2 and "Text" this gives name "{T}.Memo2.Text", group "Memo2" and heading
    /// "Text(M2)". New lines are allowed because memo text can span several lines.
    /// </summary>
    private ExcelBasicMetaDataField CreateMemoExcelBasicMetaDataField(string propertyName, int index) {
      return new ExcelBasicMetaDataField(String.Format("{0}.Memo{1}.{2}", typeof(T).Name, index, propertyName)) {
        DisplayGroup = "Memo" + index.ToString(),
        AllowNewLineCharacters = true,
        HeaderDetailIndicator = HeadDetailInd.Detail,
        BlankRangeExists = this.BlankRangesExist,
        RangeHeading = propertyName + "(M" + index.ToString() + ")"
      };
    }

    //Note: Role is a child of contact, it sits in the contact fields
    //The formulation of the name is important, used to generate list rows
    private ExcelBasicMetaDataField CreateRoleExcelBasicMetaDataField(string propertyName, int contactIndex, int roleIndex, string rangeHeading) {
      // For contact 2, role 4 and "Role" this gives name "{T}.Contact2.Role4.Role" and group
      // "Contact2Role4". That group exists only because CreateContactGroup added it under
      // "Contact2".
      return new ExcelBasicMetaDataField(String.Format("{0}.{1}.{2}.{3}", typeof(T).Name, "Contact" + contactIndex.ToString(), "Role" + roleIndex.ToString(), propertyName)) {
        DisplayGroup = "Contact" + contactIndex.ToString() + "Role" + roleIndex.ToString(),
        HeaderDetailIndicator = HeadDetailInd.Detail,
        BlankRangeExists = this.BlankRangesExist,
        RangeHeading = rangeHeading
      };
    }

    private ExcelBasicMetaDataField CreateMemoAndAttachmentExcelBasicMetaData(string propertyName, string groupName) {
      return new ExcelBasicMetaDataField(String.Format("{0}.{1}", typeof(T).Name, propertyName)) {
        DisplayGroup = groupName,
        HeaderDetailIndicator = HeadDetailInd.Detail,
        BlankRangeExists = this.BlankRangesExist
      };
    }
    #endregion

    /// <summary>
    /// The group names built here, "Memo1" to "Memo10", must match the DisplayGroup strings set in
    /// CreateMemoExcelBasicMetaDataField.
    /// </summary>
    private void CreateMemoGroup(ExcelDisplayGroupList metaDataList, string name, string description, string parent) {
      metaDataList.Add(new ExcelDisplayGroup(name, description, parent));
    }

    /// <summary>
    /// Adds six groups per call: the contact group, then Role1 to Role5 as its children. Role group
    /// names are the contact name plus "RoleN", matching CreateRoleExcelBasicMetaDataField.
    /// </summary>
    private void CreateContactGroup(ExcelDisplayGroupList metaDataList, string name, string description, string parent) {
      metaDataList.Add(new ExcelDisplayGroup(name, description, parent));
      //The Role group must be in this order, i.e. Contact1, Contact1Role1, Contact1Role2, Contact2, Contact2Role1, Contact2Role2
      metaDataList.Add(new ExcelDisplayGroup(name + "Role1", "Role 1", name));
      metaDataList.Add(new ExcelDisplayGroup(name + "Role2", "Role 2", name));
      metaDataList.Add(new ExcelDisplayGroup(name + "Role3", "Role 3", name));
      metaDataList.Add(new ExcelDisplayGroup(name + "Role4", "Role 4", name));
      metaDataList.Add(new ExcelDisplayGroup(name + "Role5", "Role 5", name));
    }

    /// <summary>
    /// Turns a member-access lambda into its property path, such as "LastName" or "A.B". The result
    /// is used as the last segment of the memo, contact and role range names.
    /// </summary>
    internal class PropertyName {
      /// <summary>
      /// Because the lambda returns object, a value-type member arrives wrapped in a Convert node,
      /// which GetMemberName unwraps.
      /// </summary>
      public static string For<tdto>(Expression<Func<tdto, object>> expression) {
        Expression body = expression.Body;

        return GetMemberName(body);
      }

      public static string For(Expression<Func<object>> expression, string find, string replaceWith) {
        Expression body = expression.Body;

        return GetMemberName(body);
      }

      /// <summary>
      /// Works recursively from the outermost member inward. For x =&gt; x.A.B the body is member B
      /// over member A; A's target is the parameter, so the recursion stops and returns "A" + "." +
      /// "B" = "A.B".
      /// </summary>
      public static string GetMemberName(Expression expression) {
        if(expression is MemberExpression) {
          // Reference type property or field
          MemberExpression memberExpression = (MemberExpression)expression;

          // The recursion continues only while the target is another member access. It ends at the
          // lambda parameter, whose node type is Parameter, so the parameter name never enters the
          // path.
          if(memberExpression.Expression.NodeType == ExpressionType.MemberAccess) {
            return GetMemberName(memberExpression.Expression) + "." + Convert.ToString(memberExpression.Member.Name);
          }

          return memberExpression.Member.Name;
        }

        if(expression is UnaryExpression) {
          // Property, field of method returning value type
          UnaryExpression unaryExpression = (UnaryExpression)expression;
          // Only a boxing or cast Convert is unwrapped; any other unary node, such as a negation,
          // throws.
          if(unaryExpression.NodeType != ExpressionType.Convert)
            throw new Exception(string.Format("Cannot interpret member from {0}", expression));

          return GetMemberName(unaryExpression.Operand);
        }

        // Other body shapes, such as method calls or constants, have no member to name and throw.
        throw new Exception(string.Format("Could not determine member from {0}", expression));
      }
    }
  }
}
