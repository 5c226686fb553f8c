/*
 * Answers two system-wide questions: whether the base country is Irish for Intrastat, and whether
 * Bills of Materials or Manufacturing is enabled. Each answer is computed on the first call and
 * reused for the life of the instance.
 */
using Sage.Accounting;
using Sage.Accounting.OrderProcessing;
using Sage.Manufacturing.BusinessObjects;

namespace Prilelia.Sage200.Stock.Server
{
    public class StockSystemValuesProvider : IStockSystemValuesProvider
    {
        private bool? _isIrishCountryCode;
        /// <summary>
        /// Null until the first call, so a later change to the enabled modules is not seen by this
        /// instance.
        /// </summary>
        private bool? _isBomOrManufacturingEnabled;

        public bool IsIrishCountryCode()
        {
            if (!_isIrishCountryCode.HasValue)
            {
                _isIrishCountryCode = IntrastatHelper.IsBaseIrishCountryCode;
            }

            return _isIrishCountryCode.Value;
        }

        public bool IsBOMOrManufacturingEnabled()
        {
            if (!_isBomOrManufacturingEnabled.HasValue)
            {
                _isBomOrManufacturingEnabled = Application.IsModuleEnabled(Sage.Accounting.LedgerNumberEnum.BillsOfMaterials) 
                                         || Application.IsModuleEnabled(Sage.Accounting.LedgerNumberEnum.Manufacturing);
            }

            return _isBomOrManufacturingEnabled.Value;
        }
    }
}
