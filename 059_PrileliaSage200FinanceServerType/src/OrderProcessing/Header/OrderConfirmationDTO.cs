/*
 * Groups five confirmation objects and three item counters for an order into one serializable
 * object. Each confirmation property creates its object on first read and keeps it, so a reader
 * never gets null, even after null was assigned. The counters are plain ints that start at zero.
 * Nothing in this class sets the counts or fills in the confirmations.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
{
    [DataContract]
    public class OrderConfirmationDTO
    {
        /// <summary>
        /// The five confirmation fields are only non-null after their getter has run or a value was
        /// assigned, so reading a field directly can still give null.
        /// </summary>
        private ConfirmationDTO _deleteExistingConfirmation;

        private ConfirmationDTO _ignoreWarningsConfirmation;

        private ConfirmationDTO _overCreditLimt;

        private ConfirmationDTO _accountOnHold;

        private ConfirmationDTO _applyOrderDiscount;

        /// <summary>
        /// The counts are plain ints, so zero stands both for none and for never set, and nothing
        /// prevents negative values.
        /// </summary>
        private int _NumberOfDeletedItems;

        private int _NumberOfUpdatedItems;

        private int _NumberOfNewItems;

        public OrderConfirmationDTO()
        {
        }

        [DataMember]
        public ConfirmationDTO DeleteExistingConfirmation
        {
            // The serializer reads members through their getters, so a serialized instance always
            // writes a filled-in confirmation object for this member, never null.
            get
            {
                if ((this._deleteExistingConfirmation == null))
                {
                    this._deleteExistingConfirmation = new ConfirmationDTO();
                }
                return this._deleteExistingConfirmation;
            }
            // Assigning null is allowed, but the next read replaces it with a freshly constructed
            // ConfirmationDTO, so a null value is never kept.
            set
            {
                this._deleteExistingConfirmation = value;
            }
        }

        [DataMember]
        public ConfirmationDTO IgnoreWarningsConfirmation
        {
            get
            {
                if ((this._ignoreWarningsConfirmation == null))
                {
                    this._ignoreWarningsConfirmation = new ConfirmationDTO();
                }
                return this._ignoreWarningsConfirmation;
            }
            set { this._ignoreWarningsConfirmation = value; }
        }

        [DataMember]
        public ConfirmationDTO OverCreditLimt
        {
            get
            {
                if ((this._overCreditLimt == null))
                {
                    this._overCreditLimt = new ConfirmationDTO();
                }
                return this._overCreditLimt;
            }
            set { this._overCreditLimt = value; }
        }

        [DataMember]
        public ConfirmationDTO AccountOnHold
        {
            get
            {
                if ((this._accountOnHold == null))
                {
                    this._accountOnHold = new ConfirmationDTO();
                }
                return this._accountOnHold;
            }
            set { this._accountOnHold = value; }
        }

        [DataMember]
        public ConfirmationDTO ApplyOrderDiscount
        {
            get
            {
                if ((this._applyOrderDiscount == null))
                {
                    this._applyOrderDiscount = new ConfirmationDTO();
                }
                return this._applyOrderDiscount;
            }
            set { this._applyOrderDiscount = value; }
        }

        [DataMember]
        public int NumberOfDeletedItems
        {
            get { return this._NumberOfDeletedItems; }
            set { this._NumberOfDeletedItems = value; }
        }

        [DataMember]
        public int NumberOfUpdatedItems
        {
            get { return this._NumberOfUpdatedItems; }
            set { this._NumberOfUpdatedItems = value; }
        }

        [DataMember]
        public int NumberOfNewItems
        {
            get { return this._NumberOfNewItems; }
            set { this._NumberOfNewItems = value; }
        }
    }
}
