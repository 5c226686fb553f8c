/*
 * Adds a journal type to the posted journal header and inherits all of PostedJournalDTO's
 * serialized members.
 */
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.NominalLedger
{
    [DataContract]
    public class UnpostedJournalDTO : PostedJournalDTO
    {
        private string _journalType;

        [DataMember]
        public String JournaType
        {
            get
            {
                return _journalType;
            }
            set
            {
                _journalType = value;
            }
        }

        /// <summary>
        /// Parameters come in a different order from the base constructor, which receives them
        /// reordered. For example, the second argument here is the description, which is the base
        /// constructor's fourth.
        /// </summary>
        public UnpostedJournalDTO(string journalNo, string description, DateTime journalDate, string user, DateTime postedDate, string journalType, string URN):base(journalNo,user, postedDate, description, journalDate, URN)
        {
            _journalType = journalType;
        }
        public UnpostedJournalDTO()
        {}
    }
}
