/*
 * Holds one row of a nominal ledger journal browse listing: journal number, user, journal and
 * posted dates, narrative, URN and journal type. Both constructors start the identifier, user,
 * narrative and URN at the empty string. The seven-argument constructor then overwrites them with
 * its arguments, so a null argument still ends up null.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.NominalLedger
{
    /// <summary>
    /// Used in Nominal Ledger Browse report generation as its DTO
    /// </summary>
    [DataContract]
    public class JournalBrowseDTO
    {
        #region Fields

        private string _Identifier;
        private string _User;
        private DateTime _JournalDate;
        private DateTime _PostedDate;
        private string _Narrative;
        private string _URN;
        private string _JournalType;
        #endregion

        #region Constructors
        /// <summary>
        /// The parameter journalNo fills Identifier, postedDated fills PostedDate and description
        /// fills Narrative. JournalType and the two dates get no default first, so they take
        /// exactly what is passed.
        /// </summary>
        public JournalBrowseDTO(string journalNo, string user, DateTime postedDated, string description, DateTime journalDate, string URN, string journalType)
        {
            Identifier = string.Empty;
            User = string.Empty;
            Narrative = string.Empty;
            // this.URN is needed here because the parameter named URN hides the property of the
            // same name inside this constructor.
            this.URN = string.Empty;

            User = user;
            Identifier = journalNo;
            PostedDate = postedDated;
            Narrative = description;
            JournalDate = journalDate;
            this.URN = URN;
            JournalType = journalType;

        }

        /// <summary>
        /// JournalType is not defaulted here and stays null. Both dates stay at DateTime.MinValue,
        /// the default for a non-nullable DateTime.
        /// </summary>
        public JournalBrowseDTO()
        {
            Identifier = string.Empty;
            User = string.Empty;
            Narrative = string.Empty;
            URN = string.Empty;
        }
        #endregion

        #region Properties

        [DataMember]
        [DTOField("Transaction No")]
        public string Identifier
        {
            get { return _Identifier; }
            set { _Identifier = value; }
        }

        [DataMember]
        [DTOField("User")]
        public string User
        {
            get { return _User; }
            set { _User = value; }
        }

        [DataMember]
        [DTOField("Journal Date")]
        public DateTime JournalDate
        {
            get { return _JournalDate; }
            set { _JournalDate = value; }
        }

        [DataMember]
        [DTOField("Posted Date")]
        public DateTime PostedDate
        {
            get { return _PostedDate; }
            set { _PostedDate = value; }
        }

        [DataMember]
        [DTOField("Narrative")]
        public string Narrative
        {
            get
            {
                return _Narrative;
            }
            set { _Narrative = value; }
        }

        [DataMember]
        [DTOField("URN")]
        public string URN
        {
            get { return _URN; }
            set { _URN = value; }
        }

        [DataMember]
        [DTOField("Journal Type")]
        public string JournalType
        {
            get { return _JournalType; }
            set { _JournalType = value; }
        }
        #endregion

    }
}
