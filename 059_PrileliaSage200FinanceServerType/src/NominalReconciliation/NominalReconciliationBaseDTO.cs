/*
 * Serves as a top-level container for nominal reconciliation records, held in a child list. The
 * list is created on first read with this object as parent, and any newly assigned list is
 * re-parented to it. The inherited Children property returns the same list; its setter throws
 * NotImplementedException, so the list can be replaced only through NominalReconciliationDTOList.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
{
    [DataContract]
    public class NominalReconciliationBaseDTO : ExtendedMainBusinessDTO
    {
        #region Fields

        private NominalReconciliationDTOList _NominalReconciliationDTOList;
        #endregion

        #region Constructors
        public NominalReconciliationBaseDTO()
        {
        }
        #endregion

        #region Properties

        [DataMember]
        [DTOField("Nominal Reconciliation", SpecialProperties.ChildList)]
        public NominalReconciliationDTOList NominalReconciliationDTOList
        {
            get
            {
                if (_NominalReconciliationDTOList == null)
                {
                    _NominalReconciliationDTOList = new NominalReconciliationDTOList(this);
                }
                return _NominalReconciliationDTOList;
            }
            set
            {
                // The assigned list must not be null, because SetParent is called on it straight
                // away.
                _NominalReconciliationDTOList = value;
                _NominalReconciliationDTOList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get { return NominalReconciliationDTOList; }
            set { throw new NotImplementedException(); }
        }
        #endregion
    }
}
