/*
 * Holds one trader account record as a flat set of values that WCF's DataContractSerializer can
 * send and receive. Each private field is reached only through a public property marked
 * [DataMember], and each of those properties also carries a DTOField attribute. Scalar values such
 * as strings, nullable numbers, nullable dates and flags pass straight through with no checks. The
 * nested objects are created the first time they are read, so reading them never returns null: ten
 * contacts, ten memos, the default nominal account and the analysis codes. Code and Reference map
 * the base class's general identity onto AccountReference and Name, and TraderBaseDTO reaches back
 * up to the owning object through the inherited ParentList.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// [DataContract] makes serialization opt-in, so only members marked [DataMember] travel. That
    /// leaves TraderBaseDTO, Code and Reference out of this class's own wire shape. Apart from
    /// storage, lazy creation and two aliases, the class holds no logic, and no value is
    /// range-checked or formatted here.
    /// </summary>
    [DataContract]
    public class TraderDTO : MasterDTO
    {
        #region Fields

        /// <summary>
        /// This is the trader's key. The Code override reads and writes this same field through
        /// AccountReference, so Code and AccountReference are always one value.
        /// </summary>
        private string _AccountReference;

        /// <summary>
        /// The Reference override also reaches this field through Name, so a write through either
        /// name shows up in the other.
        /// </summary>
        private string _Name;

        private string _ShortName;

        /// <summary>
        /// Nullable, so a credit limit that was never given (null) stays distinct from a limit of
        /// 0.
        /// </summary>
        private double? _CreditLimit;

        private string _Currency;

        /// <summary>
        /// Has three states: null when nothing was supplied, otherwise true or false. The Y/N
        /// wording in its label is not turned into characters anywhere in this class.
        /// </summary>
        private bool? _OnHold;

        private string _ActiveStatus;

        private string _Reason;

        private string _Address1;

        private string _Address2;

        private string _Address3;

        private string _Address4;

        private string _PostCode;

        private string _TelephoneCountryCode;

        private string _TelephoneAreaCode;

        private string _TelephoneNumber;

        private string _FaxCountryCode;

        private string _FaxAreaCode;

        private string _FaxNumber;

        private string _Website;

        /// <summary>
        /// Holds the company address's country. It is a separate field from _CountryCode in the tax
        /// group, even though both properties carry the label text "Country Code".
        /// </summary>
        private string _CompanyCountryCode;

        private string _City;

        private string _County;

        /// <summary>
        /// Each of the ten contact fields stays null until its getter first runs or its setter
        /// assigns it. The ten fields are independent slots, not a collection.
        /// </summary>
        private ContactDTO _contact1;

        private ContactDTO _contact2;

        private ContactDTO _contact3;

        private ContactDTO _contact4;

        private ContactDTO _contact5;

        private ContactDTO _contact6;

        private ContactDTO _contact7;

        private ContactDTO _contact8;

        private ContactDTO _contact9;

        private ContactDTO _contact10;

        private string _CountryCode;

        private string _DefaultTaxCode;

        private string _TaxNumber;

        /// <summary>
        /// Nullable, so "not set" (null) is distinct from 0 months.
        /// </summary>
        private int? _MonthsToKeepTransactions;

        private string _OrderPriority;

        /// <summary>
        /// Backs DefaultNominalCode. The field and property names differ, so a text search for one
        /// will not find the other.
        /// </summary>
        private FinancialNominalAccountDTO _nominalAccountDTO;

        private AnalysisCodesDTO _analysisCodesDTO;

        /// <summary>
        /// Plain text. No list of allowed account types is checked in this class.
        /// </summary>
        private string _AccountType;

        private double? _SettlementDiscount;

        private int? _SettlementDiscountDays;

        private int? _PaymentTerms;

        private string _PaymentTermBasis;

        private DateTime? _AccountOpenedDate;

        private DateTime? _LastCreditReviewDate;

        private DateTime? _NextCreditReviewDate;

        private DateTime? _ApplicationDate;

        private DateTime? _DateReceived;

        /// <summary>
        /// A single free-text memo string. It is separate from the ten Memo objects held in _memo1
        /// to _memo10.
        /// </summary>
        private string _Memo;

        private string _TradingTerms;

        private string _CreditReference;

        private string _Bureau;

        private string _CreditPosition;

        private bool? _TermsAgreed;

        private string _Attachment1;

        private string _Attachment2;

        private string _Attachment3;

        private string _Attachment4;

        private string _Attachment5;

        private string _Attachment6;

        private string _Attachment7;

        private string _Attachment8;

        private string _Attachment9;

        private string _Attachment10;

        /// <summary>
        /// The ten Memo fields follow the same lazy pattern as the contacts: null until first read
        /// or assigned.
        /// </summary>
        private Memo _memo1;

        private Memo _memo2;

        private Memo _memo3;

        private Memo _memo4;

        private Memo _memo5;

        private Memo _memo6;

        private Memo _memo7;

        private Memo _memo8;

        private Memo _memo9;

        private Memo _memo10;

        /// <summary>
        /// Just stored. Nothing in this class adds up transactions or otherwise works out this
        /// value.
        /// </summary>
        private double? _Balance;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Sets nothing itself, so every field starts at its default of null.
        /// DataContractSerializer does not run this constructor when it rebuilds an object from
        /// data, so the fields also start null in that case, and the lazy getters cover both paths.
        /// </summary>
        public TraderDTO()
            : base()
        {
        }

        #endregion Constructors

        #region Properties

        #region Trader Basic

        /// <summary>
        /// DTOField pairs the label "Account Reference" with the number 8. The setter still stores
        /// whatever string it is given, so a longer value, an empty string or null passes through
        /// unchanged.
        /// </summary>
        [DataMember]
        [DTOField("Account Reference", 8)]
        public string AccountReference
        {
            get
            {
                return _AccountReference;
            }
            set
            {
                _AccountReference = value;
            }
        }

        /// <summary>
        /// Name doubles as Reference. Assigning Reference = "Smith Ltd" and then reading Name gives
        /// "Smith Ltd".
        /// </summary>
        [DataMember]
        [DTOField("Name", 60)]
        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }
        }

        [DataMember]
        [DTOField("Short Name", 8)]
        public string ShortName
        {
            get
            {
                return _ShortName;
            }
            set
            {
                _ShortName = value;
            }
        }

        /// <summary>
        /// Stored as a double, so an amount such as 0.1 is held as a binary approximation. Exact
        /// equality tests against entered limits can therefore miss.
        /// </summary>
        [DataMember]
        [DTOField("Credit Limit")]
        public double? CreditLimit
        {
            get
            {
                return _CreditLimit;
            }
            set
            {
                _CreditLimit = value;
            }
        }

        [DataMember]
        [DTOField("Currency", 4)]
        public string Currency
        {
            get
            {
                return _Currency;
            }
            set
            {
                _Currency = value;
            }
        }

        /// <summary>
        /// The setter accepts null, true or false, with no default applied. A trader with OnHold
        /// null is neither marked on hold nor marked off hold in this object.
        /// </summary>
        [DataMember]
        [DTOField("OnHold(Y/N)?", 1)]
        public bool? OnHold
        {
            get
            {
                return _OnHold;
            }
            set
            {
                _OnHold = value;
            }
        }

        /// <summary>
        /// A free string. No set of status values is enforced here.
        /// </summary>
        [DataMember]
        [DTOField("Active Status", 6)]
        public string ActiveStatus
        {
            get
            {
                return _ActiveStatus;
            }
            set
            {
                _ActiveStatus = value;
            }
        }

        /// <summary>
        /// Stored as given. Nothing here requires a reason when OnHold is true or ActiveStatus
        /// changes.
        /// </summary>
        [DataMember]
        [DTOField("Reason", 200)]
        public string Reason
        {
            get
            {
                return _Reason;
            }
            set
            {
                _Reason = value;
            }
        }

        #endregion Trader Basic

        #region Trader Company

        /// <summary>
        /// The four address lines are independent strings. Nothing shifts later lines up when an
        /// earlier one is empty.
        /// </summary>
        [DataMember]
        [DTOField("Address1", 60)]
        public string Address1
        {
            get
            {
                return _Address1;
            }
            set
            {
                _Address1 = value;
            }
        }

        [DataMember]
        [DTOField("Address2", 60)]
        public string Address2
        {
            get
            {
                return _Address2;
            }
            set
            {
                _Address2 = value;
            }
        }

        [DataMember]
        [DTOField("Address3", 60)]
        public string Address3
        {
            get
            {
                return _Address3;
            }
            set
            {
                _Address3 = value;
            }
        }

        [DataMember]
        [DTOField("Address4", 60)]
        public string Address4
        {
            get
            {
                return _Address4;
            }
            set
            {
                _Address4 = value;
            }
        }

        [DataMember]
        [DTOField("PostCode", 10)]
        public string PostCode
        {
            get
            {
                return _PostCode;
            }
            set
            {
                _PostCode = value;
            }
        }

        /// <summary>
        /// The telephone number is split into country code, area code and number, and this class
        /// never joins the three parts.
        /// </summary>
        [DataMember]
        [DTOField("Telephone Country Code", 5)]
        public string TelephoneCountryCode
        {
            get
            {
                return _TelephoneCountryCode;
            }
            set
            {
                _TelephoneCountryCode = value;
            }
        }

        [DataMember]
        [DTOField("Telephone Area Code", 20)]
        public string TelephoneAreaCode
        {
            get
            {
                return _TelephoneAreaCode;
            }
            set
            {
                _TelephoneAreaCode = value;
            }
        }

        [DataMember]
        [DTOField("Telephone Number", 200)]
        public string TelephoneNumber
        {
            get
            {
                return _TelephoneNumber;
            }
            set
            {
                _TelephoneNumber = value;
            }
        }

        /// <summary>
        /// The fax number is split into three parts in the same way as the telephone number, with
        /// no combined form.
        /// </summary>
        [DataMember]
        [DTOField("Fax Country Code", 5)]
        public string FaxCountryCode
        {
            get
            {
                return _FaxCountryCode;
            }
            set
            {
                _FaxCountryCode = value;
            }
        }

        [DataMember]
        [DTOField("Fax Area Code", 20)]
        public string FaxAreaCode
        {
            get
            {
                return _FaxAreaCode;
            }
            set
            {
                _FaxAreaCode = value;
            }
        }

        [DataMember]
        [DTOField("Fax Number", 200)]
        public string FaxNumber
        {
            get
            {
                return _FaxNumber;
            }
            set
            {
                _FaxNumber = value;
            }
        }

        [DataMember]
        [DTOField("Website", 200)]
        public string Website
        {
            get
            {
                return _Website;
            }
            set
            {
                _Website = value;
            }
        }

        /// <summary>
        /// Uses the same label text as CountryCode in the Tax group but writes its own field, so
        /// setting one leaves the other unchanged.
        /// </summary>
        [DataMember]
        [DTOField("Country Code", 2)]
        public string CompanyCountryCode
        {
            get
            {
                return _CompanyCountryCode;
            }
            set
            {
                _CompanyCountryCode = value;
            }
        }

        [DataMember]
        [DTOField("City", 60)]
        public string City
        {
            get
            {
                return _City;
            }
            set
            {
                _City = value;
            }
        }

        [DataMember]
        [DTOField("County", 60)]
        public string County
        {
            get
            {
                return _County;
            }
            set
            {
                _County = value;
            }
        }

        #endregion Trader Company

        #region Contact Details

        /// <summary>
        /// Lazy getter. The first read of a null _contact1 creates, stores and returns an empty
        /// ContactDTO, and later reads return that same instance, so changes made through the
        /// returned object stay on this trader. Because the serializer calls this getter, a trader
        /// sent without a contact still carries an empty ContactDTO rather than null.
        /// </summary>
        [DataMember]
        [DTOField("Contact 1", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact1
        {
            get
            {
                if (_contact1 == null)
                {
                    _contact1 = new ContactDTO();
                }
                return _contact1;
            }
            // Assigning null is allowed and just clears the field. The next read then builds a
            // fresh, empty contact instead of returning null.
            set { _contact1 = value; }
        }

        /// <summary>
        /// Same lazy pattern as Contact1, over its own field. Two contact slots share an instance
        /// only if a caller assigns the same object to both.
        /// </summary>
        [DataMember]
        [DTOField("Contact 2", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact2
        {
            get
            {
                if (_contact2 == null)
                {
                    _contact2 = new ContactDTO();
                }

                return _contact2;
            }
            set { _contact2 = value; }
        }

        /// <summary>
        /// Same create-on-first-read pattern as the other contacts, over _contact3.
        /// </summary>
        [DataMember]
        [DTOField("Contact 3", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact3
        {
            get
            {
                if (_contact3 == null)
                {
                    _contact3 = new ContactDTO();
                }

                return _contact3;
            }
            set { _contact3 = value; }
        }

        [DataMember]
        [DTOField("Contact 4", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact4
        {
            get
            {
                if (_contact4 == null)
                {
                    _contact4 = new ContactDTO();
                }

                return _contact4;
            }
            set { _contact4 = value; }
        }

        /// <summary>
        /// Same lazy pattern over _contact5. Simply reading it creates an object, so a loop that
        /// inspects all ten contacts fills every slot.
        /// </summary>
        [DataMember]
        [DTOField("Contact 5", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact5
        {
            get
            {
                if (_contact5 == null)
                {
                    _contact5 = new ContactDTO();
                }

                return _contact5;
            }
            set { _contact5 = value; }
        }

        [DataMember]
        [DTOField("Contact 6", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact6
        {
            get
            {
                if (_contact6 == null)
                {
                    _contact6 = new ContactDTO();
                }

                return _contact6;
            }
            set { _contact6 = value; }
        }

        [DataMember]
        [DTOField("Contact 7", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact7
        {
            get
            {
                if (_contact7 == null)
                {
                    _contact7 = new ContactDTO();
                }

                return _contact7;
            }
            set { _contact7 = value; }
        }

        [DataMember]
        [DTOField("Contact 8", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact8
        {
            get
            {
                if (_contact8 == null)
                {
                    _contact8 = new ContactDTO();
                }

                return _contact8;
            }
            set { _contact8 = value; }
        }

        [DataMember]
        [DTOField("Contact 9", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact9
        {
            get
            {
                if (_contact9 == null)
                {
                    _contact9 = new ContactDTO();
                }

                return _contact9;
            }
            set { _contact9 = value; }
        }

        /// <summary>
        /// The last contact slot. There is no Contact11, and nothing here counts how many contacts
        /// are really in use.
        /// </summary>
        [DataMember]
        [DTOField("Contact 10", SpecialProperties = SpecialProperties.ReadOnlyDTO)]
        public ContactDTO Contact10
        {
            get
            {
                if (_contact10 == null)
                {
                    _contact10 = new ContactDTO();
                }

                return _contact10;
            }
            set { _contact10 = value; }
        }

        #endregion Contact Details

        #region Tax

        /// <summary>
        /// Tax country, held apart from CompanyCountryCode.
        /// </summary>
        [DataMember]
        [DTOField("Country Code", 2)]
        public string CountryCode
        {
            get
            {
                return _CountryCode;
            }
            set
            {
                _CountryCode = value;
            }
        }

        /// <summary>
        /// Stored as text. It is not matched against any tax table in this class.
        /// </summary>
        [DataMember]
        [DTOField("Default Tax Code", 60)]
        public string DefaultTaxCode
        {
            get
            {
                return _DefaultTaxCode;
            }
            set
            {
                _DefaultTaxCode = value;
            }
        }

        /// <summary>
        /// The property is named TaxNumber while its label says "VAT Number". Both refer to this
        /// one field.
        /// </summary>
        [DataMember]
        [DTOField("VAT Number", 30)]
        public string TaxNumber
        {
            get
            {
                return _TaxNumber;
            }
            set
            {
                _TaxNumber = value;
            }
        }

        #endregion Tax

        #region Transaction

        /// <summary>
        /// The DTOField value 2 is not checked by this setter, so a negative number or 100 is
        /// stored as given.
        /// </summary>
        [DataMember]
        [DTOField("Months to keep transactions", 2)]
        public int? MonthsToKeepTransactions
        {
            get
            {
                return _MonthsToKeepTransactions;
            }
            set
            {
                _MonthsToKeepTransactions = value;
            }
        }

        /// <summary>
        /// A string, not a number, despite the name. The value "1" is stored as text.
        /// </summary>
        [DataMember]
        [DTOField("Order Priority", 2)]
        public string OrderPriority
        {
            get
            {
                return _OrderPriority;
            }
            set
            {
                _OrderPriority = value;
            }
        }

        /// <summary>
        /// Builds an empty FinancialNominalAccountDTO on first read, as the contacts do. A null
        /// test on this property therefore never detects a missing account once it has been read.
        /// </summary>
        [DataMember]
        [DTOField("Default Nominal Code", SpecialProperties.ReadOnlyDTO)]
        public FinancialNominalAccountDTO DefaultNominalCode
        {
            get
            {
                if (_nominalAccountDTO == null)
                {
                    _nominalAccountDTO = new FinancialNominalAccountDTO();
                }
                return _nominalAccountDTO;
            }
            // Accepts null, which clears the field; the next read creates a new, empty account
            // object.
            set
            {
                _nominalAccountDTO = value;
            }
        }

        /// <summary>
        /// The property shares its name with its type. It is created lazily like the other nested
        /// objects, so reading it always returns an instance.
        /// </summary>
        [DataMember]
        [DTOField("Analysis Codes", SpecialProperties.ReadOnlyDTO)]
        public AnalysisCodesDTO AnalysisCodesDTO
        {
            get
            {
                if (_analysisCodesDTO == null)
                {
                    _analysisCodesDTO = new AnalysisCodesDTO();
                }

                return _analysisCodesDTO;
            }
            set { _analysisCodesDTO = value; }
        }

        #endregion Transaction

        #region Account Terms

        /// <summary>
        /// Free text. No account type codes are enforced here.
        /// </summary>
        [DataMember]
        [DTOField("Account Type", 20)]
        public string AccountType
        {
            get
            {
                return _AccountType;
            }
            set
            {
                _AccountType = value;
            }
        }

        /// <summary>
        /// The label marks this value as a percentage. It is stored exactly as given, with no
        /// division or bounds, so 2.5 stays 2.5.
        /// </summary>
        [DataMember]
        [DTOField("Early Settlement Discount(%)")]
        public double? SettlementDiscount
        {
            get
            {
                return _SettlementDiscount;
            }
            set
            {
                _SettlementDiscount = value;
            }
        }

        /// <summary>
        /// Not tied to PaymentTerms. For example, 30 discount days alongside 14 days of payment
        /// terms is accepted as it stands.
        /// </summary>
        [DataMember]
        [DTOField("Early Settlement Days")]
        public int? SettlementDiscountDays
        {
            get
            {
                return _SettlementDiscountDays;
            }
            set
            {
                _SettlementDiscountDays = value;
            }
        }

        /// <summary>
        /// The number of days is stored as given. Null means not set, and 0 or negative values are
        /// not rejected.
        /// </summary>
        [DataMember]
        [DTOField("Payment Terms(days)")]
        public int? PaymentTerms
        {
            get
            {
                return _PaymentTerms;
            }
            set
            {
                _PaymentTerms = value;
            }
        }

        /// <summary>
        /// Free text that names the basis for PaymentTerms. Nothing here uses it to calculate a due
        /// date.
        /// </summary>
        [DataMember]
        [DTOField("Payment Terms Based On", 50)]
        public string PaymentTermBasis
        {
            get
            {
                return _PaymentTermBasis;
            }
            set
            {
                _PaymentTermBasis = value;
            }
        }

        /// <summary>
        /// A nullable DateTime that keeps whatever Kind and time of day the caller supplies. No
        /// conversion to date-only or UTC happens here.
        /// </summary>
        [DataMember]
        [DTOField("Account Opened Date")]
        public DateTime? AccountOpenedDate
        {
            get
            {
                return _AccountOpenedDate;
            }
            set
            {
                _AccountOpenedDate = value;
            }
        }

        /// <summary>
        /// Nothing checks the order of the review dates, so a last review after the next review is
        /// accepted.
        /// </summary>
        [DataMember]
        [DTOField("Last Credit Review Date")]
        public DateTime? LastCreditReviewDate
        {
            get
            {
                return _LastCreditReviewDate;
            }
            set
            {
                _LastCreditReviewDate = value;
            }
        }

        /// <summary>
        /// Independent of LastCreditReviewDate. Neither date is derived from the other.
        /// </summary>
        [DataMember]
        [DTOField("Next Credit Review Date")]
        public DateTime? NextCreditReviewDate
        {
            get
            {
                return _NextCreditReviewDate;
            }
            set
            {
                _NextCreditReviewDate = value;
            }
        }

        /// <summary>
        /// Stored as given. It is not compared with DateReceived or AccountOpenedDate.
        /// </summary>
        [DataMember]
        [DTOField("Application Date")]
        public DateTime? ApplicationDate
        {
            get
            {
                return _ApplicationDate;
            }
            set
            {
                _ApplicationDate = value;
            }
        }

        /// <summary>
        /// Nullable. A value that was never set reads as null rather than DateTime.MinValue.
        /// </summary>
        [DataMember]
        [DTOField("Date received")]
        public DateTime? DateReceived
        {
            get
            {
                return _DateReceived;
            }
            set
            {
                _DateReceived = value;
            }
        }

        /// <summary>
        /// Unlike most string fields, its DTOField attribute gives only a label with no number.
        /// </summary>
        [DataMember]
        [DTOField("Memo")]
        public string Memo
        {
            get
            {
                return _Memo;
            }
            set
            {
                _Memo = value;
            }
        }

        /// <summary>
        /// The trading terms text is stored without any check against the payment term values
        /// above.
        /// </summary>
        [DataMember]
        [DTOField("Trading Terms", 30)]
        public string TradingTerms
        {
            get
            {
                return _TradingTerms;
            }
            set
            {
                _TradingTerms = value;
            }
        }

        /// <summary>
        /// Plain text, not checked against Bureau or CreditPosition.
        /// </summary>
        [DataMember]
        [DTOField("Credit Reference", 60)]
        public string CreditReference
        {
            get
            {
                return _CreditReference;
            }
            set
            {
                _CreditReference = value;
            }
        }

        /// <summary>
        /// Free text naming the bureau the credit reference came from.
        /// </summary>
        [DataMember]
        [DTOField("Bureau", 50)]
        public string Bureau
        {
            get
            {
                return _Bureau;
            }
            set
            {
                _Bureau = value;
            }
        }

        /// <summary>
        /// Free text; no fixed set of values is applied.
        /// </summary>
        [DataMember]
        [DTOField("Credit Position", 50)]
        public string CreditPosition
        {
            get
            {
                return _CreditPosition;
            }
            set
            {
                _CreditPosition = value;
            }
        }

        /// <summary>
        /// Nullable flag like OnHold: null, true or false. The Y/N label is not applied to the
        /// value here.
        /// </summary>
        [DataMember]
        [DTOField("Terms Agreed?(Y/N)", 1)]
        public bool? TermsAgreed
        {
            get
            {
                return _TermsAgreed;
            }
            set
            {
                _TermsAgreed = value;
            }
        }

        #endregion Account Terms

        #region Attachment

        /// <summary>
        /// Each attachment is a separate string of up to ten. Nothing here checks whether the text
        /// names an existing file.
        /// </summary>
        [DataMember]
        [DTOField("Attachment 1", 300)]
        public string Attachment1
        {
            get
            {
                return _Attachment1;
            }
            set
            {
                _Attachment1 = value;
            }
        }

        /// <summary>
        /// Independent of the other attachment slots. Clearing Attachment1 does not move this one
        /// up.
        /// </summary>
        [DataMember]
        [DTOField("Attachment 2", 300)]
        public string Attachment2
        {
            get
            {
                return _Attachment2;
            }
            set
            {
                _Attachment2 = value;
            }
        }

        [DataMember]
        [DTOField("Attachment 3", 300)]
        public string Attachment3
        {
            get
            {
                return _Attachment3;
            }
            set
            {
                _Attachment3 = value;
            }
        }

        [DataMember]
        [DTOField("Attachment 4", 300)]
        public string Attachment4
        {
            get
            {
                return _Attachment4;
            }
            set
            {
                _Attachment4 = value;
            }
        }

        [DataMember]
        [DTOField("Attachment 5", 300)]
        public string Attachment5
        {
            get
            {
                return _Attachment5;
            }
            set
            {
                _Attachment5 = value;
            }
        }

        [DataMember]
        [DTOField("Attachment 6", 300)]
        public string Attachment6
        {
            get
            {
                return _Attachment6;
            }
            set
            {
                _Attachment6 = value;
            }
        }

        [DataMember]
        [DTOField("Attachment 7", 300)]
        public string Attachment7
        {
            get
            {
                return _Attachment7;
            }
            set
            {
                _Attachment7 = value;
            }
        }

        [DataMember]
        [DTOField("Attachment 8", 300)]
        public string Attachment8
        {
            get
            {
                return _Attachment8;
            }
            set
            {
                _Attachment8 = value;
            }
        }

        [DataMember]
        [DTOField("Attachment 9", 300)]
        public string Attachment9
        {
            get
            {
                return _Attachment9;
            }
            set
            {
                _Attachment9 = value;
            }
        }

        /// <summary>
        /// The tenth and last attachment slot. A trader has no way to hold more than ten here.
        /// </summary>
        [DataMember]
        [DTOField("Attachment 10", 300)]
        public string Attachment10
        {
            get
            {
                return _Attachment10;
            }
            set
            {
                _Attachment10 = value;
            }
        }

        #endregion Attachment

        #region Memo

        /// <summary>
        /// Lazy getter: a null _memo1 becomes a new Memo on first read, and that instance is reused
        /// afterwards. The serializer therefore always sends a Memo object for this slot.
        /// </summary>
        [DataMember]
        [DTOField("Memo 1", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo1
        {
            get
            {
                if (_memo1 == null)
                {
                    _memo1 = new Memo();
                }
                return _memo1;
            }
            // Null may be assigned. The next read replaces it with a fresh, empty Memo.
            set { _memo1 = value; }
        }

        /// <summary>
        /// Same lazy pattern as Memo1, over its own field.
        /// </summary>
        [DataMember]
        [DTOField("Memo 2", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo2
        {
            get
            {
                if (_memo2 == null)
                {
                    _memo2 = new Memo();
                }
                return _memo2;
            }
            set { _memo2 = value; }
        }

        [DataMember]
        [DTOField("Memo 3", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo3
        {
            get
            {
                if (_memo3 == null)
                {
                    _memo3 = new Memo();
                }
                return _memo3;
            }
            set { _memo3 = value; }
        }

        [DataMember]
        [DTOField("Memo 4", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo4
        {
            get
            {
                if (_memo4 == null)
                {
                    _memo4 = new Memo();
                }
                return _memo4;
            }
            set { _memo4 = value; }
        }

        /// <summary>
        /// Same create-on-first-read pattern, over _memo5. Merely reading it fills the slot.
        /// </summary>
        [DataMember]
        [DTOField("Memo 5", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo5
        {
            get
            {
                if (_memo5 == null)
                {
                    _memo5 = new Memo();
                }
                return _memo5;
            }
            set { _memo5 = value; }
        }

        [DataMember]
        [DTOField("Memo 6", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo6
        {
            get
            {
                if (_memo6 == null)
                {
                    _memo6 = new Memo();
                }
                return _memo6;
            }
            set { _memo6 = value; }
        }

        [DataMember]
        [DTOField("Memo 7", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo7
        {
            get
            {
                if (_memo7 == null)
                {
                    _memo7 = new Memo();
                }
                return _memo7;
            }
            set { _memo7 = value; }
        }

        [DataMember]
        [DTOField("Memo 8", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo8
        {
            get
            {
                if (_memo8 == null)
                {
                    _memo8 = new Memo();
                }
                return _memo8;
            }
            set { _memo8 = value; }
        }

        [DataMember]
        [DTOField("Memo 9", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo9
        {
            get
            {
                if (_memo9 == null)
                {
                    _memo9 = new Memo();
                }
                return _memo9;
            }
            set { _memo9 = value; }
        }

        /// <summary>
        /// The last memo slot, following the same lazy pattern.
        /// </summary>
        [DataMember]
        [DTOField("Memo 10", SpecialProperties.ReadOnlyDTO)]
        public Memo Memo10
        {
            get
            {
                if (_memo10 == null)
                {
                    _memo10 = new Memo();
                }
                return _memo10;
            }
            set { _memo10 = value; }
        }

        #endregion Memo

        #region Other

        /// <summary>
        /// Has no [DataMember], so it is not serialized. It is worked out on each read from the
        /// inherited ParentList, and nothing is stored.
        /// </summary>
        public TraderBaseDTO TraderBaseDTO
        {
            // The explicit cast throws InvalidCastException when the parent is some other type and
            // returns null when Parent is null. A null ParentList gives a NullReferenceException.
            // Read this only for a trader held in a list whose parent is a TraderBaseDTO.
            get { return (TraderBaseDTO)ParentList.Parent; }
        }

        /// <summary>
        /// Maps the base class's general Code onto AccountReference. Reading Code returns the
        /// account reference, and writing it replaces that reference, with no separate copy kept.
        /// </summary>
        public override string Code
        {
            get { return AccountReference; }
            set { AccountReference = value; }
        }

        /// <summary>
        /// Maps Reference onto Name in the same way, so the two names can never drift apart inside
        /// this object.
        /// </summary>
        public override string Reference
        {
            get { return Name; }
            set { Name = value; }
        }

        /// <summary>
        /// Serialized with the record but simply stored. Nothing in this class keeps it in step
        /// with CreditLimit or any transactions.
        /// </summary>
        [DataMember]
        [DTOField("Balance")]
        public double? Balance
        {
            get
            {
                return _Balance;
            }
            set
            {
                _Balance = value;
            }
        }

        #endregion Other

        #endregion Properties
    }
}
