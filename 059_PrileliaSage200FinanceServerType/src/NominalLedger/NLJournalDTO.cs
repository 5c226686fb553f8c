/*
 * Describes one nominal ledger journal: its header fields, date handling, posting options, a child
 * list of journal detail lines, and settings for recurring dates, rounding and suspense balancing.
 * NLJournalList collects several journals under an NLJournalBaseDTO parent. Several getters create
 * or normalise values on read: the journal date falls back to today, posting options are trimmed
 * and upper-cased, and the detail list, recurring dates and rounding suspense account are created
 * empty when missing. The detail list is given this journal as parent whenever it is created or
 * assigned, and the inherited Children property returns that same list.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.NominalLedger
{
    /// <summary>
    /// With IsReference = true, the serializer writes each shared instance once and refers back to
    /// it elsewhere in the graph.
    /// </summary>
    [DataContract(IsReference = true)]
    public class NLJournalDTO : ExtendedMainBusinessDTO, ITransactionDate
    {
        #region Fields

        private string _Narrative;
        private string _Reference;
        private string _JournalType;
        private DateTime? _journalDate;
        private DateTime? _reversingDate;
        private DateTime _postedDate;
        private int? _noOfRecurrences;
        private NLJournalDetailDTOList _journalDetailDTOList;
        private string _postingOptions;
        private decimal _journalDifference;
        private List<DateTime> _recurringDates;
        private bool _validateDecimal;
        private bool _HoldJournalExist;
        private bool _OverwriteJournal;
        private bool _IgnoreRecurringDatesErrors;
        private string _OnlineReference;
        private NLJournalBaseDTO _Parent;
        private FinancialNominalAccountDTO _roundingSuspenseAccount;
        private bool? _BalanceJournal;
        private decimal? _RoundingTolerance;

        #endregion Fields

        #region Constructors

        public NLJournalDTO()
        {
        }
        #endregion Constructors

        #region Properties

        [DataMember]
        [DTOField("Narrative", SpecialProperties.DbField)]
        public string Narrative
        {
            get { return _Narrative; }
            set { _Narrative = value; }
        }

        [DataMember]
        [DTOField("Journal Reference")]
        public string Reference
        {
            get { return _Reference; }
            set { _Reference = value; }
        }

        [DataMember]
        [DTOField("Journal Type(Hold or Post)")]
        public string JournalType
        {
            get { return _JournalType; }
            set { _JournalType = value; }
        }

        /// <summary>
        /// Enables the Main transaction day book to be operational: allows browse, search and filters 
        /// across all transaction date-range reporting scenarios.
        /// In this case, the JournalDate is required as the transactionDate property to satisfy the Main transaction
        /// day book report criteria.
        /// i.e. For Financial Main Transactions, the Transaction date field is the Journal Date
        /// </summary>
        [DataMember]
        [DTOField("Journal date")]
        public DateTime? TransactionDate
        {
            // When no date is set, reading stores today's date in the field, so later reads return
            // that same day even after midnight. A null set is replaced again on the next read, so
            // this getter never returns null. The time part is dropped on return, so a value
            // stored with a time of 16:30 reads back at midnight of the same day.
            get
            {
                if (!_journalDate.HasValue)
                {
                    _journalDate = DateTime.Now.Date;
                }
                return _journalDate.Value.Date;
            }
            set
            {
                _journalDate = value;
            }
        }

        /// <summary>
        /// The journal date under its own name; it is TransactionDate.
        /// </summary>
        [DTOField("Journal date")]
        public DateTime? JournalDate
        {
            // JournalDate has no backing field and no DataMember, so it is not serialized on its
            // own. Reading or writing it goes through TransactionDate and picks up that property's
            // today's-date default.
            get { return TransactionDate; }
            set { TransactionDate = value; }
        }

        [DataMember]
        [DTOField("Reversing date")]
        public DateTime? ReversingDate
        {
            get { return _reversingDate; }
            set
            {
                _reversingDate = value;
            }
        }

        [DataMember]
        [DTOField("Journal posted date")]
        public DateTime PostedDate
        {
            get
            {
                // Only the date part is returned. The setter stores the full value, but the time
                // is never read back.
                return _postedDate.Date;
            }
            set { _postedDate = value; }
        }

        [DataMember]
        [DTOField("Number of recurrences")]
        public int? NoOfRecurrences
        {
            get { return _noOfRecurrences; }
            set
            {
                _noOfRecurrences = value;
            }
        }

        [DataMember]
        [DTOField("Journal details", SpecialProperties.ChildList)]
        public NLJournalDetailDTOList JournalDetailDTOList
        {
            get
            {
                // The list is created on first read with this journal as parent, so callers can
                // add lines without checking for null.
                if (_journalDetailDTOList == null)
                {
                    _journalDetailDTOList = new NLJournalDetailDTOList(this);
                }
                return _journalDetailDTOList;
            }
            set
            {
                // The assigned list must not be null, because SetParent is called on it at once.
                // This links a list from elsewhere, such as one produced by deserialization, back
                // to this journal.
                _journalDetailDTOList = value;
                _journalDetailDTOList.SetParent(this);
            }
        }

        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            // The setter throws NotImplementedException, so the detail lines can be replaced only
            // through JournalDetailDTOList.
            get { return JournalDetailDTOList; }
            set { throw new NotImplementedException(); }
        }

        [DataMember]
        [DTOField("Posting options(Single,Reversing or Recurring)")]
        public string PostingOptions
        {
            get
            {
                // A null value reads as empty. Otherwise surrounding spaces are removed and the
                // text is upper-cased, so " single " reads as "SINGLE". The field keeps the raw
                // value, except that null becomes empty.
                if (_postingOptions == null)
                {
                    _postingOptions = string.Empty;
                }
                return _postingOptions.Trim().ToUpper();
            }
            set { _postingOptions = value; }
        }

        [DataMember]
        public decimal JournalDifference
        {
            get
            {
                return _journalDifference;
            }
            set
            {
                _journalDifference = value;
            }
        }

        /// <summary>
        /// List containing the reccuring dates to generate reccuring nominal journals.
        /// </summary>
        [DataMember]
        [DTOField("Recurring date(s)", SpecialProperties.IsSubList)]
        public List<DateTime> RecurringDates
        {
            get
            {
                // The list is created empty on first read so callers can add dates directly. A
                // null assigned later is replaced again on the next read.
                if (_recurringDates == null)
                {
                    _recurringDates = new List<DateTime>();
                }

                return _recurringDates;
            }
            set
            {
                _recurringDates = value;
            }
        }

        [DataMember]
        public bool ValidateDecimal
        {
            get
            {

                return _validateDecimal;
            }
            set
            { _validateDecimal = value; }
        }

        [DataMember]
        public bool HoldJournalExist
        {
            get
            {

                return _HoldJournalExist;
            }
            set
            { _HoldJournalExist = value; }
        }

        [DataMember]
        public bool OverwriteJournal
        {
            get
            {

                return _OverwriteJournal;
            }
            set
            { _OverwriteJournal = value; }
        }


        [DataMember]
        public bool IgnoreRecurringDatesErrors
        {
            get
            {

                return _IgnoreRecurringDatesErrors;
            }
            set
            { _IgnoreRecurringDatesErrors = value; }
        }

        /// <summary>
        /// OnlineReference and Parent have no DataMember, so the data contract of this type leaves
        /// them out.
        /// </summary>
        public string OnlineReference
        {
            get
            {

                return _OnlineReference;
            }
            set
            { _OnlineReference = value; }
        }

        public NLJournalBaseDTO Parent
        {
            get
            {
                return _Parent;
            }
            set { _Parent = value; }
        }


        [DataMember]
        [DTOField("Rounding Suspense Account", SpecialProperties.DbRelationship)]
        public FinancialNominalAccountDTO RoundingSuspenseAccount
        {
            get
            {
                // A missing account is replaced by a new empty FinancialNominalAccountDTO on read,
                // so this getter never returns null.
                if (_roundingSuspenseAccount == null)
                {
                    _roundingSuspenseAccount = new FinancialNominalAccountDTO();
                }
                return _roundingSuspenseAccount;
            }
            set
            {
                _roundingSuspenseAccount = value;
            }
        }

        [DataMember]
        [DTOField("Add suspense account(Y/N)?")]
        public bool? BalanceJournal
        {
            get { return _BalanceJournal; }
            set
            {
                _BalanceJournal = value;
            }
        }

        [DataMember]
        [DTOField("Rounding Tolerance")]
        public decimal? RoundingTolerance
        {
            get
            {

                return _RoundingTolerance;
            }

            set
            {
                _RoundingTolerance = value;
            }
        }

        #endregion Properties


    }

    /// <summary>
    /// Collection contract for a list of journals. The one-argument constructor attaches the list
    /// to its NLJournalBaseDTO parent, while the parameterless constructor leaves the parent unset.
    /// </summary>
    [CollectionDataContract]
    public class NLJournalList : Prilelia.DTO.Base.Core.BusinessListBase<NLJournalDTO>
    {
        public NLJournalList(NLJournalBaseDTO parent)
        {
            SetParent(parent);
        }
        public NLJournalList()
        {
        }
    }
}
