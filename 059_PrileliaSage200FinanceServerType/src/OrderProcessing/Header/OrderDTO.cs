/*
 * Defines the abstract header for orders sent through data contract serialization. Derived order
 * types such as SalesOrderDTO extend it with their own members, and it carries the document
 * identity, customer account, totals, tax, settlement, delivery address, spare user fields and
 * processing flags. Every property simply stores or returns a value, with no validation or
 * calculation, so any rule linking two fields is up to the code that fills and reads the object.
 * DataMember marks what is serialized, and DTOField attaches a display label plus, on some fields,
 * a number and a mandatory marker.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
{
    /// <summary>
    /// KnownType lets DataContractSerializer write and read a SalesOrderDTO wherever the declared
    /// type is OrderDTO. Without it, sending a SalesOrderDTO through an OrderDTO-typed member or
    /// parameter fails at serialization.
    /// </summary>
    [DataContract]
    [KnownType(typeof(SalesOrderDTO))]
    public abstract class OrderDTO : OrderBaseDto, ITaxCode
    {

        /// <summary>
        /// Backing fields for the explicit properties below. Nullable value types keep an unset
        /// value as null, so a missing total or date can be told apart from 0 or DateTime.MinValue.
        /// </summary>
        private string _DocumentNo;
        private string _OnHold;
        private string _SupplyFrom;
        private string _Account;
        private string _ShortName;
        private string _AccountName;
        private string _AccountDocumentNo;
        private DateTime? _DocumentDate;
        private decimal? _OrderValue;
        private decimal? _TotalNetValue;
        private decimal? _TotalTaxValue;
        private decimal? _TotalGrossValueIncSett;
        private decimal? _SubtotalDiscountValue;
        private decimal? _DocumentDiscountValue;
        private decimal? _SubtotalGoodsValue;
        private string _DocumentCreatedBy;
        private string _Status;
        private DateTime? _RequestDeliveryDate;
        private string _AccountOrderNo;
        private string _TaxNumber;
        private string _TaxCode;
        private string _TaxRate;
        private short? _TaxCodeShort;
        private string _CountryCode;
        private decimal? _SettlementDiscount;
        private int? _SettlementDays;
        private decimal? _OrderDiscountSurchargeDiscount;
        private string _PostalName;
        private string _AddressLine1;
        private string _AddressLine2;
        private string _AddressLine3;
        private string _AddressLine4;
        private string _City;
        private string _Contact;
        private string _Country;
        private string _County;
        private string _DeliveryPostcode;
        private string _Telephone;
        private string _CompanyCountryCode;
        private string _Fax;
        private string _Email;
        private bool? _DeleteNonExistingLine;
        private bool? _IsOrderOnHold;
        /// <summary>
        /// Unlike most flags here, _IsStatusChanged and _IsHeaderOnly are plain bools, so they read
        /// false until something sets them.
        /// </summary>
        private bool _IsStatusChanged;
        private DateTime? _SpareDate1;
        private DateTime? _SpareDate2;
        private DateTime? _SpareDate3;
        private string _SpareText1;
        private string _SpareText2;
        private string _SpareText3;
        private decimal? _SpareNumber1;
        private decimal? _SpareNumber2;
        private decimal? _SpareNumber3;
        private bool? _SpareBit1;
        private bool? _SpareBit2;
        private bool? _SpareBit3;
        private decimal? _ExchangeRate;
        private string _Currency;
        private bool _IsHeaderOnly;
        private ValidateCustomerOrderNo _ValidateDuplicateOrExistingCustomerOrderNumber;

        /// <summary>
        /// Protected because the class is abstract, so only derived orders can construct it.
        /// DataContractSerializer does not run constructors when deserializing, so no setup placed
        /// here would run on received objects.
        /// </summary>
        protected OrderDTO()
        {
        }

        [DataMember]
        [DTOField("Document Number", 20)]
        public string DocumentNo
        {
            get { return _DocumentNo; }
            set { _DocumentNo = value; }
        }

        /// <summary>
        /// Kept as a string labelled as a Y/N answer. It is stored independently of the
        /// IsOrderOnHold flag below, and nothing in this class keeps the two in step.
        /// </summary>
        [DataMember]
        [DTOField("Order on hold(Y/N)?", 1)]
        public string OnHold
        {
            get { return _OnHold; }
            set { _OnHold = value; }
        }
        
        /// <summary>
        /// Virtual, so a derived order can replace these accessors. The DTOField label passed here
        /// reads "Supply To".
        /// </summary>
        [DataMember]
        [DTOField("Supply To", 20)]
        public virtual string SupplyFrom
        {
            get { return _SupplyFrom; }
            set { _SupplyFrom = value; }
        }
       
        /// <summary>
        /// Account is the only field in this class marked SpecialProperties.Mandatory. GetAccount
        /// also returns it, so it is the value the base class sees as the order's account.
        /// </summary>
        [DataMember]
        [DTOField("Account", 8, SpecialProperties.Mandatory)]
        public string Account
        {
            get { return _Account; }
            set { _Account = value; }
        }

        [DataMember]
        [DTOField("Short Name",8)]
        public string ShortName
        {
            get { return _ShortName; }
            set { _ShortName = value; }
        }

        [DataMember]
        [DTOField("Account Name",60)]
        public string AccountName
        {
            get { return _AccountName; }
            set { _AccountName = value; }
        }

        /// <summary>
        /// Virtual like SupplyFrom. Its label is "Order Number", and it is a separate value from
        /// AccountOrderNo further down; setting one leaves the other unchanged.
        /// </summary>
        [DataMember]
        [DTOField("Order Number", 20)]
        public virtual string AccountDocumentNo
        {
            get { return _AccountDocumentNo; }
            set { _AccountDocumentNo = value; }
        }

        [DataMember]
        [DTOField("Document date")]
        public DateTime? DocumentDate
        {
            get { return _DocumentDate; }
            set { _DocumentDate = value; }
        }

        /// <summary>
        /// The monetary totals are stored exactly as given and never derived from one another here.
        /// For example, setting TotalNetValue to 100 and TotalTaxValue to 20 leaves OrderValue and
        /// TotalGrossValueIncSett at whatever was last assigned, or null.
        /// </summary>
        [DataMember]
        [DTOField("Order Value")]
        public decimal? OrderValue
        {
            get { return _OrderValue; }
            set { _OrderValue = value; }
        }
        
        [DataMember]
        [DTOField("Total Net Value")]
        public decimal? TotalNetValue
        {
            get { return _TotalNetValue; }
            set { _TotalNetValue = value; }
        }

        [DataMember]
        [DTOField("Total Tax Value")]
        public decimal? TotalTaxValue
        {
            get { return _TotalTaxValue; }
            set { _TotalTaxValue = value; }
        }

        [DataMember]
        [DTOField("Total GrossIncSett")]
        public decimal? TotalGrossValueIncSett
        {
            get { return _TotalGrossValueIncSett; }
            set { _TotalGrossValueIncSett = value; }
        }

        [DataMember]
        [DTOField("Sub total disc value")]
        public decimal? SubtotalDiscountValue
        {
            get { return _SubtotalDiscountValue; }
            set { _SubtotalDiscountValue = value; }
        }

        [DataMember]
        [DTOField("Document Disc value")]
        public decimal? DocumentDiscountValue
        {
            get { return _DocumentDiscountValue; }
            set { _DocumentDiscountValue = value; }
        }

        [DataMember]
        [DTOField("Goods Value")]
        public decimal? SubtotalGoodsValue
        {
            get { return _SubtotalGoodsValue; }
            set { _SubtotalGoodsValue = value; }
        }

        [DataMember]
        [DTOField("Document Created By", 30)]
        public string DocumentCreatedBy
        {
            get { return _DocumentCreatedBy; }
            set { _DocumentCreatedBy = value; }
        }

        /// <summary>
        /// Assigning Status does not set IsStatusChanged. Callers that rely on that flag must set
        /// it themselves.
        /// </summary>
        [DataMember]
        [DTOField("Document Status")]
        public string Status
        {
            get { return _Status; }
            set { _Status = value; }
        }

        [DataMember]
        [DTOField("Requested delivery date")]
        public DateTime? RequestDeliveryDate
        {
            get { return _RequestDeliveryDate; }
            set { _RequestDeliveryDate = value; }
        }

        [DataMember]
        [DTOField("Account Order No")]
        public string AccountOrderNo
        {
            get { return _AccountOrderNo; }
            set { _AccountOrderNo = value; }
        }
        
        [DataMember]
        [DTOField("Tax Number", 30)]
        public string TaxNumber
        {
            get { return _TaxNumber; }
            set { _TaxNumber = value; }
        }

        /// <summary>
        /// TaxCode, TaxRate and TaxCodeShort are auto-properties without DataMember. Because the
        /// class is a DataContract, the serializer skips them, so values set before sending arrive
        /// as null on the other side.
        /// </summary>
        public string TaxCode { get; set; }

        public string TaxRate { get; set; }

        public short? TaxCodeShort { get; set; }
        
        [DataMember]
        [DTOField("Country Code", 2)]
        public string CountryCode
        {
            get { return _CountryCode; }
            set { _CountryCode = value; }
        }
     
        /// <summary>
        /// SettlementDiscount and SettlementDays are held as separate nullable values. No
        /// settlement amount is computed from them in this class.
        /// </summary>
        [DataMember]
        [DTOField("Settlement Discount")]
        public decimal? SettlementDiscount
        {
            get { return _SettlementDiscount; }
            set { _SettlementDiscount = value; }
        }
        
        [DataMember]
        [DTOField("Settlement Days")]
        public int? SettlementDays
        {
            get { return _SettlementDays; }
            set { _SettlementDays = value; }
        }

        [DataMember]
        [DTOField("Discount/Surcharge %")]
        public decimal? OrderDiscountSurchargeDiscount
        {
            get { return _OrderDiscountSurchargeDiscount; }
            set { _OrderDiscountSurchargeDiscount = value; }
        }
        /// <summary>
        /// Returns true for this type and its subclasses unless they override it again. It is
        /// computed rather than stored and is not a DataMember, so it is never serialized.
        /// </summary>
        public override bool IsHeaderAnalysis { get { return true; } }

        /// <summary>
        /// Satisfies the base-class contract by returning the header's Account field. It returns
        /// null when Account has not been set.
        /// </summary>
        public override string GetAccount()
        {
            return Account;
        }

        /// <summary>
        /// The address and contact block uses DTOField with only a label, unlike the earlier fields
        /// that also pass a number.
        /// </summary>
        [DataMember]
        [DTOField("Postal Name")]
        public string PostalName
        {
            get { return _PostalName; }
            set { _PostalName = value; }
        }

        [DataMember]
        [DTOField("Address Line 1")]
        public string AddressLine1
        {
            get { return _AddressLine1; }
            set { _AddressLine1 = value; }
        }

        [DataMember]
        [DTOField("Address Line 2")]
        public string AddressLine2
        {
            get { return _AddressLine2; }
            set { _AddressLine2 = value; }
        }

        [DataMember]
        [DTOField("Address Line 3")]
        public string AddressLine3
        {
            get { return _AddressLine3; }
            set { _AddressLine3 = value; }
        }

        [DataMember]
        [DTOField("Address Line 4")]
        public string AddressLine4
        {
            get { return _AddressLine4; }
            set { _AddressLine4 = value; }
        }

        [DataMember]
        [DTOField("City")]
        public string City
        {
            get { return _City; }
            set { _City = value; }
        }

        [DataMember]
        [DTOField("Contact Name")]
        public string Contact
        {
            get { return _Contact; }
            set { _Contact = value; }
        }

        [DataMember]
        [DTOField("Country")]
        public string Country
        {
            get { return _Country; }
            set { _Country = value; }
        }

        [DataMember]
        [DTOField("County")]
        public string County
        {
            get { return _County; }
            set { _County = value; }
        }

        [DataMember]
        [DTOField("Delivery Address Postcode")]
        public string DeliveryPostcode
        {
            get { return _DeliveryPostcode; }
            set { _DeliveryPostcode = value; }
        }

        [DataMember]
        [DTOField("Telephone Number")]
        public string Telephone
        {
            get { return _Telephone; }
            set { _Telephone = value; }
        }

        /// <summary>
        /// Shares the "Country Code" label and the number 2 with CountryCode. Anything that goes by
        /// label alone cannot tell the two apart.
        /// </summary>
        [DataMember]
        [DTOField("Country Code", 2)]
        public string CompanyCountryCode
        {
            get { return _CompanyCountryCode; }
            set { _CompanyCountryCode = value; }
        }

        [DataMember]
        [DTOField("Fax")]
        public string Fax
        {
            get { return _Fax; }
            set { _Fax = value; }
        }

        [DataMember]
        [DTOField("Email")]
        public string Email
        {
            get { return _Email; }
            set { _Email = value; }
        }

        /// <summary>
        /// DeleteNonExistingLine is serialized but has no DTOField, so it travels with the header
        /// without a label. As a bool?, it may arrive as null as well as true or false.
        /// </summary>
        [DataMember]
        public bool? DeleteNonExistingLine
        {
            get { return _DeleteNonExistingLine; }
            set { _DeleteNonExistingLine = value; }
        }

        /// <summary>
        /// IsOrderOnHold is a nullable flag kept separately from the OnHold string. A caller may
        /// set either, both, or neither.
        /// </summary>
        [DataMember]
        public bool? IsOrderOnHold
        {
            get { return _IsOrderOnHold; }
            set { _IsOrderOnHold = value; }
        }
        /// <summary>
        /// IsStatusChanged has no DataMember, so it is not serialized. On a deserialized object it
        /// is always false, whatever the sender had set.
        /// </summary>
        public bool IsStatusChanged
        {
            get { return _IsStatusChanged; }
            set { _IsStatusChanged = value; }
        }

        /// <summary>
        /// The spare fields come in three of each kind: date, text, number and bit. This class
        /// attaches no meaning to any of them and passes them through as given.
        /// </summary>
        [DataMember]
        [DTOField("Spare date 1")]
        public DateTime? SpareDate1
        {
            get { return _SpareDate1; }
            set { _SpareDate1 = value; }
        }

        [DataMember]
        [DTOField("Spare date 2")]
        public DateTime? SpareDate2
        {
            get { return _SpareDate2; }
            set { _SpareDate2 = value; }
        }

        [DataMember]
        [DTOField("Spare date 3")]
        public DateTime? SpareDate3
        {
            get { return _SpareDate3; }
            set { _SpareDate3 = value; }
        }

        [DataMember]
        [DTOField("Spare Text1")]
        public string SpareText1
        {
            get { return _SpareText1; }
            set { _SpareText1 = value; }
        }

        [DataMember]
        [DTOField("Spare Text2")]
        public string SpareText2
        {
            get { return _SpareText2; }
            set { _SpareText2 = value; }
        }

        [DataMember]
        [DTOField("Spare Text3")]
        public string SpareText3
        {
            get { return _SpareText3; }
            set { _SpareText3 = value; }
        }

        [DataMember]
        [DTOField("Spare Number1")]
        public decimal? SpareNumber1
        {
            get { return _SpareNumber1; }
            set { _SpareNumber1 = value; }
        }

        [DataMember]
        [DTOField("Spare Number2")]
        public decimal? SpareNumber2
        {
            get { return _SpareNumber2; }
            set { _SpareNumber2 = value; }
        }

        [DataMember]
        [DTOField("Spare Number3")]
        public decimal? SpareNumber3
        {
            get { return _SpareNumber3; }
            set { _SpareNumber3 = value; }
        }

        [DataMember]
        [DTOField("Spare Bit1")]
        public bool? SpareBit1
        {
            get { return _SpareBit1; }
            set { _SpareBit1 = value; }
        }

        [DataMember]
        [DTOField("Spare Bit2")]
        public bool? SpareBit2
        {
            get { return _SpareBit2; }
            set { _SpareBit2 = value; }
        }

        [DataMember]
        [DTOField("Spare Bit3")]
        public bool? SpareBit3
        {
            get { return _SpareBit3; }
            set { _SpareBit3 = value; }
        }

        /// <summary>
        /// ExchangeRate and Currency are stored independently. No conversion of the totals using
        /// the rate happens here.
        /// </summary>
        [DataMember]
        [DTOField("Exchange Rate")]
        public decimal? ExchangeRate
        {
            get { return _ExchangeRate; }
            set { _ExchangeRate = value; }
        }

        /// <summary>
        /// The order sheets show it as a download-only range.
        /// </summary>
        [DataMember]
        [DTOField("Currency")]
        public string Currency
        {
            get { return _Currency; }
            set { _Currency = value; }
        }

        /// <summary>
        /// IsHeaderOnly is serialized without a DTOField label. Being non-nullable, it arrives as
        /// false when the sender never set it.
        /// </summary>
        [DataMember]
        public bool IsHeaderOnly
        {
            get { return _IsHeaderOnly; }
            set { _IsHeaderOnly = value; }
        }
        
        /// <summary>
        /// Serialized with the header without a DTOField label. Nothing in this class reads the
        /// value, so its effect depends entirely on the code that consumes the order.
        /// </summary>
        [DataMember]
        public ValidateCustomerOrderNo ValidateDuplicateOrExistingCustomerOrderNumber
        {
            get { return _ValidateDuplicateOrExistingCustomerOrderNumber; }
            set { _ValidateDuplicateOrExistingCustomerOrderNumber = value; }
        }
    }
}
