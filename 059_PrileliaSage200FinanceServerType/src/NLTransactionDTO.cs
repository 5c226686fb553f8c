/*
 * Holds one nominal ledger transaction's reference, narrative, instrument date, ID, source and
 * goods value in base currency. It derives a debit column and a credit column from that single
 * signed goods value. Debit and Credit have getters only and recompute on each read, so they
 * follow the current GoodsValueInBaseCurrency. For any given value, at most one of the two is
 * non-zero.
 */
using Prilelia.DTO.Base.Attributes;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    public class NLTransactionDTO
    {
        #region Fields

        private string _Reference;
        private string _Narrative;
        private DateTime? _InstrumentDate;
        private int _TransactionID;
        private string _Source;
        private decimal? _GoodsValueInBaseCurrency;

        #endregion Fields

        #region Constructors

        public NLTransactionDTO()
        {
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Reference and Source carry only DataMember and have no DTOField label, unlike the other
        /// properties here.
        /// </summary>
        [DataMember]
        public string Reference
        {
            get { return _Reference; }
            set { _Reference = value; }
        }

        /// <summary>
        /// Gets or sets the narrative of the transaction
        /// </summary>
        [DataMember]
        [DTOField("Narrative")]
        public string Narrative
        {
            get { return _Narrative; }
            set { _Narrative = value; }
        }

        /// <summary>
        /// The date of the associated instrument
        /// </summary>
        [DataMember]
        [DTOField("Date")]
        public DateTime? InstrumentDate
        {
            get { return _InstrumentDate; }
            set { _InstrumentDate = value; }
        }

        /// <summary>
        /// An int, so a transaction whose ID was never set reports 0.
        /// </summary>
        [DataMember]
        [DTOField("Transaction ID", SpecialProperties.DbField)]
        public int TransactionID
        {
            get { return _TransactionID; }
            set { _TransactionID = value; }
        }

        [DataMember]
        public string Source
        {
            get { return _Source; }
            set { _Source = value; }
        }

        /// <summary>
        /// The goods value in base currency of the nominal document.
        /// </summary>
        [DataMember]
        [DTOField("GoodsValueInBaseCurrency", 2, SpecialProperties.DbField)]
        public decimal? GoodsValueInBaseCurrency
        {
            get { return _GoodsValueInBaseCurrency; }
            set { _GoodsValueInBaseCurrency = value; }
        }

        /// <summary>
        /// The debit value of the transaction i.e. positive goods value
        /// </summary>
        [DataMember]
        [DTOField("Debit", 2)]
        public decimal Debit
        {
            get
            {
                // A null or zero goods value gives 0 here. For example, 150.00 reads as a debit of
                // 150.00, while -150.00 reads as 0 and shows up under Credit instead.
                if (GoodsValueInBaseCurrency != null && GoodsValueInBaseCurrency > 0)
                {
                    return (decimal)GoodsValueInBaseCurrency;
                }
                return 0.0m;
            }
        }

        /// <summary>
        /// The credit value of the transaction i.e. negative goods value
        /// </summary>
        [DataMember]
        [DTOField("Credit", 2)]
        public decimal Credit
        {
            get
            {
                // Negative values are reported as a positive credit, so -75.25 becomes 75.25 and
                // the matching Debit is 0. Zero and null give 0 on both sides.
                if (GoodsValueInBaseCurrency != null && GoodsValueInBaseCurrency < 0)
                {
                    return Math.Abs((decimal)GoodsValueInBaseCurrency);
                }
                return 0.0m;
            }
        }

        #endregion Properties
    }
}
