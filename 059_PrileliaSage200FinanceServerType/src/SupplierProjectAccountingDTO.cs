/*
 * Supplier project accounting settings that add a cost item code and a revenue item code to the
 * shared project accounting data.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// IsReference = true makes the data contract serializer preserve object identity, so a shared
    /// instance is written once and referenced wherever else it appears.
    /// </summary>
    [DataContract(IsReference = true)]
    public class SupplierProjectAccountingDTO : ProjectAccountingDTOBase
    {
        private string _CostItem;
        private string _RevenueItem;

        /* Constructors */

        public SupplierProjectAccountingDTO()
        {
        }

        /* Properties */

        [DataMember]
        [DTOField("Cost Item", 20)]
        public string CostItem
        {
            get { return _CostItem; }
            set { _CostItem = value; }
        }

        [DataMember]
        [DTOField("Revenue Item", 20)]
        public string RevenueItem
        {
            get { return _RevenueItem; }
            set { _RevenueItem = value; }
        }
    }
}
