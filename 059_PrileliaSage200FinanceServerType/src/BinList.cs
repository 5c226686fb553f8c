/*
 * Serializable collection of BinDTO items; the LocationDto constructor passes its argument to
 * SetParent, and the empty constructor sets no parent.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [CollectionDataContract]
    public class BinList : BusinessListBase<BinDTO>
    {
        public BinList()
        {
        }

        public BinList(LocationDto parent)
        {
            SetParent(parent);
        }
    }
}
