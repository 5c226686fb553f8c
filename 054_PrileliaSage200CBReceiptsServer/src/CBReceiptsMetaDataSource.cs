/*
 * Supplies the metadata definition for receipts by handing the base receipt DTO type to the DTO
 * utility and returning whatever it produces for that type.
 */
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBReceiptsMetaDataSource : IMetaDataSource
    {
        #region Implementation of IMetaDataSource
        public MetaDataDefinition GetMetaData()
        {
            return DTOUtils.GetDTOInformation(typeof(CBReceiptBaseDTO));
        }
        #endregion
    }
}
