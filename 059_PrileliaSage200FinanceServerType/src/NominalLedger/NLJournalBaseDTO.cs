/*
 * Defines a journal header DTO that owns a child list of journals and exposes that list as the
 * base type's Children. The list is created on first read with this object as its parent. Any list
 * assigned later is reparented to this object, so the list's parent always points back here.
 */
using System;
using System.Runtime.Serialization;

using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.NominalLedger
{
    [DataContract(IsReference = true)]
    public class NLJournalBaseDTO : ExtendedMainBusinessDTO
    {
        public NLJournalBaseDTO() : base() { }

        private NLJournalList _nlJournalList;

    #region - Core Properties -

        [DataMember]
        [DTOField("NL Journals", SpecialProperties.ProtectFromColumnChooser)]
        public NLJournalList NLJournalList
        {
            get
            {
                if (_nlJournalList == null)
                {
                    _nlJournalList = new NLJournalList(this);
                }
                return _nlJournalList;
            }
            set
            {
                _nlJournalList = value;
                _nlJournalList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get
            {
                return this.NLJournalList;
            }
            set
            {
                // Children cannot be replaced through this setter, which always throws; assign
                // NLJournalList instead, which also reparents the list.
                throw new NotImplementedException();
            }
        }

    #endregion
    }
}
