/*
 * Carries one reconciliation allocation record: the session number, the user who created it, when
 * it was created and the amount allocated. Each value sits in a private field behind a plain
 * get/set property marked with DataMember and labelled through DTOField. The date and the amount
 * are nullable, so either can be absent.
 */
using Prilelia.DTO.Base.Attributes;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    public class NLReconciliationAllocationsDTO
    {
        #region Fields

        /// <summary>
        /// Non-nullable, so an unset session reads as 0 rather than as missing.
        /// </summary>
        private short _SessionID;
        private string _User;
        private DateTime? _DateCreated;
        private decimal? _AllocatedAmount;

        #endregion Fields

        #region Constructors

        public NLReconciliationAllocationsDTO()
        {
        }

        #endregion

        #region Properties

        [DataMember]
        [DTOField("Session")]
        public short SessionID
        {
            get { return _SessionID; }
            set { _SessionID = value; }
        }

        [DataMember]
        [DTOField("Created By")]
        public string User
        {
            get { return _User; }
            set { _User = value; }
        }

        [DataMember]
        [DTOField("Created On")]
        public DateTime? DateCreated
        {
            get { return _DateCreated; }
            set { _DateCreated = value; }
        }

        [DataMember]
        [DTOField("Allocated Amount", 2)]
        public decimal? AllocatedAmount
        {
            get { return _AllocatedAmount; }
            set { _AllocatedAmount = value; }
        }

        #endregion
    }
}
