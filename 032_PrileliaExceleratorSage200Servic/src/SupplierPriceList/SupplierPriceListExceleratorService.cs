/*
 * Loads a supplier price list sheet and marks every loaded entry as allowed to overwrite. The
 * progress display is hidden however the load ends.
 */
using Prilelia.Excelerator.Core;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.PriceList;

namespace Prilelia.Excelerator.Sage200.Services.SupplierPriceList
{
    public class SupplierPriceListExceleratorService : ExceleratorServicesBase
    {
        public SupplierPriceListExceleratorService(IExceleratorServicesBaseParams servicesBaseParams)
            : base(servicesBaseParams)
        {
        }

        protected override MainBusinessDTO InternalLoadSheet()
        {
            try
            {
                var dataObj = SpreadsheetIOAPI.LoadSheet<SupplierPriceListBaseDTO>();
                // A null or empty list skips the loop, and the object is returned unchanged.
                if (dataObj.SuppliersPriceList != null && dataObj.SuppliersPriceList.Count > 0)
                {
                    foreach (var spl in dataObj.SuppliersPriceList)
                    {
                        spl.CanOverWrite = true;
                    }
                }
                return dataObj;
            }
            finally
            {
                // This sits in finally, so the progress indicator is also hidden when LoadSheet
                // throws.
                HideProgress();
            }
        }
    }
}
