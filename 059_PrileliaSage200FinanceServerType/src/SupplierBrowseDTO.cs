/*
 * Supplier row for browse lists, adding nothing to the trader browse data it inherits.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class SupplierBrowseDTO : TraderForBrowseDTO
    {
        public SupplierBrowseDTO()
            : base()
        {
        }
    }
}
