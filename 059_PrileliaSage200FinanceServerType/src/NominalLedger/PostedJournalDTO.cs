/*
 * Carries the header of one posted journal: its number, user, narrative, reference and two dates,
 * all exposed as serialized data members. The parameterised constructor fills every field from its
 * arguments. The parameterless one starts the text fields as empty strings and leaves both dates
 * at DateTime.MinValue. UnpostedJournalDTO extends this class and passes its arguments through to
 * the parameterised constructor.
 */
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.NominalLedger
{
    [DataContract]
    public class PostedJournalDTO
    {
        private string _journalNo;
        private string _userName;
        private DateTime _postedDate;
        private string _narrative;
        private DateTime _journalDate;
        private string _URN;

        [DataMember]
        public String JournalNo
        {
            get
            {
                return _journalNo;
            }
            set
            {
                _journalNo = value;
            }
        }
        /// <summary>
        /// User is backed by _userName, and the serialized member name comes from the property, not
        /// the field.
        /// </summary>
        [DataMember]
        public String User
        {
            get
            {
                return _userName;
            }
            set
            {
                _userName = value;
            }
        }

        [DataMember]
        public DateTime JournalDate
        {
            get
            {
                return _journalDate;
            }
            set
            {
                _journalDate = value;
            }
        }

        [DataMember]
        public DateTime PostedDate
        {
            get
            {
                return _postedDate;
            }
            set
            {
                _postedDate = value;
            }
        }
       
        [DataMember]
        public String Narrative
        {
            get
            {
                return _narrative;
            }
            set
            {
                _narrative = value;
            }
        }

        [DataMember]
        public string URN
        {
            get
            {
                return _URN;
            }
            set
            {
                _URN = value;
            }
        }

        /// <summary>
        /// Arguments are stored as given, so a null argument leaves its property null even after
        /// the empty-string defaults above. postedDated feeds PostedDate and description feeds
        /// Narrative.
        /// </summary>
        public PostedJournalDTO(string journalNo, string user, DateTime postedDated, string description, DateTime journalDate, string URN)
        {
            _journalNo = string.Empty;
            _userName = string.Empty;
            _narrative = string.Empty;
            _URN = string.Empty;

            _userName = user;
            _journalNo = journalNo;
            _postedDate = postedDated;
            _narrative = description;
            _journalDate = journalDate;

            _URN = URN;
        }
        /// <summary>
        /// DataContractSerializer does not run this constructor when deserializing, so the
        /// empty-string defaults only apply to objects built in code.
        /// </summary>
        public PostedJournalDTO()
        {
            _journalNo= string.Empty;
            _userName = string.Empty;
            _narrative= string.Empty;
            _URN = string.Empty;
        }
    }
}
