/*
 * Supplier spreadsheet service: all behaviour comes from the trader base class, typed to
 * SupplierBaseDTO and SupplierDTO.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.Trader;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;

namespace Prilelia.Excelerator.Sage200.Services.Suppliers
{
    public class SupplierExceleratorService : TraderExceleratorService<SupplierBaseDTO, SupplierDTO>
    {
        /// <summary>
        /// Passes the shared service parameters straight through.
        /// </summary>
        public SupplierExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }
    }
}
