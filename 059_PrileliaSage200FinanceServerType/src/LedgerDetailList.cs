/*
 * Holds LedgerDetailDTO items as a data-contract collection; the public constructor ties the new
 * list to its owning LedgerDTO through SetParent.
 */
#pragma warning disable
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;


namespace Prilelia.Sage200.Finance.Server.Types
{
	[CollectionDataContract]
	public class LedgerDetailList : BusinessListBase<LedgerDetailDTO>
	{
		// Methods
		protected LedgerDetailList()
		{
		}

		public LedgerDetailList(LedgerDTO parent)
		{
			this.SetParent(parent);
		}
	}
}
