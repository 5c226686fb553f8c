/*
 * Carries a flat summary of one trader account for browse lists: codes and names, balance and
 * credit figures, tax and settlement terms, contact details and twenty analysis codes. Every
 * stored property is a DataMember; the one exception is the AccountReference alias, which has no
 * field of its own. None of the members carries the DTOField labels the other DTOs here use. The
 * only logic is in DefaultNominalCodeDTO, which builds an empty nominal account on first read; the
 * class implements IMasterBrowseDTO.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types {
    [DataContract]
    public class TraderForBrowseDTO : IMasterBrowseDTO {

        public TraderForBrowseDTO() { }

        /// <summary>
        /// The backing field keeps the account-reference name while the public member is Code, and
        /// a DataMember without a Name serializes it as Code.
        /// </summary>
        private string _AccountReference;
        [DataMember]
        public string Code {
            get { return _AccountReference; }
            set {
                _AccountReference = value;
            }
        }

        /// <summary>
        /// The account reference under its own name; it is Code.
        /// </summary>
        public string AccountReference {
            // There is no DataMember here, so the value goes over the wire once, as Code, and
            // reading or writing either name touches the same field.
            get { return Code; }
            set { Code = value; }
        }

        private string _ShortName;
        [DataMember]
        public string ShortName {
            get { return _ShortName; }
            set {
                _ShortName = value;
            }
        }

        /// <summary>
        /// ShortName and AccountName are independent strings, and nothing here derives one from the
        /// other.
        /// </summary>
        private string _AccountName;
        [DataMember]
        public string AccountName {
            get { return _AccountName; }
            set {
                _AccountName = value;
            }
        }

        /// <summary>
        /// Balance is a non-nullable decimal, so an unset balance reads 0, unlike CreditLimit and
        /// AvailableCredit, which stay null until set.
        /// </summary>
        private decimal _Balance;
        [DataMember]
        public decimal Balance {
            get { return _Balance; }
            set {
                _Balance = value;
            }
        }

        /// <summary>
        /// OnHold is kept as text, with no conversion or check on its contents here.
        /// </summary>
        private string _OnHold;
        [DataMember]
        public string OnHold {
            get { return _OnHold; }
            set {
                _OnHold = value;
            }
        }

        private Nullable<decimal> _CreditLimit;
        [DataMember]
        public Nullable<decimal> CreditLimit {
            get { return _CreditLimit; }
            set {
                _CreditLimit = value;
            }
        }

        /// <summary>
        /// AvailableCredit is stored as set, and nothing here derives it from CreditLimit or
        /// Balance, so the three can disagree.
        /// </summary>
        private Nullable<decimal> _AvailableCredit;
        [DataMember]
        public Nullable<decimal> AvailableCredit {
            get { return _AvailableCredit; }
            set {
                _AvailableCredit = value;
            }
        }

        private FinancialNominalAccountDTO _defaultNominalCodeDTO;
        [DataMember]
        public FinancialNominalAccountDTO DefaultNominalCodeDTO {
            // This getter never returns null. The first read, or a read after null was assigned,
            // stores and returns a new empty FinancialNominalAccountDTO, so a plain read changes
            // the object. Because serialization reads getters, a null field is written out as an
            // empty account.
            get {
                if (this._defaultNominalCodeDTO == null) {
                    this._defaultNominalCodeDTO = new FinancialNominalAccountDTO();
                }
                return this._defaultNominalCodeDTO;
            }
            set {
                this._defaultNominalCodeDTO = value;
            }
        }

        /// <summary>
        /// ExchangeRate is only stored, and nothing here applies it to Balance or to the credit
        /// figures.
        /// </summary>
        private Nullable<decimal> _ExchangeRate;
        [DataMember]
        public Nullable<decimal> ExchangeRate {
            get { return _ExchangeRate; }
            set {
                _ExchangeRate = value;
            }
        }

        private string _TaxCode;
        [DataMember]
        public string TaxCode {
            get { return _TaxCode; }
            set {
                _TaxCode = value;
            }
        }

        /// <summary>
        /// TaxRate is non-nullable, so a missing rate and a zero rate both read 0, while TaxCode
        /// stays null until set.
        /// </summary>
        private decimal _TaxRate;
        [DataMember]
        public decimal TaxRate {
            get { return _TaxRate; }
            set {
                _TaxRate = value;
            }
        }

        /// <summary>
        /// This percent and EarlySettlementDiscountDays at the end of the class are separate
        /// members, and nothing checks that both or neither are set.
        /// </summary>
        private Nullable<decimal> _EarlySettlementDiscountPercent;
        [DataMember]
        public Nullable<decimal> EarlySettlementDiscountPercent {
            get { return _EarlySettlementDiscountPercent; }
            set {
                _EarlySettlementDiscountPercent = value;
            }
        }

        /// <summary>
        /// Postcode and Telephone are stored exactly as given, with no format check here.
        /// </summary>
        private string _Postcode;
        [DataMember]
        public string Postcode {
            get { return _Postcode; }
            set {
                _Postcode = value;
            }
        }

        private string _Telephone;
        [DataMember]
        public string Telephone {
            get { return _Telephone; }
            set {
                _Telephone = value;
            }
        }

        /// <summary>
        /// AnalysisCode1 through AnalysisCode20 are twenty separate string members rather than a
        /// collection. Each travels as its own named element, and adding a code means adding a
        /// property.
        /// </summary>
        private string _AnalysisCode1;
        [DataMember]
        public string AnalysisCode1 {
            get { return _AnalysisCode1; }
            set {
                _AnalysisCode1 = value;
            }
        }

        private string _AnalysisCode2;
        [DataMember]
        public string AnalysisCode2 {
            get { return _AnalysisCode2; }
            set {
                _AnalysisCode2 = value;
            }
        }

        private string _AnalysisCode3;
        [DataMember]
        public string AnalysisCode3 {
            get { return _AnalysisCode3; }
            set {
                _AnalysisCode3 = value;
            }
        }

        private string _AnalysisCode4;
        [DataMember]
        public string AnalysisCode4 {
            get { return _AnalysisCode4; }
            set {
                _AnalysisCode4 = value;
            }
        }

        private string _AnalysisCode5;
        [DataMember]
        public string AnalysisCode5 {
            get { return _AnalysisCode5; }
            set {
                _AnalysisCode5 = value;
            }
        }

        private string _AnalysisCode6;
        [DataMember]
        public string AnalysisCode6 {
            get { return _AnalysisCode6; }
            set {
                _AnalysisCode6 = value;
            }
        }

        private string _AnalysisCode7;
        [DataMember]
        public string AnalysisCode7 {
            get { return _AnalysisCode7; }
            set {
                _AnalysisCode7 = value;
            }
        }

        private string _AnalysisCode8;
        [DataMember]
        public string AnalysisCode8 {
            get { return _AnalysisCode8; }
            set {
                _AnalysisCode8 = value;
            }
        }

        private string _AnalysisCode9;
        [DataMember]
        public string AnalysisCode9 {
            get { return _AnalysisCode9; }
            set {
                _AnalysisCode9 = value;
            }
        }

        private string _AnalysisCode10;
        [DataMember]
        public string AnalysisCode10 {
            get { return _AnalysisCode10; }
            set {
                _AnalysisCode10 = value;
            }
        }

        private string _AnalysisCode11;
        [DataMember]
        public string AnalysisCode11 {
            get { return _AnalysisCode11; }
            set {
                _AnalysisCode11 = value;
            }
        }

        private string _AnalysisCode12;
        [DataMember]
        public string AnalysisCode12 {
            get { return _AnalysisCode12; }
            set {
                _AnalysisCode12 = value;
            }
        }

        private string _AnalysisCode13;
        [DataMember]
        public string AnalysisCode13 {
            get { return _AnalysisCode13; }
            set {
                _AnalysisCode13 = value;
            }
        }

        private string _AnalysisCode14;
        [DataMember]
        public string AnalysisCode14 {
            get { return _AnalysisCode14; }
            set {
                _AnalysisCode14 = value;
            }
        }

        private string _AnalysisCode15;
        [DataMember]
        public string AnalysisCode15 {
            get { return _AnalysisCode15; }
            set {
                _AnalysisCode15 = value;
            }
        }

        private string _AnalysisCode16;
        [DataMember]
        public string AnalysisCode16 {
            get { return _AnalysisCode16; }
            set {
                _AnalysisCode16 = value;
            }
        }

        private string _AnalysisCode17;
        [DataMember]
        public string AnalysisCode17 {
            get { return _AnalysisCode17; }
            set {
                _AnalysisCode17 = value;
            }
        }

        private string _AnalysisCode18;
        [DataMember]
        public string AnalysisCode18 {
            get { return _AnalysisCode18; }
            set {
                _AnalysisCode18 = value;
            }
        }

        private string _AnalysisCode19;
        [DataMember]
        public string AnalysisCode19 {
            get { return _AnalysisCode19; }
            set {
                _AnalysisCode19 = value;
            }
        }

        private string _AnalysisCode20;
        [DataMember]
        public string AnalysisCode20 {
            get { return _AnalysisCode20; }
            set {
                _AnalysisCode20 = value;
            }
        }

        /// <summary>
        /// A short?, so the number of days is limited to 32767, and an unset value reads null
        /// rather than 0.
        /// </summary>
        private Nullable<short> _EarlySettlementDiscountDays;
        [DataMember]
        public Nullable<short> EarlySettlementDiscountDays {
            get { return _EarlySettlementDiscountDays; }
            set {
                _EarlySettlementDiscountDays = value;
            }
        }
    }
}
