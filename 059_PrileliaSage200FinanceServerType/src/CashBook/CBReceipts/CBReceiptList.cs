/*
 * A collection data contract of CBReceiptDTO items. The public constructor attaches the list to
 * its owning CBReceiptBaseDTO through SetParent.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts
{
	[CollectionDataContract]
	public class CBReceiptList : BusinessListBase<CBReceiptDTO>
	{
		protected CBReceiptList()
		{ }

		public CBReceiptList(CBReceiptBaseDTO parent)
		{
			SetParent(parent);
		}
	}
}
