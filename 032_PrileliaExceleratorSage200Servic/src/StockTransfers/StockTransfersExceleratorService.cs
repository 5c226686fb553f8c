/*
 * Serves stock transfer sheets on the shared service base and overrides only how a sheet is
 * loaded.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;

namespace Prilelia.Excelerator.Sage200.Services.StockTransfers
{
    public class StockTransfersExceleratorService : ExceleratorServicesBase
    {
        public StockTransfersExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }

        /// <summary>
        /// Reports progress before the read, then loads the sheet typed as StockTransferBaseDTO and
        /// returns it as a MainBusinessDTO.
        /// </summary>
        protected override MainBusinessDTO InternalLoadSheet()
        {
            ShowProgress("Loading data");

            return SpreadsheetIOAPI.LoadSheet<StockTransferBaseDTO>();
        }
    }
}
